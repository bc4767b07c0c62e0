''' <summary>
''' A date input control (the three-box wcDateInput): its date in the forms the pages read and set it, and its checks.
''' </summary>
Public Interface IwcDateInput
    Property dDate() As Date
    Property Value() As Date
    Property ValueN() As Date?
    Property ValueStr() As String
    ReadOnly Property HasValue() As Object
    Function isValidStrict() As Boolean
End Interface
