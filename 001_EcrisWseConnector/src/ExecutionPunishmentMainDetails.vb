''' <summary>
''' Holds the main details of a punishment's execution as plain settable properties, building on
''' ExecutionBaseObject. Both constructors create fresh ExecutionPeriod objects for AttempPeriod and
''' LeftToExecute, so neither is Nothing after construction. The Long overload passes the execution
''' id to the base class and to both periods. Lookup references are nullable integers, so an unset
''' value stays Nothing rather than becoming zero, and several ids, such as Obligations_IDs, are
''' kept together in single strings. The properties are grouped by kind of punishment: community
''' service, prison, restriction, fine and educational.
''' </summary>
Public Class ExecutionPunishmentMainDetails
    Inherits ExecutionBaseObject

    Public Sub New()
        AttempPeriod = New ExecutionPeriod

        LeftToExecute = New ExecutionPeriod
    End Sub

    Public Sub New(ByVal executionID As Long)
        MyBase.New(executionID)

        AttempPeriod = New ExecutionPeriod(executionID)

        LeftToExecute = New ExecutionPeriod(executionID)
    End Sub

    Public Property WayOfExecution_ID As System.Nullable(Of Integer)

    Public Property SupervisionAuthority_ID As System.Nullable(Of Integer)

    Public Property Obligations_IDs As String

    Public Property ReeducationCenter_ID As System.Nullable(Of Integer)

    Public Property WorkPlace As String

    Public Property MeasuresAboutTheStateOfTheArest_ID As System.Nullable(Of Integer)

    Public Property RelatedMeasuresAndObligations_IDs As String

    Public Property AttempPeriod As ExecutionPeriod

    Public Property ProbationService_ID As System.Nullable(Of Integer)

    Public Property DateWhenTheSupervisionBegins As System.Nullable(Of Date)

    Public Property DateWhenTheSupervisionEnds As System.Nullable(Of Date)

    Public Property SupervisionMeasureID As System.Nullable(Of Integer)

    Public Property ObligationDetails As String

    Public Property ObligationModifications As String

    Public Property ProbationCounsellorID As System.Nullable(Of Integer)

#Region "CommunityService"

    Public Property StartDate As System.Nullable(Of Date)

    Public Property EndDate As System.Nullable(Of Date)

    Public Property CommunityServiceDays As System.Nullable(Of Integer)

#End Region

#Region "PrisonPunishment"

    Public Property PenitentiaryID As System.Nullable(Of Integer)

    Public Property AddressNoConfirmation As String

    Public Property LeftToExecute As ExecutionPeriod

#End Region

#Region "RestrictionPunishment"

    Public Property ExecutionModeID As System.Nullable(Of Integer)

    Public Property ExecutionModeDetails As String

#End Region

#Region "FineFinancialPunishment"

    Public Property PunishmentMeasureTypeID As System.Nullable(Of Integer)

    Public Property PersonResponsable As String

    Public Property MeasureDetails As String

#End Region

#Region "Educational"

    Public Property EducationalCenterID As System.Nullable(Of Integer)

#End Region

End Class
