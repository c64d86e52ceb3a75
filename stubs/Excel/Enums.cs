// Stand-in for Excel's interop API: the Xl* enums the callers use (values as in Excel).
namespace Microsoft.Office.Interop.Excel
{
    public enum XlBordersIndex { xlEdgeLeft = 7, xlEdgeTop = 8, xlEdgeBottom = 9, xlEdgeRight = 10 }
    public enum XlLineStyle { xlContinuous = 1, xlLineStyleNone = -4142 }
    public enum XlPasteType { xlPasteFormats = -4122 }
    public enum XlPasteSpecialOperation { xlPasteSpecialOperationNone = -4142 }
    public enum XlWindowState { xlNormal = -4143 }
    public enum XlCutCopyMode { xlCopy = 1, xlCut = 2 }
}
