/*
 * Plugs a survey-data-to-LandXML tool into AutoCAD. The TaldaTroToLxml command hosts a new WPF
 * SurveyDataTranslator control inside a single static PaletteSet that is created on first use and
 * reused afterwards, and any earlier palette with the same name is removed first. Initialize
 * builds a small sample LandXML document and serializes it into memory, ignoring any error.
 * Terminate follows the current user's product registry key down to the active profile's
 * preferences and deletes the two temp files recorded there.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Autodesk.AutoCAD.Runtime;
using Autodesk.AutoCAD.Windows;
using Autodesk.AutoCAD.EditorInput;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.Geometry;
using System.Xml.Serialization;
using System.Xml.Schema;
using RallaZo.UI;
using System.Windows.Forms;
using System.Windows.Forms.Integration;
using System.Drawing;
using System.IO;


namespace RallaZo
{
  /// <summary>
  /// The global extension application.
  /// </summary>
  public class Main : IExtensionApplication
  {
    /// <summary>
    /// Replaced by a new control on every command run; only the latest one is kept.
    /// </summary>
    static object _SurveyDataTranslatorUI = null;

    /// <summary>
    /// Static so the same palette set survives across command runs.
    /// </summary>
    static PaletteSet _TaldaTroPS = null;

    /// <summary>
    /// Passed to the PaletteSet constructor so every creation uses the same identifier.
    /// </summary>
    static string _ToolId = "818678B1-5A3C-4487-930A-1A910CD763C5";

    /// <summary>
    /// IsNew is true only on the call that creates the set; the sizes set here are overridden by
    /// the command each time it runs.
    /// </summary>
    private void MakeTaldaTroPS(out bool IsNew)
    {
      IsNew = false;
      if (_TaldaTroPS == null)
      {
        IsNew = true;
        _TaldaTroPS = new Autodesk.AutoCAD.Windows.PaletteSet
         ("Survey File Conversion Utilities", new System.Guid(_ToolId));
        _TaldaTroPS.Dock = DockSides.None;
        _TaldaTroPS.DockEnabled = DockSides.None;
        _TaldaTroPS.Size = new System.Drawing.Size(670, 440);
        _TaldaTroPS.MinimumSize = new System.Drawing.Size(665,437);
      }

    }

    /// <summary>
    /// Indices are collected first and removed from the highest down, because removing a lower
    /// index would shift the later ones; matches at 1 and 3 are removed as 3, then 1. Requires the
    /// palette set to exist.
    /// </summary>
    private void RemoveExistingPalettes(string PalName) 
    {
      
      List<int> indicies = new List<int>();
        for (int j = 0; j < _TaldaTroPS.Count; j++)
        {
          if (_TaldaTroPS[j].Name == PalName)
          {
            indicies.Add(j);
          }
        }
        indicies.Reverse();
        if (indicies.Count > 0)
        {
          foreach (int i in indicies)
            _TaldaTroPS.Remove(i);
        }
    }

    /// <summary>
    /// NoMultiple keeps the command from being repeated through AutoCAD's MULTIPLE command.
    /// </summary>
    [CommandMethod("TaldaTroToLxml", CommandFlags.NoMultiple)]
    public void TaldaTroToLxml()
    {
      XmlSerializer.FromTypes(new Type[] { typeof(SymeZo.LandXML.LandXML) });

      _SurveyDataTranslatorUI = new UI.SurveyDataTranslator();

      bool NewPS = false;
      string PalName = "Convert Survey Data to LandXML";

      MakeTaldaTroPS(out NewPS);
      // Clears the previous palette of the same name so a rerun shows only one.
      if (!NewPS && _TaldaTroPS.Count > 0)
        RemoveExistingPalettes(PalName);

      RallaZo.UI.SurveyDataTranslator ctrl = (RallaZo.UI.SurveyDataTranslator)_SurveyDataTranslatorUI;
      ctrl.SetParentTitle(PalName);

      System.Windows.Forms.Integration.ElementHost eHost = new System.Windows.Forms.Integration.ElementHost();
      eHost.AutoSize = true;
      eHost.Dock = DockStyle.Fill;
      // The WPF control is hosted through ElementHost because a palette takes a WinForms control.
      eHost.Child = (System.Windows.Controls.UserControl)ctrl;

      _TaldaTroPS.Size = new System.Drawing.Size(290, 293);
      _TaldaTroPS.Add(PalName, eHost);
      _TaldaTroPS.Dock = DockSides.None;
      _TaldaTroPS.DockEnabled = DockSides.None;
      _TaldaTroPS.KeepFocus = true;

      _TaldaTroPS.Visible = true;
      _TaldaTroPS.RecalculateDockSiteLayout();

    }

    /// <summary>
    /// Any exception while building or serializing is swallowed, so loading the extension cannot
    /// fail here.
    /// </summary>
    public void Initialize()
    {
      try 
      {
        System.IO.MemoryStream ms = new System.IO.MemoryStream();
        SymeZo.LandXML.LandXML eleroot = new SymeZo.LandXML.LandXML();

        List<SymeZo.LandXML.LandXmlElementBase> children = new List<SymeZo.LandXML.LandXmlElementBase>();
        SymeZo.LandXML.Application app = new SymeZo.LandXML.Application();
        app.timeStamp = DateTime.Now;

        children.Add(app);

        SymeZo.LandXML.Units units = new SymeZo.LandXML.Units();
        SymeZo.LandXML.Metric metric = new SymeZo.LandXML.Metric();

        metric.angularUnit = SymeZo.LandXML.angularType.DD;
        metric.elevationUnit = SymeZo.LandXML.elevationType.METER;
        metric.linearUnit = SymeZo.LandXML.metLinear.meter;
        metric.areaUnit = SymeZo.LandXML.metArea.squareMeter;
        metric.pressureUnit = SymeZo.LandXML.metPressure.hPascal;
        metric.temperatureUnit = SymeZo.LandXML.metTemperature.C;
        metric.volumeUnit = SymeZo.LandXML.metVolume.cubicMeter;

        units.Item = metric;

        children.Add(units);

        SymeZo.LandXML.CgPoints cgps = new SymeZo.LandXML.CgPoints();

        SymeZo.LandXML.CgPoint cgp = new SymeZo.LandXML.CgPoint();
        cgp.pointGeometry = SymeZo.LandXML.pointGeometryType.stringPt;
        cgp.DTMAttribute = SymeZo.LandXML.DTMAttributeType.General;
        
        cgps.AddPointOrFeature(cgp);

        SymeZo.LandXML.Feature f = new SymeZo.LandXML.Feature();
        f.Property = new SymeZo.LandXML.Property[1]{new SymeZo.LandXML.Property()};
        
        cgps.AddPointOrFeature(f);

        children.Add(cgps);

        SymeZo.LandXML.PlanFeatures pfs = new SymeZo.LandXML.PlanFeatures();


        pfs.AddPlanFeature(new SymeZo.LandXML.PlanFeature());

        children.Add(pfs);


        eleroot.Items = children.ToArray();
        XmlSerializer s = new XmlSerializer(typeof(SymeZo.LandXML.LandXML));
        // The output goes to a memory stream that is never read.
        s.Serialize(ms, eleroot);

        s = null;
      }
      catch (System.Exception) { }
    }

    /// <summary>
    /// Any failure below shows the exception in a message box and skips the remaining deletions.
    /// </summary>
    public void Terminate()
    {
      #region HACK due to AutoCAD Civil3D Error

      string TempFile1 = "TEMP_{4FDEBB31-B171-4A94-8FBA-0C2BA5534D37}.xml";
      string TempFile2 = "TEMP_{A4B823FA-3B3E-4041-AE5C-CCC12C12B6FF}.xml";
      string pname = string.Empty;

      FileInfo f1 = null;
      FileInfo f2 = null;

      string akey = Autodesk.AutoCAD.DatabaseServices.HostApplicationServices.Current.UserRegistryProductRootKey;

      // Takes the first five backslash-separated segments of the product root key; a shorter path
      // throws and ends in the message box.
      string pkey1 = akey.Split(new char[] { '\\' })[0];
      string pkey2 = akey.Split(new char[] { '\\' })[1];
      string pkey3 = akey.Split(new char[] { '\\' })[2];
      string pkey4 = akey.Split(new char[] { '\\' })[3];
      string pkey5 = akey.Split(new char[] { '\\' })[4];
      string pkey6 = "Applications";
      string pkey7 = "Profiles";
      string pkeyProfile = "";
      string pkey8 = "Preferences";
      string pkey9 = "SurveyDataTranslator";
      string pkey10 = "SDT_TempFiles";

      Microsoft.Win32.RegistryKey pkeyRoot1 = null;
      Microsoft.Win32.RegistryKey pkeyRoot2 = null;
      Microsoft.Win32.RegistryKey pkeyRoot3 = null;
      Microsoft.Win32.RegistryKey pkeyRoot4 = null;
      Microsoft.Win32.RegistryKey pkeyRoot5 = null;
      Microsoft.Win32.RegistryKey pkeyRoot6 = null;
      Microsoft.Win32.RegistryKey pkeyRoot7 = null;
      Microsoft.Win32.RegistryKey pkeyRoot8 = null;
      Microsoft.Win32.RegistryKey pkeyRoot9 = null;

      Microsoft.Win32.RegistryKey pkeyRoot = null;


      try
      {
        pkeyRoot = Microsoft.Win32.Registry.CurrentUser;
        pkeyRoot1 = pkeyRoot.OpenSubKey(pkey1);
        pkeyRoot2 = pkeyRoot1.OpenSubKey(pkey2);
        pkeyRoot3 = pkeyRoot2.OpenSubKey(pkey3);
        pkeyRoot4 = pkeyRoot3.OpenSubKey(pkey4);
        pkeyRoot5 = pkeyRoot4.OpenSubKey(pkey5);
        pkeyRoot6 = pkeyRoot5.OpenSubKey(pkey6);
        pkeyRoot7 = pkeyRoot5.OpenSubKey(pkey7);
        // The default value of the Profiles key names the current profile, whose subkey is opened
        // next.
        pkeyProfile = pkeyRoot7.GetValue(string.Empty).ToString();
        pkeyRoot8 = pkeyRoot7.OpenSubKey(pkeyProfile);
        // Opened writable so the two CreateSubKey calls can create the translator keys when
        // missing.
        pkeyRoot9 = pkeyRoot8.OpenSubKey(pkey8, true);
        Microsoft.Win32.RegistryKey pkeyTranslator = pkeyRoot9.CreateSubKey(pkey9);
        Microsoft.Win32.RegistryKey pkeySDT = pkeyTranslator.CreateSubKey(pkey10);

        if (pkeySDT != null)
        {


          // Each temp file's registry value holds its path, falling back to the bare file name,
          // which FileInfo resolves against the current directory; deleting a file that does not
          // exist does not throw.
          pname = (string)pkeySDT.GetValue(TempFile1);
          if (pname == null)
            pname = TempFile1;
          f1 = new FileInfo(pname);
          if (f1 != null)
          {
            f1.Delete();
          }


          pname = (string)pkeySDT.GetValue(TempFile2);
          if (pname == null)
            pname = TempFile2;
          f2 = new FileInfo(pname);
          if (f2 != null)
          {
            f2.Delete();
          }
          
        }

      }
      catch (System.Exception ex)
      {
        System.Windows.Forms.MessageBox.Show(ex.ToString());
        return;
      }

      #endregion

    }
  }
}
