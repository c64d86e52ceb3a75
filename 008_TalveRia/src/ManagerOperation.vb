' Maps an OperationId to a new operation object built on the editor held by the base class, and
' runs such an operation with message clearing, timing and error logging around it. Callers pass
' the result of CreateOperation to PerformOperation; an id with no matching case yields Nothing,
' which PerformOperation then skips without effect.
Imports TalveRia.Module_Utility
Imports TalveRia.Module_WindowsAPI
Imports System.Windows.Forms

Public Class ManagerOperation
  Inherits ManagerBase


  Public Sub New(ByVal sectionSurfaceEditor As Editor)
    MyBase.New(sectionSurfaceEditor)
  End Sub


  ''' <summary>
  ''' Factory Method pattern to create an instance of an operation object
  ''' </summary>
  ''' <param name="id">identifier specifying an operation class</param>
  ''' <returns>an instance of OperationBase or Nothing if OperationId is invalid</returns>
  Public Function CreateOperation(id As OperationId) As OperationBase
    ' Stays Nothing when id matches none of the cases below, which is what the caller gets back.
    Dim op As OperationBase = Nothing

    Select Case id
      Case OperationId.MakeSectionSurfaces
        op = New OperationMakeSectionSurfaces(m_editor)

      Case OperationId.DetectOpenSurfaces
        op = New OperationDetectOpenSurfaces(m_editor)

      Case OperationId.ApplyEditsInSection
        op = New OperationApplyEditsInSection(m_editor)

      Case OperationId.AddToSection
        op = New OperationAddToSection(m_editor)

      Case OperationId.BatchRepairAcrossSections
        op = New OperationBatchRepairAcrossSections(m_editor)

      Case OperationId.BatchTrimAcrossSections
        op = New OperationBatchTrimAcrossSections(m_editor)

      Case OperationId.BatchExtendAcrossSections
        op = New OperationBatchExtendAcrossSections(m_editor)

      Case OperationId.BatchCopyAcrossSections
        op = New OperationBatchCopyAcrossSections(m_editor)

      Case OperationId.BatchMergeAcrossSections
        op = New OperationBatchMergeAcrossSections(m_editor)

      Case OperationId.CopySurface
        op = New OperationCopySurface(m_editor)

      Case OperationId.CopySurfaceOffset
        op = New OperationCopySurfaceOffset(m_editor)

    End Select

    Return op
  End Function

  ''' <summary>
  ''' Central method for performing operations in the section surface editor.
  ''' </summary>
  Public Sub PerformOperation(ByVal op As OperationBase)
    ' A Nothing operation does nothing at all: no message is cleared and no timer is started.
    If op IsNot Nothing Then
      m_editor.EventMessageLogger.ClearLastMessage()
      m_editor.PerformanceTracker.StartTimer(op.Name)

      ' Exceptions from Execute are logged as errors under the operation's name and not rethrown,
      ' so the caller is not told of the failure.
      Try
        op.Execute()
      Catch ex As Exception
        m_editor.EventMessageLogger.LogMessage(Autodesk.AECC.Interop.Land.AeccEventMessageType.AeccMessageError, op.Name, ex.Message)
      End Try

      ' Reached after a completed run or a logged failure alike, so focus returns and the timer
      ' stops in both cases.
      Autodesk.AutoCAD.Internal.Utils.SetFocusToDwgView()
      m_editor.PerformanceTracker.StopTimer()
    End If
  End Sub


End Class
