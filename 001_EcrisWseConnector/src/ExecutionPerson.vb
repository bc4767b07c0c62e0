' Holds one person's data within an execution record, built on ExecutionBaseObject, to which both
' constructors forward. Reference values are kept as nullable IDs alongside text fields for their
' display names. GetNomeclatoreTextRepresentations fills those name fields by looking the IDs up
' in database views. The IDs must therefore be set before it is called, and the names are filled
' only after it runs. The properties are plain pass-throughs with no validation.
Imports System.Data.SqlClient
Imports ECRIS.Court.BusinessLogic
Imports ECRIS.Court.Entities

Public Class ExecutionPerson
    Inherits ExecutionBaseObject

    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' Passes the execution identifier to the base class.
    ''' </summary>
    Public Sub New(executionID As Long)
        MyBase.New(executionID)
    End Sub

    ''' <summary>
    ''' Nothing when no person id is assigned.
    ''' </summary>
    Private _Person_ID As Long?
    Public Property Person_ID() As Long?
        Get
            Return _Person_ID
        End Get
        Set(ByVal value As Long?)
            _Person_ID = value
        End Set
    End Property

    Private _Person_FullName As String
    Public Property Person_FullName() As String
        Get
            Return _Person_FullName
        End Get
        Set(ByVal value As String)
            _Person_FullName = value
        End Set
    End Property

    ''' <summary>
    ''' Pipe-delimited list whose first and last split elements are skipped when resolved, as in
    ''' |3|7|.
    ''' </summary>
    Private _ModeOfInfractions_IDs As String
    Public Property ModeOfInfractions_IDs() As String
        Get
            Return _ModeOfInfractions_IDs
        End Get
        Set(ByVal value As String)
            _ModeOfInfractions_IDs = value
        End Set
    End Property

    ''' <summary>
    ''' Filled by GetNomeclatoreTextRepresentations with names, each followed by an HTML line break.
    ''' </summary>
    Private _ModeOfInfractions_Names As String
    Public Property ModeOfInfractions_Names() As String
        Get
            Return _ModeOfInfractions_Names
        End Get
        Set(ByVal value As String)
            _ModeOfInfractions_Names = value
        End Set
    End Property

    Private _ModeOfParticipation_ID As Integer?
    Public Property ModeOfParticipation_ID As Integer?
        Get
            Return _ModeOfParticipation_ID
        End Get
        Set(ByVal value As Integer?)
            _ModeOfParticipation_ID = value
        End Set
    End Property

    Private _ModeOfParticipation_Name As String
    Public Property ModeOfParticipation_Name As String
        Get
            Return _ModeOfParticipation_Name
        End Get
        Set(ByVal value As String)
            _ModeOfParticipation_Name = value
        End Set
    End Property

    Private _Proffesion_ID As Integer?
    Public Property Proffesion_ID As Integer?
        Get
            Return _Proffesion_ID
        End Get
        Set(ByVal value As Integer?)
            _Proffesion_ID = value
        End Set
    End Property

    Private _Proffesion_STRINGVALUE As String
    Public Property Proffesion_STRINGVALUE As String
        Get
            Return _Proffesion_STRINGVALUE
        End Get
        Set(ByVal value As String)
            _Proffesion_STRINGVALUE = value
        End Set
    End Property

    Private _Proffesion_Name As String
    Public Property Proffesion_Name As String
        Get
            Return _Proffesion_Name
        End Get
        Set(ByVal value As String)
            _Proffesion_Name = value
        End Set
    End Property

    Private _Addresses As String
    Public Property Addresses() As String
        Get
            Return _Addresses
        End Get
        Set(ByVal value As String)
            _Addresses = value
        End Set
    End Property

    Private _IsArested As Boolean
    Public Property IsArested() As Boolean
        Get
            Return _IsArested
        End Get
        Set(ByVal value As Boolean)
            _IsArested = value
        End Set
    End Property

    Private _IsInMilitaryService As Boolean
    Public Property IsInMilitaryService() As Boolean
        Get
            Return _IsInMilitaryService
        End Get
        Set(ByVal value As Boolean)
            _IsInMilitaryService = value
        End Set
    End Property

    ''' <summary>
    ''' Nothing when not set.
    ''' </summary>
    Private _AgeCommittedTheOffence As Short?
    Public Property AgeCommittedTheOffence() As Short?
        Get
            Return _AgeCommittedTheOffence
        End Get
        Set(ByVal value As Short?)
            _AgeCommittedTheOffence = value
        End Set
    End Property

    ''' <summary>
    ''' Resolves whichever IDs are set into display names; unset or empty IDs leave their name
    ''' fields untouched.
    ''' </summary>
    Public Sub GetNomeclatoreTextRepresentations()

        If (Me._ModeOfParticipation_ID.HasValue) Then
            Dim paramID As New SqlParameter("recordID", SqlDbType.Int)
            paramID.Value = Me._ModeOfParticipation_ID.Value

            ' Uses a parameterized scalar query on the participation view.
            Me._ModeOfParticipation_Name = CStr(Utilities.GetScalarValue("SELECT name FROM v_N_ModeOfParticipation where id=@recordID", New SqlParameter() {paramID}))
        End If


        If (Me._Proffesion_ID.HasValue) Then
            Dim paramID As New SqlParameter("recordID", SqlDbType.Int)
            paramID.Value = Me._Proffesion_ID.Value

            ' The profession name comes from the nume column, with the id value appended into the
            ' query text.
            Me._Proffesion_Name = CStr(Utilities.GetScalarValue("SELECT nume FROM v_N_Professions where id=" & Me._Proffesion_ID.Value))
        End If

        If (Not String.IsNullOrEmpty(Me._ModeOfInfractions_IDs)) Then
            ' Only elements 1 to Length-2 are read. For example, |3|x|7| splits into empty, 3, x,
            ' 7, empty; x fails TryParse and is skipped, giving id=3 OR id=7 OR.
            Dim values() As String = Me._ModeOfInfractions_IDs.Split(New Char() {"|"c})
            Dim querystring As String = ""
            For i As Integer = 1 To values.Length - 2
                Dim idValue As Long
                If Long.TryParse(values(i), idValue) Then
                    querystring += "id=" & idValue
                    querystring += " OR "
                End If
            Next
            ' Drops the trailing OR; a single parsed id already yields 8 characters, so the cut
            ' applies whenever any id was added.
            If querystring.Length > 7 Then querystring = querystring.Substring(0, querystring.Length - 4)
            Dim sqlObj As New EcrisWseConnector.CSQL_sql
            sqlObj.Open("SELECT name FROM v_N_ModeOfInfractions where " & querystring)
            While Not sqlObj.EOF
                ' Appends to whatever the field already holds, so a second call adds the names
                ' again.
                Me._ModeOfInfractions_Names += sqlObj.DaAsString("name") & "<br />"
                sqlObj.MoveNext()
            End While

        End If

    End Sub


End Class
