''' <summary>
''' Offers two filter choices, All and Editable, valued zero and one by declaration order.
''' </summary>
Public Enum SectionFilter
	All
	Editable
End Enum
