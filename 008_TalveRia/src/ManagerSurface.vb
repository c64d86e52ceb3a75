' Supplies the editor's surface helpers: a name-based visibility test for surface styles, an
' editability test that combines it with a section-based name check, a guarded rebuild of TIN
' surfaces, and an interactive pick of a TIN surface. Every member reaches the document, logger
' and timer through m_editor, which the constructor passes on to ManagerBase.
Imports Application = Autodesk.AutoCAD.ApplicationServices.Application
Imports Document = Autodesk.AutoCAD.ApplicationServices.Document
Imports AcadApplication = Autodesk.AutoCAD.Interop.AcadApplication
Imports AeccApplication = Autodesk.AECC.Interop.UiLand.AeccApplication
Imports AeccLandApplication = Autodesk.AECC.Interop.Land.AeccApplication
Imports AeccDocument = Autodesk.AECC.Interop.Land.AeccDocument
Imports AeccSurface = Autodesk.AECC.Interop.Land.AeccSurface
Imports AeccSurfaceStyle = Autodesk.AECC.Interop.Land.AeccSurfaceStyle
Imports AeccTinSurface = Autodesk.AECC.Interop.Land.AeccTinSurface
Imports AeccGridSurface = Autodesk.AECC.Interop.Land.AeccGridSurface
Imports DataTable = System.Data.DataTable
Imports DataRow = System.Data.DataRow


Public Class ManagerSurface
	Inherits ManagerBase

	''' <summary>
	''' Characters reserved in surface names; ControlChars.Quote supplies the double quote, which
	''' cannot sit plainly inside the literal.
	''' </summary>
	Public Const SSE_SURFACE_NAME_RESERVED_CHARACTERS As String = "<>/\" + ControlChars.Quote + ":;=|,*?`"

	Public Sub New(ByVal sectionSurfaceEditor As Editor)
		MyBase.New(sectionSurfaceEditor)
	End Sub

	Public Function IsSurfaceStyleVisible(ByVal surfaceStyle As AeccSurfaceStyle) As Boolean
		Dim isVisible As Boolean = False

		' A missing style counts as hidden. The test ignores case, so "Contour Display" becomes
		' "CONTOUR DISPLAY", matches and returns False, while "Border" returns True.
		If Not (surfaceStyle Is Nothing) Then
			' Tests if the style name contains the word "DISPLAY" and if so
			' hides it from user view.
			Dim styleName As String = surfaceStyle.Name.ToUpper
			If styleName.Contains("DISPLAY") Then
				isVisible = False
			Else
				isVisible = True
			End If
		End If

		Return isVisible
	End Function

	Private Function IsSurfaceEditable(ByVal surface As AeccSurface) As Boolean
		Dim isEditable As Boolean = False

		If Not (surface Is Nothing) Then
			' The surface needs both a section-based name and a visible style; AndAlso skips the
			' style test when the name check fails.
			isEditable = ((UtilitySectionSurface.IsSectionBasedSurfaceName(surface.Name) AndAlso IsSurfaceStyleVisible(surface.Style) = True))
		End If

		Return isEditable
	End Function

	Public Sub RebuildSurface(ByVal surface As AeccTinSurface)
		If Not (surface Is Nothing) Then ' surface is an IAeccTinSurface
			Try
				surface.Rebuild()
			Catch e As Exception
				' Rebuild failures are logged rather than rethrown, so callers carry on; the
				' Finally records the timer whether or not the rebuild worked.
				m_editor.EventMessageLogger.LogMessage(CType(3, Autodesk.AECC.Interop.Land.AeccEventMessageType), "ManagerSurface.RebuildSurface", "Unable to rebuild surface '" & surface.Name & "' - Reason: " & e.Message)
			Finally
				m_editor.PerformanceTracker.CheckTimer("ManagerSurface.RebuildSurface: " & surface.Name)
			End Try
		End If
	End Sub

	Public Function SelectSurface() As AeccTinSurface
		Dim trackResult As Integer
		Dim entity As Object = Nothing
		Dim pickPoint As Object = Nothing
		Dim surface As AeccTinSurface = Nothing

		trackResult = 0
		entity = Nothing
		pickPoint = Nothing
		Try
			' A cancelled or failed pick throws; the exception is swallowed, entity stays Nothing
			' and the function returns Nothing.
			m_editor.Document.Utility.GetEntity(entity, pickPoint, "Select a suface: ")
		Catch ex As Exception
			trackResult = -1
		End Try

		If Not (entity Is Nothing) Then
			trackResult = 1
			' Picking any object that is not an AeccTinSurface also returns Nothing.
			If TypeOf entity Is AeccTinSurface Then
				surface = CType(entity, AeccTinSurface)
			End If
		End If

		Return surface
	End Function

End Class
