''' <summary>
''' Declares a parameterless delegate with no result, and an enumeration naming two kinds of action.
''' </summary>
<Diagnostics.DebuggerDisplay("<generated method>", Type:="<generated method>")>
Friend Delegate Sub SingleInstanceActionEvent()

Public Enum ActionId
	SurfaceHasBeenEdited
	PolylineHasBeenSelected
End Enum
