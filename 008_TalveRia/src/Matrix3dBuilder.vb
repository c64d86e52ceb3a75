Imports Autodesk.AutoCAD.Geometry

''' <summary>
''' A matrix whose elements can be set one by one, starting from a given matrix.
''' </summary>
Public Class Matrix3dBuilder
    Private m_values As Double()

    Public Sub New(ByVal matrix As Matrix3d)
        m_values = matrix.ToArray()
    End Sub

    Public Property ElementAt(ByVal row As Integer, ByVal column As Integer) As Double
        Get
            Return m_values(row * 4 + column)
        End Get
        Set(ByVal value As Double)
            m_values(row * 4 + column) = value
        End Set
    End Property

    Public Function ToMatrix3d() As Matrix3d
        Return New Matrix3d(m_values)
    End Function
End Class
