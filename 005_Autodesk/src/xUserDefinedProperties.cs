/*
 * Wraps an untyped ArrayList. A default value has Items set to null, and struct copies share one
 * list.
 */
using System.Windows;
using System.Collections;

using Autodesk.AutoCAD.Runtime;
using Autodesk.AutoCAD.ApplicationServices;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.Geometry;
using Autodesk.AutoCAD.EditorInput;

using Autodesk.AutoCAD.Colors;



public struct xUserDefinedProperties
{
	public ArrayList Items;
}
