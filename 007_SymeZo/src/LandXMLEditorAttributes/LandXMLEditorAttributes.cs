/*
 * Custom attributes that annotate the LandXML classes. Each one stores what its constructor
 * receives and returns it through a method, with no logic of its own, so any effect comes from
 * code that reads the attributes by reflection. IdPropertiesAttribute keeps property names such as
 * "name" and "code" on Feature, and XMLRoot marks the root class LandXML. The remaining attributes
 * carry a description, a resource name, a text format or nothing at all.
 */
namespace SymeZo.LandXMLEditorAttributes
{
    using System;


    /// <summary>
    /// Summary description for DescriptionAttribute.
    /// </summary>
    public class DescriptionAttribute: Attribute
    {
        private string DescriptionField;

        /// <summary>
        /// Without AttributeUsage, this attribute and the next one may be placed once on any kind
        /// of declaration.
        /// </summary>
        public DescriptionAttribute(string Description)
        {
            DescriptionField = Description;
        }

        public string Description()
        {
            return DescriptionField;
        }

    }

    public class DescriptionResourceNameAttribute: Attribute
    {
        private string ResourceNameField;

        public DescriptionResourceNameAttribute(string ResourceName)
        {
            ResourceNameField = ResourceName;
        }

        public string ResourceName()
        {
            return ResourceNameField;
        }
    }

    /// <summary>
    /// Summary description for FormatText.
    /// </summary>
    [AttributeUsage(AttributeTargets.Property)]
    public class FormatText: Attribute
    {
        /// <summary>
        /// Custom is the only format that comes with a pattern, which CustomFormatRegEx returns.
        /// </summary>
        public enum FormatEnum
        {
            Station,
            Elevation,
            PositionalCoordinate,
            LatLong,
            Custom
        }

        private string CustomFormatRegExField;
        private FormatEnum FormatField;

        /// <summary>
        /// Passing FormatEnum.Custom here gives Custom with a null pattern, because only the string
        /// constructor stores one.
        /// </summary>
        public FormatText(FormatEnum Format)
        {
            // CustomFormatRegExField must be null unless the Custom Format is used
            CustomFormatRegExField = null;
            FormatField = Format;
        }

        /// <summary>
        /// Any string, even null, selects Custom, and the pattern is kept as given without any
        /// check.
        /// </summary>
        public FormatText(string CustomFormatRegEx)
        {
            // CustomFormatRegExField must be null unless the Custom Format is used
            CustomFormatRegExField = null;
            FormatField = FormatEnum.Custom;
            CustomFormatRegExField = CustomFormatRegEx;
        }

        public string CustomFormatRegEx()
        {
            return CustomFormatRegExField;
        }

        public FormatEnum Format()
        {
            return FormatField;
        }
    }
}

namespace SymeZo.LandXMLEditorAttributes
{
    using System;


    /// <summary>
    /// Summary description for IdProperties.
    /// </summary>
    [AttributeUsage(AttributeTargets.Class)]
    public class IdPropertiesAttribute: Attribute
    {
        private string[] PropertyNamesField;

        /// <summary>
        /// params collects the names in order. [IdProperties("name", "code")] stores a two-entry
        /// array, and no arguments store an empty one; PropertyNames returns that same array.
        /// </summary>
        public IdPropertiesAttribute(params string[] PropertyNames)
        {
            PropertyNamesField = PropertyNames;
        }

        public string[] PropertyNames()
        {
            return PropertyNamesField;
        }
    }
}

namespace SymeZo.LandXMLEditorAttributes
{
    using System;

    /// <summary>
    /// Holds no data, so only its presence on a declaration counts; the same holds for the next two
    /// attributes.
    /// </summary>
    public class IgnorePropertyAttribute: Attribute
    {
        public IgnorePropertyAttribute()
        {
        }

    }
}

namespace SymeZo.LandXMLEditorAttributes
{
    using System;

    public class TreatAsXmlAttributeAttribute: Attribute
    {
        public TreatAsXmlAttributeAttribute()
        {
        }

    }
}

namespace SymeZo.LandXMLEditorAttributes
{
    using System;

    /// <summary>
    /// Restricted to classes; the LandXML root class carries it.
    /// </summary>
    [AttributeUsage(AttributeTargets.Class)]
    public class XMLRoot: Attribute
    {
        public XMLRoot()
        {
        }

    }
}
