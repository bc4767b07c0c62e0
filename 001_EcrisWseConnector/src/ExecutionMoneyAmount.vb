' Holds an optional decimal amount and a currency id, and copies them between an amount TextBox
' and a currency DropDownList. SetValuesToControls fills the controls, and GetValuesFromControls
' reads them back. ToString builds display text with HTML spaces and looks up the currency name in
' the database. A currency id of 0 is reported as 1 whenever it is read through Currency_ID.
Imports System.Web.UI.WebControls
Imports System.Data.SqlClient

<Serializable()> _
Public Class ExecutionMoneyAmount : Inherits ExecutionBaseObject


    Private utils As New ExecutionsUtils

    Private _ammount As Nullable(Of Decimal)
    Private _currency_ID As Integer

    Public Sub New(ByVal executionID As Int64)
        MyBase.New(executionID)
    End Sub

    Sub New()
    End Sub

    Public ReadOnly Property HasValue() As Boolean
        Get
            Return _ammount.HasValue
        End Get

    End Property

    Public Property Ammount() As Nullable(Of Decimal)
        Get
            Return _ammount
        End Get
        Set(ByVal value As Nullable(Of Decimal))
            _ammount = value
        End Set
    End Property

    Public Property Currency_ID() As Integer
        Get
            ' A zero id (the field's initial value) is replaced by 1 and stored, so any read
            ' through this property returns a nonzero id, even after 0 was assigned.
            If _currency_ID = 0 Then
                'set default to LEI = 1
                _currency_ID = 1
            End If
            Return _currency_ID
        End Get
        Set(ByVal value As Integer)
            _currency_ID = value
        End Set
    End Property

    Public Overrides Function ToString() As String
        Dim returnVal As String = ""
        If Me.HasValue Then
            returnVal &= Me.Ammount.Value
            returnVal &= "&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp"
            ' The currency name is queried by id on every call, so each ToString with a value
            ' makes a database round trip.
            returnVal &= Utilities.GetScalarValue("SELECT nume FROM v_N_Currencies WHERE id=@id", New SqlParameter() {New SqlParameter("id", Me.Currency_ID)})
        Else
            returnVal = "-"
        End If

        Return returnVal
    End Function

    Public Sub SetValuesToControls(ByRef amountCnt As TextBox, ByRef currecnyCnt As DropDownList)
        ' A missing amount shows as empty text, which GetValuesFromControls turns back into
        ' Nothing.
        If _ammount.HasValue Then
            amountCnt.Text = utils.GetMoneyValueAsString(_ammount.Value)
        Else
            amountCnt.Text = ""
        End If
        currecnyCnt.SelectedValue = Currency_ID
    End Sub

    Public Sub GetValuesFromControls(ByRef amountCnt As TextBox, ByRef currecnyCnt As DropDownList)
        ' Whitespace-only text counts as empty and clears the amount. Text that cannot be parsed
        ' throws, naming the control by its ID.
        If Not String.IsNullOrEmpty(amountCnt.Text.Trim()) Then
            Dim val As Decimal = New Decimal
            If utils.TryParseDecimal(amountCnt.Text.Trim(), val) Then
                _ammount = val
            Else
                Throw New ApplicationException(String.Format("INVALID DECIMAL VALUE PROVIDED FROM CONTROL {0}", amountCnt.ID))
            End If
        Else
            _ammount = Nothing
        End If
        ' The field is set directly, so a selected value of 0 still reads back as 1 through
        ' Currency_ID.
        _currency_ID = currecnyCnt.SelectedValue

    End Sub

End Class
