' Holds an execution's secondary punishments and measures and renders their display names as one
' pipe-delimited string. Multi-select choices are kept as pipe-delimited ID strings and single
' choices as nullable IDs. ToString resolves each filled-in part in a fixed order. ID lists go
' through GetWHERE and GetValues, and single IDs through scalar lookups. CheckOutputDelimiter puts
' one "|" between the parts. The details, modifications and suppressed-amount texts are stored but
' take no part in ToString.
Imports Microsoft.VisualBasic
Imports System
Imports System.Data.SqlClient
Imports System.Net.Mail
Imports System.Web
Imports system.linq

Imports ECRIS.Court.BusinessLogic
Imports ECRIS.Court.Entities


Public Class ExecutionPunishmentSecondaryDetails
    Inherits ExecutionBaseObject

#Region "Constructors"
    ''' <summary>
    ''' Both constructors create the period object right away, so ComplimentaryPunishmentsPeriod is
    ''' not Nothing unless a caller assigns Nothing. This overload passes no execution ID to the
    ''' base or the period.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        _ComplimentaryPunishmentsPeriod = New ExecutionPeriod
    End Sub

    ''' <summary>
    ''' The same execution ID goes to the base object and to the period, so both refer to one
    ''' execution.
    ''' </summary>
    Public Sub New(ByVal executionID As Long)
        MyBase.New(executionID)
        _ComplimentaryPunishmentsPeriod = New ExecutionPeriod(executionID)

    End Sub

#End Region

#Region "Properties"
    ''' <summary>
    ''' GetWHERE reads this pipe-delimited list. It must start and end with "|", as in "|3|7|",
    ''' because the first and last split elements are skipped.
    ''' </summary>
    Private _ComplimentaryPunishments_IDs As String
    Public Property ComplimentaryPunishments_IDs() As String
        Get
            Return _ComplimentaryPunishments_IDs
        End Get
        Set(ByVal value As String)
            _ComplimentaryPunishments_IDs = value
        End Set
    End Property

    Private _ComplimentaryPunishmentsDetails As String
    Public Property ComplimentaryPunishmentsDetails() As String
        Get
            Return _ComplimentaryPunishmentsDetails
        End Get
        Set(ByVal value As String)
            _ComplimentaryPunishmentsDetails = value
        End Set
    End Property

    Private _ComplimentaryPunishmentsPeriod As ExecutionPeriod
    Public Property ComplimentaryPunishmentsPeriod() As ExecutionPeriod
        Get
            Return _ComplimentaryPunishmentsPeriod
        End Get
        Set(ByVal value As ExecutionPeriod)
            _ComplimentaryPunishmentsPeriod = value
        End Set
    End Property

    Private _ParallerPunishments_IDs As String
    Public Property ParallerPunishments_IDs() As String
        Get
            Return _ParallerPunishments_IDs
        End Get
        Set(ByVal value As String)
            _ParallerPunishments_IDs = value
        End Set
    End Property

    Private _ParallerPunishmentsDetails As String
    Public Property ParallerPunishmentsDetails() As String
        Get
            Return _ParallerPunishmentsDetails
        End Get
        Set(ByVal value As String)
            _ParallerPunishmentsDetails = value
        End Set
    End Property

    Private _EducativeMeasures_ID As System.Nullable(Of Integer)
    Public Property EducativeMeasures_ID() As System.Nullable(Of Integer)
        Get
            Return _EducativeMeasures_ID
        End Get
        Set(ByVal value As System.Nullable(Of Integer))
            _EducativeMeasures_ID = value
        End Set
    End Property

    Private _SafetyMeasures_IDs As String
    Public Property SafetyMeasures_IDs() As String
        Get
            Return _SafetyMeasures_IDs
        End Get
        Set(ByVal value As String)
            _SafetyMeasures_IDs = value
        End Set
    End Property

    Private _SafetyMeasuresDetails As String
    Public Property SafetyMeasuresDetails() As String
        Get
            Return _SafetyMeasuresDetails
        End Get
        Set(ByVal value As String)
            _SafetyMeasuresDetails = value
        End Set
    End Property

    Private _SafetyMeasuresModifications As String
    Public Property SafetyMeasuresModifications() As String
        Get
            Return _SafetyMeasuresModifications
        End Get
        Set(ByVal value As String)
            _SafetyMeasuresModifications = value
        End Set
    End Property

    Private _SuppressedSafetyMeasuresAmount As String
    Public Property SuppressedSafetyMeasuresAmount() As String
        Get
            Return _SuppressedSafetyMeasuresAmount
        End Get
        Set(ByVal value As String)
            _SuppressedSafetyMeasuresAmount = value
        End Set
    End Property

    Private _SuppressedSafetyMeasuresPossessions As String
    Public Property SuppressedSafetyMeasuresPossessions() As String
        Get
            Return _SuppressedSafetyMeasuresPossessions
        End Get
        Set(ByVal value As String)
            _SuppressedSafetyMeasuresPossessions = value
        End Set
    End Property

    Private _SafetyMeasuresAction_ID As System.Nullable(Of Integer)
    Public Property SafetyMeasuresAction_ID() As System.Nullable(Of Integer)
        Get
            Return _SafetyMeasuresAction_ID
        End Get
        Set(ByVal value As System.Nullable(Of Integer))
            _SafetyMeasuresAction_ID = value
        End Set
    End Property
#End Region

#Region "Methods"
    ''' <summary>
    ''' Parts are appended in this order: complementary, parallel, educative, safety measures, then
    ''' safety action. For example, complementary "|1|2|" with names A and B, plus educative ID 5
    ''' named C, gives "A|B|C". With nothing set, the result is "".
    ''' </summary>
    Public Overrides Function ToString() As String
        Dim value As String = ""

        If Not String.IsNullOrEmpty(ComplimentaryPunishments_IDs) Then
            value += GetValues("SELECT nume FROM v_N_TipPedeapsaComplimentara ", ComplimentaryPunishments_IDs)
        End If

        If Not String.IsNullOrEmpty(ParallerPunishments_IDs) Then
            CheckOutputDelimiter(value)

            value += GetValues("SELECT nume FROM v_N_TipPedeapsaComplimentara ", ParallerPunishments_IDs)
        End If

        If EducativeMeasures_ID IsNot Nothing Then
            CheckOutputDelimiter(value)

            ' A single nullable ID is looked up with a parameterized scalar query instead of
            ' GetWHERE. The delimiter call just before it keeps it apart from the earlier parts.
            value += Utilities.GetScalarValue("SELECT nume FROM v_N_TipMasuriEducative WHERE id=@id", _
                   New System.Data.SqlClient.SqlParameter() { _
                       New SqlParameter("id", EducativeMeasures_ID) _
                   })
        End If

        If Not String.IsNullOrEmpty(SafetyMeasures_IDs) Then
            CheckOutputDelimiter(value)

            value += GetValues("SELECT nume FROM v_N_TipMasuraSiguranta ", SafetyMeasures_IDs)
        End If

        If SafetyMeasuresAction_ID IsNot Nothing Then
            CheckOutputDelimiter(value)

            value += Utilities.GetScalarValue("SELECT Name FROM v_N_Executions_ActionsForSafetyMeasures WHERE id=@id", _
                   New System.Data.SqlClient.SqlParameter() { _
                       New SqlParameter("id", SafetyMeasuresAction_ID) _
                   })
        End If

        Return value
    End Function

    ''' <summary>
    ''' The string is passed ByRef, so the caller's string grows in place. "A" becomes "A|", while
    ''' "" and "A|" stay as they are, so no part ever starts with a stray or doubled "|".
    ''' </summary>
    Private Sub CheckOutputDelimiter(ByRef value As String)
        If Not String.IsNullOrEmpty(value) AndAlso value.Substring(value.Length - 1) <> "|" Then
            value += "|"
        End If
    End Sub

    ''' <summary>
    ''' The WHERE clause built from the ID list is appended to the given SELECT. Each returned
    ''' "nume" is joined with "|", and the trailing "|" is removed at the end.
    ''' </summary>
    Private Function GetValues(ByVal query As String, ByVal values As String)
        Dim value As String = ""

        If Not String.IsNullOrEmpty(values) Then
            Dim sql As New CSQL_sql
            sql.Open(query + GetWHERE(values))

            While Not sql.EOF
                ' Every row adds its name plus "|". Names "A" and "B" give "A|B|" before the trim
                ' below.
                value += sql.Da("nume") & "|"

                sql.MoveNext()
            End While
        End If


        If Not String.IsNullOrEmpty(value) Then
            ' Drops the last "|" so the result never ends with a delimiter. When no rows are read,
            ' the string stays "".
            value = value.Substring(0, value.Length - 1)
        End If

        Return value
    End Function

    ''' <summary>
    ''' Turns "|3|7|" into the elements "", "3", "7" and "". Only 3 and 7 are read, giving "WHERE
    ''' id=3 OR  id=7". Elements that do not parse as Long are skipped, and when none parse the
    ''' result is "".
    ''' </summary>
    Private Function GetWHERE(ByVal value As String) As String
        Dim result As String = "" 'WHERE id=1 OR id=2

        If Not String.IsNullOrEmpty(value) Then
            Dim vect As String() = value.Split("|"c)

            For i As Integer = 1 To vect.Length - 2
                Dim idValue As Long
                If Long.TryParse(vect(i), idValue) Then
                    result += " id=" + idValue.ToString() + " OR "
                End If
            Next
        End If

        If Not String.IsNullOrEmpty(result) Then
            ' Removes the trailing " OR ", which is four characters, before adding the WHERE
            ' keyword.
            result = result.Substring(0, result.Length - 4)
            result = "WHERE " + result
        End If

        Return result
    End Function

#End Region

End Class
