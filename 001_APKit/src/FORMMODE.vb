''' <summary>
''' Named form states: adding, updating, deleting, browsing, printing or initializing.
''' </summary>
Public Enum FormMode
    AddNew
    Update
    Delete
    Browse
    Print
    Init
End Enum
