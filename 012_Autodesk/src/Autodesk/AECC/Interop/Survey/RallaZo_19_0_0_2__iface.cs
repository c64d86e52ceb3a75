/*
 * Declares COM interop types for a survey object model: integer-backed enums for units, direction
 * kinds and feature kinds, and interfaces through which managed code reaches projects, networks,
 * figures, observations and settings held by a COM server. No member has a body, so every call
 * crosses into the server, which does the work. DispId picks the member for late binding,
 * MarshalAs fixes BSTR, interface-pointer or VARIANT conversion, and TypeIdentifier lets the
 * runtime treat each type as equal to the same-GUID type in another assembly. Access runs from a
 * project list to a project, then to its networks, figures and settings.
 */
namespace Autodesk.AECC.Interop.Survey
{
    /// <summary>
    /// Backed by int with named values 0 to 4; C# does not range-check enum casts, so
    /// (AeccSurveyDirectionType)7 converts without error, and a switch over this type should keep a
    /// default branch.
    /// </summary>
    [System.Runtime.CompilerServices.CompilerGenerated()]
    [System.Runtime.InteropServices.TypeIdentifier("E9380001-0084-4186-8DF9-3D5372B7DC57", "Autodesk.AECC.Interop.Survey.AeccSurveyDirectionType")]
    [System.Runtime.InteropServices.Guid("E9380063-0084-4186-8DF9-3D5372B7DC57")]
    public enum AeccSurveyDirectionType : int
    {
        /// <summary>
        /// Values 0 to 3 carry a bearing quadrant in their names and 4 alone is azimuth, so a test
        /// such as value &lt; 4 separates the bearing kinds from azimuth.
        /// </summary>
        aeccSurveyDirectionTypeBearingNE = 0,
        aeccSurveyDirectionTypeBearingSE = 1,
        aeccSurveyDirectionTypeBearingSW = 2,
        aeccSurveyDirectionTypeBearingNW = 3,
        aeccSurveyDirectionTypeAzimuth = 4,
    }

    /// <summary>
    /// Numbering starts at 1, so default(AeccSurveyDirectionUnit), which is 0, matches no named
    /// member; an unassigned field of this type reads as 0 rather than as Bearings.
    /// </summary>
    [System.Runtime.CompilerServices.CompilerGenerated()]
    [System.Runtime.InteropServices.Guid("E9380054-0084-4186-8DF9-3D5372B7DC57")]
    [System.Runtime.InteropServices.TypeIdentifier("E9380001-0084-4186-8DF9-3D5372B7DC57", "Autodesk.AECC.Interop.Survey.AeccSurveyDirectionUnit")]
    public enum AeccSurveyDirectionUnit : int
    {
        aeccSurveyDirectionUnitBearings = 1,
        aeccSurveyDirectionUnitSouthAzimuths = 2,
        aeccSurveyDirectionUnitNorthAzimuths = 3,
    }

    /// <summary>
    /// Also starts at 1, so 0 is unnamed here too; the DistanceUnit property on the project
    /// settings reads and writes this type as a plain 32-bit integer across the COM boundary.
    /// </summary>
    [System.Runtime.CompilerServices.CompilerGenerated()]
    [System.Runtime.InteropServices.Guid("E9380052-0084-4186-8DF9-3D5372B7DC57")]
    [System.Runtime.InteropServices.TypeIdentifier("E9380001-0084-4186-8DF9-3D5372B7DC57", "Autodesk.AECC.Interop.Survey.AeccSurveyDistanceUnit")]
    public enum AeccSurveyDistanceUnit : int
    {
        aeccSurveyDistanceUnitFeet = 1,
        aeccSurveyDistanceUnitMeters = 2,
        aeccSurveyDistanceUnitSurveyFeet = 3,
    }

    /// <summary>
    /// Starts at 0, so the default value is Database; the project's
    /// GetLandXMLXPropertyDefinitionsRoot and GetUserDefinedXPropertyDefinitions take this type to
    /// choose which feature kind's definitions come back.
    /// </summary>
    [System.Runtime.CompilerServices.CompilerGenerated()]
    [System.Runtime.InteropServices.TypeIdentifier("E9380001-0084-4186-8DF9-3D5372B7DC57", "Autodesk.AECC.Interop.Survey.AeccSurveyFeatureType")]
    [System.Runtime.InteropServices.Guid("E938007E-0084-4186-8DF9-3D5372B7DC57")]
    public enum AeccSurveyFeatureType : int
    {
        aeccSurveyFeatureTypeDatabase = 0,
        aeccSurveyFeatureTypePoint = 1,
        aeccSurveyFeatureTypeFigure = 2,
        aeccSurveyFeatureTypeNetwork = 3,
    }

    /// <summary>
    /// Three units numbered 1 to 3; the PressureUnit property on the project settings carries this
    /// type as an int.
    /// </summary>
    [System.Runtime.CompilerServices.CompilerGenerated()]
    [System.Runtime.InteropServices.Guid("E9380056-0084-4186-8DF9-3D5372B7DC57")]
    [System.Runtime.InteropServices.TypeIdentifier("E9380001-0084-4186-8DF9-3D5372B7DC57", "Autodesk.AECC.Interop.Survey.AeccSurveyPressureUnit")]
    public enum AeccSurveyPressureUnit : int
    {
        aeccSurveyPressureUnitInchesHg = 1,
        aeccSurveyPressureUnitMillimetersHg = 2,
        aeccSurveyPressureUnitMillibars = 3,
    }

    /// <summary>
    /// Same 1 to 3 layout as the pressure enum, so 0 again matches no member; carried by the
    /// TemperatureUnit property on the project settings.
    /// </summary>
    [System.Runtime.CompilerServices.CompilerGenerated()]
    [System.Runtime.InteropServices.TypeIdentifier("E9380001-0084-4186-8DF9-3D5372B7DC57", "Autodesk.AECC.Interop.Survey.AeccSurveyTemperatureUnit")]
    [System.Runtime.InteropServices.Guid("E9380055-0084-4186-8DF9-3D5372B7DC57")]
    public enum AeccSurveyTemperatureUnit : int
    {
        aeccSurveyTemperatureUnitFarenheit = 1,
        aeccSurveyTemperatureUnitCelsius = 2,
        aeccSurveyTemperatureUnitKelvin = 3,
    }

    /// <summary>
    /// ComImport with a Guid makes this an interface the runtime binds to an object from the
    /// server, and TypeIdentifier with no arguments makes that Guid the identity used for type
    /// equivalence; it lists IAeccSurveyObject and IAeccSurveyBaseObject as bases.
    /// </summary>
    [System.Runtime.InteropServices.TypeIdentifier()]
    [System.Runtime.InteropServices.Guid("E9380030-0084-4186-8DF9-3D5372B7DC57")]
    [System.Runtime.CompilerServices.CompilerGenerated()]
    [System.Runtime.InteropServices.ComImport()]
    public interface IAeccSurveyDirection : IAeccSurveyObject, IAeccSurveyBaseObject
    {
        /// <summary>
        /// Takes nothing and returns nothing; a failure HRESULT returned by the server surfaces in
        /// managed code as a COMException.
        /// </summary>
        [System.Runtime.InteropServices.DispId(50001102)]
        void Save();
        /// <summary>
        /// Getter and setter share DispId 50003802, which ties them into one property for
        /// late-bound IDispatch callers; the In flag marks the value as passed only into the
        /// server.
        /// </summary>
        double Direction
        {
            [System.Runtime.InteropServices.DispId(50003802)]
            get;
            [System.Runtime.InteropServices.DispId(50003802)]
            [param: System.Runtime.InteropServices.In()]
            set;
        }
        /// <summary>
        /// Carries an AeccSurveyDirectionType as a 32-bit integer, so the named values here are 0
        /// to 4, and it is a separate property from Direction with its own DispId.
        /// </summary>
        AeccSurveyDirectionType DirectionType
        {
            [System.Runtime.InteropServices.DispId(50003803)]
            get;
            [System.Runtime.InteropServices.DispId(50003803)]
            [param: System.Runtime.InteropServices.In()]
            set;
        }
    }

    /// <summary>
    /// Name travels as a BSTR in both directions, while FigureNodes only reads, handing back the
    /// node collection as an interface pointer.
    /// </summary>
    [System.Runtime.InteropServices.Guid("E9380037-0084-4186-8DF9-3D5372B7DC57")]
    [System.Runtime.CompilerServices.CompilerGenerated()]
    [System.Runtime.InteropServices.ComImport()]
    [System.Runtime.InteropServices.TypeIdentifier()]
    public interface IAeccSurveyFigure : IAeccSurveyObject, IAeccSurveyBaseObject
    {
        string Name
        {
            // MarshalAs BStr converts between a managed string and a COM BSTR on each call, so the
            // string the caller receives is a managed copy, not the server's buffer.
            [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)]
            [System.Runtime.InteropServices.DispId(50004000)]
            get;
            [System.Runtime.InteropServices.DispId(50004000)]
            [param: System.Runtime.InteropServices.In()]
            [param: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)]
            set;
        }
        /// <summary>
        /// Read-only: with no setter declared, assigning FigureNodes does not compile.
        /// </summary>
        AeccSurveyFigureNodes FigureNodes
        {
            [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)]
            [System.Runtime.InteropServices.DispId(50004001)]
            get;
        }

        /// <summary>
        /// Returns a 64-bit long; the AcadDatabase argument is sent as an interface pointer and
        /// flagged In and Optional in the metadata, and what id comes back when it is left out is
        /// up to the server.
        /// </summary>
        [System.Runtime.InteropServices.DispId(50004027)]
        long GetObjectId([System.Runtime.InteropServices.In, System.Runtime.InteropServices.Optional, System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)] Autodesk.AutoCAD.Interop.Common.AcadDatabase piDatabase);
    }

    /// <summary>
    /// Holds only a Name, readable and writable as a BSTR under DispId 50003300.
    /// </summary>
    [System.Runtime.CompilerServices.CompilerGenerated()]
    [System.Runtime.InteropServices.Guid("E9380039-0084-4186-8DF9-3D5372B7DC57")]
    [System.Runtime.InteropServices.TypeIdentifier()]
    [System.Runtime.InteropServices.ComImport()]
    public interface IAeccSurveyFigurePrefix : IAeccSurveyObject, IAeccSurveyBaseObject
    {
        string Name
        {
            [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)]
            [System.Runtime.InteropServices.DispId(50003300)]
            get;
            [System.Runtime.InteropServices.DispId(50003300)]
            [param: System.Runtime.InteropServices.In()]
            [param: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)]
            set;
        }
    }

    /// <summary>
    /// A named set of figure prefixes: Count, an int indexer and IEnumerable so foreach can walk
    /// it; its Name has a getter only, unlike the prefix's own Name.
    /// </summary>
    [System.Runtime.InteropServices.ComImport()]
    [System.Runtime.InteropServices.TypeIdentifier()]
    [System.Runtime.CompilerServices.CompilerGenerated()]
    [System.Runtime.InteropServices.Guid("E938003A-0084-4186-8DF9-3D5372B7DC57")]
    public interface IAeccSurveyFigurePrefixDatabase : IAeccSurveyBaseObject, System.Collections.IEnumerable
    {
        string Name
        {
            [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)]
            [System.Runtime.InteropServices.DispId(50003400)]
            get;
        }
        int Count
        {
            [System.Runtime.InteropServices.DispId(50003405)]
            get;
        }
        /// <summary>
        /// DispId 0 is the COM default member, so late-bound callers can index without naming Item;
        /// whether nIndex starts at 0 or 1 is set by the server, so foreach or a check against
        /// Count avoids guessing.
        /// </summary>
        AeccSurveyFigurePrefix this[[System.Runtime.InteropServices.In] int nIndex]
        {
            [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)]
            [System.Runtime.InteropServices.DispId(0)]
            get;
        }
    }

    /// <summary>
    /// Same Count-plus-indexer shape as a single prefix database, but with no Name and no lookup by
    /// key.
    /// </summary>
    [System.Runtime.InteropServices.Guid("E938003B-0084-4186-8DF9-3D5372B7DC57")]
    [System.Runtime.InteropServices.TypeIdentifier()]
    [System.Runtime.CompilerServices.CompilerGenerated()]
    [System.Runtime.InteropServices.ComImport()]
    public interface IAeccSurveyFigurePrefixDatabases : System.Collections.IEnumerable
    {
        int Count
        {
            [System.Runtime.InteropServices.DispId(50003502)]
            get;
        }

        /// <summary>
        /// Each entry is itself enumerable, so reaching one prefix goes databases, then one
        /// database, then one prefix.
        /// </summary>
        AeccSurveyFigurePrefixDatabase this[[System.Runtime.InteropServices.In] int nIndex]
        {
            [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)]
            [System.Runtime.InteropServices.DispId(0)]
            get;
        }
    }

    /// <summary>
    /// Unlike the int indexers above, lookup here is the method Item taking an object, so the key
    /// is not limited to an integer.
    /// </summary>
    [System.Runtime.InteropServices.ComImport()]
    [System.Runtime.InteropServices.TypeIdentifier()]
    [System.Runtime.InteropServices.Guid("E9380077-0084-4186-8DF9-3D5372B7DC57")]
    [System.Runtime.CompilerServices.CompilerGenerated()]
    public interface IAeccSurveyUserDefinedXPropertyDefinitions : System.Collections.IEnumerable
    {
        int Count
        {
            [System.Runtime.InteropServices.DispId(50005900)]
            get;
        }

        /// <summary>
        /// UnmanagedType.Struct on an object parameter sends it as a VARIANT, so an int goes as
        /// VT_I4 and a string as VT_BSTR; which kinds the server accepts is its own choice.
        /// </summary>
        [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)]
        [System.Runtime.InteropServices.DispId(50005901)]
        AeccSurveyXPropertyDefinition Item([System.Runtime.InteropServices.In, System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Struct)] object Index);
    }

    /// <summary>
    /// Same shape as the user-defined definitions list but with its own Guid and DispIds 50005800
    /// and 50005801, so the runtime treats the two as different types.
    /// </summary>
    [System.Runtime.InteropServices.TypeIdentifier()]
    [System.Runtime.InteropServices.ComImport()]
    [System.Runtime.InteropServices.Guid("E9380076-0084-4186-8DF9-3D5372B7DC57")]
    [System.Runtime.CompilerServices.CompilerGenerated()]
    public interface IAeccSurveyLandXMLXPropertyDefinitions : System.Collections.IEnumerable
    {
        int Count
        {
            [System.Runtime.InteropServices.DispId(50005800)]
            get;
        }

        [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)]
        [System.Runtime.InteropServices.DispId(50005801)]
        AeccSurveyXPropertyDefinition Item([System.Runtime.InteropServices.In, System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Struct)] object Index);
    }

    /// <summary>
    /// Not enumerable itself; GetItems is the only way through it to the LandXML definitions list,
    /// which the project hands out per feature type.
    /// </summary>
    [System.Runtime.CompilerServices.CompilerGenerated()]
    [System.Runtime.InteropServices.ComImport()]
    [System.Runtime.InteropServices.TypeIdentifier()]
    [System.Runtime.InteropServices.Guid("E938007C-0084-4186-8DF9-3D5372B7DC57")]
    public interface IAeccSurveyLandXMLXPropertyDefinitionsRoot
    {
        [System.Runtime.InteropServices.DispId(50006000)]
        [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)]
        AeccSurveyLandXMLXPropertyDefinitions GetItems();
    }

    /// <summary>
    /// CurrentFigurePrefixDatabase is exchanged as a BSTR string rather than as an interface
    /// pointer to a database object.
    /// </summary>
    [System.Runtime.InteropServices.TypeIdentifier()]
    [System.Runtime.CompilerServices.CompilerGenerated()]
    [System.Runtime.InteropServices.ComImport()]
    [System.Runtime.InteropServices.Guid("E938006A-0084-4186-8DF9-3D5372B7DC57")]
    public interface IAeccSurveyUserSettings
    {
        string CurrentFigurePrefixDatabase
        {
            [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)]
            [System.Runtime.InteropServices.DispId(50000406)]
            get;
            [System.Runtime.InteropServices.DispId(50000406)]
            [param: System.Runtime.InteropServices.In()]
            [param: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)]
            set;
        }
    }

    /// <summary>
    /// Angle and AngleType are separate read-write properties with their own DispIds, so setting
    /// one sends nothing for the other.
    /// </summary>
    [System.Runtime.InteropServices.TypeIdentifier()]
    [System.Runtime.InteropServices.Guid("E9380046-0084-4186-8DF9-3D5372B7DC57")]
    [System.Runtime.CompilerServices.CompilerGenerated()]
    [System.Runtime.InteropServices.ComImport()]
    public interface IAeccSurveyObservation : IAeccSurveyObject, IAeccSurveyBaseObject
    {
        double Angle
        {
            [System.Runtime.InteropServices.DispId(50003601)]
            get;
            [System.Runtime.InteropServices.DispId(50003601)]
            [param: System.Runtime.InteropServices.In()]
            set;
        }
        AeccSurveyAngleType AngleType
        {
            [System.Runtime.InteropServices.DispId(50003602)]
            get;
            [System.Runtime.InteropServices.DispId(50003602)]
            [param: System.Runtime.InteropServices.In()]
            set;
        }
    }

    /// <summary>
    /// Members of a ComImport interface are bound by position for early-bound calls, so reordering
    /// or removing declarations changes which server method each call reaches; the same holds for
    /// every interface here.
    /// </summary>
    [System.Runtime.InteropServices.Guid("E938004A-0084-4186-8DF9-3D5372B7DC57")]
    [System.Runtime.InteropServices.ComImport()]
    [System.Runtime.InteropServices.TypeIdentifier()]
    [System.Runtime.CompilerServices.CompilerGenerated()]
    public interface IAeccSurveyProject : IAeccSurveyBaseObject
    {
        /// <summary>
        /// Name, Path and ProjectGUID have getters only, so a project's identity cannot be changed
        /// through this interface.
        /// </summary>
        string Name
        {
            [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)]
            [System.Runtime.InteropServices.DispId(50000100)]
            get;
        }
        string Path
        {
            [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)]
            [System.Runtime.InteropServices.DispId(50000101)]
            get;
        }
        string ProjectGUID
        {
            [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)]
            [System.Runtime.InteropServices.DispId(50000102)]
            get;
        }
        AeccSurveyNetworks Networks
        {
            [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)]
            [System.Runtime.InteropServices.DispId(50000103)]
            get;
        }

        AeccSurveyFigures Figures
        {
            [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)]
            [System.Runtime.InteropServices.DispId(50000104)]
            get;
        }

        [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)]
        [System.Runtime.InteropServices.DispId(50000106)]
        AeccSurveyProjectSettings GetProjectSettings();

        /// <summary>
        /// Looks a point up by its int number and returns an interface pointer; what happens for a
        /// number that matches no point is decided by the server.
        /// </summary>
        [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)]
        [System.Runtime.InteropServices.DispId(50000108)]
        AeccSurveyPoint GetPointByNumber([System.Runtime.InteropServices.In] int nPointNumber);

        /// <summary>
        /// The return is a VARIANT surfaced as object, so the caller has to test its runtime type
        /// before use; the signature fixes no element type.
        /// </summary>
        [System.Runtime.InteropServices.DispId(50000109)]
        [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Struct)]
        object GetPointNumbers();

        /// <summary>
        /// Open and Close take no arguments and return nothing; the interface keeps no open state,
        /// so pairing the two calls is left to the caller and the server.
        /// </summary>
        [System.Runtime.InteropServices.DispId(50000114)]
        void Open();
        [System.Runtime.InteropServices.DispId(50000115)]
        void Close();

        /// <summary>
        /// FeatureType travels as a 32-bit integer, e.g. aeccSurveyFeatureTypeFigure sends 2; the
        /// root that comes back exposes the list only through GetItems.
        /// </summary>
        [System.Runtime.InteropServices.DispId(50000116)]
        [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)]
        AeccSurveyLandXMLXPropertyDefinitionsRoot GetLandXMLXPropertyDefinitionsRoot([System.Runtime.InteropServices.In] AeccSurveyFeatureType FeatureType);

        /// <summary>
        /// Returns the user-defined definitions list directly, with no root object in between,
        /// unlike the LandXML call above.
        /// </summary>
        [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)]
        [System.Runtime.InteropServices.DispId(50000117)]
        AeccSurveyUserDefinedXPropertyDefinitions GetUserDefinedXPropertyDefinitions([System.Runtime.InteropServices.In] AeccSurveyFeatureType FeatureType);
    }

    /// <summary>
    /// Project list with int indexing through DispId 0, key lookup through FindItem, and a working
    /// folder read and written as a string.
    /// </summary>
    [System.Runtime.InteropServices.ComImport()]
    [System.Runtime.InteropServices.Guid("E938004B-0084-4186-8DF9-3D5372B7DC57")]
    [System.Runtime.CompilerServices.CompilerGenerated()]
    [System.Runtime.InteropServices.TypeIdentifier()]
    public interface IAeccSurveyProjects : System.Collections.IEnumerable
    {
        int Count
        {
            [System.Runtime.InteropServices.DispId(50000150)]
            get;
        }

        AeccSurveyProject this[[System.Runtime.InteropServices.In] int nIndex]
        {
            [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)]
            [System.Runtime.InteropServices.DispId(0)]
            get;
        }

        /// <summary>
        /// varIndex goes as a VARIANT, so FindItem takes any value the server maps to a project,
        /// while the indexer accepts only an int.
        /// </summary>
        [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)]
        [System.Runtime.InteropServices.DispId(50000151)]
        AeccSurveyProject FindItem([System.Runtime.InteropServices.In, System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Struct)] object varIndex);

        /// <summary>
        /// The working folder is a getter and setter pair written as two methods with distinct
        /// DispIds 50000153 and 50000154, rather than as one property sharing a DispId.
        /// </summary>
        [System.Runtime.InteropServices.DispId(50000153)]
        [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)]
        string GetWorkingFolder();
        [System.Runtime.InteropServices.DispId(50000154)]
        void SetWorkingFolder([System.Runtime.InteropServices.In, System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)] string bstrPath);
    }

    /// <summary>
    /// Each unit setting reads and writes an enum as a 32-bit integer under its own DispId; two
    /// conversion methods follow.
    /// </summary>
    [System.Runtime.CompilerServices.CompilerGenerated()]
    [System.Runtime.InteropServices.ComImport()]
    [System.Runtime.InteropServices.TypeIdentifier()]
    [System.Runtime.InteropServices.Guid("E938004C-0084-4186-8DF9-3D5372B7DC57")]
    public interface IAeccSurveyProjectSettings
    {
        /// <summary>
        /// Zone is a free BSTR with no enum constraining it, so any string can be sent and the
        /// server decides what it accepts.
        /// </summary>
        string Zone
        {
            [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)]
            [System.Runtime.InteropServices.DispId(50000303)]
            get;
            [System.Runtime.InteropServices.DispId(50000303)]
            [param: System.Runtime.InteropServices.In()]
            [param: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)]
            set;
        }

        AeccSurveyDistanceUnit DistanceUnit
        {
            [System.Runtime.InteropServices.DispId(50000304)]
            get;
            [System.Runtime.InteropServices.DispId(50000304)]
            [param: System.Runtime.InteropServices.In()]
            set;
        }
        AeccSurveyAngleUnit AngleUnit
        {
            [System.Runtime.InteropServices.DispId(50000305)]
            get;
            [System.Runtime.InteropServices.DispId(50000305)]
            [param: System.Runtime.InteropServices.In()]
            set;
        }
        /// <summary>
        /// AeccSurveyDirectionUnit names only 1 to 3, so writing 0 or default sends a value with no
        /// named member.
        /// </summary>
        AeccSurveyDirectionUnit DirectionUnit
        {
            [System.Runtime.InteropServices.DispId(50000306)]
            get;
            [System.Runtime.InteropServices.DispId(50000306)]
            [param: System.Runtime.InteropServices.In()]
            set;
        }
        /// <summary>
        /// TemperatureUnit and PressureUnit likewise have named members only at 1 to 3.
        /// </summary>
        AeccSurveyTemperatureUnit TemperatureUnit
        {
            [System.Runtime.InteropServices.DispId(50000307)]
            get;
            [System.Runtime.InteropServices.DispId(50000307)]
            [param: System.Runtime.InteropServices.In()]
            set;
        }
        AeccSurveyPressureUnit PressureUnit
        {
            [System.Runtime.InteropServices.DispId(50000308)]
            get;
            [System.Runtime.InteropServices.DispId(50000308)]
            [param: System.Runtime.InteropServices.In()]
            set;
        }

        /// <summary>
        /// dUI goes in by value and the converted number comes back as the return value; the unit
        /// it starts from is held on the server side.
        /// </summary>
        [System.Runtime.InteropServices.DispId(50000360)]
        double ConvertUiToMetric([System.Runtime.InteropServices.In] double dUI);

        /// <summary>
        /// Two doubles go in and two come back through out parameters, e.g.
        /// ConvertEastingNorthingToLongitudeLatitude(e, n, out var lon, out var lat); inputs are
        /// easting then northing, outputs longitude then latitude.
        /// </summary>
        [System.Runtime.InteropServices.DispId(50000362)]
        void ConvertEastingNorthingToLongitudeLatitude([System.Runtime.InteropServices.In] double dEasting, [System.Runtime.InteropServices.In] double dNorthing, out double pdLongitude, out double pdLatitude);
    }

    /// <summary>
    /// A network's Name is writable, while its five collections, control points, directions,
    /// setups, traverses and non-control points, are read-only interface pointers.
    /// </summary>
    [System.Runtime.InteropServices.Guid("E938003E-0084-4186-8DF9-3D5372B7DC57")]
    [System.Runtime.InteropServices.TypeIdentifier()]
    [System.Runtime.InteropServices.ComImport()]
    [System.Runtime.CompilerServices.CompilerGenerated()]
    public interface IAeccSurveyNetwork : IAeccSurveyObject, IAeccSurveyBaseObject
    {
        string Name
        {
            [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)]
            [System.Runtime.InteropServices.DispId(50001500)]
            get;
            [System.Runtime.InteropServices.DispId(50001500)]
            [param: System.Runtime.InteropServices.In()]
            [param: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)]
            set;
        }

        AeccSurveyControlPoints ControlPoints
        {
            [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)]
            [System.Runtime.InteropServices.DispId(50001507)]
            get;
        }

        AeccSurveyDirections Directions
        {
            [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)]
            [System.Runtime.InteropServices.DispId(50001508)]
            get;
        }

        AeccSurveySetups Setups
        {
            [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)]
            [System.Runtime.InteropServices.DispId(50001509)]
            get;
        }

        AeccSurveyTraverses Traverses
        {
            [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)]
            [System.Runtime.InteropServices.DispId(50001510)]
            get;
        }

        /// <summary>
        /// DispId 50001520 stands apart from the 50001507 to 50001510 run of the other collections;
        /// DispIds only need to be unique, not contiguous.
        /// </summary>
        AeccSurveyNonControlPoints NonControlPoints
        {
            [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)]
            [System.Runtime.InteropServices.DispId(50001520)]
            get;
        }
    }

    /// <summary>
    /// Same lookup shape as the project list: an int indexer at DispId 0 plus FindItem taking a
    /// VARIANT.
    /// </summary>
    [System.Runtime.CompilerServices.CompilerGenerated()]
    [System.Runtime.InteropServices.ComImport()]
    [System.Runtime.InteropServices.TypeIdentifier()]
    [System.Runtime.InteropServices.Guid("E938003F-0084-4186-8DF9-3D5372B7DC57")]
    public interface IAeccSurveyNetworks : System.Collections.IEnumerable
    {
        int Count
        {
            [System.Runtime.InteropServices.DispId(50001602)]
            get;
        }
        AeccSurveyNetwork this[[System.Runtime.InteropServices.In] int nIndex]
        {
            [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)]
            [System.Runtime.InteropServices.DispId(0)]
            get;
        }
        [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)]
        [System.Runtime.InteropServices.DispId(50001603)]
        AeccSurveyNetwork FindItem([System.Runtime.InteropServices.In, System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Struct)] object varIndex);
    }

    /// <summary>
    /// Name and Description are both read-write BSTRs under DispIds 50001300 and 50001301.
    /// </summary>
    [System.Runtime.CompilerServices.CompilerGenerated()]
    [System.Runtime.InteropServices.ComImport()]
    [System.Runtime.InteropServices.Guid("E938004F-0084-4186-8DF9-3D5372B7DC57")]
    [System.Runtime.InteropServices.TypeIdentifier()]
    public interface IAeccSurveyTraverse : IAeccSurveyObject, IAeccSurveyBaseObject
    {
        string Name
        {
            [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)]
            [System.Runtime.InteropServices.DispId(50001300)]
            get;
            [System.Runtime.InteropServices.DispId(50001300)]
            [param: System.Runtime.InteropServices.In()]
            [param: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)]
            set;
        }
        string Description
        {
            [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)]
            [System.Runtime.InteropServices.DispId(50001301)]
            get;
            [System.Runtime.InteropServices.DispId(50001301)]
            [param: System.Runtime.InteropServices.In()]
            [param: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)]
            set;
        }
    }
}
namespace Autodesk.AECC.Interop.UiLand
{
    /// <summary>
    /// Lists the AEC base application interfaces and IAcadApplication as bases and adds its own
    /// ActiveDocument declaration.
    /// </summary>
    [System.Runtime.InteropServices.Guid("E9330002-0084-4186-8DF9-3D5372B7DC57")]
    [System.Runtime.CompilerServices.CompilerGenerated()]
    [System.Runtime.InteropServices.ComImport()]
    [System.Runtime.InteropServices.TypeIdentifier()]
    public interface IAeccApplication : Autodesk.AEC.Interop.UIBase.IAecBaseApplication, Autodesk.AEC.Interop.UIBase.IAecApplication, Autodesk.AutoCAD.Interop.IAcadApplication
    {
        /// <summary>
        /// Declared anew under DispId 5; in C# this hides any same-named member of a base
        /// interface, so a call through this interface type binds to this declaration.
        /// </summary>
        Autodesk.AutoCAD.Interop.AcadDocument ActiveDocument
        {
            [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)]
            [System.Runtime.InteropServices.DispId(5)]
            get;
            [System.Runtime.InteropServices.DispId(5)]
            [param: System.Runtime.InteropServices.In()]
            [param: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)]
            set;
        }
    }

    /// <summary>
    /// Bases include the AutoCAD document and database interfaces; Settings hands out the Land
    /// settings root as an interface pointer and has no setter.
    /// </summary>
    [System.Runtime.InteropServices.Guid("E9330004-0084-4186-8DF9-3D5372B7DC57")]
    [System.Runtime.CompilerServices.CompilerGenerated()]
    [System.Runtime.InteropServices.ComImport()]
    [System.Runtime.InteropServices.TypeIdentifier()]
    public interface IAeccDocument : Autodesk.AEC.Interop.UIBase.IAecBaseDocument, Autodesk.AEC.Interop.UIBase.IAecDocument, Autodesk.AutoCAD.Interop.IAcadDocument, Autodesk.AutoCAD.Interop.Common.IAcadDatabase
    {
        Autodesk.AECC.Interop.Land.AeccSettingsRoot Settings
        {
            [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)]
            [System.Runtime.InteropServices.DispId(30000062)]
            get;
        }
    }
}
namespace Autodesk.AECC.Interop.UiSurvey
{
    /// <summary>
    /// Lists IAeccApplication first among its bases and declares ActiveDocument again under the
    /// same DispId 5, so late-bound callers reach the same dispatch member through either
    /// interface.
    /// </summary>
    [System.Runtime.CompilerServices.CompilerGenerated()]
    [System.Runtime.InteropServices.ComImport()]
    [System.Runtime.InteropServices.TypeIdentifier()]
    [System.Runtime.InteropServices.Guid("E9390002-0084-4186-8DF9-3D5372B7DC57")]
    public interface IAeccSurveyApplication : Autodesk.AECC.Interop.UiLand.IAeccApplication, Autodesk.AEC.Interop.UIBase.IAecBaseApplication, Autodesk.AEC.Interop.UIBase.IAecApplication, Autodesk.AutoCAD.Interop.IAcadApplication
    {
        /// <summary>
        /// Because this declaration and the one in IAeccApplication share a name, a variable typed
        /// as IAeccSurveyApplication resolves ActiveDocument here, and a cast to IAeccApplication
        /// reaches that interface's declaration instead.
        /// </summary>
        Autodesk.AutoCAD.Interop.AcadDocument ActiveDocument
        {
            [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)]
            [System.Runtime.InteropServices.DispId(5)]
            get;
            [System.Runtime.InteropServices.DispId(5)]
            [param: System.Runtime.InteropServices.In()]
            [param: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)]
            set;
        }
    }
}
