/*
 * A WPF control hosted in AutoCAD that turns survey TXT or MTS files into LandXML and then edits
 * that LandXML against the open survey database. Convert (or Open XML) sets one working LandXML
 * path in both the reset and rename boxes and copies that file to a temp snapshot for Undo All.
 * Check Duplicate Names fills two name dictionaries that persist between clicks until
 * resetDuplicateNameData runs. Update Rename reads those dictionaries, takes a second snapshot for
 * Undo Rename, rewrites the file and then runs the check again. Unit lists from the file, the
 * database and the drawing are rebuilt by initSurveyProjectInfo after each change, and edits are
 * appended to a log beside the file.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Text;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Media;
using Microsoft.Win32;
using System.Windows.Threading;
using System.Threading;

using Autodesk.AutoCAD.ApplicationServices;
using Autodesk.AutoCAD.DatabaseServices;
using System.Xml;

namespace RallaZo.UI
{
    /// <summary>
    /// Interaction logic for SurveyDataTranslator.xaml
    /// </summary>
    public partial class SurveyDataTranslator : UserControl
    {
        /// <summary>
        /// Source of the working folder, survey database names, the current database and the
        /// current drawing's units; every unit list and every duplicate check reads through it.
        /// </summary>
        ProjectSummaryInfo.SurveyProjectInfo m_svpi = null;

        /// <summary>
        /// Fixed file names inside the system temp folder. The first holds the snapshot used by
        /// Undo All and the second the snapshot used by Undo Rename. Each name is also used as a
        /// registry value name by the setRegistryTempFile methods.
        /// </summary>
        private const string m_sXmlFileOrg = "TEMP_{4FDEBB31-B171-4A94-8FBA-0C2BA5534D37}.xml";
        private const string m_sXmlFileTemp = "TEMP_{A4B823FA-3B3E-4041-AE5C-CCC12C12B6FF}.xml";
        private const string _ConvertLabel = "Convert";
        private const string _ViewLogFileLabel = "View Log";

        /// <summary>
        /// Snapshot files and the log file. m_fiXmlOrig stays null until a file has been converted
        /// or opened, and Undo All and deleteTempFiles dereference it without a check.
        /// </summary>
        FileInfo m_fiXmlOrig = null;
        FileInfo m_fiXmlTemp = null;
        FileInfo m_fiLogFile = null;

        /// <summary>
        /// Keyed by the original name of each point or figure found both in the LandXML file and in
        /// the current survey database. The entries survive repeated checks and are dropped only by
        /// resetDuplicateNameData; Update Rename reads them to decide what to rename.
        /// </summary>
        Dictionary<string, NameInfo> m_niDuplicatePoints = new Dictionary<string, NameInfo>();
        Dictionary<string, NameInfo> m_niDuplicateFigures = new Dictionary<string, NameInfo>();

        /// <summary>
        /// Rows bound to the two duplicate list views. They are rebuilt from the dictionaries on
        /// each check.
        /// </summary>
        List<NameInfo> m_listDuplicatePoints = new List<NameInfo>();
        List<NameInfo> m_listDuplicateFigures = new List<NameInfo>();

        /// <summary>
        /// When true, a check skips scanning and listing that category. resetDuplicateNameData sets
        /// both back to false.
        /// </summary>
        bool m_bIsDuplicatePointsChecked = false;
        bool m_bIsDuplicateFiguresChecked = false;
        /// <summary>
        /// Set by the UI thread before queuing the conversion and cleared by the pool thread
        /// afterwards. volatile keeps the UI thread's polling loop reading the current value.
        /// </summary>
        volatile bool m_bConverting = false;
        /// <summary>
        /// Index selected in m_cbRenameOptions, compared against RenameOption values. The default 0
        /// is UseSuffixInteger.
        /// </summary>
        int m_iRenameOption = 0;

        /// <summary>
        /// Database name seen on the previous refresh. A change means the stored duplicate results
        /// belong to another database.
        /// </summary>
        private string m_sCurrentSDB = String.Empty;

        XmlDocument m_xmlDoc_Orig = new XmlDocument();
        XmlDocument m_xmlDoc_Temp = new XmlDocument();

        /// <summary>
        /// _parentTitle is the caption of this control's message boxes. _LastLogFile is the
        /// converter's log path, taken at the 100% progress update.
        /// </summary>
        string _parentTitle = string.Empty;
        string _LastLogFile = string.Empty;

        /// <summary>
        /// The default brush is read from the XAML progress bar so it can be restored after a
        /// finished run recolored the bar.
        /// </summary>
        LinearGradientBrush _DefaultProgressBarBackground;
        LinearGradientBrush _SuccessProgressBarBackground;
        LinearGradientBrush _SuccessWithWarningsProgressBarBackground;
        LinearGradientBrush _ErrorProgressBarBackground;

        /// <summary>
        /// Non-null from the start of a conversion until its 100% progress update. While it is set,
        /// Convert clicks do nothing.
        /// </summary>
        FileConverterBase _fc;
        /// <summary>
        /// Codes used by the pointGeometry reset, rebuilt from the codes text box before each use.
        /// </summary>
        List<string> m_sCodeList = new List<string>();

        /// <summary>
        /// Values are compared with combo box indexes through int casts, so their order must match
        /// the order of the items in m_cbRenameOptions.
        /// </summary>
        enum RenameOption
        {
            UseSuffixInteger,
            UseSuffixString,
            UsePrefixInteger,
            UsePrefixString
        };

        /// <summary>
        /// Builds the control from saved settings and then fills every unit list through
        /// initSurveyProjectInfo. The four import options are tested in order and each true one
        /// overwrites the selection, so the last true setting wins. For example, if both Comment
        /// and Desc are stored true, index 2 is selected.
        /// </summary>
        public SurveyDataTranslator()
        {
            InitializeComponent();

            _DefaultProgressBarBackground = m_pbProgress.Background as LinearGradientBrush;
            _SuccessProgressBarBackground = new LinearGradientBrush(Colors.SkyBlue, Colors.DodgerBlue, 90.0);
            _SuccessWithWarningsProgressBarBackground = new LinearGradientBrush(Colors.Gold, Colors.Goldenrod, 90.0);
            _ErrorProgressBarBackground = new LinearGradientBrush(Colors.Tomato, Colors.Red, 90.0);

            // The field starts out null, so at construction this always creates the project info
            // object.
            if(m_svpi == null)
            {
                m_svpi = new ProjectSummaryInfo.SurveyProjectInfo();
            }

            // initSurveyProjectInfo clears and refills the same combo box at the end of the
            // constructor, so these items are not doubled.
            m_txtWorkingFolder.Text = m_svpi.SvWorkingFolder;

            foreach(string stSdb in m_svpi.SurveyDatabaseNames)
            {
                m_cbSvDatabases.Items.Add(stSdb);
            }

            m_chkExtractMtsFigureFeatureFromName.IsChecked = Properties.Settings.Default.ExtractMtsFigureFeatureFromName;

            if (Properties.Settings.Default.ImportUnknownTxtFieldByAppendingToAttributes)
                m_cmbImportUnknownTXTField.SelectedIndex = 0;

            if (Properties.Settings.Default.ImportUnknownTxtFieldByAppendingToComment)
                m_cmbImportUnknownTXTField.SelectedIndex = 1;

            if (Properties.Settings.Default.ImportUnknownTxtFieldByAppendingToDesc)
                m_cmbImportUnknownTXTField.SelectedIndex = 2;

            if (Properties.Settings.Default.ImportUnknownTxtFieldByCreatingNewField)
                m_cmbImportUnknownTXTField.SelectedIndex = 3;

			m_chkUseLog.IsChecked = Properties.Settings.Default.UseLog;
            // The single-chain box always starts checked, whatever value is saved. Its Click
            // handler writes the setting only when the user clicks it.
            m_chkUseSingleChainForFigureGeometry.IsChecked = true;

            m_txtTextEditor.Text = Properties.Settings.Default.TextEditor;
            // Any stored editor path that no longer exists falls back to notepad.exe. The
            // TextChanged handler then saves that fallback.
            if (m_txtTextEditor.Text != "notepad.exe" && System.IO.File.Exists(m_txtTextEditor.Text) == false)
                m_txtTextEditor.Text = "notepad.exe";

            // Builds the version label. The two cuts at the last comma drop the public key token
            // and then the culture from the assembly's full name, leaving the name and its
            // Version=... part. The DLL's last write date is then appended as ", yyyy/MM/dd".
            var executingAssembly = System.Reflection.Assembly.GetExecutingAssembly();
            System.IO.FileInfo fi = new System.IO.FileInfo(executingAssembly.Location);
            DateTime datetime = fi.LastWriteTime;
            string version = executingAssembly.FullName;
            version = version.Substring(0, version.LastIndexOf(","));
            version = version.Substring(0, version.LastIndexOf(","));
            m_lblVersion.Content = version.Trim() + datetime.ToString(", yyyy/MM/dd");

            initSurveyProjectInfo();
        }

        /// <summary>
        /// Enables the pointGeometry reset only when a LandXML path is set and the codes box holds
        /// something other than line breaks. A box containing only "\r\n\r\n" counts as empty, but
        /// a single space does not.
        /// </summary>
        private void enableUpdateUI()
        {
            if (m_txtCodes.Text.Replace("\r\n", "") == string.Empty || m_txtXmlFileReset.Text == string.Empty)
            {
                m_btnUpdateReset.IsEnabled = false;
            }
            else
            {
                m_btnUpdateReset.IsEnabled = true;
            }
        }

        /// <summary>
        /// Refreshes the database list and the three unit tables shown side by side: the LandXML
        /// file, the current survey database and the current drawing. Any exception is shown in a
        /// message box. The lists that had not yet been rebound keep their previous contents.
        /// </summary>
        private void initSurveyProjectInfo()
        {
            try
            {
                if (m_svpi == null)
                {
                    m_svpi = new ProjectSummaryInfo.SurveyProjectInfo();
                }

                m_txtWorkingFolder.Text = m_svpi.SvWorkingFolder;

                m_cbSvDatabases.Items.Clear();
                foreach (string stSdb in m_svpi.SurveyDatabaseNames)
                {
                    m_cbSvDatabases.Items.Add(stSdb);
                }

                if (m_svpi.CurrentSvDbName != String.Empty)
                {
                    // Only sets the selection when a database is open; otherwise the combo box
                    // keeps whatever it showed before.
                    m_cbSvDatabases.SelectedItem = m_svpi.CurrentSvDbName;
                }

                // Duplicate names were found against the previous database, so a database switch
                // discards them.
                if (m_sCurrentSDB != m_svpi.CurrentSvDbName)
                {
                    m_sCurrentSDB = m_svpi.CurrentSvDbName;
                    resetDuplicateNameData();
                }


                List<Units> units = new List<Units>();

                // A missing or unset LandXML path leaves the file's unit list bound to an empty
                // list.
                if (m_txtXmlFileReset.Text != string.Empty && System.IO.File.Exists(m_txtXmlFileReset.Text))
                {
                    /*
                     * Get the units from the LandXML file
                     */
                    XmlDocument oXmlDoc = new XmlDocument();
                    // Waits in 100 ms steps until the file can be opened exclusively, so a file
                    // still being written by the converter is not read half-written.
                    while (IsFileLocked(new FileInfo(m_txtXmlFileReset.Text)))
                    {
                        Thread.Sleep(100);
                    }
                    oXmlDoc.Load(m_txtXmlFileReset.Text);

                    XmlElement eRoot = oXmlDoc.DocumentElement;
                    XmlElement eCoord = null;
                    XmlElement eUnits = null;
                    XmlElement eMetric = null;
                    XmlElement eImperial = null;

                    // Each child of the root is cast to XmlElement. A comment or other non-element
                    // node throws here, and the outer catch reports it.
                    for (int i = 0; i < eRoot.ChildNodes.Count; i++)
                    {
                        XmlElement eThis = (XmlElement)eRoot.ChildNodes[i];
                        if (eThis.Name == "CoordinateSystem")
                        {
                            eCoord = eThis;
                            break;
                        }
                    }

                    for (int i = 0; i < eRoot.ChildNodes.Count; i++)
                    {
                        XmlElement eThis = (XmlElement)eRoot.ChildNodes[i];
                        if (eThis.Name == "Units")
                        {
                            eUnits = eThis;
                            break;
                        }
                    }

                    if (eUnits != null)
                    {
                        // The loop stops at whichever of Metric or Imperial comes first, so a file
                        // that has both lists only the first.
                        for (int i = 0; i < eUnits.ChildNodes.Count; i++)
                        {
                            XmlElement eThis = (XmlElement)eUnits.ChildNodes[i];
                            if (eThis.Name == "Metric")
                            {
                                eMetric = eThis;
                                break;
                            }
                            else if (eThis.Name == "Imperial")
                            {
                                eImperial = eThis;
                                break;
                            }
                        }
                    }

                    // Only attributes that are present are listed, each as
                    // "CoordinateSystem.<attribute>", in this fixed order.
                    if (eCoord != null)
                    {
                        if (eCoord.HasAttribute("desc"))
                            units.Add(new Units { Property = "CoordinateSystem.desc", Value = eCoord.GetAttribute("desc") });
                        if (eCoord.HasAttribute("name"))
                            units.Add(new Units { Property = "CoordinateSystem.name", Value = eCoord.GetAttribute("name") });
                        if (eCoord.HasAttribute("epsgCode"))
                            units.Add(new Units { Property = "CoordinateSystem.epsgCode", Value = eCoord.GetAttribute("epsgCode") });
                        if (eCoord.HasAttribute("ocgWktCode"))
                            units.Add(new Units { Property = "CoordinateSystem.ocgWktCode", Value = eCoord.GetAttribute("ocgWktCode") });
                        if (eCoord.HasAttribute("horizontalDatum"))
                            units.Add(new Units { Property = "CoordinateSystem.horizontalDatum", Value = eCoord.GetAttribute("horizontalDatum") });
                        if (eCoord.HasAttribute("verticalDatum"))
                            units.Add(new Units { Property = "CoordinateSystem.verticalDatum", Value = eCoord.GetAttribute("verticalDatum") });
                        if (eCoord.HasAttribute("ellipsoidName"))
                            units.Add(new Units { Property = "CoordinateSystem.ellipsoidName", Value = eCoord.GetAttribute("ellipsoidName") });
                        if (eCoord.HasAttribute("horizontalCoordinateSystemName"))
                            units.Add(new Units { Property = "CoordinateSystem.horizontalCoordinateSystemName", Value = eCoord.GetAttribute("horizontalCoordinateSystemName") });
                        if (eCoord.HasAttribute("geocentricCoordinateSystemName"))
                            units.Add(new Units { Property = "CoordinateSystem.geocentricCoordinateSystemName", Value = eCoord.GetAttribute("geocentricCoordinateSystemName") });
                        if (eCoord.HasAttribute("fileLocation"))
                            units.Add(new Units { Property = "CoordinateSystem.fileLocation", Value = eCoord.GetAttribute("fileLocation") });
                        if (eCoord.HasAttribute("rotationAngle"))
                            units.Add(new Units { Property = "CoordinateSystem.rotationAngle", Value = eCoord.GetAttribute("rotationAngle") });
                        if (eCoord.HasAttribute("datum"))
                            units.Add(new Units { Property = "CoordinateSystem.datum", Value = eCoord.GetAttribute("datum") });
                        if (eCoord.HasAttribute("fittedCoordinateSystem"))
                            units.Add(new Units { Property = "CoordinateSystem.fittedCoordinateSystem", Value = eCoord.GetAttribute("fittedCoordinateSystem") });
                        if (eCoord.HasAttribute("goegraphicCoordinateSystemName"))
                            units.Add(new Units { Property = "CoordinateSystem.goegraphicCoordinateSystemName", Value = eCoord.GetAttribute("goegraphicCoordinateSystemName") });
                        if (eCoord.HasAttribute("projectedCoordinateSystemName"))
                            units.Add(new Units { Property = "CoordinateSystem.projectedCoordinateSystemName", Value = eCoord.GetAttribute("projectedCoordinateSystemName") });
                    }
                    else
                    {
                        // A placeholder row makes it visible when the file has no CoordinateSystem
                        // element.
                        units.Add(new Units { Property = "CoordinateSystem", Value = "<None>" });
                    }

                    if (eUnits != null && eMetric != null)
                    {
                        if (eMetric.HasAttribute("areaUnit"))
                            units.Add(new Units { Property = "Units.Metric.areaUnit", Value = eMetric.GetAttribute("areaUnit") });
                        if (eMetric.HasAttribute("linearUnit"))
                            units.Add(new Units { Property = "Units.Metric.linearUnit", Value = eMetric.GetAttribute("linearUnit") });
                        if (eMetric.HasAttribute("volumeUnit"))
                            units.Add(new Units { Property = "Units.Metric.volumeUnit", Value = eMetric.GetAttribute("volumeUnit") });
                        if (eMetric.HasAttribute("tempuratureUnit"))
                            units.Add(new Units { Property = "Units.Metric.tempuratureUnit", Value = eMetric.GetAttribute("tempuratureUnit") });
                        if (eMetric.HasAttribute("pressureUnit"))
                            units.Add(new Units { Property = "Units.Metric.pressureUnit", Value = eMetric.GetAttribute("pressureUnit") });
                    }

                    if (eUnits != null && eImperial != null)
                    {
                        if (eImperial.HasAttribute("areaUnit"))
                            units.Add(new Units { Property = "Units.Imperial.areaUnit", Value = eImperial.GetAttribute("areaUnit") });
                        if (eImperial.HasAttribute("linearUnit"))
                            units.Add(new Units { Property = "Units.Imperial.linearUnit", Value = eImperial.GetAttribute("linearUnit") });
                        if (eImperial.HasAttribute("volumeUnit"))
                            units.Add(new Units { Property = "Units.Imperial.volumeUnit", Value = eImperial.GetAttribute("volumeUnit") });
                        if (eImperial.HasAttribute("tempuratureUnit"))
                            units.Add(new Units { Property = "Units.Imperial.tempuratureUnit", Value = eImperial.GetAttribute("tempuratureUnit") });
                        if (eImperial.HasAttribute("pressureUnit"))
                            units.Add(new Units { Property = "Units.Imperial.pressureUnit", Value = eImperial.GetAttribute("pressureUnit") });
                    }

                    if (eUnits == null)
                    {
                        units.Add(new Units { Property = "Units", Value = "<Units element missing in LandXML file>" });
                    }
                }
                m_lvXmlUnits.ItemsSource = units;

                /*
                 * Get the units from the current survey database
                 */
                List<Units> sdbUnits = new List<Units>();
                // Database units are listed only when a database is open. Otherwise the middle
                // table is bound to an empty list.
                if (m_svpi.CurrentSvDbName != String.Empty)
                {
                    ProjectSummaryInfo.SurveyDatabase cursdb = m_svpi.CurrentSvDb;
                    sdbUnits.Add(new Units { Property = "CoordinateZone", Value = cursdb.Zone });
                    sdbUnits.Add(new Units { Property = "Distance", Value = cursdb.xml.GetAttribute("DistanceUnit") });
                    sdbUnits.Add(new Units { Property = "Angle", Value = cursdb.xml.GetAttribute("AngleUnit") });
                    sdbUnits.Add(new Units { Property = "Direction", Value = cursdb.xml.GetAttribute("DirectionUnit") });
                    sdbUnits.Add(new Units { Property = "Tempurature", Value = cursdb.xml.GetAttribute("TempuratureUnit") });
                    sdbUnits.Add(new Units { Property = "Pressure", Value = cursdb.xml.GetAttribute("PressureUnit") });
                }
                m_lvSdbUnits.ItemsSource = sdbUnits;

                /*
                 * Get the units from the drawing
                 */
                List<Units> dwgUnits = new List<Units>();
                // Drawing units are always listed, read from the current drawing through the
                // project info.
                ProjectSummaryInfo.Drawing dwg = m_svpi.CurrentDwg;
                dwgUnits.Add(new Units { Property = "Units and Zone.Drawing units", Value = dwg.DrawingUnits });
                dwgUnits.Add(new Units { Property = "Units and Zone.Angular units", Value = dwg.AngularUnits });
                dwgUnits.Add(new Units { Property = "Units and Zone.Imperial to Metric conversion", Value = dwg.ImperialToMetricConversion });
                dwgUnits.Add(new Units { Property = "Units and Zone.Zone", Value = dwg.CoordinateZone });
                dwgUnits.Add(new Units { Property = "Ambient Settings.Time", Value = dwg.TimeUnit });
                dwgUnits.Add(new Units { Property = "Ambient Settings.Distance", Value = dwg.DistanceUnit });
                dwgUnits.Add(new Units { Property = "Ambient Settings.Dimension", Value = dwg.DimensionUnit });
                dwgUnits.Add(new Units { Property = "Ambient Settings.Coordinate", Value = dwg.CoordinateUnit });
                dwgUnits.Add(new Units { Property = "Ambient Settings.Elevation", Value = dwg.ElevationUnit });
                dwgUnits.Add(new Units { Property = "Ambient Settings.Area", Value = dwg.AreaUnit });
                dwgUnits.Add(new Units { Property = "Ambient Settings.Volume", Value = dwg.VolumeUnit });
                dwgUnits.Add(new Units { Property = "Ambient Settings.Angle", Value = dwg.AngleUnit });
                dwgUnits.Add(new Units { Property = "Ambient Settings.Direction", Value = dwg.DirectionUnit });
                dwgUnits.Add(new Units { Property = "Ambient Settings.Direction Measurement Type", Value = dwg.DirectionMeasurementType });
                dwgUnits.Add(new Units { Property = "Ambient Settings.Lat Long", Value = dwg.LatLongUnit });
                dwgUnits.Add(new Units { Property = "Ambient Settings.Station", Value = dwg.StationUnit });
                dwgUnits.Add(new Units { Property = "Ambient Settings.Acceleration", Value = dwg.AccelerationUnit });
                dwgUnits.Add(new Units { Property = "Ambient Settings.Pressure", Value = dwg.PressureUnit });
                m_lvDwgUnits.ItemsSource = dwgUnits;
            }
            catch (System.Exception ex)
            {
                System.Windows.MessageBox.Show(ex.ToString());
            }
        }

        /// <summary>
        /// Called by the host to set the caption used by this control's message boxes.
        /// </summary>
        public void SetParentTitle(string title)
        {
            _parentTitle = title;
        }

        /// <summary>
        /// Starts a conversion on the thread pool and then, once it has finished, takes the Undo
        /// All snapshot of the new file. A click while _fc is still set does nothing. A missing
        /// source file aborts the click, and overwriting an existing destination needs
        /// confirmation; the prompt defaults to Cancel.
        /// </summary>
        private void m_btnConvert_Click(object sender, RoutedEventArgs e)
        {
			MessageBoxResult result = MessageBoxResult.OK;
            ClearProgress();
            if (_fc == null)
            {
                if (System.IO.File.Exists(m_txtSrcFile.Text).Equals(false))
                {
                    System.Windows.MessageBox.Show("Please choose a source file", "File not Selected", System.Windows.MessageBoxButton.OK,
                           System.Windows.MessageBoxImage.Asterisk, System.Windows.MessageBoxResult.OK,
                            System.Windows.MessageBoxOptions.None);
                    result = MessageBoxResult.Cancel;
                }
                else if (System.IO.File.Exists(m_txtDestFile.Text))
                {
                    result = System.Windows.MessageBox.Show("Overwrite existing file?", "Confirm",
                        MessageBoxButton.OKCancel, MessageBoxImage.Question, MessageBoxResult.Cancel,
                        MessageBoxOptions.None);
                }
                else
                {
                    result = MessageBoxResult.OK;
                }

                if (result == MessageBoxResult.OK)
                {
                    // Writes a line break to the AutoCAD command line ahead of the converter's
                    // echoed messages.
                    Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.Editor.WriteMessage(" \r\n");
                    ClearProgress();

                    m_btnConvert.IsEnabled = false;

                    // An empty first survey group becomes "All" before it is handed to the
                    // converter.
                    if (txtGrp1.Text.Trim().Length == 0) txtGrp1.Text = "All";

                    // Any second group text containing "<zone>" in any case is cleared for TXT
                    // input and normalized to lower-case "<zone>" for MTS input. For example, "My
                    // <Zone>" becomes "" for TXT and "<zone>" for MTS.
                    if (m_cmbSrcFormat.SelectedItem == m_cbiTxt)
                    {
                        if (txtGrp2.Text.ToUpper().Contains("<ZONE>")) txtGrp2.Text = "";
                        _fc = new RallaZo.Txt.TxtFileConverter();
                    }
                    else
                    {
                        _fc = new RallaZo.Mts.MtsFileConverter();
                        if (txtGrp2.Text.ToUpper().Contains("<ZONE>")) txtGrp2.Text = "<zone>";
                    }

                    // The destination's last write time before the run is the baseline for telling
                    // whether the converter wrote the file. For a missing file this is the fixed
                    // placeholder time the framework returns.
                    DateTime destWritten = System.IO.File.GetLastWriteTimeUtc(m_txtDestFile.Text);
                    m_bConverting = true;
                    // All inputs are copied from the controls into the state object now, so the
                    // worker reads no UI controls. Progress goes back through
                    // UpdateProgressBarFromAlternateThread.
                    ThreadPool.QueueUserWorkItem(new WaitCallback(ConvertFileWorkItem),
                        new ConvertFileWorkItemState(_fc, m_txtSrcFile.Text, m_txtDestFile.Text, txtGrp1.Text, txtGrp2.Text, m_cmbName.SelectedIndex, UpdateProgressBarFromAlternateThread));

                    // Both editing tabs now point at the destination, and the reset button's state
                    // is recomputed for the new path.
                    m_txtXmlFileReset.Text = m_txtDestFile.Text;
                    m_txtXmlFileRename.Text = m_txtDestFile.Text;
                    enableUpdateUI();

                    // The file is read once the conversion has ended; a failed conversion writes none.
                    while (m_bConverting)
                    {
                        // Blocks this handler in 100 ms steps until ConvertFileWorkItem clears
                        // m_bConverting.
                        Thread.Sleep(100);
                    }
                    // An unchanged write time ends the handler here, with no snapshot, no unit
                    // refresh and no log entry.
                    if (System.IO.File.GetLastWriteTimeUtc(m_txtXmlFileReset.Text) == destWritten) return;

                    // Snapshot first, so Undo All restores the file exactly as the converter wrote
                    // it. The following steps refresh the unit tables, drop stale duplicate
                    // results and start the log.
                    createTempFile_Orig();

                    initSurveyProjectInfo();
                    resetDuplicateNameData();
                    createLogFile("LandXML file created");

                    // Nothing has been edited yet, so there is nothing for Undo All to restore.
                    m_btnUndoAll.IsEnabled = false;
                }
            }
        }

        /// <summary>
        /// Opens the converter's log through its shell file association. Any failure is reported on
        /// the AutoCAD command line and disables the button.
        /// </summary>
        private void m_btnViewLog_Click(object sender, RoutedEventArgs e)
        {
            try
            {
                if (_LastLogFile != null && System.IO.File.Exists(_LastLogFile))
                {
                    System.Diagnostics.Process.Start(_LastLogFile);
                }
            }
            catch (Exception)
            {
                Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.Editor.WriteMessage(String.Format("Unable to display log file: {0}\r\n", (_LastLogFile == null || _LastLogFile.Trim() == String.Empty ? "N/A" : _LastLogFile)));
                // Send ESC to AutoCAD
                Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.SendStringToExecute(System.Convert.ToString(System.Convert.ToChar(27)), true, false, false);
                m_btnViewLog.IsEnabled = false;
            }
        }

        /// <summary>
        /// Copies the working LandXML file into the temp folder under the fixed Undo All name,
        /// overwriting any earlier snapshot. It then loads the copy and records its path in the
        /// registry. Convert and Open XML call this once per file.
        /// </summary>
        private void createTempFile_Orig()
        {
            FileInfo fiXml = new FileInfo(m_txtXmlFileReset.Text);
            string sTemp = System.IO.Path.GetTempPath();

            m_fiXmlOrig = new FileInfo(sTemp + "\\" + m_sXmlFileOrg);
            fiXml.CopyTo(m_fiXmlOrig.FullName, true);

            m_xmlDoc_Orig.Load(m_fiXmlOrig.FullName);

            while (IsFileLocked(m_fiXmlOrig))
            {
                Thread.Sleep(100);
            }

            setRegistryTempFile_Orig();
        }

        /// <summary>
        /// Copies the working file to the Undo Rename snapshot just before a rename rewrites it, so
        /// Undo Rename restores the state before the latest rename only. It reads the reset box,
        /// which Convert and Open XML always set to the same path as the rename box.
        /// </summary>
        private void createTempFile_Temp()
        {
            FileInfo fiXml = new FileInfo(m_txtXmlFileReset.Text);
            string sTemp = System.IO.Path.GetTempPath();

            m_fiXmlTemp = new FileInfo(sTemp + "\\" + m_sXmlFileTemp);
            fiXml.CopyTo(m_fiXmlTemp.FullName, true);

            m_xmlDoc_Temp.Load(m_fiXmlTemp.FullName);

            while (IsFileLocked(m_fiXmlTemp))
            {
                Thread.Sleep(100);
            }

            setRegistryTempFile_Temp();
        }

        /// <summary>
        /// The log sits beside the LandXML file with ".log" added, for example "site.xml" gives
        /// "site.xml.log". The append flag keeps earlier runs, and each line ends with ":" and the
        /// local time.
        /// </summary>
        private void createLogFile(string sLine)
        {
            try
            {
                m_fiLogFile = new FileInfo(m_txtXmlFileReset.Text + ".log");
                StreamWriter sw = new StreamWriter(m_fiLogFile.FullName, true);
                sw.WriteLine(sLine + ":" + System.DateTime.Now.ToString());
                sw.Close();
                m_btnLogFile.IsEnabled = true;
            }
            catch (System.Exception ex)
            {
                System.Windows.MessageBox.Show(ex.ToString());
            }
        }

        /// <summary>
        /// Falls back to createLogFile when no log has been chosen yet or the chosen file is gone.
        /// That call writes this line itself, which is why the method returns right after it.
        /// </summary>
        private void appendLogFile(string sLine)
        {
            try
            {
                if (m_fiLogFile == null || !m_fiLogFile.Exists)
                {
                    createLogFile(sLine);
                    return;
                }

                m_btnLogFile.IsEnabled = true;
                StreamWriter sw = new StreamWriter(m_fiLogFile.FullName, true);
                sw.WriteLine(sLine + ":" + System.DateTime.Now.ToString());
                sw.Close();
            }
            catch (System.Exception ex)
            {
                System.Windows.MessageBox.Show(ex.ToString());
            }
        }

        /// <summary>
        /// New collections are created instead of cleared ones so the list views receive fresh
        /// ItemsSource objects. The check flags fall back to false, so the next check scans the
        /// file again.
        /// </summary>
        private void resetDuplicateNameData()
        {
            m_bIsDuplicateFiguresChecked = false;
            m_bIsDuplicatePointsChecked = false;
            m_listDuplicateFigures = new List<NameInfo>();
            m_listDuplicatePoints = new List<NameInfo>();
            m_lvDuplicatePointNames.ItemsSource = m_listDuplicatePoints;
            m_lvDuplicateFigureNames.ItemsSource = m_listDuplicateFigures;
            m_niDuplicateFigures = new Dictionary<string, NameInfo>();
            m_niDuplicatePoints = new Dictionary<string, NameInfo>();
            m_xmlDoc_Temp = new XmlDocument();
        }

        /// <summary>
        /// Reports whether the file cannot be opened for exclusive read/write. Callers loop on it
        /// until a file the converter or a copy is still writing becomes free. Because the file
        /// must exist, these loops also keep waiting while the file is missing. An access-denied
        /// error is not an IOException and reaches the caller as an exception.
        /// </summary>
        private bool IsFileLocked(FileInfo file)
        {
            FileStream stream = null;

            try
            {
                stream = file.Open(FileMode.Open, FileAccess.ReadWrite, FileShare.None);
            }
            catch (IOException)
            {
                //the file is unavailable because it is:
                //still being written to
                //or being processed by another thread
                //or does not exist (has already been processed)
                return true;
            }
            finally
            {
                if (stream != null)
                    stream.Close();
            }

            //file is not locked
            return false;
        }

        /// <summary>
        /// Runs on a pool thread. It clears m_bConverting after the converter returns, which
        /// releases the polling loop in the Convert click.
        /// </summary>
        private void ConvertFileWorkItem(object state)
        {
            ConvertFileWorkItemState convertFileState = state as ConvertFileWorkItemState;
            if (convertFileState != null)
            {
                convertFileState.FileConverter.ConvertFile(convertFileState.SrcFilename, convertFileState.XmlFilename, convertFileState.SurveyGroup1, convertFileState.SurveyGroup2, convertFileState.NameOption, convertFileState.UpdateProgressBarCallback);
            }
            else
            {
                // A state object of the wrong type is reported as a finished run with an error, so
                // the bar turns red and Convert is re-enabled.
                UpdateProgressBarFromAlternateThread(100, "Failure To Start", true, true);
            }
            m_bConverting = false;
        }

        /// <summary>
        /// Update progress bar on UI thread
        /// </summary>
        /// <param name="PercentComplete">Percent of task done</param>
        /// <param name="Message">Message to display in progress bar</param>
        /// <param name="EchoInAcad">Display message in Autocad command window when Message specified</param>
        /// <param name="Err">Indicates that file conversion did not complete due to error</param>
        private void UpdateProgressBar(double PercentComplete, string Message, bool EchoInAcad, bool Err)
        {
            if (PercentComplete < m_pbProgress.Minimum)
            {
                PercentComplete = m_pbProgress.Minimum;
            }
            else if (PercentComplete > m_pbProgress.Maximum)
            {
                PercentComplete = m_pbProgress.Maximum;
            }

            // Any update below 100% restores the default brush left over from the previous outcome
            // color.
            if (PercentComplete < m_pbProgress.Maximum && m_pbProgress.Background != _DefaultProgressBarBackground)
                m_pbProgress.Background = _DefaultProgressBarBackground;

            if (PercentComplete == m_pbProgress.Minimum) // 0%
            {
                m_pbProgress.Visibility = Visibility.Visible;
            }
            else if (PercentComplete == m_pbProgress.Maximum) // 100%
            {
                // Red on error, blue when the converter reports no warnings, gold otherwise.
                m_pbProgress.Background = Err? _ErrorProgressBarBackground : (_fc != null && !_fc.WarningsGenerated())? _SuccessProgressBarBackground : _SuccessWithWarningsProgressBarBackground;
                _LastLogFile = _fc.GetLogFileName();
            }

            m_pbProgress.Value = PercentComplete < m_pbProgress.Maximum ?
                (m_pbProgress.Maximum - m_pbProgress.Minimum) * (PercentComplete / 100.0) :
                m_pbProgress.Minimum;

            // Blank or null messages clear the tooltip instead of showing empty text.
            m_pbProgress.ToolTip = (Message == null || Message.Trim() == String.Empty ? null : Message);

            if(EchoInAcad && Message != null && Message.Trim() != String.Empty)
            {
                Message += "\r\n";
                Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.Editor.WriteMessage(Message);
            }

            // Clearing _fc is what lets the next Convert click start a run. View Log is offered
            // only when the converter named a log file and logging is turned on.
            if(PercentComplete == m_pbProgress.Maximum) // 100%
            {
                _fc = null;
                m_btnConvert.IsEnabled = true;
                if (_LastLogFile != null && _LastLogFile.Trim() != String.Empty && Properties.Settings.Default.UseLog)
                {
                    m_btnViewLog.IsEnabled = true;
                }
                // Send ESC to AutoCAD
                Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.SendStringToExecute(System.Convert.ToString(System.Convert.ToChar(27)), true, false, false);
            }
        }

        private delegate void ConvertFileWorkItemDelegate(object state);

        /// <summary>
        /// Wrapper method called from alternate thread to update progress bar on UI thread
        /// </summary>
        /// <param name="PercentComplete">Percent of task done</param>
        /// <param name="Message">Message to display in progress bar</param>
        /// <param name="EchoInAcad">Display message in Autocad command window when Message specified</param>
        /// <param name="Err">Indicates that file conversion did not complete due to error</param>
        private void UpdateProgressBarFromAlternateThread(double PercentComplete, string Message, bool EchoInAcad, bool Err)
        {
            // This method called by thread created by QueueUserWorkItem.  Since it is not
            // the main thread that created the UI, need to use Dispatcher rather than referencing 
            // the progress bar directly.

            this.Dispatcher.BeginInvoke(new FileConverterBase.UpdateProgressBarDelegate(UpdateProgressBar), new object[] { PercentComplete, Message, EchoInAcad, Err });
        }

        /// <summary>
        /// Opens HKCU\Software for writing and creates (or opens) a vendor key and a tool key
        /// beneath it. The tool key is returned open and must be closed through closeKey. Any
        /// failure closes the parent keys and returns null.
        /// </summary>
        Microsoft.Win32.RegistryKey createKey()
        {
            Microsoft.Win32.RegistryKey topKey = null;
            Microsoft.Win32.RegistryKey usrKey = null;
            Microsoft.Win32.RegistryKey newKey = null;

            try
            {
                topKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("Software", true);
                usrKey = topKey.CreateSubKey("PribeNia");
                newKey = usrKey.CreateSubKey("Survey Data Translator");

                usrKey.Close();
                topKey.Close();
            }
            catch (Exception)
            {
                if (usrKey != null)
                {
                    usrKey.Close();
                }
                if (topKey != null)
                {
                    topKey.Close();
                }
                newKey = null;
            }

            return newKey;
        }

        /// <summary>
        /// Returns "" when the key is null, the value is missing or reading it throws, so callers
        /// never receive null.
        /// </summary>
        string readKey(Microsoft.Win32.RegistryKey key, string keyname)
        {
            string keyvalue = "";

            if (key != null)
            {
                try
                {
                    object value = key.GetValue(keyname);
                    if (value != null)
                    {
                        keyvalue = value.ToString();
                    }
                }
                catch (Exception)
                {
                }
            }
            return keyvalue;
        }

        /// <summary>
        /// Write errors and a null key are ignored without any report.
        /// </summary>
        void writeKey(Microsoft.Win32.RegistryKey key, string keyname, string keyvalue)
        {
            if (key != null)
            {
                try
                {
                    key.SetValue(keyname, keyvalue);
                }
                catch (Exception)
                {
                }
            }
        }

        /// <summary>
        /// Closes the key and ignores a null key or a failure to close.
        /// </summary>
        void closeKey(Microsoft.Win32.RegistryKey key)
        {
            if (key != null)
            {
                try
                {
                    key.Close();
                }
                catch (Exception)
                {
                }
            }
        }

        /// <summary>
        /// Reports whether any line of the source file contains "&gt;&gt;", stopping at the first
        /// match. An unreadable file counts as having no inline headers.
        /// </summary>
        bool CheckInlineHeaders()
        {
            bool bInlineHeaders = false;

            try
            {
                StreamReader sr = new StreamReader(m_txtSrcFile.Text);
                while (!sr.EndOfStream)
                {
                    bInlineHeaders = sr.ReadLine().Contains(">>");
                    if (bInlineHeaders)
                        break;
                }
                sr.Close();
            }
            catch
            {

            }

            return bInlineHeaders;
        }

        /// <summary>
        /// Rewrites a source file whose lines carry "FC&gt;&gt;Name,Value" attribute pairs into a
        /// CSV where each run of points is preceded by its own header row. The result goes to the
        /// same path with the last extension replaced by ".hdr.txt", for example "pts.txt" gives
        /// "pts.hdr.txt". On success the source box switches to that file; on any error it is
        /// cleared.
        /// </summary>
        void ConvertInlineHeaders()
        {
            StreamReader sr = null;
            StreamWriter sf = null;

            string cDefHdr = "PointName,Northing,Easting,Elevation,Description";
            string cNewHdr = "";
            string cHdr = "";

            string cOnePoint = "";

            string cAttributeName = "";
            string cAttributeValue = "";

            string[] arrayAttrib;

            string sHdrTextFile = m_txtSrcFile.Text;
            int linenumber = 0;
            bool MessageDisplayed1 = false;
            bool MessageDisplayed2 = false;

            try
            {
                sHdrTextFile = sHdrTextFile.Substring(0, sHdrTextFile.LastIndexOf(".")) + ".hdr.txt";
                sr = new StreamReader(m_txtSrcFile.Text);
                sf = new StreamWriter(sHdrTextFile);

                while (!sr.EndOfStream)
                {
                    cOnePoint = sr.ReadLine();
                    linenumber++;
                    cHdr = cDefHdr;

                    // Job lines such as "JOB:..." are blanked here and then skipped by the
                    // empty-line check below.
                    if (cOnePoint.ToUpper().StartsWith("JOB:"))
                    {
                        cOnePoint = "";
                    }
                    else if (cOnePoint.Contains(">>"))
                    {
                        arrayAttrib = cOnePoint.Split(',');
                        // Only lines with more than six fields are reshaped. The first five fields
                        // stay, then name/value pairs follow. For example,
                        // "1,100,200,10,FC,FC>>Size,12,FC>>Type,Oak" becomes
                        // "1,100,200,10,FC,12,Oak" under the header
                        // "PointName,Northing,Easting,Elevation,Description,Size,Type". Shorter
                        // lines pass through unchanged under the default header.
                        if (arrayAttrib.GetUpperBound(0) > 5) // ex. 1. 1,PointName, FC>>AttribName1,Value1, FC>>AttribName2,Value2
                        {
                            cOnePoint = String.Format("{0},{1},{2},{3},{4}", arrayAttrib[0], arrayAttrib[1], arrayAttrib[2], arrayAttrib[3], arrayAttrib[4]);
                            for (int i = 5; i <= arrayAttrib.GetUpperBound(0); i = i + 2)
                            {
                                // A name with no value after it ends the line's pairs. The first
                                // such line is reported once, and later ones are dropped without a
                                // message.
                                if (i + 1 > arrayAttrib.GetUpperBound(0))
                                {
                                    if (!MessageDisplayed1)
                                    {
                                        System.Windows.MessageBox.Show(String.Format("Unexpected format on Line {0}, expecting odd number of columns. Similar errors on remaining lines will not be displayed. Last column on this and similar lines is ignored.", linenumber), _parentTitle, System.Windows.MessageBoxButton.OK);
                                    }
                                    MessageDisplayed1 = true;
                                    break;
                                }

                                cAttributeName = arrayAttrib[i];
                                cAttributeValue = arrayAttrib[i + 1];

                                // A column in a name position without ">>" ends parsing for the
                                // rest of that line, and only the first occurrence is reported.
                                if (!cAttributeName.Contains(">>"))
                                {
                                    if (!MessageDisplayed2)
                                    {
                                        System.Windows.MessageBox.Show(String.Format("Unexpected format, expecting attribute name on Line {0}, Column {1}. Attribute name should follow the format FC>>Name. Similar errors on remaining lines will not be displayed. Remaining columns on this and similar lines are ignored.", linenumber, i + 1), _parentTitle, System.Windows.MessageBoxButton.OK);
                                    }
                                    MessageDisplayed2 = true;
                                    break;
                                }

                                // Keeps the text after the first ">>", so "FC>>Size" gives "Size".
                                cAttributeName = cAttributeName.Substring(cAttributeName.IndexOf(">>") + 2);

                                cHdr = cHdr + "," + cAttributeName;
                                cOnePoint = cOnePoint + "," + cAttributeValue;
                            }
                        }
                    }

                    // Blank lines are skipped and do not change the last written header.
                    if (cOnePoint.Trim().Length > 0)
                    {
                        // A header is written only when it differs from the last one written. For
                        // example, three consecutive points with Size and Type share one header
                        // row, and a following plain point gets the default header again.
                        if (!cNewHdr.Equals(cHdr))
                        {
                            sf.WriteLine(cHdr);
                            cNewHdr = cHdr;
                        }
                        sf.WriteLine(cOnePoint);
                    }
                }

                System.Windows.MessageBox.Show("Input file has been converted to the required format with .hdr.txt extension", _parentTitle, MessageBoxButton.OK, MessageBoxImage.Asterisk);

                m_txtSrcFile.Text = sHdrTextFile; 
            }
            catch
            {
                MessageBox.Show("File error - error converting input file to required format", _parentTitle, MessageBoxButton.OK, MessageBoxImage.Error);   
                m_txtSrcFile.Text = ""; 
            }
            finally
            {
                // Closing can fail too, for example when flushing the writer. That failure is
                // reported the same way and also clears the source box.
                try
                {
                    if (sr != null) sr.Close();
                    if (sf != null) sf.Close();
                }
                catch
                {
                    MessageBox.Show("File error - error converting input file to required format", _parentTitle, MessageBoxButton.OK, MessageBoxImage.Error);
                    m_txtSrcFile.Text = "";
                }
            }
        }

        /// <summary>
        /// Picks the source file, converting it to the .hdr.txt form first when it has inline
        /// "FC&gt;&gt;" headers, and proposes a destination next to it. Setting the text boxes also
        /// fires their TextChanged handlers, which clear the progress bar.
        /// </summary>
        private void m_btnSrcFile_Click(object sender, RoutedEventArgs e)
        {
            ClearProgress();
            // Create an OpenFileDialog
            OpenFileDialog dlg = new OpenFileDialog();

            // Set filter for file extension and default file extension
            dlg.Filter = GetOpenFileDialogFilter();

            // Display OpenFileDialog by calling ShowDialog method
            bool result = (bool)dlg.ShowDialog();

            // Get the selected file name
            if (result == true)
            {
                m_txtSrcFile.Text = dlg.FileName;

                if (CheckInlineHeaders())
                {
                    ConvertInlineHeaders();
                }

                // ".hdr.txt" is eight characters, so "pts.hdr.txt" gives "pts.xml". Other names
                // lose only their last extension, so "pts.txt" also gives "pts.xml".
                if (m_txtSrcFile.Text.ToUpper().EndsWith(".HDR.TXT"))
                    m_txtDestFile.Text = String.Format("{0}.xml", m_txtSrcFile.Text.Substring(0, m_txtSrcFile.Text.Length - 8));
                else
                    m_txtDestFile.Text = String.Format("{0}.xml", m_txtSrcFile.Text.Substring(0, m_txtSrcFile.Text.LastIndexOf('.')));

                // Update Control state
                this.InvalidateVisual();
                // A new source invalidates earlier edit results. The editing paths are cleared, so
                // renaming or resetting needs a new conversion or an opened LandXML file.
                resetDuplicateNameData();

                m_txtXmlFileRename.Text = String.Empty;
                m_txtXmlFileReset.Text = String.Empty;

                m_btnUndoAll.IsEnabled = false;

                initSurveyProjectInfo();
            }
        }

        /// <summary>
        /// Chooses the LandXML destination. The dialog's own overwrite prompt is off because the
        /// Convert click asks before overwriting.
        /// </summary>
        private void m_btnDestFile_Click(object sender, RoutedEventArgs e)
        {
            ClearProgress();
            // Create SaveFileDialog
            Microsoft.Win32.SaveFileDialog dlg = new Microsoft.Win32.SaveFileDialog();

            // Set properties
            dlg.Filter = "LandXML 1.2 File|*.xml";
            dlg.OverwritePrompt = false;
            dlg.FileName = System.IO.Path.GetFileName(m_txtDestFile.Text);

            // Display SaveFileDialog by calling ShowDialog method
            bool result = (bool)dlg.ShowDialog();

            // Get the selected file name 
            if (result == true)
            {
                m_txtDestFile.Text = dlg.FileName;

                m_txtXmlFileRename.Text = String.Empty;
                m_txtXmlFileReset.Text = String.Empty;

                m_btnUndoAll.IsEnabled = false;

                initSurveyProjectInfo();
                resetDuplicateNameData();
            }
        }

        /// <summary>
        /// The null checks cover this event firing during InitializeComponent, before the text
        /// boxes exist.
        /// </summary>
        private void m_cmbSrcFormat_SelectionChanged(object sender, SelectionChangedEventArgs e)
        {
            // When the user changes format, un-select the source file and destination file so
            // that it is not possible to accidentally try convert the wrong input file format.

            if (m_txtSrcFile != null)
            {
                m_txtSrcFile.Text = String.Empty;
            }

            if (m_txtDestFile != null)
            {
                m_txtDestFile.Text = String.Empty;
            }
        }

        /// <summary>
        /// Resets the bar to 0% and forgets the last log. Convert is re-enabled here, but a click
        /// during a running conversion still does nothing because _fc stays set until the 100%
        /// update.
        /// </summary>
        private void ClearProgress()
        {
            if (m_pbProgress != null)
            {
                UpdateProgressBar(0, null, false, false);
            }
            m_btnConvert.IsEnabled = true;
            m_btnConvert.Content = _ConvertLabel;
            m_btnViewLog.IsEnabled = false;
            _LastLogFile = String.Empty;
        }

        /// <summary>
        /// Builds the dialog filter from the selected combo item's text, for example "Text file"
        /// gives "Text file|*.txt". Any other format gets "*.mts".
        /// </summary>
        private string GetOpenFileDialogFilter()
        {
            return String.Format("{0}{1}",
                (m_cmbSrcFormat.SelectedItem as ComboBoxItem).Content.ToString(),
                m_cmbSrcFormat.SelectedItem == m_cbiTxt ? "|*.txt" : "|*.mts");
        }

        /// <summary>
        /// Any edit to a survey group or file path invalidates the shown result, so each of these
        /// handlers clears the progress.
        /// </summary>
        private void txtGrp1_TextChanged(object sender, TextChangedEventArgs e)
        {
            ClearProgress();
        }

        private void txtGrp2_TextChanged(object sender, TextChangedEventArgs e)
        {
            ClearProgress();
        }

        private void m_txtSrcFile_TextChanged(object sender, TextChangedEventArgs e)
        {
            ClearProgress();
        }

        private void m_txtDestFile_TextChanged(object sender, TextChangedEventArgs e)
        {
            ClearProgress();
        }
        /// <summary>
        /// Opens the help file, which has the assembly's name with an .mht extension. If that file
        /// is missing, it tries the same name cut at its last space. For example,
        /// "C:\Tools\Translator Copy.dll" tries "C:\Tools\Translator Copy.mht" and then
        /// "C:\Tools\Translator.mht". The cut applies only when the last space comes after the last
        /// backslash, so spaces in folder names are ignored. Only a miss on the second name shows a
        /// message.
        /// </summary>
        private void m_btnHelp_Click(object sender, RoutedEventArgs e)
        {
            String surveyDataTranslatorFileName = System.Reflection.Assembly.GetExecutingAssembly().Location;
            string filename = surveyDataTranslatorFileName.Substring(0, surveyDataTranslatorFileName.LastIndexOf('.'));
            string filename2;
            if (filename.LastIndexOf(' ') > filename.LastIndexOf('\\'))
                filename2 = filename.Substring(0, filename.LastIndexOf(' '));
            else
                filename2 = filename;
            filename = filename + ".mht";
            filename2 = filename2 + ".mht";
            try
            {
                if (System.IO.File.Exists(filename))
                    System.Diagnostics.Process.Start(filename);
                else
                {
                    try
                    {
                        if (System.IO.File.Exists(filename2))
                            System.Diagnostics.Process.Start(filename2);
                        else
                        {
                            MessageBox.Show(String.Format("Help file was not found.\r\n\r\n{0}", filename2), _parentTitle, MessageBoxButton.OK);
                        }
                    }
                    catch (Exception)
                    {
                    }
                }
            }
            catch (Exception)
            {

            }
        }

        /// <summary>
        /// Sets pointGeometry to "curve" (first option) or "point" on every CgPoint whose code
        /// matches a line of the codes box, then rewrites the file. Matching is exact and
        /// case-sensitive. Points without a pointGeometry attribute stay as they are. Each change
        /// is logged by point name.
        /// </summary>
        private void m_btnUpdateReset_Click(object sender, RoutedEventArgs e)
        {
            try
            {
                string sInfo = "CgPoint name: {0} pointGeometry changed to: {1} ";

                m_sCodeList.Clear();
                for (int i = 0; i < m_txtCodes.LineCount; i++)
                {
                    // GetLineText includes the line break, so it is removed to compare bare codes.
                    m_sCodeList.Add(m_txtCodes.GetLineText(i).Replace("\r\n", ""));
                }

                XmlDocument oXmlDoc = new XmlDocument();
                oXmlDoc.Load(m_txtXmlFileReset.Text);

                XmlElement eRoot = oXmlDoc.DocumentElement;
                XmlElement eCgPoints = null;
                for (int i = 0; i < eRoot.ChildNodes.Count; i++)
                {
                    XmlElement eThis = (XmlElement)eRoot.ChildNodes[i];
                    if (eThis.Name == "CgPoints")
                    {
                        eCgPoints = eThis;
                        break;
                    }
                }

                // A file without CgPoints is not rewritten, and Undo All is not enabled.
                if (eCgPoints != null)
                {
                    for (int i = 0; i < eCgPoints.ChildNodes.Count; i++)
                    {
                        XmlElement eThis = (XmlElement)eCgPoints.ChildNodes[i];
                        if (eThis.Name == "CgPoint")
                        {
                            if (eThis.HasAttribute("code"))
                            {
                                string sCode = eThis.GetAttribute("code");
                                if (m_sCodeList.Contains(sCode))
                                {
                                    if (eThis.HasAttribute("pointGeometry"))
                                    {
                                        if (m_cbReset.SelectedIndex == 0)
                                        {
                                            eThis.SetAttribute("pointGeometry", "curve");
                                            appendLogFile(String.Format(sInfo, eThis.GetAttribute("name"), "curve"));
                                        }
                                        else
                                        {
                                            eThis.SetAttribute("pointGeometry", "point");
                                            appendLogFile(String.Format(sInfo, eThis.GetAttribute("name"), "point"));
                                        }
                                    }
                                }
                            }
                        }
                    }

                    // The whole document is rewritten as indented UTF-8, even when no point
                    // matched.
                    XmlTextWriter oTextWriter = new XmlTextWriter(m_txtXmlFileReset.Text, System.Text.Encoding.UTF8);
                    oTextWriter.Formatting = Formatting.Indented;
                    oXmlDoc.WriteTo(oTextWriter);
                    oTextWriter.Flush();
                    oTextWriter.Close();

                    while (IsFileLocked(new FileInfo(m_txtXmlFileReset.Text)))
                    {
                        Thread.Sleep(100);
                    }

                    // Undo All restores the snapshot taken at conversion or opening, which also
                    // reverts this reset.
                    m_btnUndoAll.IsEnabled = true;
                }
            }
            catch (Exception ex)
            {
                System.Windows.MessageBox.Show(ex.ToString());
            }
        }

        /// <summary>
        /// Loads one code per line into the list and the codes box. Each line gets "\r\n",
        /// including the last one; enableUpdateUI ignores line breaks.
        /// </summary>
        private void m_btnOpenCodesFile_Click(object sender, RoutedEventArgs e)
        {
            m_sCodeList.Clear();
            string filename = string.Empty;
            StreamReader sr = null;

            OpenFileDialog dlg = new OpenFileDialog();
            dlg.Filter = "Feature codes file (*.codes)|*.codes|ASCII text file (*.txt)|*.txt";

            bool result = false;
            result = (bool)dlg.ShowDialog();

            if (result == true)
            {
                m_txtCodes.Clear();
                filename = dlg.FileName;
                sr = new StreamReader(filename);
                while (!sr.EndOfStream)
                {
                    m_sCodeList.Add(sr.ReadLine());
                }
                sr.Close();

                string text = string.Empty;
                foreach (string line in m_sCodeList)
                {
                    text = text + line + "\r\n";
                }
                m_txtCodes.Text = text;
            }
        }

        /// <summary>
        /// Saves the non-empty lines of the codes box, one per line, and rebuilds m_sCodeList from
        /// the same lines.
        /// </summary>
        private void m_btnSaveCodesFile_Click(object sender, RoutedEventArgs e)
        {
            m_sCodeList.Clear();

            Microsoft.Win32.SaveFileDialog dlg = new Microsoft.Win32.SaveFileDialog();
            string filename = string.Empty;
            StreamWriter sw = null;

            dlg.Filter = "Feature codes file (*.codes)|*.codes|ASCII text file (*.txt)|*.txt";

            bool result = false;
            result = (bool)dlg.ShowDialog();

            if (result == true)
            {
                filename = dlg.FileName;
                sw = new StreamWriter(filename);
                for (int i = 0; i < m_txtCodes.LineCount; i++)
                {
                    string code = m_txtCodes.GetLineText(i).Replace("\r\n", "");
                    if (code != string.Empty)
                    {
                        m_sCodeList.Add(code);
                        sw.WriteLine(code);
                    }
                }
                sw.Close();
            }
        }

        private void m_txtCodes_TextChanged(object sender, TextChangedEventArgs e)
        {
            enableUpdateUI();
        }

        private void m_btnRefresh_Click(object sender, RoutedEventArgs e)
        {
            try
            {
                initSurveyProjectInfo();
            }
            catch (Exception ex)
            {
                System.Windows.MessageBox.Show(ex.ToString());
            }
        }

        /// <summary>
        /// Opens the database picked in the drop-down only when it differs from the current one.
        /// The refresh that follows sees the new name and drops the old duplicate results. Errors
        /// are ignored, so the box may show a name that did not open.
        /// </summary>
        private void m_cbSvDatabases_DropDownClosed(object sender, EventArgs e)
        {
            try
            {
                if (m_svpi.CurrentSvDbName != null && m_svpi.CurrentSvDbName != m_cbSvDatabases.Text)
                {
                    m_svpi.openSvDb(m_cbSvDatabases.Text);
                    initSurveyProjectInfo();
                }
            }
            catch
            {
            }
        }

        /// <summary>
        /// The current database is closed before the folder changes. An empty folder after the
        /// refresh means the chosen folder was not accepted.
        /// </summary>
        private void m_btnWorkingFolder_Click(object sender, RoutedEventArgs e)
        {
            System.Windows.Forms.FolderBrowserDialog fb = new System.Windows.Forms.FolderBrowserDialog();
            fb.SelectedPath = m_svpi.SvWorkingFolder;
            System.Windows.Forms.DialogResult result = fb.ShowDialog();

            if (result == System.Windows.Forms.DialogResult.OK)
            {
                m_svpi.closeCurrentSvDb();
                m_svpi.SvWorkingFolder = fb.SelectedPath;
                initSurveyProjectInfo();

                if (m_svpi.SvWorkingFolder == "")
                    MessageBox.Show("Could not set a valid working folder, please exit this macro and use the Toolspace Survey tab to set a valid Survey Databases working folder.", "Error Setting Working Folder", MessageBoxButton.OK, MessageBoxImage.Warning);
            }
        }

        /// <summary>
        /// Opens an existing LandXML file for editing. Clearing the source and destination boxes
        /// keeps Convert from running against it. Undo All is enabled at once because its snapshot
        /// equals the file as opened.
        /// </summary>
        private void m_btnOpenXml_Click(object sender, RoutedEventArgs e)
        {
            string filename = string.Empty;
            m_txtDestFile.Text = string.Empty;
            m_txtSrcFile.Text = string.Empty;

            OpenFileDialog dlg = new OpenFileDialog();
            dlg.Filter = "LandXML file (*.xml)|*.xml";

            bool result = false;
            result = (bool)dlg.ShowDialog();

            if (result == true)
            {
                try
                {
                    filename = dlg.FileName;
                    m_txtXmlFileReset.Text = filename;
                    m_txtXmlFileRename.Text = filename;
                    createTempFile_Orig();
                    initSurveyProjectInfo();
                    resetDuplicateNameData();
                    appendLogFile("Existing LandXML file opened");
                    m_btnUndoAll.IsEnabled = true;
                }
                catch (Exception ex)
                {
                    System.Windows.MessageBox.Show(ex.ToString());
                }
            }
        }
        /// <summary>
        /// Both preconditions are checked, so both messages can appear. On failure the shown lists
        /// are emptied, while the stored dictionaries stay as they are.
        /// </summary>
        private bool checkDuplicateNamesUI()
        {
            bool rc = true;
            if (m_svpi.CurrentSvDbName == string.Empty)
            {
                string sTxt = "Check Duplicate Names";
                string sText = "Please open a survey database.";
                MessageBox.Show(sText, sTxt, MessageBoxButton.OK, MessageBoxImage.Error);
                m_listDuplicateFigures = new List<NameInfo>();
                m_listDuplicatePoints = new List<NameInfo>();
                m_lvDuplicatePointNames.ItemsSource = m_listDuplicatePoints;
                m_lvDuplicateFigureNames.ItemsSource = m_listDuplicateFigures;
                rc = false;
            }

            if (m_txtXmlFileRename.Text == string.Empty)
            {
                string sTxt = "Check/Resolve Duplicate Names";
                string sText = "Please open an existing LandXML file.";
                MessageBox.Show(sText, sTxt, MessageBoxButton.OK, MessageBoxImage.Error);
                m_listDuplicateFigures = new List<NameInfo>();
                m_listDuplicatePoints = new List<NameInfo>();
                m_lvDuplicatePointNames.ItemsSource = m_listDuplicatePoints;
                m_lvDuplicateFigureNames.ItemsSource = m_listDuplicateFigures;
                rc = false;
            }

            return rc;
        }

        /// <summary>
        /// Finds CgPoint names and PlanFeature names in the working file that already exist in the
        /// current survey database, notes which figures use each duplicate point, logs each one and
        /// lists them. Because the dictionaries persist, a second run without
        /// resetDuplicateNameData also lists entries from earlier scans. Rename and undo therefore
        /// reset before calling it.
        /// </summary>
        private void m_btnCheckDuplicateNames_Click(object sender, RoutedEventArgs e)
        {
            if (!checkDuplicateNamesUI())
                return;

            try
            {
                string db_name = m_svpi.CurrentSvDbName;
                string sPointInfo = "Duplicate Point name: {0} found in Survey Database: {1} used in Figures {2} ";
                string sFigureInfo = "Duplicate Figure name: {0} found in Survey Database: {1} ";

                m_listDuplicateFigures = new List<NameInfo>();
                m_listDuplicatePoints = new List<NameInfo>();

                ProjectSummaryInfo.SurveyDatabase curSdb = m_svpi.CurrentSvDb;
                XmlDocument oXmlDoc = new XmlDocument();
                oXmlDoc.Load(m_txtXmlFileRename.Text);

                XmlElement eRoot = oXmlDoc.DocumentElement;
                XmlElement eCgPoints = null;
                XmlElement eCgPoint = null;
                XmlElement ePlanFeatures = null;
                XmlElement ePlanFeature = null;
                XmlElement eCoordGeom = null;
                XmlElement eChain = null;

                for (int i = 0; i < eRoot.ChildNodes.Count; i++)
                {
                    XmlElement eThis = (XmlElement)eRoot.ChildNodes[i];
                    if (eThis.Name == "CgPoints")
                    {
                        eCgPoints = eThis;
                        break;
                    }
                }
                for (int i = 0; i < eRoot.ChildNodes.Count; i++)
                {
                    XmlElement eThis = (XmlElement)eRoot.ChildNodes[i];
                    if (eThis.Name == "PlanFeatures")
                    {
                        ePlanFeatures = eThis;
                        break;
                    }
                }

                // Points are collected before figures are scanned, so the chain lookups below
                // already know which points are duplicates.
                if (!m_bIsDuplicatePointsChecked && eCgPoints != null)
                {
                    for (int i = 0; i < eCgPoints.ChildNodes.Count; i++)
                    {
                        eCgPoint = (XmlElement)eCgPoints.ChildNodes[i];
                        if (eCgPoint.Name == "CgPoint")
                        {
                            if (eCgPoint.HasAttribute("name"))
                            {
                                string sName = eCgPoint.GetAttribute("name");
                                // Names are compared against the values of the database's point
                                // name collection, and each duplicate name is recorded once.
                                if (curSdb.PointNames.ContainsValue(sName) && !m_niDuplicatePoints.ContainsKey(sName))
                                {
                                    m_niDuplicatePoints.Add(sName, new NameInfo { Name = sName, OriginalName = sName });
                                }
                            }
                        }
                    }
                }

                if (!m_bIsDuplicateFiguresChecked && ePlanFeatures != null)
                {
                    for (int i = 0; i < ePlanFeatures.ChildNodes.Count; i++)
                    {
                        ePlanFeature = (XmlElement)ePlanFeatures.ChildNodes[i];
                        if (ePlanFeature.Name == "PlanFeature")
                        {
                            if (ePlanFeature.HasAttribute("name"))
                            {
                                string sName = ePlanFeature.GetAttribute("name");
                                if (curSdb.FigureNames.ContainsValue(sName) && !m_niDuplicateFigures.ContainsKey(sName))
                                {
                                    m_niDuplicateFigures.Add(sName, new NameInfo { Name = sName, OriginalName = sName });
                                }

                                for (int j = 0; j < ePlanFeature.ChildNodes.Count; j++)
                                {
                                    eCoordGeom = (XmlElement)ePlanFeature.ChildNodes[j];
                                    if (eCoordGeom.Name == "CoordGeom")
                                    {
                                        for (int k = 0; k < eCoordGeom.ChildNodes.Count; k++)
                                        {
                                            eChain = (XmlElement)eCoordGeom.ChildNodes[k];
                                            if (eChain.Name == "Chain")
                                            {
                                                // Chain text is a space-separated list of point
                                                // names. Each duplicate point it names gets this
                                                // figure added to a comma list. For example, point
                                                // "12" used by figures "EP1" and "EP2" ends up with
                                                // "EP1,EP2".
                                                string[] pnames = eChain.InnerText.Split(' ');
                                                foreach (string pn in pnames)
                                                {
                                                    if (m_niDuplicatePoints.ContainsKey(pn) && !m_niDuplicatePoints[pn].Figures.Contains(sName))
                                                    {
                                                        string sFigures = m_niDuplicatePoints[pn].Figures;
                                                        if (sFigures == String.Empty)
                                                            sFigures = sName;
                                                        else
                                                            sFigures = sFigures + "," + sName;
                                                        m_niDuplicatePoints[pn].Figures = sFigures;
                                                    }
                                                }
                                            }
                                        }
                                    }
                                }
                            }
                        }
                    }
                }

                if (!m_bIsDuplicatePointsChecked)
                {
                    if (m_niDuplicatePoints.Count > 0)
                    {
                        // Keys are copied into an array first, so the dictionary is not enumerated
                        // while the loop body runs.
                        string[] keys = new string[m_niDuplicatePoints.Keys.Count];
                        m_niDuplicatePoints.Keys.CopyTo(keys, 0);
                        foreach (string key in keys)
                        {
                            m_listDuplicatePoints.Add(m_niDuplicatePoints[key]);
                            appendLogFile(String.Format(sPointInfo, m_niDuplicatePoints[key].Name, db_name, m_niDuplicatePoints[key].Figures));
                        }
                    }
                }

                if (!m_bIsDuplicateFiguresChecked)
                {
                    if (m_niDuplicateFigures.Count > 0)
                    {
                        string[] keys = new string[m_niDuplicateFigures.Keys.Count];
                        m_niDuplicateFigures.Keys.CopyTo(keys, 0);
                        foreach (string key in keys)
                        {
                            m_listDuplicateFigures.Add(m_niDuplicateFigures[key]);
                            appendLogFile(String.Format(sFigureInfo, m_niDuplicateFigures[key].Name, db_name));
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                System.Windows.MessageBox.Show(ex.ToString());
            }

            // Rebinding happens even after an exception, so the views show whatever was gathered
            // before it.
            m_lvDuplicatePointNames.ItemsSource = m_listDuplicatePoints;
            m_lvDuplicateFigureNames.ItemsSource = m_listDuplicateFigures;

            if (m_listDuplicatePoints.Count > 0 || m_listDuplicateFigures.Count > 0)
            {
                m_btnUpdateRename.IsEnabled = true;
            }
            else
            {
                m_btnUpdateRename.IsEnabled = false;

                string sTxt = "Check/Resolve Duplicate Names";
                string sText = "No duplicate names found.";
                MessageBox.Show(sText, sTxt, MessageBoxButton.OK, MessageBoxImage.Information);
            }
        }

        /// <summary>
        /// The prefix/suffix text box is enabled only for the two string options; the integer
        /// options use a fixed number.
        /// </summary>
        private void m_cbRenameOptions_SelectionChanged(object sender, SelectionChangedEventArgs e)
        {
            try
            {
                m_iRenameOption = m_cbRenameOptions.SelectedIndex;
                switch (m_iRenameOption)
                {
                    case ((int)RenameOption.UsePrefixInteger):
                        m_txtPrefix_Suffix.IsEnabled = false;
                        break;
                    case ((int)RenameOption.UsePrefixString):
                        m_txtPrefix_Suffix.IsEnabled = true;
                        break;
                    case ((int)RenameOption.UseSuffixInteger):
                        m_txtPrefix_Suffix.IsEnabled = false;
                        break;
                    case ((int)RenameOption.UseSuffixString):
                        m_txtPrefix_Suffix.IsEnabled = true;
                        break;
                }
            }
            catch (Exception)
            {
            }
        }

        /// <summary>
        /// Renames the checked duplicates in the working file. It first works out a new name for
        /// each entry, then snapshots the file for Undo Rename, then rewrites names, feature
        /// references and chain lists, and finally checks again. The validations return early when
        /// a string option has no text or the delimiter is empty.
        /// </summary>
        private void m_btnUpdateRename_Click(object sender, RoutedEventArgs e)
        {
            if (!checkDuplicateNamesUI())
                return;

            if ((m_iRenameOption == (int)RenameOption.UsePrefixString) ||
                (m_iRenameOption == (int)RenameOption.UseSuffixString))
            {
                if (m_txtPrefix_Suffix.Text == string.Empty)
                {
                    string sTxt = "Check/Resolve Duplicate Names";
                    string sText = "Please specify a prefix/suffix value.";
                    MessageBox.Show(sText, sTxt, MessageBoxButton.OK, MessageBoxImage.Error);
                    return;
                }
            }

            if (m_txtDelimeter.Text == string.Empty)
            {
                string sTxt = "Check/Resolve Duplicate Names";
                string sText = "Please specify a delimeter value.";
                MessageBox.Show(sText, sTxt, MessageBoxButton.OK, MessageBoxImage.Error);
                return;
            }

            string sInfo_CgPointName = "CgPoint.name {0}: changed to {1} ";
            string sInfo_CgPoint_featureRef = "CgPoint.name {0}: featureRef: changed to {1} ";
            string sInfo_FeatureName = "Feature.name {0}: changed to {1} ";
            string sInfo_PlanFeatureName = "PlanFeature.name {0}: changed to {1} ";
            string sInfo_PlanFeatureAndFeature_Name = "PlanFeature.name: {0} Feature.name: changed to {1} ";
            string sInfo_ChainFound = "PlanFeature.name {0}: CoordGeom.Chain.code {1}: Chain: changed to {2} ";
            ProjectSummaryInfo.SurveyDatabase curSdb = m_svpi.CurrentSvDb;

            string sPrefix_Suffix = m_txtPrefix_Suffix.Text;
            string sDelimeter = m_txtDelimeter.Text;
            string sName = string.Empty;
            // The integer options always use 1. With delimiter "_", prefix-integer turns point
            // "12" into "1_12" and suffix-integer into "12_1". With text "B" and delimiter "-",
            // suffix-string gives "12-B".
            int iInt = 1;
            bool bUsePrefix = false;
            bool bUseInt = false;

            switch (m_iRenameOption)
            {
                case ((int)RenameOption.UsePrefixInteger):
                    sName = iInt.ToString() + sDelimeter;
                    bUsePrefix = true;
                    bUseInt = true;
                    break;
                case ((int)RenameOption.UsePrefixString):
                    sName = sPrefix_Suffix + sDelimeter;
                    bUsePrefix = true;
                    bUseInt = false;
                    break;
                case ((int)RenameOption.UseSuffixInteger):
                    sName = sDelimeter + iInt.ToString();
                    bUsePrefix = false;
                    bUseInt = true;
                    break;
                case ((int)RenameOption.UseSuffixString):
                    sName = sDelimeter + sPrefix_Suffix;
                    bUsePrefix = false;
                    bUseInt = false;
                    break;
            }

            try
            {
                if (m_niDuplicatePoints.Count > 0)
                {
                    string[] keys = new string[m_niDuplicatePoints.Keys.Count];
                    m_niDuplicatePoints.Keys.CopyTo(keys, 0);
                    foreach (string key in keys)
                    {
                        string sNewName = string.Empty;
                        // Across the two if/else chains, each of the four option combinations
                        // reaches exactly one candidate. A candidate that is already a point name
                        // in the database is not assigned.
                        if (bUsePrefix && bUseInt != false)
                        {
                            sNewName = sName + m_niDuplicatePoints[key].Name;
                            if (!curSdb.PointNames.ContainsValue(sNewName))
                            {
                                m_niDuplicatePoints[key].NewName = sNewName;
                                appendLogFile(String.Format(sInfo_CgPointName, m_niDuplicatePoints[key].Name, sNewName));
                            }
                        }
                        else if (bUsePrefix == false)
                        {
                            if (bUseInt)
                            {
                                sNewName = m_niDuplicatePoints[key].Name + sName;
                                if (!curSdb.PointNames.ContainsValue(sNewName))
                                {
                                    m_niDuplicatePoints[key].NewName = sNewName;
                                    appendLogFile(String.Format(sInfo_CgPointName, m_niDuplicatePoints[key].Name, sNewName));
                                }
                            }
                        }
                        if (bUsePrefix && bUseInt == false)
                        {
                            sNewName = sName + m_niDuplicatePoints[key].Name;
                            if (!curSdb.PointNames.ContainsValue(sNewName))
                            {
                                m_niDuplicatePoints[key].NewName = sNewName;
                                appendLogFile(String.Format(sInfo_CgPointName, m_niDuplicatePoints[key].Name, sNewName));
                            }
                        }
                        else if (bUsePrefix == false && bUseInt == false)
                        {
                            sNewName = m_niDuplicatePoints[key].Name + sName;
                            if (!curSdb.PointNames.ContainsValue(sNewName))
                            {
                                m_niDuplicatePoints[key].NewName = sNewName;
                                appendLogFile(String.Format(sInfo_CgPointName, m_niDuplicatePoints[key].Name, sNewName));
                            }
                        }
                        // A new name that is taken too leaves the name as it is, not empty.
                        if (m_niDuplicatePoints[key].NewName == string.Empty) m_niDuplicatePoints[key].NewName = m_niDuplicatePoints[key].Name;
                    }
                }

                if (m_niDuplicateFigures.Count > 0)
                {
                    string[] keys = new string[m_niDuplicateFigures.Keys.Count];
                    m_niDuplicateFigures.Keys.CopyTo(keys, 0);
                    foreach (string key in keys)
                    {
                        string sNewName = string.Empty;
                        if (bUsePrefix && bUseInt != false)
                        {
                            sNewName = sName + m_niDuplicateFigures[key].Name;
                            if (!curSdb.FigureNames.ContainsValue(sNewName))
                            {
                                m_niDuplicateFigures[key].NewName = sNewName;
                                appendLogFile(String.Format(sInfo_PlanFeatureName, m_niDuplicateFigures[key].Name, sNewName));
                            }
                        }
                        else if (bUsePrefix == false)
                        {
                            if (bUseInt)
                            {
                                sNewName = m_niDuplicateFigures[key].Name + sName;
                                if (!curSdb.FigureNames.ContainsValue(sNewName))
                                {
                                    m_niDuplicateFigures[key].NewName = sNewName;
                                    appendLogFile(String.Format(sInfo_PlanFeatureName, m_niDuplicateFigures[key].Name, sNewName));
                                }
                            }
                        }
                        if (bUsePrefix && bUseInt == false)
                        {
                            sNewName = sName + m_niDuplicateFigures[key].Name;
                            if (!curSdb.FigureNames.ContainsValue(sNewName))
                            {
                                m_niDuplicateFigures[key].NewName = sNewName;
                                appendLogFile(String.Format(sInfo_PlanFeatureName, m_niDuplicateFigures[key].Name, sNewName));
                            }
                        }
                        else if (bUsePrefix == false && bUseInt == false)
                        {
                            sNewName = m_niDuplicateFigures[key].Name + sName;
                            if (!curSdb.FigureNames.ContainsValue(sNewName))
                            {
                                m_niDuplicateFigures[key].NewName = sNewName;
                                appendLogFile(String.Format(sInfo_PlanFeatureName, m_niDuplicateFigures[key].Name, sNewName));
                            }
                        }
                        // A new name that is taken too leaves the name as it is, not empty.
                        if (m_niDuplicateFigures[key].NewName == string.Empty) m_niDuplicateFigures[key].NewName = m_niDuplicateFigures[key].Name;
                    }
                }

                // The snapshot is taken before the file is loaded and rewritten, so Undo Rename
                // brings back the file as it was before this click.
                createTempFile_Temp();

                XmlDocument oXmlDoc = new XmlDocument();
                oXmlDoc.Load(m_txtXmlFileRename.Text);

                XmlElement eRoot = oXmlDoc.DocumentElement;
                XmlElement eCgPoints = null;
                XmlElement eCgPoint = null;
                XmlElement ePlanFeatures = null;
                XmlElement ePlanFeature = null;
                XmlElement eCoordGeom = null;
                XmlElement eChain = null;
                XmlElement eFeature = null;

                for (int i = 0; i < eRoot.ChildNodes.Count; i++)
                {
                    XmlElement eThis = (XmlElement)eRoot.ChildNodes[i];
                    if (eThis.Name == "CgPoints")
                    {
                        eCgPoints = eThis;
                        break;
                    }
                }
                for (int i = 0; i < eRoot.ChildNodes.Count; i++)
                {
                    XmlElement eThis = (XmlElement)eRoot.ChildNodes[i];
                    if (eThis.Name == "PlanFeatures")
                    {
                        ePlanFeatures = eThis;
                        break;
                    }
                }

                if (eCgPoints != null)
                {
                    for (int i = 0; i < eCgPoints.ChildNodes.Count; i++)
                    {
                        eCgPoint = (XmlElement)eCgPoints.ChildNodes[i];

                        if (eCgPoint.Name == "CgPoint")
                        {
                            if (eCgPoint.HasAttribute("name"))
                            {
                                string sName_Orig = eCgPoint.GetAttribute("name");
                                if (m_niDuplicatePoints.ContainsKey(sName_Orig))
                                {
                                    // Name changes were already logged when the new names were
                                    // chosen, so only the featureRef and Feature edits below add
                                    // log lines.
                                    eCgPoint.SetAttribute("name", m_niDuplicatePoints[sName_Orig].NewName);
                                }
                            }

                            if (eCgPoint.HasAttribute("featureRef"))
                            {
                                string sName_Orig = eCgPoint.GetAttribute("featureRef");
                                if (m_niDuplicatePoints.ContainsKey(sName_Orig))
                                {
                                    eCgPoint.SetAttribute("featureRef", m_niDuplicatePoints[sName_Orig].NewName);
                                    appendLogFile(String.Format(sInfo_CgPoint_featureRef, sName_Orig, eCgPoint.GetAttribute("featureRef")));
                                }
                            }
                        }

                        // for some reason, both a feature name and a point name show up in the cgPoint
                        if (eCgPoint.Name == "Feature")
                        {
                            eFeature = eCgPoint;
                            if (eFeature.HasAttribute("name"))
                            {
                                string sName_Orig = eFeature.GetAttribute("name");
                                if (m_niDuplicatePoints.ContainsKey(sName_Orig))
                                {
                                    eFeature.SetAttribute("name", m_niDuplicatePoints[sName_Orig].NewName);
                                    appendLogFile(String.Format(sInfo_FeatureName, sName_Orig, eFeature.GetAttribute("name")));
                                }
                            }
                        }
                    }
                }

                if (ePlanFeatures != null)
                {
                    for (int i = 0; i < ePlanFeatures.ChildNodes.Count; i++)
                    {
                        ePlanFeature = (XmlElement)ePlanFeatures.ChildNodes[i];

                        if (ePlanFeature.Name == "PlanFeature")
                        {
                            if (ePlanFeature.HasAttribute("name"))
                            {
                                string sName_Orig = ePlanFeature.GetAttribute("name");
                                if (m_niDuplicateFigures.ContainsKey(sName_Orig))
                                {
                                    ePlanFeature.SetAttribute("name", m_niDuplicateFigures[sName_Orig].NewName);
                                }

                                for (int j = 0; j < ePlanFeature.ChildNodes.Count; j++)
                                {
                                    eCoordGeom = (XmlElement)ePlanFeature.ChildNodes[j];

                                    if (eCoordGeom.Name == "CoordGeom")
                                    {
                                        for (int k = 0; k < eCoordGeom.ChildNodes.Count; k++)
                                        {
                                            eChain = (XmlElement)eCoordGeom.ChildNodes[k];

                                            if (eChain.Name == "Chain")
                                            {
                                                bool bFound = false;
                                                string sCode = string.Empty;

                                                if (eChain.HasAttribute("code"))
                                                {
                                                    sCode = eChain.GetAttribute("code");
                                                }

                                                // Tokens are rebuilt with single spaces in their
                                                // original order. For example, "10 12 14" with 12
                                                // renamed to "1_12" becomes "10 1_12 14". Chains
                                                // with no renamed point are left untouched.
                                                string[] pnames = eChain.InnerText.Split(' ');
                                                string sText = string.Empty;
                                                for (int x = 0; x < pnames.Length; x++)
                                                {
                                                    if (m_niDuplicatePoints.ContainsKey(pnames[x]))
                                                    {
                                                        pnames[x] = m_niDuplicatePoints[pnames[x]].NewName;
                                                        bFound = true;
                                                    }

                                                    if (x == 0)
                                                    {
                                                        sText = pnames[x];
                                                    }
                                                    else
                                                    {
                                                        sText = sText + " " + pnames[x];
                                                    }
                                                }

                                                if (bFound)
                                                {
                                                    eChain.InnerText = sText;

                                                    appendLogFile(String.Format(sInfo_ChainFound, sName_Orig, sCode, sText));
                                                }
                                            }

                                        }
                                    }

                                    // The key is the owning PlanFeature's original name, not the
                                    // Feature's own name attribute. The Feature therefore takes
                                    // the figure's new name; for example, figure "EP1" renamed to
                                    // "1_EP1" also renames its Feature to "1_EP1".
                                    if (eCoordGeom.Name == "Feature")
                                    {
                                        eFeature = eCoordGeom;
                                        if (eFeature.HasAttribute("name"))
                                        {
                                            if (m_niDuplicateFigures.ContainsKey(sName_Orig))
                                            {
                                                eFeature.SetAttribute("name", m_niDuplicateFigures[sName_Orig].NewName);
                                                appendLogFile(String.Format(sInfo_PlanFeatureAndFeature_Name, sName_Orig, eFeature.GetAttribute("name")));
                                            }
                                        }
                                    }
                                }
                            }
                        }
                    }
                }

                // The rewritten document replaces the working file as indented UTF-8, and the wait
                // lets the write finish before the file is read again.
                XmlTextWriter oTextWriter = new XmlTextWriter(m_txtXmlFileRename.Text, System.Text.Encoding.UTF8);
                oTextWriter.Formatting = Formatting.Indented;
                oXmlDoc.WriteTo(oTextWriter);
                oTextWriter.Flush();
                oTextWriter.Close();

                while (IsFileLocked(new FileInfo(m_txtXmlFileRename.Text)))
                {
                    Thread.Sleep(100);
                }

                m_btnUndoAll.IsEnabled = true;
                m_btnUndoRename.IsEnabled = true;

                // Reset and check again so the lists show what still collides. A name whose
                // candidate was taken kept its original name and appears again.
                resetDuplicateNameData();
                m_btnCheckDuplicateNames_Click(sender, e);
            }
            catch (Exception ex)
            {
                System.Windows.MessageBox.Show(ex.ToString());
            }
        }

        /// <summary>
        /// Opens the log in Notepad directly rather than in the configured editor. The button
        /// becomes enabled only after a log write has set m_fiLogFile.
        /// </summary>
        private void m_btnLogFile_Click(object sender, RoutedEventArgs e)
        {
            try
            {
                if (m_fiLogFile.Exists)
                {
                    System.Diagnostics.Process.Start("NotePad.exe", m_fiLogFile.FullName);
                }
            }
            catch (Exception ex)
            {
                System.Windows.MessageBox.Show(ex.ToString());
            }
        }

        /// <summary>
        /// Copies the pre-rename snapshot back over the working file and deletes the snapshot, so
        /// only one step can be undone. The check runs again on the restored file.
        /// </summary>
        private void m_btnUndoRename_Click(object sender, RoutedEventArgs e)
        {
            try
            {
                m_fiXmlTemp.CopyTo(m_txtXmlFileRename.Text, true);
                while (IsFileLocked(new FileInfo(m_txtXmlFileRename.Text)))
                {
                    Thread.Sleep(100);
                }
                appendLogFile("Undo Rename");
                m_fiXmlTemp.Delete();

                resetDuplicateNameData();
                m_btnCheckDuplicateNames_Click(sender, e);
                m_btnUndoRename.IsEnabled = false;
            }
            catch (Exception ex)
            {
                System.Windows.MessageBox.Show(ex.ToString());
            }
        }

        /// <summary>
        /// Each checkbox handler saves its setting only when the value actually changed.
        /// </summary>
        private void m_chkExtractMtsFigureFeatureFromName_Click(object sender, RoutedEventArgs e)
        {
            if (Properties.Settings.Default.ExtractMtsFigureFeatureFromName != m_chkExtractMtsFigureFeatureFromName.IsChecked.Value)
            {
                Properties.Settings.Default.ExtractMtsFigureFeatureFromName = m_chkExtractMtsFigureFeatureFromName.IsChecked.Value;
                Properties.Settings.Default.Save();
            }
        }

		private void m_chkUseLog_Click(object sender, RoutedEventArgs e)
        {
			if (Properties.Settings.Default.UseLog != m_chkUseLog.IsChecked.Value)
            {
				Properties.Settings.Default.UseLog = m_chkUseLog.IsChecked.Value;
                Properties.Settings.Default.Save();
            }
        }

        private void m_chkUseSingleChainForFigureGeometry_Click(object sender, RoutedEventArgs e)
        {
            if (Properties.Settings.Default.UseSingleChainForFigureGeometry != m_chkUseSingleChainForFigureGeometry.IsChecked.Value)
            {
                Properties.Settings.Default.UseSingleChainForFigureGeometry = m_chkUseSingleChainForFigureGeometry.IsChecked.Value;
                Properties.Settings.Default.Save();
            }
        }

        /// <summary>
        /// Exactly one of the four settings becomes true, the one matching the selection, or none
        /// if nothing is selected. The constructor reads them back in the same order.
        /// </summary>
        private void m_cmbImportUnknownTXTField_SelectionChanged(object sender, SelectionChangedEventArgs e)
        {
            Properties.Settings.Default.ImportUnknownTxtFieldByAppendingToAttributes = (m_cmbImportUnknownTXTField.SelectedItem == m_cbiImportUnknownTxtFieldByAppendingToAttributes);
            Properties.Settings.Default.ImportUnknownTxtFieldByAppendingToComment = (m_cmbImportUnknownTXTField.SelectedItem == m_cbiImportUnknownTxtFieldByAppendingToComment);
            Properties.Settings.Default.ImportUnknownTxtFieldByAppendingToDesc = (m_cmbImportUnknownTXTField.SelectedItem == m_cbiImportUnknownTxtFieldByAppendingToDesc);
            Properties.Settings.Default.ImportUnknownTxtFieldByCreatingNewField = (m_cmbImportUnknownTXTField.SelectedItem == m_cbiImportUnknownTxtFieldByCreatingNewField);

            Properties.Settings.Default.Save();
        }

        /// <summary>
        /// Restores the snapshot taken at conversion or opening over the working file, which undoes
        /// both renames and pointGeometry resets. The rename snapshot is deleted first, and Undo
        /// Rename is disabled because it would restore a later state.
        /// </summary>
        private void m_btnUndoAll_Click(object sender, RoutedEventArgs e)
        {
            try
            {
                if (m_fiXmlTemp != null)
                {
                    m_fiXmlTemp.Delete();
                }
                m_fiXmlOrig.CopyTo(m_txtXmlFileReset.Text, true);
                while (IsFileLocked(new FileInfo(m_txtXmlFileReset.Text)))
                {
                    Thread.Sleep(100);
                }
                appendLogFile("Undo Rename");

                resetDuplicateNameData();
                m_btnUndoAll.IsEnabled = false;
                m_btnUndoRename.IsEnabled = false;

                m_btnCheckDuplicateNames_Click(sender, e);
            }
            catch (Exception ex)
            {
                System.Windows.MessageBox.Show(ex.ToString());
            }
        }

        /// <summary>
        /// Called by the host to remove the temp snapshots. It expects a file to have been
        /// converted or opened first, since m_fiXmlOrig is set only then.
        /// </summary>
        public void deleteTempFiles()
        {
            m_fiXmlOrig.Delete();
            if (m_fiXmlTemp != null)
            {
                m_fiXmlTemp.Delete();
            }
        }

        /// <summary>
        /// Records the Undo All snapshot path under the current AutoCAD profile. The first five
        /// backslash-separated parts of the product root key are opened one level at a time under
        /// HKCU. The Profiles key's default value names the active profile, whose Preferences key
        /// is opened for writing. A SurveyDataTranslator\SDT_TempFiles key is created there,
        /// holding a value named after the temp file with its full path. Any missing key is
        /// reported in a message box and the method returns false.
        /// </summary>
        private bool setRegistryTempFile_Orig()
        {
            bool bSucceeded = true;

            String sRegistry = Autodesk.AutoCAD.DatabaseServices.HostApplicationServices.Current.UserRegistryProductRootKey;
            String stop = sRegistry.Split('\\')[0];
            String sAcad = sRegistry.Split('\\')[1];
            String scopyright = sRegistry.Split('\\')[2];
            String sProduct = sRegistry.Split('\\')[3];
            String sVersion = sRegistry.Split('\\')[4];
            String sApplications = "Applications";
            String sProfiles = "Profiles";
            String sProfile = "";
            String sPreferences = "Preferences";
            String sSurveyDataTranslator = "SurveyDataTranslator";
            String sApp = "SDT_TempFiles";
            Microsoft.Win32.RegistryKey hkcu = null;
            Microsoft.Win32.RegistryKey keyStop = null;
            Microsoft.Win32.RegistryKey keyScpr = null;
            Microsoft.Win32.RegistryKey keyProd = null;
            Microsoft.Win32.RegistryKey keyVer = null;
            Microsoft.Win32.RegistryKey keyAps = null;
            Microsoft.Win32.RegistryKey keyRoot = null;
            Microsoft.Win32.RegistryKey keyStgs = null;
            Microsoft.Win32.RegistryKey keyComp = null;
            Microsoft.Win32.RegistryKey keyData = null;

            try
            {
                hkcu = Microsoft.Win32.Registry.CurrentUser;
                keyStop = hkcu.OpenSubKey(stop);
                keyScpr = keyStop.OpenSubKey(sAcad);
                keyProd = keyScpr.OpenSubKey(scopyright);
                keyVer = keyProd.OpenSubKey(sProduct);
                keyAps = keyVer.OpenSubKey(sVersion);
                Microsoft.Win32.RegistryKey keyApps = keyAps.OpenSubKey(sApplications);
                Microsoft.Win32.RegistryKey keyPrfls = keyAps.OpenSubKey(sProfiles);
                sProfile = keyPrfls.GetValue("").ToString();
                keyRoot = keyPrfls.OpenSubKey(sProfile);
                keyStgs = keyRoot.OpenSubKey(sPreferences, true);
                keyComp = keyStgs.CreateSubKey(sSurveyDataTranslator);
                keyData = keyComp.CreateSubKey(sApp);

                if (keyData != null)
                {
                    keyData.SetValue(m_sXmlFileOrg, m_fiXmlOrig.FullName);
                }
            }
            catch (Exception ex)
            {
                System.Windows.MessageBox.Show(ex.ToString());
                bSucceeded = false;
            }

            return bSucceeded;


        }

        /// <summary>
        /// Same registry walk as setRegistryTempFile_Orig, storing the Undo Rename snapshot path
        /// under its own value name.
        /// </summary>
        private bool setRegistryTempFile_Temp()
        {
            bool bSucceeded = true;

            String sRegistry = Autodesk.AutoCAD.DatabaseServices.HostApplicationServices.Current.UserRegistryProductRootKey;
            String stop = sRegistry.Split('\\')[0];
            String sAcad = sRegistry.Split('\\')[1];
            String scopyright = sRegistry.Split('\\')[2];
            String sProduct = sRegistry.Split('\\')[3];
            String sVersion = sRegistry.Split('\\')[4];
            String sApplications = "Applications";
            String sProfiles = "Profiles";
            String sProfile = "";
            String sPreferences = "Preferences";
            String sSurveyDataTranslator = "SurveyDataTranslator";
            String sApp = "SDT_TempFiles";
            Microsoft.Win32.RegistryKey hkcu = null;
            Microsoft.Win32.RegistryKey keyStop = null;
            Microsoft.Win32.RegistryKey keyScpr = null;
            Microsoft.Win32.RegistryKey keyProd = null;
            Microsoft.Win32.RegistryKey keyVer = null;
            Microsoft.Win32.RegistryKey keyAps = null;
            Microsoft.Win32.RegistryKey keyRoot = null;
            Microsoft.Win32.RegistryKey keyStgs = null;
            Microsoft.Win32.RegistryKey keyComp = null;
            Microsoft.Win32.RegistryKey keyData = null;

            try
            {
                hkcu = Microsoft.Win32.Registry.CurrentUser;
                keyStop = hkcu.OpenSubKey(stop);
                keyScpr = keyStop.OpenSubKey(sAcad);
                keyProd = keyScpr.OpenSubKey(scopyright);
                keyVer = keyProd.OpenSubKey(sProduct);
                keyAps = keyVer.OpenSubKey(sVersion);
                Microsoft.Win32.RegistryKey keyApps = keyAps.OpenSubKey(sApplications);
                Microsoft.Win32.RegistryKey keyPrfls = keyAps.OpenSubKey(sProfiles);
                sProfile = keyPrfls.GetValue("").ToString();
                keyRoot = keyPrfls.OpenSubKey(sProfile);
                keyStgs = keyRoot.OpenSubKey(sPreferences, true);
                keyComp = keyStgs.CreateSubKey(sSurveyDataTranslator);
                keyData = keyComp.CreateSubKey(sApp);

                if (keyData != null)
                {
                    keyData.SetValue(m_sXmlFileTemp, m_fiXmlTemp.FullName);
                }
            }
            catch (Exception ex)
            {
                System.Windows.MessageBox.Show(ex.ToString());
                bSucceeded = false;
            }

            return bSucceeded;


        }

        /// <summary>
        /// Opens the source file in the configured editor, or in notepad.exe. The path is quoted so
        /// names with spaces arrive as a single argument.
        /// </summary>
        private void m_btnSrcFileEdit_Click(object sender, RoutedEventArgs e)
        {
            System.Diagnostics.Process prs = new System.Diagnostics.Process();
            if (System.IO.File.Exists(m_txtTextEditor.Text) || m_txtTextEditor.Text == "notepad.exe")
            {
                if (System.IO.File.Exists(m_txtSrcFile.Text))
                {
                    prs.StartInfo.FileName = m_txtTextEditor.Text;
                    prs.StartInfo.Arguments = "\"" + m_txtSrcFile.Text + "\"";
                    prs.Start();
                }
            }
        }

        /// <summary>
        /// Same as the source edit button, for the LandXML destination.
        /// </summary>
        private void m_btnDstFileEdit_Click(object sender, RoutedEventArgs e)
        {
            System.Diagnostics.Process prs = new System.Diagnostics.Process();
            if (System.IO.File.Exists(m_txtTextEditor.Text) || m_txtTextEditor.Text == "notepad.exe")
            {
                if (System.IO.File.Exists(m_txtDestFile.Text))
                {
                    prs.StartInfo.FileName = m_txtTextEditor.Text;
                    prs.StartInfo.Arguments = "\"" + m_txtDestFile.Text + "\"";
                    prs.Start();
                }
            }
        }

        /// <summary>
        /// Lets the user pick an editor executable. A cancelled or invalid pick keeps the current
        /// editor when that file exists, and falls back to notepad.exe otherwise.
        /// </summary>
        private void m_btnTextEditor_Click(object sender, RoutedEventArgs e)
        {
            bool file_exists = System.IO.File.Exists(m_txtTextEditor.Text);

            System.Windows.Forms.OpenFileDialog openFileDlg = new System.Windows.Forms.OpenFileDialog();
            openFileDlg.InitialDirectory = "%windir%\\System32";
            openFileDlg.FileName = "notepad.exe";
            openFileDlg.Title = "Select a Text Editor Program";
            openFileDlg.DefaultExt = "exe";
            openFileDlg.Filter = "exe files (*.exe)|*.exe";
            openFileDlg.CheckFileExists = true;
            openFileDlg.CheckPathExists = true;

            System.Windows.Forms.DialogResult result = openFileDlg.ShowDialog();
            if (result == System.Windows.Forms.DialogResult.OK)
            {
                if (System.IO.File.Exists(openFileDlg.FileName))
                {
                    m_txtTextEditor.Text = openFileDlg.FileName;
                }
                else
                {
                    if (file_exists == false)
                        m_txtTextEditor.Text = "notepad.exe";
                }
            }
            else
            {
                if (file_exists == false)
                    m_txtTextEditor.Text = "notepad.exe";
            }
        }

        /// <summary>
        /// Saves the editor path whenever the text differs from the stored setting. This includes
        /// the constructor's notepad.exe fallback.
        /// </summary>
        private void txtTextEditor_TextChanged(object sender, TextChangedEventArgs e)
        {
            if (Properties.Settings.Default.TextEditor != m_txtTextEditor.Text)
            {
                Properties.Settings.Default.TextEditor = m_txtTextEditor.Text;
                Properties.Settings.Default.Save();
            }
        }

        /// <summary>
        /// Carries the converter and the inputs copied from the UI to the pool thread, together
        /// with the callback used for progress reports.
        /// </summary>
        private class ConvertFileWorkItemState
        {
            public FileConverterBase FileConverter;
            public string SrcFilename;
            public string XmlFilename;
            public string SurveyGroup1;
            public string SurveyGroup2;
            public int NameOption;
            public FileConverterBase.UpdateProgressBarDelegate UpdateProgressBarCallback;

            public ConvertFileWorkItemState(FileConverterBase FileConverter, string SrcFilename, string XmlFilename, string SurveyGroup1, string SurveyGroup2, int NameOption, FileConverterBase.UpdateProgressBarDelegate UpdateProgressBarCallback)
            {
                this.FileConverter = FileConverter;
                this.SrcFilename = SrcFilename;
                this.XmlFilename = XmlFilename;
                this.SurveyGroup1 = SurveyGroup1;
                this.SurveyGroup2 = SurveyGroup2;
                this.NameOption = NameOption;
                this.UpdateProgressBarCallback = UpdateProgressBarCallback;
            }
        }

        /// <summary>
        /// One Property/Value row in a unit list view.
        /// </summary>
        public class Units
        {
            public string Property { get; set; }
            public string Value { get; set; }
        }

        /// <summary>
        /// One duplicate row. Name and OriginalName both hold the name found by the check. NewName
        /// stays empty until Update Rename chooses a replacement. Figures is a comma list of the
        /// figures whose chains use the point.
        /// </summary>
        public class NameInfo
        {
            private string m_sFigures = string.Empty;
            private string m_sName = string.Empty;
            private string m_sOrigName = string.Empty;
            private string m_sNewName = string.Empty;

            public string Name
            {
                get { return m_sName; }
                set { m_sName = value; }
            }

            public string OriginalName
            {
                get { return m_sOrigName; }
                set { m_sOrigName = value; }
            }

            public string NewName
            {
                get { return m_sNewName; }
                set { m_sNewName = value; }
            }

            public string Figures
            {
                get { return m_sFigures; }
                set { m_sFigures = value; }
            }
        }
    }
}
