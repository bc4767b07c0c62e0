''' <summary>
''' Status of a package in the transfer log (the Status field of the Input and Output logs).
''' </summary>
Public Enum TransferStatus
    Transfering = 0
    Transfered = 1
    Processed = 2
    FailedToTransfer = 3
End Enum
