' Holds the fines, fees and judicial expenses of a penal execution as five ExecutionMoneyAmount
' parts, with text details and nullable selections on top of the ExecutionBaseObject state. Both
' constructors fill every money part, so callers can use them without a Nothing check.
Imports ECRIS.Court.BusinessLogic
Imports ECRIS.Court.Entities
Imports Microsoft.VisualBasic
Imports Microsoft.ApplicationBlocks.Data
Imports System
Imports System.Data.SqlClient
Imports System.Data.SqlTypes


Public Class ExecutionPunishmentFines
    Inherits ExecutionBaseObject

    ''' <summary>
    ''' Creates all five money amounts empty, so none of the amount properties is Nothing after
    ''' construction.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        AmendsToPay = New ExecutionMoneyAmount
        AmendsToReceive = New ExecutionMoneyAmount
        AmendsForTheState = New ExecutionMoneyAmount
        LowerFees = New ExecutionMoneyAmount
        JudicialExpensies = New ExecutionMoneyAmount
    End Sub
    ''' <summary>
    ''' Passes the same executionID to the base and to each of the five amounts, so every part
    ''' refers to one execution.
    ''' </summary>
    Public Sub New(ByVal executionID As Long)
        MyBase.new(executionID)
        AmendsToPay = New ExecutionMoneyAmount(executionID)
        AmendsToReceive = New ExecutionMoneyAmount(executionID)
        AmendsForTheState = New ExecutionMoneyAmount(executionID)
        LowerFees = New ExecutionMoneyAmount(executionID)
        JudicialExpensies = New ExecutionMoneyAmount(executionID)
    End Sub
    Public Property AmendsToPay As ExecutionMoneyAmount
    Public Property AmendsToReceive As ExecutionMoneyAmount
    Public Property AmendsForTheState As ExecutionMoneyAmount
    Public Property LowerFees As ExecutionMoneyAmount
    ''' <summary>
    ''' Nullable so that "not chosen" (Nothing) stays distinct from an explicit False.
    ''' </summary>
    Public Property LowerFees_PayableBy As Boolean?
    Public Property CancelationAct As String
    Public Property JudicialExpensies As ExecutionMoneyAmount

    Public Property AmendsToPayDetails As String
    Public Property AmendsToRecieveDetails As String
    Public Property AmendsForTheStateDetails As String
    Public Property LawyerFeesDetails As String
    Public Property ReturningPossessions As String
    Public Property PassPossessionToStatePropertyID As Int32?
    Public Property JudicialExpenciesDetails As String
    Public Property JudicialExpenciesSituationID As Integer?
   
End Class
