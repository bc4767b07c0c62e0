''' <summary>
''' Kind of an execution alert (the AlertType column of the alerts); SetMessageFromAlertType picks the text by it.
''' </summary>
Public Enum ExecutionAlertType
    AttackPeriod = 1
    ExecutionActionReceived = 2
    ExecutionReceivedFromHigherCourt = 3
    SupervisionRequestPersonAttended = 4
    SupervisionRequestPersonNOTAttended = 5
    SupervisionRequestPersonDoesNotObserve = 6
    SupervisionRequestPeriodEnd = 7
    WarrantRequest = 8
    WarrantIsEnforced = 9
    WarrantPersonReleased = 10
    WarrantHardCopyConfirmation = 11
    ProcedureAlert = 12
    SuspectPersonIdentfiedAlert = 13
    VictimPersonIdentifiedAlert = 14
End Enum
