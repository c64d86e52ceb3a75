/*
 * Declares the COM survey document interface. The GUID ties it to the native type, and
 * TypeIdentifier makes it an embedded equivalent type. The survey-typed Projects property hides
 * the base document's one.
 */
#pragma warning disable 1591

namespace Autodesk.AECC.Interop.UiSurvey
{
    using System.Runtime.InteropServices;
    using Autodesk.AECC.Interop.UiLand;
    using Autodesk.AECC.Interop.Survey;

    #region AeccSurveyDocument CoClass interface

    /// <summary>
    /// The IAeccSurveyDocument interface.
    /// </summary>

    [ComImport]
    [Guid("E9390004-0086-4186-8DF9-3D5372B7DC57")]
    [TypeIdentifier]
    public interface IAeccSurveyDocument : IAeccDocument
    {
        /// <summary>
        /// Gets the Project object.
        /// </summary>
        /// <remarks>
        /// <para>Gets a reference to the Project object.</para>
        /// </remarks>
        new AeccSurveyProjects Projects { [DispId(0x02FAF0E4)][return: MarshalAs(UnmanagedType.Interface)]get; }

        /// <summary>
        /// Returned as a COM interface pointer. The dispatch ID must match the native member, so it
        /// cannot be renumbered.
        /// </summary>
        AeccSurveyProject CurrentProject { [DispId(0x02FAF0E6)][return: MarshalAs(UnmanagedType.Interface)]get; }


        /// <summary>
        /// A method rather than a property, but it is still dispatched by its fixed ID and returns
        /// an interface pointer.
        /// </summary>
        [DispId(0x02FAF0E7)]
        [return: MarshalAs(UnmanagedType.Interface)]
        AeccSurveyUserSettings GetUserSettings();

        AeccSurveyFigurePrefixDatabases FigurePrefixDatabases { [DispId(0x02FAF0EA)][return: MarshalAs(UnmanagedType.Interface)]get; }

    }

    #endregion

}
