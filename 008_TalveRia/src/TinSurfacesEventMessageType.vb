Imports Autodesk.AECC.Interop.Land

''' <summary>
''' The event levels the batch edits log with, as the drawing's event log levels.
''' </summary>
Public Enum TinSurfacesEventMessageType
    INFORMATION = AeccEventMessageType.aeccEventMessageTypeInformation
    WARNING = AeccEventMessageType.aeccEventMessageTypeWarning
    [ERROR] = AeccEventMessageType.aeccEventMessageTypeError
End Enum
