' Holds the data of one communication moment: dates of communication, resending, finality and
' confirmation, attack-period settings, the linked solution document and its hearing, and attached
' minutes. Apart from plain get/set properties, CreateDocumentCaption reads the document type name
' from the database. With the document number and SessionsDate, it then builds a display caption.
' SolutionDocument_ID, SolutionDocumentNumber and SessionsDate should therefore be set before
' calling it.
Imports Microsoft.VisualBasic
Imports System
Imports System.Data
Imports System.Data.SqlClient

Imports ECRIS.Court

''' <summary>
''' Clasa in care se stocheaza informatii despre un moment al executarii 
''' </summary>
Public Class ExecutionCommunicationInfo
    Inherits ExecutionBaseObject

    ''' <summary>
    ''' Leaves this class's fields at their defaults: Nothing for nullable values and strings, 0 for
    ''' the numeric ids.
    ''' </summary>
    Public Sub New()
    End Sub

    ''' <summary>
    ''' Passes the execution id to ExecutionBaseObject; this class's own fields still start at their
    ''' defaults.
    ''' </summary>
    Public Sub New(ByVal executionID As Long)
        MyBase.New(executionID)
    End Sub

#Region "MOMENTUL CE POATE AVEA ORICE TIP DE SOLUTIE"

    ''' <summary>
    ''' Nullable dates here and below separate "not set" (Nothing) from a real date, so HasValue
    ''' must be tested before reading Value.
    ''' </summary>
    Private _DateCommunication As Nullable(Of DateTime)
    ''' <summary>
    ''' Retine data la care tipul document de solutie (hotarare, incheiere, minuta, raport amanare) a fost comunicat.
    ''' </summary>
    Public Property DateCommunication() As Nullable(Of DateTime)
        Get
            Return _DateCommunication
        End Get
        Set(ByVal value As Nullable(Of DateTime))
            _DateCommunication = value
        End Set
    End Property

    ''' <summary>
    ''' Three-state flag, either Nothing, True or False, stored as given with no interpretation in
    ''' this class.
    ''' </summary>
    Private _AttackPeriodStartType As Nullable(Of Boolean)
    Public Property AttackPeriodStartType() As Nullable(Of Boolean)
        Get
            Return _AttackPeriodStartType
        End Get
        Set(ByVal value As Nullable(Of Boolean))
            _AttackPeriodStartType = value
        End Set
    End Property

    ''' <summary>
    ''' A plain Integer, so an unset id reads as 0 rather than Nothing; the same holds for
    ''' JudgmentBecameFinalType_ID.
    ''' </summary>
    Private _AttackPeriod_ID As Integer
    Public Property AttackPeriod_ID() As Integer
        Get
            Return _AttackPeriod_ID
        End Get
        Set(ByVal value As Integer)
            _AttackPeriod_ID = value
        End Set
    End Property

    Private _DateOfResendingTheDecision As Nullable(Of DateTime)
    Public Property DateOfResendingTheDecision() As Nullable(Of DateTime)
        Get
            Return _DateOfResendingTheDecision
        End Get
        Set(ByVal value As Nullable(Of DateTime))
            _DateOfResendingTheDecision = value
        End Set
    End Property

    Private _DateWhenTheDecisionBecameFinal As Nullable(Of DateTime)
    Public Property DateWhenTheDecisionBecameFinal() As Nullable(Of DateTime)
        Get
            Return _DateWhenTheDecisionBecameFinal
        End Get
        Set(ByVal value As Nullable(Of DateTime))
            _DateWhenTheDecisionBecameFinal = value
        End Set
    End Property

    Private _DateWhenTheDecisionBecameFinalOther As Nullable(Of DateTime)
    Public Property DateWhenTheDecisionBecameFinalOther() As Nullable(Of DateTime)
        Get
            Return _DateWhenTheDecisionBecameFinalOther
        End Get
        Set(ByVal value As Nullable(Of DateTime))
            _DateWhenTheDecisionBecameFinalOther = value
        End Set
    End Property

    Private _JudgmentBecameFinalType_ID As Integer
    Public Property JudgmentBecameFinalType_ID() As Integer
        Get
            Return _JudgmentBecameFinalType_ID
        End Get
        Set(ByVal value As Integer)
            _JudgmentBecameFinalType_ID = value
        End Set
    End Property

    ''' <summary>
    ''' Protected fields, unlike the Private ones, can be assigned directly by derived classes,
    ''' bypassing the properties.
    ''' </summary>
    Protected _DateOfConfirmationOfDesicionCommunication As Nullable(Of Date)
    ''' <summary>
    ''' Functioneaza ca proprietate
    ''' </summary>
    Public Property DateOfConfirmationOfDesicionCommunication() As Nullable(Of Date)
        Get
            Return _DateOfConfirmationOfDesicionCommunication
        End Get
        Set(ByVal value As Nullable(Of Date))
            _DateOfConfirmationOfDesicionCommunication = value
        End Set
    End Property

    Protected _SessionsDate As Nullable(Of Date)
    Public Property SessionsDate() As Nullable(Of Date)
        Get
            Return _SessionsDate
        End Get
        Set(ByVal value As Nullable(Of Date))
            _SessionsDate = value
        End Set
    End Property

    ''' <summary>
    ''' Must be nonzero before CreateDocumentCaption, which throws ApplicationException when it is
    ''' 0. It is the id looked up in v_N_TipDocument.
    ''' </summary>
    Protected _SolutionDocument_ID As Long
    ''' <summary>
    ''' Functioneaza ca proprietate
    ''' </summary>
    Public Property SolutionDocument_ID() As Long
        Get
            Return _SolutionDocument_ID
        End Get
        Set(ByVal value As Long)
            _SolutionDocument_ID = value
        End Set
    End Property

    ''' <summary>
    ''' Passed unchanged into the caption built by CreateDocumentCaption, together with
    ''' SessionsDate.
    ''' </summary>
    Protected _SolutionDocumentNumber As String
    ''' <summary>
    ''' Functioneaza ca proprietate
    ''' </summary>
    Public Property SolutionDocumentNumber() As String
        Get
            Return _SolutionDocumentNumber
        End Get
        Set(ByVal value As String)
            _SolutionDocumentNumber = value
        End Set
    End Property

    ''' <summary>
    ''' Has no setter, so it is filled by CreateDocumentCaption from the nume column or by a derived
    ''' class through the protected field. It stays Nothing until then.
    ''' </summary>
    Protected _SolutionDocumentTypeName As String
    ''' <summary>
    ''' Functioneaza ca proprietate
    ''' </summary>
    Public ReadOnly Property SolutionDocumentTypeName() As String
        Get
            Return _SolutionDocumentTypeName
        End Get
    End Property

    ''' <summary>
    ''' Read-only result of ExecutionsUtils.GetCaptionForDocument, rebuilt each time
    ''' CreateDocumentCaption runs.
    ''' </summary>
    Protected _SolutionDocumentFullCaption As String
    ''' <summary>
    ''' Functioneaza ca proprietate
    ''' </summary>
    Public ReadOnly Property SolutionDocumentFullCaption() As String
        Get
            Return _SolutionDocumentFullCaption
        End Get
    End Property

    Protected _SedintaDosarDocument_ID As Long
    ''' <summary>
    ''' Functioneaza ca proprietate
    ''' </summary>
    Public Property SedintaDosarDocument_ID() As Long
        Get
            Return _SedintaDosarDocument_ID
        End Get
        Set(ByVal value As Long)
            _SedintaDosarDocument_ID = value
        End Set
    End Property

    Private _Minutes As String
    ''' <summary>
    ''' Proprietate ce retine minuta ce se va atasa de o comunicare.
    ''' </summary>
    Public Property Minutes() As String
        Get
            Return _Minutes
        End Get
        Set(ByVal value As String)
            _Minutes = value
        End Set
    End Property
#End Region

#Region "METODE DE LUCRU CU DATELE CLASEI"
    ''' <summary>
    ''' Creeaza substring-ul corespunzator documentului
    ''' </summary>
    Public Sub CreateDocumentCaption()
        ' The guard comes first, so no query is sent for a missing id.
        If _SolutionDocument_ID = 0 Then Throw New ApplicationException("DOCUMENT ID IS NOT SPECIFIED!!!")
        ' The id is sent as a parameter typed Int although the field is Long, so the value must
        ' fit in Int32.
        Dim params() As SqlParameter = {New SqlParameter("documentID", SqlDbType.Int)}
        params(0).Value = _SolutionDocument_ID
        _SolutionDocumentTypeName = CStr(Utilities.GetScalarValue("SELECT nume FROM v_N_TipDocument WHERE id=@documentID", params))
        ' The caption combines type name, document number and hearing date; GetCaptionForDocument
        ' decides the format.
        _SolutionDocumentFullCaption = New ExecutionsUtils().GetCaptionForDocument(Me._SolutionDocumentTypeName, Me.SolutionDocumentNumber, Me._SessionsDate)
    End Sub

#End Region


End Class
