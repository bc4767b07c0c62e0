''' <summary>
''' Whether the judicial framework attributes control edits its rows or only shows them.
''' </summary>
Public Enum AttributesControlEditMode
    eEditMode = 0
    eViewMode = 1
End Enum
