' Lists eleven operations, numbered from zero in declaration order, several of them batch edits
' across sections.
#Region "Enumerations"
Public Enum OperationId
	MakeSectionSurfaces
	DetectOpenSurfaces
	ApplyEditsInSection
	AddToSection
	BatchTrimAcrossSections
	BatchExtendAcrossSections
	BatchCopyAcrossSections
	BatchMergeAcrossSections
	CopySurface
	CopySurfaceOffset
	BatchRepairAcrossSections
End Enum
#End Region
