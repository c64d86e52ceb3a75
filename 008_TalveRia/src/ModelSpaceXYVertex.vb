''' <summary>
''' A numbered point located by its drawing X and Y.
''' </summary>
Public Class ModelSpaceXYVertex

    Public Property Number() As Integer
    Public Property X() As Double
    Public Property Y() As Double
End Class
