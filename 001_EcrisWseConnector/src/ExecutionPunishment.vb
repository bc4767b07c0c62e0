' Combines an imprisonment period and a money fine for one execution with optional start and end
' dates and a free-text info, and copies these between the object and web form controls. There are
' two pairs of overloads: one moves the period and the fine, and the other moves the period with
' the dates and the info, leaving the fine untouched. The period and fine objects handle their own
' controls, so this class forwards to them and deals with the dates and text itself.
Option Strict On
Option Explicit On

Imports ECRIS.Court.Entities.Penal
Imports System.Web.UI.WebControls

Public Class ExecutionPunishment
    Inherits ExecutionBaseObject

    ''' <summary>
    ''' Both child objects are created in every constructor, so they are only Nothing if a caller
    ''' assigns Nothing through the setters.
    ''' </summary>
    Private _Imprisonment As ExecutionPeriod
    Private _MoneyFine As ExecutionMoneyAmount
    Private _startdate As System.Nullable(Of Date)
    Private _enddate As System.Nullable(Of Date)
    Private _punishmentinfo As String

    'constructori
    Public Sub New()
        MyBase.New()
        _Imprisonment = New ExecutionPeriod
        _MoneyFine = New ExecutionMoneyAmount
    End Sub

    Public Sub New(ByVal executionID As Long)
        ' The same executionID goes to the base and to both children, so all three refer to one
        ' execution.
        MyBase.New(executionID)
        _Imprisonment = New ExecutionPeriod(executionID)
        _MoneyFine = New ExecutionMoneyAmount(executionID)
    End Sub

    'proprietati publice
    Public Property Imprisonment() As ExecutionPeriod
        Get
            Return _Imprisonment
        End Get
        Set(ByVal value As ExecutionPeriod)
            _Imprisonment = value
        End Set
    End Property

    Public Property MoneyFine() As ExecutionMoneyAmount
        Get
            Return _MoneyFine
        End Get
        Set(ByVal value As ExecutionMoneyAmount)
            _MoneyFine = value
        End Set
    End Property

    Public Property StartDate() As System.Nullable(Of Date)
        Get
            Return _startdate
        End Get
        Set(ByVal value As System.Nullable(Of Date))
            _startdate = value
        End Set
    End Property

    Public Property EndDate() As System.Nullable(Of Date)
        Get
            Return _enddate
        End Get
        Set(ByVal value As System.Nullable(Of Date))
            _enddate = value
        End Set
    End Property

    Public Property PunishmentInfo() As String
        Get
            Return _punishmentinfo
        End Get
        Set(ByVal value As String)
            _punishmentinfo = value
        End Set
    End Property

    Public ReadOnly Property HasPunishment() As Boolean
        Get
            ' Only the period and the fine decide this; dates and info text alone do not make a
            ' punishment.
            If _Imprisonment.HasValue OrElse MoneyFine.HasValue Then
                Return True
            End If
            Return False
        End Get
    End Property

    'procedure si functii publice
    Public Sub SetValuesToControls(ByRef yearCnt As TextBox, ByRef monthCnt As TextBox, ByRef dayCnt As TextBox, ByRef amountCnt As TextBox, ByRef currecnyCnt As DropDownList)
        Me._Imprisonment.SetValuesToControls(yearCnt, monthCnt, dayCnt)
        Me._MoneyFine.SetValuesToControls(amountCnt, currecnyCnt)
    End Sub

    Public Sub SetValuesToControls(ByRef yearCnt As TextBox, ByRef monthCnt As TextBox, ByRef dayCnt As TextBox, ByRef startdateCnt As IwcDateInput, ByRef enddateCnt As IwcDateInput, ByRef infoCnt As TextBox)
        Me._Imprisonment.SetValuesToControls(yearCnt, monthCnt, dayCnt)
        ' An empty date is written to the control as Nothing, so the control shows no date rather
        ' than a stale value.
        If _startdate.HasValue Then
            startdateCnt.dDate = _startdate.Value
        Else
            startdateCnt.dDate = Nothing
        End If
        If _enddate.HasValue Then
            enddateCnt.dDate = _enddate.Value
        Else
            enddateCnt.dDate = Nothing
        End If
        infoCnt.Text = _punishmentinfo
    End Sub

    Public Sub GetValuesFromControls(ByRef yearCnt As TextBox, ByRef monthCnt As TextBox, ByRef dayCnt As TextBox, ByRef amountCnt As TextBox, ByRef currecnyCnt As DropDownList)
        Me._Imprisonment.GetValuesFromControls(yearCnt, monthCnt, dayCnt)
        Me._MoneyFine.GetValuesFromControls(amountCnt, currecnyCnt)
    End Sub

    Public Sub GetValuesFromControls(ByRef yearCnt As TextBox, ByRef monthCnt As TextBox, ByRef dayCnt As TextBox, ByRef startdateCnt As IwcDateInput, ByRef enddateCnt As IwcDateInput, ByRef infoCnt As TextBox)
        Me._Imprisonment.GetValuesFromControls(yearCnt, monthCnt, dayCnt)
        ' A control date equal to Nothing, the default of its type, becomes a null date, so an
        ' empty field round-trips as empty.
        If startdateCnt.dDate = Nothing Then
            _startdate = Nothing
        Else
            _startdate = startdateCnt.dDate
        End If
        If enddateCnt.dDate = Nothing Then
            _enddate = Nothing
        Else
            _enddate = enddateCnt.dDate
        End If
        ' The text is copied as is, so an empty box stores an empty string, not Nothing.
        _punishmentinfo = infoCnt.Text
    End Sub
End Class
