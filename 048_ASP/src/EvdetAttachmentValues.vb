''' <summary>
''' DocumentType of an attachment sent to the penitentiary system (InitiateDataTransfer's
''' CourtEVDET_Attachment and GetEVDETAttachmentTransferStatus).
''' </summary>
Public Enum AttachmentTypeValues
    SolutionDocument = 1
End Enum

''' <summary>
''' DataType of such an attachment: a new request is 0, the value the status look-up asks for.
''' </summary>
Public Enum OperationTypeValues
    InsertRequest = 0
End Enum
