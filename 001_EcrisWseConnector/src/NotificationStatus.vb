''' <summary>
''' Status of an outgoing notification (execution, action, warrant, supervision request, communication),
''' kept in the s_NotificationStatus columns.
''' </summary>
Public Enum NotificationStatus
    None = 0
    Transfering = 1
    Transfered = 2
    FailedToTransfer = 3
    ConfirmedAndProcessed = 4
    ConfirmedButNOTProcessed = 5
    ConfirmedButUndefinedErrorOccured = 6
    AcceptedSuccesful = 7
    ErrorOnAccept = 8
    NotProccessed = 9
    ReadyToTransfer = 10
    Retrying = 11
    Sent = 12
    ExecutionNotSent = 13
    WarrantError = 14
    SendRequested = 15
    Broadcasted = 16
    Completed = 17
    Refused = 18
    Unknown = 19
End Enum

''' <summary>
''' Text and colour shown for a NotificationStatus, and the messages of the transfers that cannot start.
''' </summary>
Public Class NotificationStatusUtils
    Public Const Message_PrisonerNotMapped As String = "Persoana nu este asociată unui deţinut din sistemul penitenciarelor."
    Public Const Message_FileCitatieNotFound As String = "Fişierul citaţiei nu a fost găsit."

    Public Shared Function GetMessage(ByVal status As NotificationStatus) As String
        Select Case status
            Case NotificationStatus.Transfering, NotificationStatus.ReadyToTransfer, NotificationStatus.Retrying, NotificationStatus.SendRequested
                Return Resources.GlobalResources.Transfering_data_to_destination_institution
            Case NotificationStatus.Transfered, NotificationStatus.Sent, NotificationStatus.Broadcasted
                Return Resources.GlobalResources.Data_transfered_to_destination_institution
            Case NotificationStatus.FailedToTransfer, NotificationStatus.ExecutionNotSent, NotificationStatus.WarrantError
                Return Resources.GlobalResources.Data_failed_to_transfer_to_destination_institution
            Case NotificationStatus.ConfirmedAndProcessed, NotificationStatus.AcceptedSuccesful, NotificationStatus.Completed
                Return Resources.GlobalResources.Data_transfered_and_accepted_to_destination_system
            Case NotificationStatus.ConfirmedButNOTProcessed, NotificationStatus.NotProccessed, NotificationStatus.Refused
                Return Resources.GlobalResources.Data_transfered_but_not_accepted_from_the_destination_system
            Case NotificationStatus.ConfirmedButUndefinedErrorOccured, NotificationStatus.ErrorOnAccept
                Return Resources.GlobalResources.Record_not_accepted_Error_occured
            Case Else
                Return Resources.GlobalResources.No_transfer_is_initiated
        End Select
    End Function

    Public Shared Function GetBGColor(ByVal status As NotificationStatus) As String
        Select Case status
            Case NotificationStatus.Transfering, NotificationStatus.ReadyToTransfer, NotificationStatus.Retrying, NotificationStatus.SendRequested, _
                 NotificationStatus.Transfered, NotificationStatus.Sent, NotificationStatus.Broadcasted
                Return "#FFFFCC"
            Case NotificationStatus.ConfirmedAndProcessed, NotificationStatus.AcceptedSuccesful, NotificationStatus.Completed
                Return "#CCFFCC"
            Case NotificationStatus.None, NotificationStatus.Unknown
                Return "transparent"
            Case Else
                Return "#FFCCCC"
        End Select
    End Function
End Class

''' <summary>
''' DataIdentity of each notification package (Source->Target:Kind:), by which the receiving side picks its handler.
''' </summary>
Public Class NotificationTypeLiterals
    Public Const ActionNotification As String = "Court->Court:ExecutionAction:"
    Public Const ActionNotificationConfirmation As String = "Court->Court:ExecutionActionConfirmation:"
    Public Const ExecutionTransfer As String = "Court->Court:ExecutionTransfer:"
    Public Const ExecutionTransferConfirmation As String = "Court->Court:ExecutionTransferConfirmation:"
    Public Const SolutionAutoNotification As String = "Court->Court:SolutionNotification:"
    Public Const ExecutionSupervisionRequest As String = "Court->Probation:SupervisionRequest:"
    Public Const ExecutionSubpoena As String = "Court->EVDET:Subpoena:"
    Public Const ExecutionDataTransfer_Attachment As String = "Court->EVDET:Attachment:"
    Public Const ExecutionPrisonerInfo As String = "Court->EVDET:PrisonerInfo:"
    Public Const ExecutionWarrantAction As String = "Court->EVDET:WarrantAction:"
    Public Const ExecutionWarrantNotification As String = "Court->EVDET:WarrantNotification:"
End Class
