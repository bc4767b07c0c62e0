''' <summary>
''' What a TransferStatusControl tracks; GetRecordStatus reads the matching record for each.
''' </summary>
Public Enum NotificationTypes
    NotDefined
    ActionRequest
    SupervisionRequest
    ExecutionNotification
    WarrantTransfer
End Enum
