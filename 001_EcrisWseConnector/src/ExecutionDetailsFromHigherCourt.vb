Imports Microsoft.VisualBasic
Imports System.Data

''' <summary>
''' Carries execution details through a one-row DataTable named "ExecutionDetailsFromHigherCourt":
''' GetDataTable writes it and ReadValues reads row 0 back. Execution_ID comes from the base class.
''' </summary>
Public Class ExecutionDetailsFromHigherCourt
    Inherits ExecutionBaseObject

    Private _Institution_ID As Integer?
    Private _DateRecieved As Date?
    Private _ExecutionNumber As Integer?
    Private _ExecutionNumberYear As Short?
    Private _DossierNumarNational As String
    ''' <summary>
    ''' Not nullable, so it defaults to 0 and HasValue ignores it.
    ''' </summary>
    Private _DossierStageID As Integer

    Private _IsSecondNotification As Boolean


    Public Sub New()
        MyBase.New()
    End Sub

    Public Sub New(ByVal executionID As Long)
        MyBase.New(executionID)
    End Sub

    Public Function GetDataTable() As DataTable
        ' The table and column names must match the ones ReadValues looks up. DateRecieved is not
        ' written, so it does not survive the round trip.
        GetDataTable = New DataTable("ExecutionDetailsFromHigherCourt")
        With GetDataTable
            .Columns.Add("DossierNumarNational", GetType(String))
            .Columns.Add("Execution_ID", GetType(Long))
            .Columns.Add("ExecutionNumber", GetType(Integer))
            .Columns.Add("ExecutionNumberYear", GetType(Short))
            .Columns.Add("Institution_ID", GetType(Integer))
            .Columns.Add("DossierStageID", GetType(Integer))
            .Columns.Add("IsSecondNotification", GetType(Boolean))

            ' Nullable properties without a value are added as Nothing, which leaves the cell
            ' DBNull; ReadValues maps these back to Nothing.
            .Rows.Add(DossierNumarNational, Execution_ID, ExecutionNumber, ExecutionNumberYear, Institution_ID, DossierStageID, IsSecondNotification)

        End With
    End Function

    Public Function ReadValues(ByVal ds As DataSet) As Boolean
        ' The DataSet must hold this table with at least one row, or the reads below throw. Only
        ' row 0 is read.
        Dim dt As DataTable = ds.Tables("ExecutionDetailsFromHigherCourt")

        DossierNumarNational = If(IsDBNull(dt.Rows(0)("DossierNumarNational")), Nothing, dt.Rows(0)("DossierNumarNational"))
        ' Execution_ID, DossierStageID and IsSecondNotification are read without a DBNull check,
        ' so a null in any of them throws an InvalidCastException.
        Execution_ID = dt.Rows(0)("Execution_ID")
        'If we changed the structure of the notification table,this would not be needed
        ExecutionNumber = If(IsDBNull(dt.Rows(0)("ExecutionNumber")), Nothing, dt.Rows(0)("ExecutionNumber"))
        ExecutionNumberYear = If(IsDBNull(dt.Rows(0)("ExecutionNumberYear")), Nothing, dt.Rows(0)("ExecutionNumberYear"))
        Institution_ID = If(IsDBNull(dt.Rows(0)("Institution_ID")), Nothing, dt.Rows(0)("Institution_ID"))
        DossierStageID = dt.Rows(0)("DossierStageID")

        IsSecondNotification = dt.Rows(0)("IsSecondNotification")

        ' Always True when it returns; any failure surfaces as an exception.
        ReadValues = True
    End Function

    ''' <summary>
    ''' True when any nullable field or a non-empty dossier number is set; DossierStageID and
    ''' IsSecondNotification do not count.
    ''' </summary>
    Public ReadOnly Property HasValue As Boolean
        Get
            If _Institution_ID.HasValue OrElse _DateRecieved.HasValue OrElse _ExecutionNumber.HasValue OrElse _
                _ExecutionNumberYear.HasValue OrElse Not String.IsNullOrEmpty(_DossierNumarNational) Then
                Return True
            Else
                Return False
            End If
        End Get
    End Property

    Public Property Institution_ID As Integer?
        Set(value As Integer?)
            _Institution_ID = value
        End Set
        Get
            Return _Institution_ID
        End Get
    End Property

    Public Property DateRecieved As Date?
        Set(value As Date?)
            _DateRecieved = value
        End Set
        Get
            Return _DateRecieved
        End Get
    End Property

    ''' <summary>
    ''' Default property, so item("-") returns the short date in the current culture, or "-" when no
    ''' date is set.
    ''' </summary>
    Default Public ReadOnly Property DateRecievedAsString(ByVal defaultval As String) As String
        Get
            If _DateRecieved.HasValue Then
                Return _DateRecieved.Value.ToShortDateString
            Else
                Return defaultval
            End If
        End Get
    End Property


    Public Property ExecutionNumber As Integer?
        Set(value As Integer?)
            _ExecutionNumber = value
        End Set
        Get
            Return _ExecutionNumber
        End Get
    End Property

    ''' <summary>
    ''' For example, ExecutionNumberAsString("") gives "" when no number is set, and "15" when it
    ''' holds 15.
    ''' </summary>
    Public ReadOnly Property ExecutionNumberAsString(ByVal defaultVal As String) As String
        Get
            If _ExecutionNumber.HasValue Then
                Return _ExecutionNumber.Value.ToString
            Else
                Return defaultVal
            End If
        End Get
    End Property

    Public Property ExecutionNumberYear As Short?
        Set(value As Short?)
            _ExecutionNumberYear = value
        End Set
        Get
            Return _ExecutionNumberYear
        End Get
    End Property

    Public Property DossierNumarNational As String
        Set(value As String)
            _DossierNumarNational = value
        End Set
        Get
            Return _DossierNumarNational
        End Get
    End Property

    Public Property DossierStageID As Integer
        Set(value As Integer)
            _DossierStageID = value
        End Set
        Get
            Return _DossierStageID
        End Get
    End Property

    Public Property IsSecondNotification As Boolean
        Set(value As Boolean)
            _IsSecondNotification = value
        End Set
        Get
            Return _IsSecondNotification
        End Get
    End Property
End Class
