' Declares a subclass with no members of its own, so it behaves exactly like BCShoulder.
Imports Autodesk.Civil.DatabaseServices
Imports Autodesk.Civil.DatabaseServices.Styles
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry


Public Class BCShoulderNew
    Inherits BCShoulder
End Class
