/*
 * TxtFileConverter turns comma-separated survey text lines into CgPoint records for LandXML
 * output. ValidateLine sorts each line into one of three kinds: skipped (blank or starting with
 * '#'), header, or data. A header line is mapped through HeaderMap into a list of HeaderItems,
 * each pairing a column with a LandXmlUtilities delegate that writes a field into a point.
 * GetWorkerMethodArgs bundles each data line with the header list current at that moment.
 * ProcessDataElementImplement splits the line and screens it with IgnoreRecord. It then hands each
 * field to its column's delegate, renames integer point names and rewrites reference points before
 * adding the point. The default HeaderItems are shared across lines and cache their CgPoint
 * PropertyInfo.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Reflection;

using SymeZo.LandXML;

using RallaZo.Utilities;

namespace RallaZo.Txt
{
    #region HeaderMap

    /// <summary>
    /// Ties one header column name to the LandXML attribute it fills and to the delegate that
    /// writes a field value into a point. The PropertyInfo tag is filled lazily during processing
    /// and reused on later lines.
    /// </summary>
    internal class HeaderItem
    {
        private PropertyInfo _pi;
        private LandXmlUtilities.AddValueToDataElementDelegate _AddValueToDataElementMethod;

        public HeaderItem() { }
        public HeaderItem(string HeaderColumnName, string XmlAttributeName, bool IsExtendedAttribute, LandXmlUtilities.AddValueToDataElementDelegate AddValueToDataElementMethod)
        {
            this.HeaderColumnName = HeaderColumnName;
            this.XmlAttributeName = XmlAttributeName;
            this.IsExtendedAttribute = IsExtendedAttribute;
            this._AddValueToDataElementMethod = AddValueToDataElementMethod;
        }

        public string HeaderColumnName { get; set; }
        public string XmlAttributeName { get; set; }
        /// <summary>
        /// When true, the processing loop never looks up a CgPoint property for this column, so the
        /// delegate receives a null PropertyInfo.
        /// </summary>
        public bool IsExtendedAttribute { get; set; }
        public void SetPiTag(PropertyInfo pi) { _pi = pi; }
        public PropertyInfo GetPiTag() { return _pi; }
        public void SetAddValueToDataElementMethod(LandXmlUtilities.AddValueToDataElementDelegate method) { _AddValueToDataElementMethod = method; }
        public LandXmlUtilities.AddValueToDataElementDelegate GetAddValueToDataElementMethod() { return _AddValueToDataElementMethod; }
    }

    internal class HeaderMap
    {
        /// <summary>
        /// Searched before the user-defined items, so a user item with the same column name as a
        /// default is never found.
        /// </summary>
        private List<HeaderItem> _DefaultHeaderItems = new List<HeaderItem>();
        private List<HeaderItem> _UserDefinedHeaderItems = new List<HeaderItem>();

        public HeaderMap()
        {
            // PointName must stay first: IsHeader recognises a header only by whether the line
            // starts with the first default column name.
            _DefaultHeaderItems.Add(new HeaderItem("PointName", "", false, new LandXmlUtilities.AddValueToDataElementDelegate(LandXmlUtilities.AddPointNameValue)));
            _DefaultHeaderItems.Add(new HeaderItem("Northing", "Northing", false, new LandXmlUtilities.AddValueToDataElementDelegate(LandXmlUtilities.AddGeneralValue)));
            _DefaultHeaderItems.Add(new HeaderItem("Easting", "Easting", false, new LandXmlUtilities.AddValueToDataElementDelegate(LandXmlUtilities.AddGeneralValue)));
            // The Elevation column fills the CgPoint property named Z.
            _DefaultHeaderItems.Add(new HeaderItem("Elevation", "Z", false, new LandXmlUtilities.AddValueToDataElementDelegate(LandXmlUtilities.AddGeneralValue)));
            _DefaultHeaderItems.Add(new HeaderItem("Description", "", false, new LandXmlUtilities.AddValueToDataElementDelegate(LandXmlUtilities.AddPointFeatureCodeValue)));
            _DefaultHeaderItems.Add(new HeaderItem("FeatureName", "Description", true, new LandXmlUtilities.AddValueToDataElementDelegate(LandXmlUtilities.AddPointFeatureValue)));
            _DefaultHeaderItems.Add(new HeaderItem("Caice Attributes", "", false, new LandXmlUtilities.AddValueToDataElementDelegate(LandXmlUtilities.AddCaiceAttributeValue)));
            _DefaultHeaderItems.Add(new HeaderItem("Model Attribute", "", false, new LandXmlUtilities.AddValueToDataElementDelegate(LandXmlUtilities.AddCaiceAttributeValue)));
            _DefaultHeaderItems.Add(new HeaderItem("Attributes", "Attributes", true, new LandXmlUtilities.AddValueToDataElementDelegate(LandXmlUtilities.AddPointFeatureValue)));
            _DefaultHeaderItems.Add(new HeaderItem("Point Comment", "Comment", true, new LandXmlUtilities.AddValueToDataElementDelegate(LandXmlUtilities.AddPointFeatureValue)));
        }

        public IEnumerable<string> GetDefaultHeaderColumnNames() { return from hItem in _DefaultHeaderItems select hItem.HeaderColumnName; }

        public string Description { get; set; }

        public HeaderItem[] UserDefinedHeaderItems
        {
            get { return _UserDefinedHeaderItems.ToArray(); }
            // Appends rather than replaces, and a null array is ignored.
            set { if (value != null) _UserDefinedHeaderItems.AddRange(value); }
        }

        public void AddHeaderItem(HeaderItem item) { if (item != null) { _UserDefinedHeaderItems.Add(item); } }

        public void AddHeaderItems(IEnumerable<HeaderItem> items)
        {
            if (items != null && items.Count() > 0) { _UserDefinedHeaderItems.AddRange(items); }
        }

        /// <summary>
        /// Union compares HeaderItem references, so it drops only an instance listed twice. Find
        /// returns the first exact, case-sensitive name match. With AllowNullResult false, an
        /// unknown name never yields null: a new extended item is built whose attribute name is the
        /// column name. Its delegate comes from the first import setting that is on, checked in the
        /// order description, comment, attributes; otherwise a plain feature value.
        /// </summary>
        public HeaderItem FindHeaderItem(string HeaderColumnName, bool AllowNullResult)
        {
            HeaderItem result = _DefaultHeaderItems.Union(_UserDefinedHeaderItems).ToList().Find(
                delegate(HeaderItem item)
                {
                    return item.HeaderColumnName == HeaderColumnName;
                }
            );

            if (result == null && !AllowNullResult)
            {
                if (Properties.Settings.Default.ImportUnknownTxtFieldByAppendingToDesc)
                {
                    result = new HeaderItem(HeaderColumnName, HeaderColumnName, true, new LandXmlUtilities.AddValueToDataElementDelegate(LandXmlUtilities.AppendToPointDescriptionFeatureValue));
                }
                else if (Properties.Settings.Default.ImportUnknownTxtFieldByAppendingToComment)
                {
                    result = new HeaderItem(HeaderColumnName, HeaderColumnName, true, new LandXmlUtilities.AddValueToDataElementDelegate(LandXmlUtilities.AppendToPointCommentFeatureValue));
                }
                else if (Properties.Settings.Default.ImportUnknownTxtFieldByAppendingToAttributes)
                {
                    result = new HeaderItem(HeaderColumnName, HeaderColumnName, true, new LandXmlUtilities.AddValueToDataElementDelegate(LandXmlUtilities.AppendToPointAttributesFeatureValue));
                }
                else
                {
                    result = new HeaderItem(HeaderColumnName, HeaderColumnName, true, new LandXmlUtilities.AddValueToDataElementDelegate(LandXmlUtilities.AddPointFeatureValue));
                }
            }

            return result;
        }
    }

    #endregion HeaderMap

    internal class ProcessDataElementArgs : ProcessDataElementArgsBase
    {
        private List<HeaderItem> _CurrentHeaderItems;

        public ProcessDataElementArgs(int LineIndex, string ElementString, int NameOption, List<HeaderItem> CurrentHeaderItems, int GlobalIndex) :base(LineIndex, ElementString, NameOption, GlobalIndex)
        {
            _CurrentHeaderItems = CurrentHeaderItems;
        }

        public List<HeaderItem> CurrentHeaderItems() { return _CurrentHeaderItems; }
    }

    public class TxtFileConverter : FileConverterBase
    {
        #region Constants

        const string _RefPtDescPrefix = "RP-Reference Point";

        #endregion Constants

        #region Members

        private HeaderMap _HeaderMap = new HeaderMap();
        private List<HeaderItem> _CurrentHeaderItems;

        #endregion Members

        #region Methods

        /// <summary>
        /// Two kinds of line count as headers. A line starting with 'polyline' (any case) also sets
        /// Skip, and a line whose trimmed text starts with 'pointname' does not. Example: '
        /// PointName,Northing' is a header with Skip false. 'Polyline,1' is a header with Skip true
        /// plus a warning, and '101,5000' is not a header.
        /// </summary>
        private bool IsHeader(int lineIdx, string value, out bool Skip)
        {
            bool result = false;

            if (value.ToLower().StartsWith("polyline"))
            {
                result = true;
                Skip = true;
                AppendToLog(lineIdx, "Invalid header: starts with 'Polyline'", LogEntryTypeEnum.Warning);
            }
            else 
            {
                IEnumerable<string> headerColumnNames = _HeaderMap.GetDefaultHeaderColumnNames();

                result = value.Trim().ToLower().StartsWith(headerColumnNames.First().Trim().ToLower());

                Skip = false;
            }

            return result;
        }

        /// <summary>
        /// A line is dropped if no header has been seen (null list) or it follows a polyline header
        /// (empty list). It is also dropped if its first field contains a dot, or if the
        /// Description column is empty or begins with a character Misc.IsNumeric accepts.
        /// </summary>
        private bool IgnoreRecord(string[] values, List<HeaderItem> CurrentHeaderItems, int lineIdx)
        {
            bool result = false;

            try
            {
                if (CurrentHeaderItems == null)
                {
                    AppendToLog(lineIdx, "Missing header - line ignored.", LogEntryTypeEnum.Warning);

                    result = true;
                }
                else if (CurrentHeaderItems.Count == 0)
                {
                    AppendToLog(lineIdx, string.Format("Line skipped."), LogEntryTypeEnum.Warning);

                    result = true;
                }
                else
                {
                    result = values.First().Contains(@".");

                    if (result)
                    {
                        AppendToLog(lineIdx, "Invalid PointName entry (entry contains '.').  Line ignored.", LogEntryTypeEnum.Warning);
                    }
                    else
                    {
                        HeaderItem hiDesc = CurrentHeaderItems.Find(
                            delegate(HeaderItem item)
                            {
                                return item.HeaderColumnName == "Description";
                            }
                        );

                        // Without a Description column IndexOf gives -1, and values[-1] throws, as
                        // does a line with fewer fields than that index. The catch below turns
                        // either case into an ignored line logged as an error.
                        int descIndex = CurrentHeaderItems.IndexOf(hiDesc);

                        if (values[descIndex].Length == 0)
                        {
                            result = true;
                            AppendToLog(lineIdx, "Description field (feature code) empty.  Line ignored.", LogEntryTypeEnum.Warning);
                        }
                        else
                        {
                            char firstChar = values[descIndex].ToCharArray().First();

                            if (Misc.IsNumeric(firstChar))
                            {
                                result = true;
                                AppendToLog(lineIdx, "Numeric char found at start of Description field (feature code).  Line ignored.", LogEntryTypeEnum.Warning);
                            }
                        }
                    }
                }
            }
            catch (Exception exc)
            {
                result = true;

                AppendToLog(lineIdx, "An error occurred - line ignored. Error: " + exc.Message, LogEntryTypeEnum.Error);
            }

            return result;
        }

        private List<HeaderItem> SelectHeaderItems(string HeaderString)
        {
            // Splits on commas and trims each name, so 'PointName, Northing ,Foo' gives the two
            // shared defaults plus a newly built item for Foo. Passing false gives every column an
            // item, keeping list positions aligned with field positions.
            return (from s in HeaderString.Split(@",".ToCharArray()) select s.Trim()).Select(s => _HeaderMap.FindHeaderItem(s, false)).ToList();
        }

        /// <summary>
        /// True when stripping changed the feature code and the stripped code is not a
        /// reference-point code. Identical raw and stripped codes always give false.
        /// </summary>
        private bool IsPointOnFigureByFeature(string rawFeatureCode, string strippedFeatureCode)
        {
            return rawFeatureCode != strippedFeatureCode && !IsRefPoint(strippedFeatureCode);
        }

        #endregion Methods

        #region Overrides

        protected override void DoFirst()
        {
            // Registers the figure test on _AddValueArgs, which every add-value delegate receives
            // during line processing.
            _AddValueArgs.SetIsPointOnFigureByFeatureMethod(IsPointOnFigureByFeature);
        }

        protected override void ProcessDataElementImplement(object state)
        {
            // Kept for the log entry if state is not a ProcessDataElementArgs: args is then null,
            // and the next access throws into the catch.
            int liNbr = _UnknownLocationLogIndex;

            try
            {
                string desc = null;

                ProcessDataElementArgs args = state as ProcessDataElementArgs;

                liNbr = args.LineIndex();

                string[] fields = args.ElementString().Split(@",".ToCharArray());
                List<HeaderItem> headerItems = args.CurrentHeaderItems();

                if (!IgnoreRecord(fields, headerItems, args.LineIndex()))
                {
                    CgPoint xp = new CgPoint();

                    xp.GlobalIndex = args.GlobalIndex();

                    // Every point starts as an exposed feature; reference points are reset to
                    // rejected further down.
                    xp.DTMAttribute = DTMAttributeType.exposedfeature;

                    xp.pointGeometry = pointGeometryType.point;

                    // see if comment field is included in header records

                    bool hasIncludedCommentField = false;

                    // A trailing comma makes Split return one extra empty field. So 'A,1,2,'
                    // against three columns gives four fields and only a comma warning, while any
                    // other count difference logs a mismatch.
                    if (fields.Count() == headerItems.Count + 1 && args.ElementString().EndsWith(@","))
                    {
                        AppendToLog(liNbr, "Extra comma at end of line", LogEntryTypeEnum.Warning);
                    }
                    else if (fields.Count() != headerItems.Count)
                    {
                        AppendToLog(liNbr, string.Format("Mismatched header/field count:  Header count = {0}; Field Count = {1}", headerItems.Count.ToString(), fields.Count().ToString()), LogEntryTypeEnum.Warning);
                    }

                    // Using the smaller count means missing trailing columns are never written and
                    // surplus fields are dropped.
                    int columnCount = headerItems.Count > fields.Count() ? fields.Count() : headerItems.Count; // ignore extra fields

                    for (int i = 0; i < columnCount; i++)
                    {
                        HeaderItem headerItem = headerItems[i];
                        PropertyInfo pi = headerItem.GetPiTag();

                        // The lookup runs only while the tag is null. GetProperty returns null for
                        // a name CgPoint lacks, so such a column repeats the lookup on every line.
                        if (pi == null && headerItem.XmlAttributeName != string.Empty && !headerItem.IsExtendedAttribute)
                        {
                            pi = typeof(CgPoint).GetProperty(headerItem.XmlAttributeName);
                            headerItem.SetPiTag(pi);
                        }

                        if (headerItem.XmlAttributeName == "Comment")
                        {
                            if (fields[i] == null) { fields[i] = string.Empty; }

                            hasIncludedCommentField = true;
                        }

                        // Only the first column whose attribute is Description (FeatureName by
                        // default) is captured, for the reference-point rewrite below.
                        if (headerItem.XmlAttributeName == "Description" && desc == null)
                        {
                            desc = fields[i] == null ? string.Empty : fields[i];
                        }

                        // Delegates run in header column order on the same point, so a later
                        // column's delegate acts on what earlier ones wrote.
                        headerItem.GetAddValueToDataElementMethod()(fields[i], headerItem.XmlAttributeName, pi, xp, _AddValueArgs);

                    }// end for loop

                    SetGroupingAndPointOnFigureFeatures(xp);

                    //prefix feature code with grouping in point name list

                    int temp;

                    // Only integer names are prefixed, and only if they do not already start with
                    // the code. With _SurveyGroup1 'S1', code 'TR' and name '105': option 1 gives
                    // 'S1TR105', 2 gives 'S1 TR105' and 3 gives 'S1-TR105'. Option 4 leaves '105',
                    // and any other value gives 'TR105'.
                    bool isNumber = Int32.TryParse(xp.name, out temp);

                    if (isNumber && !xp.name.ToLower().StartsWith(xp.code.ToLower()))
                    {
                        if (args.NameOption() == 4)      // no survey, feature code or base survey grouping required
                        {
                            xp.name = string.Format("{0}", xp.name);
                        }
                        else if (args.NameOption() == 3)      // option to include a base name grouping and feature code grouping
                        {
                            xp.name = string.Format("{0}-{1}{2}", _SurveyGroup1, xp.code, xp.name);
                        }
                        else if (args.NameOption() == 2)      // option to include a (single) base name grouping
                        {
                            xp.name = string.Format("{0} {1}{2}", _SurveyGroup1, xp.code, xp.name);
                        }
                        else if (args.NameOption() == 1)      // default = include a (single) base name grouping
                        {
                            xp.name = string.Format("{0}{1}{2}", _SurveyGroup1, xp.code, xp.name);
                        }
                        else
                        {
                            xp.name = string.Format("{0}{1}", xp.code, xp.name);
                        }

                        // Resetting featureRef and the feature's name keeps them matching the
                        // renamed point.
                        Feature feature = xp.GetFeatureTag();

                        if (feature != null)
                        {
                            xp.featureRef = xp.name;
                            feature.name = xp.name;
                        }
                    }
                    // End Adjust Point Name

                    if (IsRefPoint(xp.code))
                    {
                        // Reference points are still added, but marked rejected and taken off any
                        // figure.
                        xp.DTMAttribute = DTMAttributeType.rejectedpoint;

                        xp.pointGeometry = pointGeometryType.point;

                        xp.PointOnFigure = false;

                        Feature feature = xp.GetFeatureTag();

                        if (feature != null && feature.Property != null)
                        {
                            foreach (Property prop in feature.Property)
                            {
                                if (prop != null && prop.label == "Description")
                                {
                                    // Rebuilds the Description value with the reference prefix. An
                                    // empty value becomes the prefix alone, and with no captured
                                    // desc the prefix, delimiter and old value are joined.
                                    // Otherwise the first desc.Length characters are replaced,
                                    // e.g. desc 'Kerb' with value 'Kerb X' gives 'RP-Reference
                                    // Point X'.
                                    prop.value = (prop.value == null || prop.value.Trim() == string.Empty) ? _RefPtDescPrefix : (desc == null || desc == string.Empty) ? _RefPtDescPrefix + LandXmlUtilities.AppendedDescriptionDelimiter + prop.value : _RefPtDescPrefix + prop.value.Substring(desc.Length);
                                    break;
                                }
                            }
                        }
                    }

                    if (!hasIncludedCommentField)
                    {
                        // Searches for column name 'Comment' and allows null. The default comment
                        // column is named 'Point Comment', so this finds only a user-defined item
                        // called 'Comment', whose delegate then runs with an empty value and no
                        // PropertyInfo.
                        HeaderItem hiComment = _HeaderMap.FindHeaderItem("Comment", true);

                        if (hiComment != null)
                        {
                            hiComment.GetAddValueToDataElementMethod()(string.Empty, hiComment.XmlAttributeName, null, xp, _AddValueArgs);
                        }
                    }

                    // Only lines that pass IgnoreRecord and reach here without an exception
                    // produce a point.
                    AddPointToPointsCollection(xp);
                }
            }
            catch (Exception exc)
            {
                AppendToLog(liNbr, string.Format("Subroutine ProcessDataElementImplement Error: {0}", exc.Message), LogEntryTypeEnum.Error);
            }
        }

        protected override string GetApplicationElementDescription() { return "Roadway Agency: Survey Text File -> LandXML 1.2"; }

        /// <summary>
        /// Returns true only for data lines; header lines return false after updating
        /// _CurrentHeaderItems. A polyline header installs an empty list, so IgnoreRecord rejects
        /// the data lines after it until the next PointName header.
        /// </summary>
        protected override bool ValidateLine(string line, int lineIdx)
        {
            bool result = false;

            bool skip = false;

            if (line != null && line.Trim() != string.Empty && !line.Trim().StartsWith(@"#"))
            {
                if (IsHeader(lineIdx, line, out skip))
                {
                    // A new list object replaces the old one rather than changing it, so argument
                    // objects already built keep the header they were made with.
                    _CurrentHeaderItems = !skip ? SelectHeaderItems(line) : _CurrentHeaderItems = new List<HeaderItem>();
                }
                else if (!skip)
                {
                    result = true;
                }
            }

            return result;
        }

        /// <summary>
        /// Captures whichever header list is current, so each data line must be validated after its
        /// header line. A data line before any header gets null and is dropped as missing a header.
        /// </summary>
        protected override object GetWorkerMethodArgs(int LineNumber, string line, int NameOption, int GlobalIndex) { return new ProcessDataElementArgs(LineNumber, line, NameOption, _CurrentHeaderItems, GlobalIndex); }

        #endregion Overrides
    }
}
