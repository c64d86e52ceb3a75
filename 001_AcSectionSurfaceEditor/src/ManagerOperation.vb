''' <summary>
''' Factory that builds the operation object for a given OperationId, handing each one the same
''' editor this manager was constructed with. Each listed id maps to one operation class through the
''' If/ElseIf chain, and a new instance is created on every call rather than reused.
''' </summary>
Public Class ManagerOperation
	Inherits ManagerBase

       Public Sub New(ByVal sectionSurfaceEditor As Editor)
           MyBase.New(sectionSurfaceEditor)
       End Sub

       Public Function CreateOperation(ByVal id As OperationId) As OperationBase
           Dim operation As OperationBase = Nothing

           If id = OperationId.MakeSectionSurfaces Then
               operation = New OperationMakeSectionSurfaces(m_editor)
           ElseIf id = OperationId.DetectOpenSurfaces Then
               operation = New OperationDetectOpenSurfaces(m_editor)
           ElseIf id = OperationId.ApplyEditsInSection Then
               operation = New OperationApplyEditsInSection(m_editor)
           ElseIf id = OperationId.AddToSection Then
               operation = New OperationAddToSection(m_editor)
           ElseIf id = OperationId.BatchTrimAcrossSections Then
               operation = New OperationBatchTrimAcrossSections(m_editor)
           ElseIf id = OperationId.BatchExtendAcrossSections Then
               operation = New OperationBatchExtendAcrossSections(m_editor)
           ElseIf id = OperationId.BatchCopyAcrossSections Then
               operation = New OperationBatchCopyAcrossSections(m_editor)
           ElseIf id = OperationId.BatchMergeAcrossSections Then
               operation = New OperationBatchMergeAcrossSections(m_editor)

           ElseIf id = OperationId.CopySurface Then
               operation = New OperationCopySurface(m_editor)
           ElseIf id = OperationId.CopySurfaceOffset Then
               operation = New OperationCopySurfaceOffset(m_editor)
           End If

           ' Any id without a branch returns Nothing, so callers must check the result before
           ' running it.
           Return operation
       End Function
   End Class
