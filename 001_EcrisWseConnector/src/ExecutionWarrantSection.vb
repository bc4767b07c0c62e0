''' <summary>
''' WarrantTypeId of a warrant sent to the penitentiary.
''' </summary>
Public Enum ExecutionWarrantSection
    Arestpreventiv = 1
    CondamnariDefinitive = 2
    CondamnariInPrimaInstanta = 3
End Enum
