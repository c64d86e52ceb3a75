/*
 * Converts comma-separated MTS lines into CgPoint objects by overriding the hooks of
 * FileConverterBase. GetWorkerMethodArgs wraps a line in ProcessDataElementArgsBase, and
 * ProcessDataElementImplement unpacks it, maps fixed columns onto a point, links the point to a
 * figure when column 9 is filled, may prefix a numeric name, then records grouping and adds the
 * point.
 */
using RallaZo.Utilities;
using SymeZo.LandXML;
using SymeZo.LandXML.Base.Interfaces;
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Text.RegularExpressions;
using System.Windows.Forms;

namespace RallaZo.Mts
{
    public class MtsFileConverter : FileConverterBase
    {
        /// <summary>
        /// CgPoint property handles resolved once per converter and passed to AddGeneralValue with
        /// the matching column text.
        /// </summary>
        private PropertyInfo _PointNorthingPi = typeof(CgPoint).GetProperty("Northing");
        private PropertyInfo _PointEastingPi = typeof(CgPoint).GetProperty("Easting");
        private PropertyInfo _PointElevationPi = typeof(CgPoint).GetProperty("Z");
        private PropertyInfo _PointDescriptionPi = typeof(CgPoint).GetProperty("desc");
        #region constructors
        public MtsFileConverter()
            : base()
        { }
        #endregion constructors


        #region contract implementation

        /// <summary>
        /// Example: RawName "GRP1EP12" with FeatureCode "EP" splits into "GRP1" and "12", so
        /// OldGroupingName is "GRP1" and the result is "EP12". A name already starting with the
        /// code, or an empty code, comes back whole with an empty grouping; FeatureCode is read as
        /// a regex pattern, not literal text.
        /// </summary>
        protected override string StripOldGroupingFromName
            (string RawName, string FeatureCode, out string OldGroupingName)
        {
            string rslt = null;
            OldGroupingName = string.Empty;
            if (RawName.StartsWith(FeatureCode))
            {
                rslt = RawName;
            }
            else
            {
                string[] nameSplit = Regex.Split(RawName, FeatureCode);
                // A single piece means the code was not found, so the name is kept as is.
                if (nameSplit.Count() > 1 )
                {
                    OldGroupingName = nameSplit.First();
                    // Only the first piece is cut off, so later repeats of the code stay in the
                    // result.
                    rslt = RawName.Substring(nameSplit.First().Length);
                }
                else
                {
                    rslt = RawName;
                }
            }

            return rslt;
        }

        /// <summary>
        /// Scans from the end, skipping trailing characters Misc.IsNumeric accepts, then collects
        /// the rest until the next numeric one. Example: "12EP34" skips 4 and 3, collects P and E,
        /// stops at 2, and after reversing returns "EP"; an all-numeric name yields an empty
        /// string.
        /// </summary>
        protected override string ExtractFigureCodeFromName(string RawName)
        {
            List<char> figureCodeChars = new List<char>();
            foreach (char c in RawName.ToCharArray().Reverse())
            {
                if (Misc.IsNumeric(c) == false || figureCodeChars.Count != 0)
                {
                    if (Misc.IsNumeric(c) == true && figureCodeChars.Count > 0)
                    {
                        break;
                    }
                    figureCodeChars.Add(c);
                }
            }
            if (figureCodeChars.Count > 0)
            {
                figureCodeChars.Reverse();
            }
            return new string(figureCodeChars.ToArray());
        }


        /// <summary>
        /// True when the ExtractMtsFigureFeatureFromName setting is off.
        /// </summary>
        protected override bool UseFirstPointCodeAsFigureCode()
        {
            return !Properties.Settings.Default.ExtractMtsFigureFeatureFromName;
        }


        /// <summary>
        /// Returns the comment unchanged when it has any non-blank text, otherwise an empty string,
        /// so callers never get null.
        /// </summary>
        protected override string GetFigureDescFromPoint(CgPoint p)
        {
            string descToReturn =  GetPointComment(p);
            if (descToReturn !=null && descToReturn.Trim() != string.Empty)
            {
                return descToReturn;
            }
            else
            {
                return string.Empty;
            }
        }

        protected override void ProcessDataElementImplement(object state)
        {
            ProcessDataElementArgsBase argsBase = state as ProcessDataElementArgsBase;
            if (argsBase != null)
            {
                // Plain comma split with no quote handling; column 0 is never read and columns up
                // to 10 are indexed unconditionally, so a line needs at least 11 fields (12 when
                // the zone group applies) or indexing throws.
                string[] elementCol = argsBase.ElementString().Split(",".ToCharArray());
                CgPoint p = new CgPoint();
                p.GlobalIndex = argsBase.GlobalIndex();
                LandXmlUtilities.AddPointNameValue(elementCol[1], string.Empty, null, p, _AddValueArgs);
                LandXmlUtilities.AddPointFeatureCodeValue(elementCol[2], string.Empty, null, p, _AddValueArgs);
                LandXmlUtilities.AddGeneralValue(elementCol[3], "Northing", _PointNorthingPi, p, _AddValueArgs);
                LandXmlUtilities.AddGeneralValue(elementCol[4], "Easting", _PointEastingPi, p, _AddValueArgs);
                LandXmlUtilities.AddGeneralValue(elementCol[5], "Z", _PointElevationPi, p, _AddValueArgs);

                // Columns 6 and 10 are joined with a hyphen, e.g. "A" and "7" give "A-7".
                string caiceAttr = string.Format("{0}-{1}", elementCol[6], elementCol[10]);
                LandXmlUtilities.AddCaiceAttributeValue(caiceAttr,"CaiceAttributes", null, p, _AddValueArgs);
                LandXmlUtilities.AddPointFeatureValue(elementCol[7], "Description", null, p, _AddValueArgs);
                LandXmlUtilities.AddPointFeatureValue(elementCol[8], "Comment", null, p, _AddValueArgs);
                // Column 11 is read only when the second survey group text contains <ZONE>,
                // compared case-insensitively through ToUpper.
                if (_SurveyGroup2.ToUpper().Contains("<ZONE>"))
                {
                    LandXmlUtilities.AddPointFeatureValue(elementCol[11], "Group 2", null, p, _AddValueArgs);
                }
                // A non-blank column 9 marks the point as on a figure; the key joins whichever of
                // columns 12, 13 and 14 exist with "|", e.g. "A|B|C" for a 15-field line or "A"
                // for 13 fields.
                if (elementCol[9].Trim() != string.Empty)
                {
                    p.PointOnFigure = true;
                    string figDesc = elementCol[9].Trim();
                    string figKey = "";
                    if (elementCol.Count() >= 13)
                    {
                        figKey = elementCol[12].Trim();
                    }
                    if (elementCol.Count()  >= 14)
                    {
                        figKey = figKey + "|" +  elementCol[13].Trim();
                    }
                    if (elementCol.Count() >= 15)
                    {
                        figKey = figKey + "|" + elementCol[14].Trim();
                    }
                    _AddValueArgs.GetAddPointToFigureMethod().Invoke(figDesc, figKey, p);
                }
                int nameAvalInt;
                // Renaming happens only for a name that parses as an Int32 and does not already
                // contain the code, ignoring case. With name "105", code "EP" and group "S1":
                // option 3 gives "S1-EP105", 2 gives "S1 EP105", 1 gives "S1EP105", 4 keeps "105",
                // any other gives "EP105".
                bool isInt = Int32.TryParse(p.name, out nameAvalInt);
                if (isInt == true && p.name.ToLower().Contains(p.code.ToLower()) == false)
                {
                    if (argsBase.NameOption() == 4)
                    {
                        // Don't do anything the name is already set
                        p.name = string.Format("{0}", p.name);
                    }
                    else if (argsBase.NameOption() == 3)
                    {
                        p.name = string.Format("{0}-{1}{2}", _SurveyGroup1, p.code, p.name);
                    }
                    else if (argsBase.NameOption() == 2)
                    {
                        p.name = string.Format("{0} {1}{2}", _SurveyGroup1, p.code, p.name);
                    }
                    else if (argsBase.NameOption() == 1)
                    {
                        p.name = string.Format("{0}{1}{2}", _SurveyGroup1, p.code, p.name);
                    }
                    else
                    {
                        p.name = string.Format("{0}{1}", p.code, p.name);
                    }
                    // If the point carries a feature tag, its name and featureRef follow the new
                    // name so they stay matched.
                    Feature foundTag = p.GetFeatureTag();
                    if (foundTag != null)
                    {
                        p.featureRef = p.name;
                        foundTag.name = p.name;
                    }

                }
                // Runs on the final, possibly renamed point, before it is added to the collection.
                SetGroupingAndPointOnFigureFeatures(p);
                AddPointToPointsCollection(p);
            }
        }
        #endregion contract implementation

        protected override string GetApplicationElementDescription()
        {
            return "PribeNia: MTS File -> LandXML 1.2";
        }

        

        /// <summary>
        /// Rejects null and whitespace-only lines; nothing else about the line is checked before
        /// the split.
        /// </summary>
        protected override bool ValidateLine(string line, int lineIdx)
        {
            return (line != null && line.Trim() != string.Empty);
        }

        /// <summary>
        /// Packs the line into the args type that ProcessDataElementImplement casts its state to;
        /// LineNumber becomes LineIndex.
        /// </summary>
        protected override object GetWorkerMethodArgs(int LineNumber, string line, int NameOption, int GlobalIndex)
        {
            return new ProcessDataElementArgsBase( LineNumber, line, NameOption, GlobalIndex);
        }
    }
}
