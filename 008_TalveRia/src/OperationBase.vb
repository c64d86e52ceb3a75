Imports Autodesk.AECC.Interop.Land

''' <summary>
''' Base for editor operations. Derived classes set m_name in their constructor and override
''' Execute.
''' </summary>
Public Class OperationBase

    'constructor
    Sub New(sectionSurfaceEditor As Editor)
        m_editor = sectionSurfaceEditor
    End Sub

    Protected m_editor As Editor = Nothing
    Protected m_name As String = String.Empty 'Name of the operation

    'return name of the operation
    Public ReadOnly Property Name As String
        Get
            Return m_name
        End Get
    End Property

    'Determine if thedrived class is for batch process
    Public Overridable Function IsBatchOperation() As Boolean
        ' Operations are non-batch unless a derived class overrides this.
        Return False
    End Function

    'this  will be overridden in derived classes
    Public Overridable Sub Execute()

    End Sub

    'this  will be overridden in derived classes
    Public Overridable Function GetApplyOption() As ApplyOption

    End Function


End Class
