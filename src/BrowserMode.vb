''' <summary>
''' What the pop-up list of MsDatEditor holds: type names or members of a type.
''' </summary>
Public Enum BrowserMode
    ClassSelection
    PropertySelection
End Enum
