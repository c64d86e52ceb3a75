/*
 * Holds the fixed label strings for point and figure properties and groups, as public compile-time
 * constants.
 */
#nullable enable
using Autodesk.AECC.Interop.Survey;
using TaldaTroBase;

namespace RallaZo;

public static class GlobalVar
{
    #region Global Constant Declaration

    public const string PointDescriptionPropertyLabel = "Description";
    public const string PointCommentPropertyLabel = "Comment";
    public const string PointAttributesPropertyLabel = "Attributes";
    public const string PointGroup1Label = "Group 1";
    public const string PointGroup2Label = "Group 2";
    
    /// <summary>
    /// Same text as the point group labels but a separate constant, so changing one leaves the
    /// other untouched.
    /// </summary>
    public const string FigureGroup1Label = "Group 1";
    public const string FigureGroup2Label = "Group 2";
    public const string PointOnFigureLabel = "On Figure";

    #endregion Global Constant Declaration

}
