' Numbers the two commands, setting their values to zero and one explicitly.
#Region "Enumerations"
Public Enum CommandId
	MakeSectionSurfaces = 0
	LaunchSectionSurfaceEditor = 1
End Enum
#End Region
