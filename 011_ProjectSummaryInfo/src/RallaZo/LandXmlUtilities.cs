/*
 * Builds LandXML points and plan features from imported text fields by applying field handlers
 * that share the AddValueToDataElementDelegate signature. Caller-supplied callbacks travel in an
 * AddValueArgs instance. The point handlers validate the element, make sure the CgPoint has a
 * Feature tag (SetPointFeatureTag), and then either write a point member (code, name, DTM
 * attribute, geometry) or add or extend a labelled Property on that Feature. AddGeneralValue
 * instead writes any public property through reflection with invariant-culture conversion. The
 * Append* handlers share one static delimiter, which is read lazily from settings the first time
 * it is null.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using SymeZo.LandXML;
using System.Reflection;
using RallaZo.Utilities;

namespace RallaZo
{
  /// <summary>
  /// Utility functions for easier working with LandXML Points and PlanFeatures.
  /// </summary>
  public static class LandXmlUtilities
  {
    #region Public Delegates

    /// <summary>
    /// Common signature for every field handler below, so each handler can be chosen per field and
    /// called the same way; of the handlers here, only AddGeneralValue reads pi, and only the point
    /// handlers read args.
    /// </summary>
    public delegate void AddValueToDataElementDelegate(string value, string FieldName, PropertyInfo pi, LandXmlElementBase element, LandXmlUtilities.AddValueArgs args);

    #endregion

    #region Nested Types

    /// <summary>
    /// Carries the caller's callbacks into the handlers; any callback never set is returned as null
    /// by its getter.
    /// </summary>
    public class AddValueArgs
    {

      #region Private Members

      private AddPointToFigureDelegate _AddPointToFigureMethod;

      private IsPointOnFigureByFeatureDelegate _IsPointOnFigureByFeatureMethod;

      /// <summary>
      /// Must be set before AddPointFeatureValue (when appending to Description is enabled) or
      /// AppendToPointDescriptionFeatureValue runs, because those handlers invoke the getter's
      /// result without a null check.
      /// </summary>
      private GetPointDescriptionFeaturePropertyElementDelegate _GetPointDescriptionFeaturePropertyElement;

      private GetPointCommentFeaturePropertyElementDelegate _GetPointCommentFeaturePropertyElement;

      private GetPointAttributesFeaturePropertyElementDelegate _GetPointAttributesFeaturePropertyElement;

      #endregion

      #region Public Delegates

      /// <summary>
      /// Invoked by AddPointFeatureCodeValue with the raw code value as FigureId and an empty
      /// FigureData.
      /// </summary>
      public delegate void AddPointToFigureDelegate(string FigureId, string FigureData, CgPoint point);

      /// <summary>
      /// Receives the raw field value and the code already stored on the point; a true result marks
      /// the point as on a figure.
      /// </summary>
      public delegate bool IsPointOnFigureByFeatureDelegate(string rawFeatureCode, string strippedFeatureCode);

      public delegate Property GetPointDescriptionFeaturePropertyElementDelegate(CgPoint p);

      public delegate Property GetPointCommentFeaturePropertyElementDelegate(CgPoint p);

      public delegate Property GetPointAttributesFeaturePropertyElementDelegate(CgPoint p);

      #endregion

      #region Public Methods

      public void SetAddPointToFigureMethod(AddPointToFigureDelegate method) 
      {
        _AddPointToFigureMethod = method;
      }

      public AddPointToFigureDelegate GetAddPointToFigureMethod()
      {
        return _AddPointToFigureMethod;
      }

      public void SetIsPointOnFigureByFeatureMethod(IsPointOnFigureByFeatureDelegate method)
      {
        _IsPointOnFigureByFeatureMethod = method;
      }

      public IsPointOnFigureByFeatureDelegate GetIsPointOnFigureByFeatureMethod()
      {
        return _IsPointOnFigureByFeatureMethod;
      }
      
      public void SetGetPointDescriptionFeaturePropertyElementMethod(GetPointDescriptionFeaturePropertyElementDelegate method)
      {
        _GetPointDescriptionFeaturePropertyElement = method;
      }

      public GetPointDescriptionFeaturePropertyElementDelegate GetPointDescriptionFeaturePropertyElementMethod()
      {
        return _GetPointDescriptionFeaturePropertyElement;
      }

      public void SetGetPointCommentFeaturePropertyElementMethod(GetPointCommentFeaturePropertyElementDelegate method)
      {
        _GetPointCommentFeaturePropertyElement = method;
      }

      public GetPointCommentFeaturePropertyElementDelegate GetPointCommentFeaturePropertyElementMethod()
      {
        return _GetPointCommentFeaturePropertyElement;
      }

      public void SetGetPointAttributesFeaturePropertyElementMethod(GetPointAttributesFeaturePropertyElementDelegate method)
      {
        _GetPointAttributesFeaturePropertyElement = method;
      }

      public GetPointAttributesFeaturePropertyElementDelegate GetPointAttributesFeaturePropertyElementMethod()
      {
        return _GetPointAttributesFeaturePropertyElement;
      }

      #endregion

    }

    #endregion

    #region Private Members
    
    /// <summary>
    /// Shared by all three Append* handlers; null means it has not been loaded from settings yet.
    /// </summary>
    private static String _AppendedDescriptionDelimiter;

    #endregion

    #region Public Methods

    /// <summary>
    /// The point is added first and its Feature tag, if any, right after it in the same collection,
    /// so the tag follows its point.
    /// </summary>
    public static void AddCgPoint(CgPoint p, CgPoints parentCollection)
    {
      if (parentCollection != null && p != null)
      {
        parentCollection.AddPointOrFeature(p);
        Feature f = p.GetFeatureTag();
        if (f != null)
          parentCollection.AddPointOrFeature(f);
      }
    }

    public static void AddPlanFeature(PlanFeature pf, PlanFeatures parentCollection)
    {
      if (parentCollection != null && pf != null)
        parentCollection.AddPlanFeature(pf);
    }


    /// <summary>
    /// Empty or whitespace values are ignored. If pi is null it is looked up by FieldName on the
    /// element's runtime type, and the trimmed text is converted to that property's type with the
    /// invariant culture, so "12.5" becomes 12.5 for a double in every locale; conversion errors
    /// propagate to the caller.
    /// </summary>
    public static void AddGeneralValue(string value, string FieldName, PropertyInfo pi, LandXmlElementBase element,AddValueArgs args)
    {
      try
      {
        if (value != null && value.Trim() != string.Empty)
        {
          if (pi == null && element != null)
            pi = element.GetType().GetProperty(FieldName);
          
          if (pi != null && element != null)
          {
            Object tc = Convert.ChangeType(value.Trim(), pi.PropertyType, System.Globalization.CultureInfo.InvariantCulture);
            pi.SetValue(element, tc, null);
          }
          else
          {
            // The message names whichever input was missing: "NullPropInfo", "NullElement", or
            // "NullPropInfo|NullElement" when both are.
            string propInfoError = pi == null ? "NullPropInfo" : string.Empty;
            string elementError = element == null ? "NullElement" : string.Empty;
            string message = propInfoError == string.Empty ? elementError : elementError == string.Empty ? propInfoError : string.Format("{0}{1}{2}", propInfoError, "|", elementError);
            throw new System.NullReferenceException(message);
          }
        }
      }
      catch (Exception ex) { throw ex; }
    }

    /// <summary>
    /// Checks run in order: a blank FieldName throws ArgumentException, a null element throws
    /// ArgumentNullException, and then a blank value returns without change. A non-point element
    /// throws InvalidCastException only when the value is non-blank.
    /// </summary>
    public static void AddPointFeatureValue(string value, string FieldName, PropertyInfo pi, LandXmlElementBase element, AddValueArgs args)
    {
      try
      {
        if (FieldName != null && FieldName.Trim() != string.Empty)
        {

          if (element != null)
          {
              if (value != null && value.Trim() != string.Empty)
              {

                CgPoint p = element as CgPoint;

                if (p != null)
                {
                  // make sure the point has a feature tag
                  Feature f = p.GetFeatureTag();
                  if (f == null)
                  {
                    SetPointFeatureTag(p);
                    f = p.GetFeatureTag();
                  }

                  // Each of the three named fields merges into an existing property only when its
                  // setting is on; otherwise, or when no such property exists yet, a new labelled
                  // Property is added, so repeated calls can create duplicate labels.
                  if (FieldName.Equals("Description") && Properties.Settings.Default.ImportUnknownTxtFieldByAppendingToDesc)
                  {
                    Property tp = args.GetPointDescriptionFeaturePropertyElementMethod().Invoke(p);
                    if (tp != null)
                    {
                      // The new value is prepended with no separator, so value "OAK" on an
                      // existing "TREE" gives "OAKTREE".
                      tp.value = tp.value == null || tp.value.Trim() == string.Empty ? value : string.Format("{0}{1}", value, tp.value);
                    }
                    else
                      AppendPropertyToFeature(FieldName, value, f);
                  }
                  else if (FieldName.Equals("Comment") && Properties.Settings.Default.ImportUnknownTxtFieldByAppendingToComment)
                  {
                    Property tp = args.GetPointCommentFeaturePropertyElementMethod().Invoke(p);
                    if (tp != null)
                    {
                      tp.value = tp.value == null || tp.value.Trim() == string.Empty ? value : string.Format("{0}{1}", value, tp.value);
                    }
                    else
                      AppendPropertyToFeature(FieldName, value, f);
                  }
                  else if (FieldName.Equals("Attributes") && Properties.Settings.Default.ImportUnknownTxtFieldByAppendingToAttributes)
                  {
                    Property tp = args.GetPointAttributesFeaturePropertyElementMethod().Invoke(p);
                    if (tp != null)
                    {
                      tp.value = tp.value == null || tp.value.Trim() == string.Empty ? value : string.Format("{0}{1}", value, tp.value);
                    }
                    else
                      AppendPropertyToFeature(FieldName, value, f);
                  }
                  else
                    AppendPropertyToFeature(FieldName, value, f);

                }
                else
                  throw new System.InvalidCastException("ElementIsNotAPoint");
             
              }
          }
          else
            throw new System.ArgumentNullException("NullElement");
        }
        else
          throw new System.ArgumentException("InvalidFeatureAttributeName");
      }
      catch (Exception)
      {
        throw;
      }
    }

    /// <summary>
    /// Setting a non-null value overrides the settings default; setting null makes the next Append*
    /// call reload it from settings.
    /// </summary>
    public static string AppendedDescriptionDelimiter
    {
      get { return _AppendedDescriptionDelimiter; }
      set { _AppendedDescriptionDelimiter = value; }
    }

    /// <summary>
    /// Adds "FieldName-value" to the point's Description property with the shared delimiter between
    /// entries, creating an empty Description property first if none exists. With delimiter "," and
    /// field "Rod", value "1.8": an empty description becomes ",Rod-1.8" and "TREE" becomes
    /// "TREE,Rod-1.8".
    /// </summary>
    public static void AppendToPointDescriptionFeatureValue(string value, string FieldName, PropertyInfo pi, LandXmlElementBase element, AddValueArgs args)
    {
      try
      {
        if (_AppendedDescriptionDelimiter == null)
          _AppendedDescriptionDelimiter = RallaZo.Properties.Settings.Default.AppendedDescriptionDelimiter;

        if (FieldName != null && FieldName.Trim() != string.Empty)
        {

          if (element != null)
          {
            if (value != null && value.Trim() != string.Empty)
            {
              // we have to figure out if it is a point or a text entity
              CgPoint p = element as CgPoint;

              if (p != null)
              {
                // make sure the point has a feature tag (to hold text field entries)
                Feature f = p.GetFeatureTag();
                if (f == null)
                {
                  SetPointFeatureTag(p);
                  f = p.GetFeatureTag();
                }

                // add the field data with any previous here...
                Property tp = args.GetPointDescriptionFeaturePropertyElementMethod().Invoke(p);
                if (tp == null)
                {
                  AppendPropertyToFeature("Description", "", f);
                  tp = args.GetPointDescriptionFeaturePropertyElementMethod().Invoke(p);
                }
                if (tp != null)
                {
                  string s = string.Format("{0}-{1}", FieldName, value);
                  tp.value = tp.value == null || tp.value.Trim() == string.Empty ? string.Format("{0}{1}{2}", "", _AppendedDescriptionDelimiter, s) : string.Format("{0}{1}{2}", tp.value, _AppendedDescriptionDelimiter, s);
                }
                else
                  throw new System.ArgumentNullException("NullPointDescriptionFeaturePropertyElement");

              }
              else
                throw new System.InvalidCastException("ElementIsNotAPoint");

            }
          }
          else
            throw new System.ArgumentNullException("NullElement");
        }
        else
          throw new System.ArgumentException("InvalidFeatureAttributeName");
      }
      catch (Exception)
      {
        throw;
      }
    }

    /// <summary>
    /// Same steps as the description handler, but aimed at the Comment property through the comment
    /// callback; it uses the same delimiter and the same exception texts.
    /// </summary>
    public static void AppendToPointCommentFeatureValue(string value, string FieldName, PropertyInfo pi, LandXmlElementBase element, AddValueArgs args)
    {
      try
      {
        if (_AppendedDescriptionDelimiter == null)
          _AppendedDescriptionDelimiter = RallaZo.Properties.Settings.Default.AppendedDescriptionDelimiter;

        if (FieldName != null && FieldName.Trim() != string.Empty)
        {

          if (element != null)
          {
            if (value != null && value.Trim() != string.Empty)
            {
              // we have to figure out if it is a point or a text entity
              CgPoint p = element as CgPoint;

              if (p != null)
              {
                // make sure the point has a feature tag (to hold text field entries)
                Feature f = p.GetFeatureTag();
                if (f == null)
                {
                  SetPointFeatureTag(p);
                  f = p.GetFeatureTag();
                }

                // add the field data with any previous here...
                Property tp = args.GetPointCommentFeaturePropertyElementMethod().Invoke(p);
                if (tp == null)
                {
                  AppendPropertyToFeature("Comment", "", f);
                  tp = args.GetPointCommentFeaturePropertyElementMethod().Invoke(p);
                }
                if (tp != null)
                {
                  string s = string.Format("{0}-{1}", FieldName, value);
                  tp.value = tp.value == null || tp.value.Trim() == string.Empty ? string.Format("{0}{1}{2}", "", _AppendedDescriptionDelimiter, s) : string.Format("{0}{1}{2}", tp.value, _AppendedDescriptionDelimiter, s);
                }
                else
                  throw new System.ArgumentNullException("NullPointDescriptionFeaturePropertyElement");

              }
              else
                throw new System.InvalidCastException("ElementIsNotAPoint");

            }
          }
          else
            throw new System.ArgumentNullException("NullElement");
        }
        else
          throw new System.ArgumentException("InvalidFeatureAttributeName");
      }
      catch (Exception)
      {
        throw;
      }
    }

    /// <summary>
    /// Same steps again for the Attributes property through the attributes callback, with the
    /// shared delimiter.
    /// </summary>
    public static void AppendToPointAttributesFeatureValue(string value, string FieldName, PropertyInfo pi, LandXmlElementBase element, AddValueArgs args)
    {
      try
      {
        if (_AppendedDescriptionDelimiter == null)
          _AppendedDescriptionDelimiter = RallaZo.Properties.Settings.Default.AppendedDescriptionDelimiter;

        if (FieldName != null && FieldName.Trim() != string.Empty)
        {
          if (element != null)
          {
            if (value != null && value.Trim() != string.Empty)
            {
              // we have to figure out if it is a point or a text entity
              CgPoint p = element as CgPoint;

              if (p != null)
              {
                // make sure the point has a feature tag (to hold text field entries)
                Feature f = p.GetFeatureTag();
                if (f == null)
                {
                  SetPointFeatureTag(p);
                  f = p.GetFeatureTag();
                }

                // add the field data with any previous here...
                Property tp = args.GetPointAttributesFeaturePropertyElementMethod().Invoke(p);
                if (tp == null)
                {
                  AppendPropertyToFeature("Attributes", "", f);
                  tp = args.GetPointAttributesFeaturePropertyElementMethod().Invoke(p);
                }
                if (tp != null)
                {
                  string s = string.Format("{0}-{1}", FieldName, value);
                  tp.value = tp.value == null || tp.value.Trim() == string.Empty ? string.Format("{0}{1}{2}", "", _AppendedDescriptionDelimiter, s) : string.Format("{0}{1}{2}", tp.value, _AppendedDescriptionDelimiter, s);
                }
                else
                  throw new System.ArgumentNullException("NullPointDescriptionFeaturePropertyElement");

              }
              else
                throw new System.InvalidCastException("ElementIsNotAPoint");

            }
          }
          else
            throw new System.ArgumentNullException("NullElement");
        }
        else
          throw new System.ArgumentException("InvalidFeatureAttributeName");
      }
      catch (Exception)
      {
        throw;
      }
    }

    /// <summary>
    /// A null element throws and a blank value leaves the point untouched, so an existing code is
    /// never cleared here. Otherwise p.code is set from Misc.ExtractFeatureCode(value).
    /// </summary>
    public static void AddPointFeatureCodeValue(string value, string FieldName, PropertyInfo pi, LandXmlElementBase element, AddValueArgs args)
    {
      try
      {
        if (element != null)
        {
          if (value != null && value.Trim() != string.Empty)
          {

            CgPoint p = element as CgPoint;

            if (p != null)
            {
              if (value == null || value.Trim() == string.Empty)
                p.code = string.Empty;
              else
              {
                p.code = RallaZo.Utilities.Misc.ExtractFeatureCode(value);
                
                #region Add the point to the figure if it has been requested.
                // Figure membership is tested only when both callbacks are set, and PointOnFigure
                // is set before the point is handed to the figure callback.
                if (args.GetAddPointToFigureMethod() != null)
                {
                  if (args.GetIsPointOnFigureByFeatureMethod() != null)
                  {
                    if (args.GetIsPointOnFigureByFeatureMethod().Invoke(value, p.code))
                    {
                      p.PointOnFigure = true;
                      args.GetAddPointToFigureMethod().Invoke(value, "", p);
                    }
                  }
                }
                #endregion
              }

            }
            else
              throw new System.InvalidCastException("ElementIsNotAPoint");

          }
        }
        else
          throw new System.ArgumentNullException("NullElement");
      }
      catch (Exception)
      {
        throw;
      }
    }

    /// <summary>
    /// Expects a value of the form "dtm-geometry". Anything that does not split into exactly two
    /// parts on '-' is kept as an "UnknownCaiceAttribute" property on the point's Feature, so
    /// "G-C-1" is kept whole.
    /// </summary>
    public static void AddCaiceAttributeValue(string value, string FieldName, PropertyInfo pi, LandXmlElementBase element, AddValueArgs args)
    {
      try
      {
        if (element != null)
        {
          if (value != null && value.Trim() != string.Empty)
          {

            CgPoint p = element as CgPoint;

            if (p != null)
            {
              string[] parts = value.Split("-".ToCharArray());
              if (parts.Count() != 2)
              {
                Feature f = p.GetFeatureTag();
                if (f == null)
                {
                  SetPointFeatureTag(p);
                  f = p.GetFeatureTag();
                }
                AppendPropertyToFeature("UnknownCaiceAttribute", value, f);
              }
              else
              {
                // set the DTMAttribute from parts.First()
                string dtmCode = parts.First().ToUpper();
                // set the pointGeometry from parts.Last()
                string geometryCode = parts.Last().ToUpper();

                // Only the first letter counts, case-insensitively: F, G, X or U select the DTM
                // attribute, and any other letter, or an empty part, leaves DTMAttribute
                // unchanged. "g-c" gives General and crvElem.
                if (dtmCode.StartsWith("F"))
                  p.DTMAttribute = DTMAttributeType.Fall_Line_Pt;
                else if (dtmCode.StartsWith("G"))
                  p.DTMAttribute = DTMAttributeType.General;
                else if (dtmCode.StartsWith("X"))
                  p.DTMAttribute = DTMAttributeType.Intersection;
                else if (dtmCode.StartsWith("U"))
                  p.DTMAttribute = DTMAttributeType.Undefined;

                // Geometry defaults to stringPt unless the second part starts with C, so "-" (two
                // empty parts) sets stringPt.
                if (geometryCode.StartsWith("C"))
                  p.pointGeometry = pointGeometryType.crvElem;
                else
                  p.pointGeometry = pointGeometryType.stringPt;
              }

              

            }
            else
              throw new System.InvalidCastException("ElementIsNotAPoint");

          }
        }
        else
          throw new System.ArgumentNullException("NullElement");
      }
      catch (Exception)
      {
        throw;
      }
    }

    /// <summary>
    /// Only a null value gets a generated name from the element's GlobalIndex (for example
    /// "Unspecified7"); an empty or whitespace value becomes an empty name after trimming.
    /// </summary>
    public static void AddPointNameValue(string value, string FieldName, PropertyInfo pi, LandXmlElementBase element, AddValueArgs args)
    {
      try
      {
        if (element != null)
        {
          value = value == null ? string.Format("Unspecified{0}", element.GlobalIndex) : value.Trim();

          CgPoint p = element as CgPoint;

          if (p != null)
          {
            p.name = value;
          }
          else
            throw new System.InvalidCastException("ElementIsNotAPoint");

        }
        else
          throw new System.ArgumentNullException("NullElement");
      }
      catch (Exception)
      {
        throw;
      }
    }

    /// <summary>
    /// Does nothing if a tag already exists. A new tag takes the next shared GlobalIndexManager
    /// index, which is 0 after ResetIndex, and copies the point's current name, so the name should
    /// be set before the tag is created.
    /// </summary>
    public static void SetPointFeatureTag(CgPoint p)
    {
      if (p.GetFeatureTag() == null)
      {
        Feature f = new Feature();
        f.GlobalIndex = GlobalIndexManager.GetNextIndex();

        f.name = p.name;
        f.code = "Extended Data";

        p.AddFeatureTag(f);
      }
    }

    /// <summary>
    /// Returns silently when the feature, name or value is null. The Property array is copied into
    /// a list, extended, and written back as a new array; label and value are trimmed, and existing
    /// labels are not checked, so duplicates accumulate.
    /// </summary>
    public static void AppendPropertyToFeature(string Name, string value, Feature feature)
    {
      if (feature != null && Name != null && value != null)
      {
        List<Property> l = feature.Property == null ? new List<Property>() : feature.Property.ToList<Property>();

        Property fp = new Property();
        fp.label = Name.Trim();
        fp.value = value.Trim();

        l.Add(fp);

        feature.Property = l.ToArray();
      }
    }

    #endregion

  }
}
