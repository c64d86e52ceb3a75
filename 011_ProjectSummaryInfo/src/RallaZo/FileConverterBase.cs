/*
 * Converts a line-oriented survey text file into a LandXML 1.2 document and writes a conversion
 * log beside the source file. ConvertFile reads the source on the calling thread and asks the
 * derived class to validate each line and build worker arguments. Each valid line is queued to the
 * thread pool, where ProcessDataElementImplement records points through AddPointToPointsCollection
 * and, through the callbacks carried by _AddValueArgs, AddPointToFigure. Once the spawned-thread
 * counter drains to zero, the points are sorted by global index, name duplicates are dropped,
 * figure points are turned into chains and the result is serialized. Messages pass through the
 * locked AppendToLog into header, per-line, figure, misc and footer buckets, and WriteLogFile
 * emits them in that order.
 */
using RallaZo.Utilities;
using SymeZo.LandXML;
using SymeZo.Utilities;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using System.Threading;

namespace RallaZo
{
    /// <summary>
    /// Base for survey-file converters: derived classes supply line validation and per-line
    /// parsing, while this class owns threading, point and figure collection, chain building, XML
    /// output and logging; all collections are per-instance and are reset at the start of each
    /// ConvertFile call.
    /// </summary>
    public abstract class FileConverterBase
    {
        #region Inner Classes

        /// <summary>
        /// Compares points by name only, so Distinct keeps the first point of each name in sequence
        /// order; because the list is sorted by global index first, the earliest source line wins.
        /// </summary>
        private class CgPointNameEqualityComparer : IEqualityComparer<CgPoint>
        {

            /// <summary>
            /// This is the equals function that does the actual comparing
            /// </summary>
            /// <param name="x"></param>
            /// <param name="y"></param>
            /// <returns></returns>
            /// <remarks></remarks>
            public bool Equals(CgPoint x, CgPoint y)
            {
                // A null on either side is never equal, even to another null.
                return x != null && y != null && x.name == y.name;
            }

            /// <summary>
            /// The hash function that is actually doing the distinct
            /// </summary>
            /// <param name="obj"></param>
            /// <returns></returns>
            /// <remarks></remarks>
            public int GetHashCode(CgPoint obj)
            {
                return obj.name.GetHashCode();
            }
        }

        #endregion

        #region Log Indices

        /// <summary>
        /// Negative indices send log entries to fixed sections instead of a source line; zero and
        /// above are treated as line numbers by AppendToLog.
        /// </summary>
        protected const int _LogHeaderIndex = -1;
        protected const int _FigureLogIndex = -2;
        /// <summary>
        /// AppendToLog has no dedicated branch for this value, so entries logged with it land in
        /// the Misc section through the final else.
        /// </summary>
        protected const int _UnknownLocationLogIndex = -3;
        protected const int _LogFooterIndex = -4;

        #endregion

        #region Log Entry Prefixes

        /// <summary>
        /// Added to warning and error messages unless the message already contains the prefix,
        /// compared case-insensitively.
        /// </summary>
        private const string _WarningPrefix = "WARNING: ";
        private const string _ErrorPrefix = "ERROR: ";
        #endregion

        #region Protected Variables

        /// <summary>
        /// True means each figure becomes one chain whatever its points' geometry; ConvertFile
        /// overwrites this from settings before any parsing.
        /// </summary>
        protected bool _UseSingleChainForFigureGeometry = true;
        /// <summary>
        /// Overwritten from settings in ConvertFile; when false WriteLogFile does nothing and
        /// GetLogFileName stays empty.
        /// </summary>
        protected bool _UseLog = true;
        /// <summary>
        /// Group names for the whole conversion; ConvertFile turns null into empty so the ToUpper
        /// and Contains checks on them cannot meet a null.
        /// </summary>
        protected string _SurveyGroup1;
        protected string _SurveyGroup2;

        /// <summary>
        /// Built fresh at the start of each ConvertFile call and set to null in its finally block,
        /// so it only carries this instance's callbacks while a conversion runs.
        /// </summary>
        protected LandXmlUtilities.AddValueArgs _AddValueArgs;

        #endregion

        #region Private Variables

        /// <summary>
        /// Created per conversion and filled concurrently by workers under _AddPntThreadLock; after
        /// the workers finish it is replaced by its distinct-by-name subset, which is what the
        /// footer counts.
        /// </summary>
        private List<CgPoint> _PointsCollection;

        /// <summary>
        /// Figure id to its points, filled concurrently by AddPointToFigure under
        /// _FigurePointsThreadLock and read without a lock only after every worker has finished.
        /// </summary>
        private Dictionary<string, List<CgPoint>> _FigurePoints = new Dictionary<string, List<CgPoint>>();
        /// <summary>
        /// Raw figure data per figure id, kept from the figure's earliest point and later split on
        /// '|' into post-figure text, pre-figure text and a starting station.
        /// </summary>
        private Dictionary<string, string> _FigureData = new Dictionary<string, string>();

        // Logging things
        private List<string> _LogHeaderEntries = new List<string>();
        private List<string> _FigureLogEntries = new List<string>();
        private List<string> _PositionlessLogEntries = new List<string>();
        private List<string> _LogFooterEntries = new List<string>();
        /// <summary>
        /// Entries keyed by source line number; several messages for one line are joined into one
        /// value, each on its own tab-indented line.
        /// </summary>
        private Dictionary<int, string> _LogEntries = new Dictionary<int, string>();

        /// <summary>
        /// Updated only inside LogThreadLock and reset by ResetLog, so they cover a single
        /// conversion.
        /// </summary>
        private int _ErrorCount;
        private int _WarningCount;

        /// <summary>
        /// Set by WriteLogFile just before the file is opened; stays empty when no log is
        /// attempted.
        /// </summary>
        private string _logFileName = string.Empty;

        /// <summary>
        /// Work items queued but not yet finished; changed only through Interlocked so pool threads
        /// and the polling loop see consistent values.
        /// </summary>
        private int _SpawnedThreadCount;
        /// <summary>
        /// Holds the thread running ConvertFile and is cleared in its finally block; being static,
        /// it is one slot shared by every instance.
        /// </summary>
        private static Thread _MainThread;

        /// <summary>
        /// Separate locks guard the figure tables, the points list and the log, so workers adding
        /// points do not block workers writing log entries.
        /// </summary>
        private object _FigurePointsThreadLock = new object();
        private object _AddPntThreadLock = new object();
        private object LogThreadLock = new object();

        #endregion

        #region Public Method'a

        /// <summary>
        /// Runs a whole conversion: reset state, read and dispatch lines, wait for workers, build
        /// CgPoints and PlanFeatures, serialize, then write the log and report through the optional
        /// callback at 10, 50, 60, 90 and 100 percent. Exceptions are not rethrown; the message
        /// ends up in the footer and in the final callback.
        /// </summary>
        public void ConvertFile(string SrcFilename, string XmlFilename, string SurveyGroup1, string SurveyGroup2, int NameOption, UpdateProgressBarDelegate UpdateProgressBarCallback)
        {
            // Static setting consumed by GetFigureDescFromPoint when it joins description and
            // comment.
            LandXmlUtilities.AppendedDescriptionDelimiter = Properties.Settings.Default.AppendedDescriptionDelimiter;

            _UseLog = Properties.Settings.Default.UseLog;
            _UseSingleChainForFigureGeometry = Properties.Settings.Default.UseSingleChainForFigureGeometry;

            _MainThread = Thread.CurrentThread;

            // Line numbers are 1-based and advance for every line read, including ones
            // ValidateLine rejects, so log entries match the source file's own numbering.
            int currentLineIndex = 1;
            ResetLog();
            // Cleared under the same lock that AddPointToFigure uses, keeping the reset consistent
            // with any writer.
            lock (_FigurePointsThreadLock)
            {
                _FigurePoints.Clear();
                _FigureData.Clear();
            }
            // Worker code hands this object to LandXmlUtilities.AddPointFeatureValue, as
            // SetGroupingAndPointOnFigureFeatures does, and it carries the four callbacks
            // registered below.
            _AddValueArgs = new LandXmlUtilities.AddValueArgs();
            _AddValueArgs.SetAddPointToFigureMethod(AddPointToFigure);
            _AddValueArgs.SetGetPointDescriptionFeaturePropertyElementMethod(GetPointDescriptionFeaturePropertyElement);
            _AddValueArgs.SetGetPointCommentFeaturePropertyElementMethod(GetPointCommentFeaturePropertyElement);
            _AddValueArgs.SetGetPointAttributesFeaturePropertyElementMethod(GetPointAttributesFeaturePropertyElement);

            _SurveyGroup1 = SurveyGroup1 == null ? string.Empty : SurveyGroup1;
            _SurveyGroup2 = SurveyGroup2 == null ? string.Empty : SurveyGroup2;

            // Any pre-processing necessary in derived classes
            DoFirst();

            System.IO.StreamReader srcReader = null;

            // One timestamp drives the header, the Application element, the LandXML date and time,
            // and both elapsed-time figures.
            DateTime StartTime = DateTime.Now;

            AppendToLog(_LogHeaderIndex, "Source file: " + SrcFilename, LogEntryTypeEnum.GeneralComment);
            AppendToLog(_LogHeaderIndex, "Destination file: " + XmlFilename, LogEntryTypeEnum.GeneralComment);
            AppendToLog(_LogHeaderIndex, "Start Time: " + StartTime.ToString("G"), LogEntryTypeEnum.GeneralComment);

            // Remains NaN if an exception occurs before the serialization phase, in which case the
            // footer prints NaN for conversion time.
            double processingSeconds = double.NaN;
            string errMsg = null;

            int totalPointsProcessed = 0;
            int duplicatesRemoved = 0;

            try
            {
                if (UpdateProgressBarCallback != null)
                    UpdateProgressBarCallback(10, "Converting Points...", true, false);

                // A missing or unreadable source file throws here and surfaces as "Conversion
                // failed" through the catch block.
                srcReader = new System.IO.StreamReader(SrcFilename);

                _PointsCollection = new List<CgPoint>();

                List<LandXmlElementBase> members = new List<LandXmlElementBase>();

                // Members are added in output order: Application, Units, then CgPoints and
                // PlanFeatures only when points exist.
                SymeZo.LandXML.Application app = new Application();
                app.timeStamp = StartTime;
                app.name = "AutoCAD Civil 3D";
                app.manufacturer = "TelraTia LLC";
                app.manufacturerURL = "http://www.telratia.com";
                app.desc = "PribeNia: Survey Text File -> LandXML 1.2 Translator";
                app.Text = string.Format("Converted from file: {0}", SrcFilename);
                members.Add(app);

                // Output units are fixed to metric meters for both elevation and linear values; no
                // conversion is applied here.
                Units units = new Units();
                Metric met = new Metric();
                met.elevationUnit = elevationType.meter;
                met.linearUnit = metLinear.meter;
                units.Item = met;
                members.Add(units);

                string line = string.Empty;
                while ((line = srcReader.ReadLine()) != null)
                {
                    if (ValidateLine(line, currentLineIndex))
                    {
                        // The global index is drawn on the reading thread in file order, so
                        // sorting by it later recovers source order no matter which worker
                        // finishes first.
                        object WorkerArgs = GetWorkerMethodArgs(currentLineIndex, line, NameOption, GlobalIndexManager.GetNextIndex());

                        // The count is raised before queueing so the wait loop below cannot see
                        // zero while a queued item has not yet started.
                        IncrementThreadCount();
                        ThreadPool.QueueUserWorkItem(new WaitCallback(ProcessDataElement), WorkerArgs);
                    }

                    currentLineIndex++;
                }

                // Wait for threads to complete
                while (_SpawnedThreadCount > 0)
                {
                    Thread.Sleep(20);
                }

                // With no points, neither CgPoints nor PlanFeatures is emitted, even if figure
                // points were recorded.
                if (_PointsCollection.Count > 0)
                {
                    // Counted before duplicate removal; the footer reports it only when duplicates
                    // were removed.
                    totalPointsProcessed = _PointsCollection.Count;
                    if (UpdateProgressBarCallback != null)
                        UpdateProgressBarCallback(50, "Sorting Points...", true, false);

                    SymeZo.LandXML.CgPoints cgPoints = new SymeZo.LandXML.CgPoints();
                    cgPoints.name = _SurveyGroup1;

                    _PointsCollection.Sort(new CgPointGlobalIndexComparer());    // Sort by global index

                    List<CgPoint> distinctPoints = _PointsCollection.Distinct(new CgPointNameEqualityComparer()).ToList();
                    if (distinctPoints.Count != _PointsCollection.Count)
                    {
                        duplicatesRemoved = _PointsCollection.Count - distinctPoints.Count;

                        foreach (CgPoint p in _PointsCollection.Except(distinctPoints))
                        {
                            AppendToLog(_UnknownLocationLogIndex, string.Format("Duplicate point (name={0}) removed from exported points collection.", p.name), LogEntryTypeEnum.Warning);
                        }
                    }

                    // Use only the distinct set of points.
                    _PointsCollection = distinctPoints;

                    foreach (CgPoint p in _PointsCollection)
                    {
                        LandXmlUtilities.AddCgPoint(p, cgPoints);
                    }

                    members.Add(cgPoints);

                    // Figures are built only after the points so the global indices drawn here
                    // come after every point's index.
                    if (_FigurePoints.Count > 0)
                    {
                        if (UpdateProgressBarCallback != null)
                            UpdateProgressBarCallback(60, "Processing Figures...", true, false);

                        PlanFeatures planFeatures = null;

                        foreach (string FigureId in _FigurePoints.Keys)
                        {
                            // PlanFeatures is created lazily on the first figure, so it stays null
                            // when no figure ids exist.
                            if (planFeatures == null)
                            {
                                planFeatures = new PlanFeatures();
                                planFeatures.GlobalIndex = GlobalIndexManager.GetNextIndex();
                                planFeatures.name = _SurveyGroup1;
                                planFeatures.desc = "Survey Chains";
                            }

                            List<CgPoint> points = _FigurePoints[FigureId];

                            // A figure with no points produces no PlanFeature.
                            if (points != null && points.Count > 0)
                            {
                                PlanFeature fig = new PlanFeature();
                                fig.GlobalIndex = GlobalIndexManager.GetNextIndex();
                                // Sorting restores file order so chain text lists points in the
                                // order they were surveyed.
                                points.Sort(new CgPointGlobalIndexComparer());          // Sort by global index

                                CgPoint lastPoint = null;
                                Chain currChain = null;

                                StringBuilder chainText = new StringBuilder();
                                int pointsInChain = 0;

                                string figCode = string.Empty;

                                // The figure's DTM attribute starts from the first point's value
                                // or ground; a later specified value that differs switches it to
                                // feature once and logs one warning.
                                DTMAttributeType figDtmAttr = DTMAttributeType.ground;
                                bool figHasDtmAttributeSpecified = false;
                                bool figHasMismatchedDtmAttributes = false;

                                string figDesc = string.Empty;
                                string figComment = string.Empty;
                                string figZone = string.Empty;

                                foreach (CgPoint p in points)
                                {
                                    // Runs before the first-point block, so the first point never
                                    // counts as a mismatch; only a figure whose first point
                                    // specified an attribute can mismatch. Example: ground,
                                    // ground, breakline gives a warning on the third point and the
                                    // figure becomes feature.
                                    if (figHasDtmAttributeSpecified && p.DTMAttributeSpecified && p.DTMAttribute != figDtmAttr && !figHasMismatchedDtmAttributes)
                                    {
                                        AppendToLog(_FigureLogIndex, string.Format("Mismatched DtmAttributes on points defining Fig. {0}; DtmAttribute set to 'feature'.", fig.name), LogEntryTypeEnum.Warning);
                                        figHasMismatchedDtmAttributes = true;
                                        figDtmAttr = DTMAttributeType.feature;
                                    }

                                    // First point of the figure: initialise the figure's name,
                                    // code, description, comment, zone and its extended-data
                                    // feature.
                                    if (lastPoint == null)
                                    {
                                        figDtmAttr = p.DTMAttributeSpecified ? p.DTMAttribute : DTMAttributeType.ground;
                                        figHasDtmAttributeSpecified = p.DTMAttributeSpecified;

                                        fig.Feature = new Feature();

                                        // Default derives the code from the figure id; derived
                                        // classes may opt for the first point's code instead.
                                        figCode = UseFirstPointCodeAsFigureCode() ? p.code : ExtractFigureCodeFromName(FigureId);

                                        fig.CoordGeom = new CoordGeom();
                                        fig.name = FigureId;
                                        figDesc = GetPointDescription(p);
                                        figComment = GetPointComment(p);
                                        figZone = GetPointZone(p);

                                        // Fill in Feature Tag Attributes.
                                        fig.Feature.name = fig.name;
                                        fig.Feature.code = "Extended Data";
                                        LandXmlUtilities.AppendPropertyToFeature("Group 1", _SurveyGroup1, fig.Feature);
                                        // A "<ZONE>" placeholder in group 2 means the figure takes
                                        // the first point's own "Group 2" property, which
                                        // GetPointZone returns as null when absent.
                                        if (_SurveyGroup2.ToUpper().Contains("<ZONE>"))
                                        {
                                            LandXmlUtilities.AppendPropertyToFeature("Group 2", figZone, fig.Feature);
                                        }
                                        else
                                        {
                                            LandXmlUtilities.AppendPropertyToFeature("Group 2", _SurveyGroup2, fig.Feature);
                                        }
                                    }

                                    // A new chain opens for the first point and, in multi-chain
                                    // mode, whenever a point's geometry differs from the current
                                    // chain's.
                                    if (currChain == null || (!_UseSingleChainForFigureGeometry && currChain.pointGeometry != p.pointGeometry))
                                    {
                                        // Start of a new chain.

                                        bool LinearSegment = false;
                                        bool needToAddLastPoint = false;
                                        if (currChain == null)
                                        {
                                            // Very first one; do nothing.
                                            LinearSegment = true;
                                        }
                                        else
                                        {
                                            // Closing a linear chain also appends the current
                                            // point, so adjacent chains share the joint; closing
                                            // any other geometry instead re-adds the previous
                                            // point to the new chain. Example: P1 P2 linear, P3 P4
                                            // curve, P5 linear gives chains "P1 P2 P3", "P3 P4"
                                            // and "P4 P5".
                                            if (currChain.pointGeometry == pointGeometryType.linear)
                                            {
                                                chainText.Append(chainText.Length == 0 ? p.name : string.Format(" {0}", p.name));
                                                pointsInChain++;
                                            }
                                            else
                                            {
                                                needToAddLastPoint = true;
                                            }

                                            // A closing non-linear chain is stored only if it
                                            // holds more than one point.
                                            if (currChain.pointGeometry == pointGeometryType.linear || pointsInChain > 1)
                                            {
                                                currChain.Text = chainText.ToString();
                                                chainText.Length = 0;

                                                List<LandXmlElementBase> chains = fig.CoordGeom.Items == null ? new List<LandXmlElementBase>() : fig.CoordGeom.Items.ToList<LandXmlElementBase>();
                                                chains.Add(currChain);
                                                fig.CoordGeom.Items = chains.ToArray();
                                            }
                                        }

                                        currChain = new Chain();
                                        currChain.desc = figDesc;
                                        
                                        string figData = "";
                                        string preFigData = "";
                                        string postFigData = "";
                                        double fromStation = 0;
                                        // Figure data is split as post|pre|station. Example:
                                        // "END|START|12.5" gives post "END", pre "START" and
                                        // station 12.5; "END" alone gives only post text.
                                        if (_FigureData.Keys.Contains(FigureId))
                                        {
                                            figData = _FigureData[FigureId];
                                        }

                                        //adjust the start and end figdata substrings
                                        if (figData.Contains("|"))
                                        {
                                            postFigData = figData.Substring(0, figData.IndexOf("|"));
                                            figData = figData.Substring(figData.IndexOf("|") + 1);
                                        }
                                        else
                                        {
                                            postFigData = figData;
                                            figData = "";
                                        }
                                        if (figData.Contains("|"))
                                        {
                                            preFigData = figData.Substring(0, figData.IndexOf("|"));
                                            figData = figData.Substring(figData.IndexOf("|") + 1);
                                        }
                                        else
                                        {
                                            preFigData = figData;
                                            figData = "";
                                        }
                                        if (figData.Length > 0) //this should be the chainage (must be a prefigure chainage)
                                        {
                                            try
                                            {
                                                // Parsed with the invariant culture so a decimal
                                                // point works regardless of locale; a value that
                                                // fails to parse leaves the station at 0.
                                                fromStation = Convert.ToDouble(figData, System.Globalization.CultureInfo.InvariantCulture);
                                            }
                                            catch (Exception)
                                            {
                                                fromStation = 0;
                                            }
                                        }
                                        // Only true for the figure's first chain, so station,
                                        // pre-figure description and post-figure comment apply
                                        // only there.
                                        if (LinearSegment)
                                        {
                                            currChain.station = fromStation;
                                            if (preFigData.Length > 0)
                                            {
                                                currChain.desc = preFigData;
                                            }
                                            if (postFigData.Length > 0)
                                            {
                                                figComment = postFigData;
                                            }
                                        }
                                        // Every chain starts as ground; the figure's attribute is
                                        // stamped on all chains after the point loop when it is
                                        // not ground.
                                        currChain.DTMAttribute = DTMAttributeType.ground;

                                        currChain.code = figCode;

                                        // In single-chain mode pointGeometry stays unset on the
                                        // chain, so the switching test at the top never fires.
                                        if (!_UseSingleChainForFigureGeometry)
                                        {
                                            currChain.pointGeometry = p.pointGeometry;
                                        }

                                        // Reset after the closing chain's count was checked, so
                                        // the new chain counts only its own points.
                                        pointsInChain = 0;

                                        if (needToAddLastPoint)
                                        {
                                            chainText.Append(lastPoint.name);   // Add previous point
                                            pointsInChain++;
                                        }
                                    }

                                    // Point names are joined with single spaces to form the chain
                                    // text.
                                    chainText.Append(chainText.Length == 0 ? p.name : string.Format(" {0}", p.name));
                                    pointsInChain++;

                                    lastPoint = p;
                                }//foreach (CgPoint p in points)

                                // figHasDtmAttributeSpecified comes only from the first point, so
                                // this warning fires when that point had no attribute, even if
                                // later points did.
                                if (!figHasDtmAttributeSpecified)
                                {
                                    AppendToLog(_FigureLogIndex, string.Format("No DtmAttribute was specified for points defining Fig. {0}; DtmAttribute set to 'ground'.", fig.name), LogEntryTypeEnum.Warning);
                                }

                                // The last open chain is always kept in single-chain mode;
                                // otherwise the same linear-or-more-than-one-point rule applies.
                                if (_UseSingleChainForFigureGeometry || currChain.pointGeometry == pointGeometryType.linear || pointsInChain > 1)
                                {
                                    currChain.Text = chainText.ToString();

                                    List<LandXmlElementBase> chains = fig.CoordGeom.Items == null ? new List<LandXmlElementBase>() : fig.CoordGeom.Items.ToList<LandXmlElementBase>();
                                    chains.Add(currChain);
                                    fig.CoordGeom.Items = chains.ToArray();
                                }

                                // && binds tighter than ||, so this warns when there are no chains
                                // at all, or one chain with blank text.
                                if (fig.CoordGeom.Items == null || fig.CoordGeom.Items.Count() == 1 && (currChain.Text == null || currChain.Text.Trim() == string.Empty))
                                {
                                    AppendToLog(_FigureLogIndex, string.Format("No geometry specified for Fig. {0}, Description field (feature code) may be incorrect", fig.name), LogEntryTypeEnum.Warning);
                                }
                                else if (fig.CoordGeom.Items.Count() == 1 && currChain.Text.Split(" ".ToCharArray()).Count() == 1)
                                {
                                    AppendToLog(_FigureLogIndex, string.Format("Fig. {0} only references one point.", fig.name), LogEntryTypeEnum.Warning);
                                }

                                chainText.Length = 0;
                                chainText = null;

                                // Fill-In the Figure DTM attribute.
                                if (fig.CoordGeom != null && fig.CoordGeom.Items != null && figDtmAttr != DTMAttributeType.ground)
                                {
                                    foreach (LandXmlElementBase chain in fig.CoordGeom.Items)
                                    {
                                        Chain c = chain as Chain;
                                        if (c != null)
                                            c.DTMAttribute = figDtmAttr;
                                    }
                                }

                                // The figure description is the first point's comment, or the
                                // post-figure text when figure data supplied one.
                                fig.desc = figComment;
                                LandXmlUtilities.AddPlanFeature(fig, planFeatures);
                            }
                        }//foreach (string FigureId in _FigurePoints.Keys)

                        // PlanFeatures is added only when at least one figure made it in.
                        if (planFeatures != null && planFeatures.PlanFeature.Count() > 0)
                        {
                            members.Add(planFeatures);
                        }
                    }
                }//if (_PointsCollection.Count > 0)

                if (UpdateProgressBarCallback != null)
                    UpdateProgressBarCallback(90, "Writing LandXML File...", true, false);

                // Measured before serialization, so this conversion time excludes writing the XML
                // file.
                processingSeconds = (DateTime.Now - StartTime).TotalSeconds;

                SymeZo.LandXML.LandXML surveyXml = new SymeZo.LandXML.LandXML();
                surveyXml.Items = members.ToArray();
                surveyXml.version = "1.2";
                surveyXml.language = "English";
                surveyXml.readOnly = false;
                surveyXml.date = StartTime.ToString("yyyy-MM-dd");
                surveyXml.time = StartTime.ToString("HH:mm:ss");

                // Serialization errors are caught below like any other failure.
                SymeZo.Utilities.Serializer.Serialize(XmlFilename, surveyXml, LandXmlVersionInfo.VersionIdEnum.v1_2_aec);
            }
            catch (Exception e)
            {
                // Any exception from reading, building or writing becomes the failure message; it
                // is not rethrown.
                errMsg = e.Message;
            }
            finally
            {
                if (srcReader != null)
                {
                    srcReader.Close();
                    srcReader.Dispose();
                    srcReader = null;
                }

                // Cleared so callbacks and the thread reference do not outlive this conversion.
                _AddValueArgs = null;

                _MainThread = null;

                string completeMsg = string.Empty;
                // A blank exception message is treated like success here and the result depends
                // only on the error and warning counts.
                if (errMsg == null || errMsg.Trim() == string.Empty)
                {
                    if (_ErrorCount == 0)
                    {
                        completeMsg = string.Format("Conversion completed{0}.", WarningsGenerated() ? " (with Warnings)" : string.Empty);
                    }
                    else if (_ErrorCount > 0)
                    {
                        completeMsg = string.Format("Conversion completed{0}.", WarningsGenerated() ? " (with Errors and Warnings)" : " (with Errors)");
                    }
                }
                else
                {
                    completeMsg = string.Format("Conversion failed: {0}", errMsg);
                }

                AppendToLog(_LogFooterIndex, completeMsg, LogEntryTypeEnum.GeneralComment);

                TimeSpan totalDuration = DateTime.Now - StartTime;
                AppendToLog(_LogFooterIndex, "\r\n--Statistics:", LogEntryTypeEnum.GeneralComment);
                AppendToLog(_LogFooterIndex, "    -----", LogEntryTypeEnum.GeneralComment);
                // After a normal run this is the count after duplicate removal; if an exception
                // hit before that step it is the raw count.
                AppendToLog(_LogFooterIndex, string.Format("    Points:   {0}", _PointsCollection == null ? 0 : _PointsCollection.Count), LogEntryTypeEnum.GeneralComment);
                AppendToLog(_LogFooterIndex, string.Format("    Figures:  {0}", _FigurePoints == null ? 0 : _FigurePoints.Count), LogEntryTypeEnum.GeneralComment);
                if (duplicatesRemoved > 0)
                {
                    AppendToLog(_LogFooterIndex, "    -----", LogEntryTypeEnum.GeneralComment);
                    AppendToLog(_LogFooterIndex, string.Format("    Points Processed:  {0}", totalPointsProcessed), LogEntryTypeEnum.GeneralComment);
                    AppendToLog(_LogFooterIndex, string.Format("    Points Removed:    {0}", duplicatesRemoved), LogEntryTypeEnum.GeneralComment);
                }
                AppendToLog(_LogFooterIndex, "    -----", LogEntryTypeEnum.GeneralComment);
                AppendToLog(_LogFooterIndex, string.Format("    Warnings: {0}", _WarningCount), LogEntryTypeEnum.GeneralComment);
                AppendToLog(_LogFooterIndex, string.Format("    Errors:   {0}", _ErrorCount), LogEntryTypeEnum.GeneralComment);
                AppendToLog(_LogFooterIndex, "    -----", LogEntryTypeEnum.GeneralComment);
                AppendToLog(_LogFooterIndex, string.Format("    Elapsed time (conversion only): {0}s", processingSeconds), LogEntryTypeEnum.GeneralComment);
                AppendToLog(_LogFooterIndex, string.Format("    Total Elapsed time:             {0}s", totalDuration.TotalSeconds), LogEntryTypeEnum.GeneralComment);

                // The log is written before the final callback, so GetLogFileName already returns
                // the path when the 100 percent update arrives.
                WriteLogFile(SrcFilename);

                if (UpdateProgressBarCallback != null)
                    UpdateProgressBarCallback(100, completeMsg, true, errMsg != null || _ErrorCount > 0);
            }
        }

        /// <summary>
        /// Counts warnings of the most recent conversion only, since ResetLog clears the count at
        /// the start of each one.
        /// </summary>
        public bool WarningsGenerated()
        {
            return _WarningCount > 0;
        }

        /// <summary>
        /// Empty until WriteLogFile has built a name; it holds the name even if writing that file
        /// then failed.
        /// </summary>
        public string GetLogFileName()
        {
            return _logFileName;
        }

        /// <summary>
        /// Called from worker threads; List&lt;T&gt; is not thread-safe, so every add goes through
        /// the lock, which the finally block always releases.
        /// </summary>
        protected void AddPointToPointsCollection(CgPoint p)
        {
            Monitor.Enter(_AddPntThreadLock);
            try
            {
                _PointsCollection.Add(p);
            }
            catch (Exception)
            {
                throw;
            }
            finally
            {
                Monitor.Exit(_AddPntThreadLock);
            }
        }

        protected void AppendToLog(int lineIndex, string msg, LogEntryTypeEnum LogEntryType)
        {
            if (msg != null && msg.Trim() != string.Empty)
            {
                lock (LogThreadLock)
                {
                    // If the entry is a warning or error then count it.
                    switch (LogEntryType)
                    {
                        case LogEntryTypeEnum.Warning:
                            _WarningCount++;
                            // The check is case-insensitive and looks anywhere in the message, so
                            // text already containing "warning: " is not prefixed again.
                            if (!msg.ToUpper().Contains(_WarningPrefix.ToUpper()))
                            {
                                msg = string.Format("{0}{1}", _WarningPrefix, msg);
                            }
                            break;
                        case LogEntryTypeEnum.Error:
                            _ErrorCount++;
                            if (!msg.ToUpper().Contains(_ErrorPrefix.ToUpper()))
                            {
                                msg = string.Format("{0}{1}", _ErrorPrefix, msg);
                            }
                            break;
                    }

                    // Index zero is accepted as a line key, although ConvertFile numbers lines
                    // from 1.
                    if (lineIndex >= 0)
                    {
                        try
                        {
                            // Add it under its line number.
                            _LogEntries.Add(lineIndex, msg);
                        }
                        catch (ArgumentException)
                        {
                            // Else if it already exists - based on the battle of whether
                            // adding to a key that exists is faster or checking for
                            // existence before adding, we opted for adding.
                            _LogEntries[lineIndex] = _LogEntries[lineIndex] + "\r\n\t" + msg;
                        }
                    }
                    else

                    // If the index is an entry for the headers then
                    if (lineIndex == _LogHeaderIndex)
                    {
                        // Just add it withOUT prefixing a line number.
                        _LogHeaderEntries.Add(msg);
                    }
                    else

                    // Else if it's equal to the figure log index then
                    if (lineIndex == _FigureLogIndex)
                    {
                        _FigureLogEntries.Add(msg);
                    }
                    else

                    // Else if it's equal to the footer log index then
                    if (lineIndex == _LogFooterIndex)
                    {
                        _LogFooterEntries.Add(msg);
                    }
                    // Oh just move along!
                    else
                    {
                        _PositionlessLogEntries.Add(msg);
                    }
                }
            }
        }

        /// <summary>
        /// Returns the value of the first "Group 2" property on the point's feature, or null when
        /// there is none, unlike the helpers below that return empty.
        /// </summary>
        protected string GetPointZone(CgPoint p)
        {
            string retVal = null;
            Feature f = p.GetFeatureTag();
            if (f != null && f.Property != null)
            {
                IEnumerable<Property> PropCollection = f.Property.Where(delegate(Property prop)
                {
                    return prop != null && prop.label == "Group 2";
                }
                );

                if (PropCollection != null && PropCollection.Count() > 0)
                {
                    retVal = PropCollection.First().value;
                }
            }

            return retVal;
        }

        /// <summary>
        /// Returns the first "Description" property value, or empty when the feature or property is
        /// missing.
        /// </summary>
        protected string GetPointDescription(CgPoint p)
        {
            string retVal = string.Empty;
            Feature f = p.GetFeatureTag();
            if (f != null && f.Property != null)
            {
                IEnumerable<Property> PropCollection = f.Property.Where(delegate(Property prop)
                {
                    return prop != null && prop.label == "Description";
                }
                );

                if (PropCollection != null && PropCollection.Count() > 0)
                {
                    retVal = PropCollection.First().value;
                }
            }

            return retVal;
        }

        /// <summary>
        /// Returns the first "Comment" property value, or empty when absent.
        /// </summary>
        protected string GetPointComment(CgPoint p)
        {
            string retVal = string.Empty;
            Feature f = p.GetFeatureTag();
            if (f != null && f.Property != null)
            {
                IEnumerable<Property> PropCollection = f.Property.Where(delegate(Property prop)
                {
                    return prop != null && prop.label == "Comment";
                }
                );

                if (PropCollection != null && PropCollection.Count() > 0)
                {
                    retVal = PropCollection.First().value;
                }
            }

            return retVal;
        }

        /// <summary>
        /// Returns the first "Attributes" property value, or empty when absent.
        /// </summary>
        protected string GetPointAttributes(CgPoint p)
        {
            string retVal = string.Empty;
            Feature f = p.GetFeatureTag();
            if (f != null && f.Property != null)
            {
                IEnumerable<Property> PropCollection = f.Property.Where(delegate(Property prop)
                {
                    return prop != null && prop.label == "Attributes";
                }
                );

                if (PropCollection != null && PropCollection.Count() > 0)
                {
                    retVal = PropCollection.First().value;
                }
            }

            return retVal;
        }

        /// <summary>
        /// Returns the "Description" Property element itself, or null when absent; ConvertFile
        /// registers this and the next two methods as callbacks on _AddValueArgs.
        /// </summary>
        protected Property GetPointDescriptionFeaturePropertyElement(CgPoint p)
        {
            Property retVal = null;
            Feature f = p.GetFeatureTag();
            if (f != null && f.Property != null)
            {
                IEnumerable<Property> PropCollection = f.Property.Where(delegate(Property prop)
                {
                    return prop != null && prop.label == "Description";
                }
                );

                if (PropCollection != null && PropCollection.Count() > 0)
                {
                    retVal = PropCollection.First();
                }
            }

            return retVal;
        }

        /// <summary>
        /// Returns the first "Comment" Property element, or null when absent.
        /// </summary>
        protected Property GetPointCommentFeaturePropertyElement(CgPoint p)
        {
            Property retVal = null;
            Feature f = p.GetFeatureTag();
            if (f != null && f.Property != null)
            {
                IEnumerable<Property> PropCollection = f.Property.Where(delegate(Property prop)
                {
                    return prop != null && prop.label == "Comment";
                }
                );

                if (PropCollection != null && PropCollection.Count() > 0)
                {
                    retVal = PropCollection.First();
                }
            }

            return retVal;
        }

        /// <summary>
        /// Returns the first "Attributes" Property element, or null when absent.
        /// </summary>
        protected Property GetPointAttributesFeaturePropertyElement(CgPoint p)
        {
            Property retVal = null;
            Feature f = p.GetFeatureTag();
            if (f != null && f.Property != null)
            {
                IEnumerable<Property> PropCollection = f.Property.Where(delegate(Property prop)
                {
                    return prop != null && prop.label == "Attributes";
                }
                );

                if (PropCollection != null && PropCollection.Count() > 0)
                {
                    retVal = PropCollection.First();
                }
            }

            return retVal;
        }

        /// <summary>
        /// Only the feature code is upper-cased, so an override of GetReferencePointFeature should
        /// return upper case. Example: "rp12" becomes "RP12", which starts with "RP".
        /// </summary>
        protected bool IsRefPoint(string featureCode)
        {
            return featureCode.ToUpper().StartsWith(GetReferencePointFeature());
        }

        /// <summary>
        /// Tags a point with Group 1, with Group 2 unless it holds the "&lt;ZONE&gt;" placeholder,
        /// and with "On Figure" set to yes or no from PointOnFigure.
        /// </summary>
        protected void SetGroupingAndPointOnFigureFeatures(CgPoint p)
        {
            // Add Feature Tags: "Group 1" and "Group 2"...

            LandXmlUtilities.AddPointFeatureValue(_SurveyGroup1, "Group 1", null, p, _AddValueArgs);

            if (!_SurveyGroup2.ToUpper().Contains("<ZONE>"))
            {
                LandXmlUtilities.AddPointFeatureValue(_SurveyGroup2, "Group 2", null, p, _AddValueArgs);
            }

            // Add Feature Tags: "On Figure"...

            string onFigure = p.PointOnFigure ? "yes" : "no";
            LandXmlUtilities.AddPointFeatureValue(onFigure, "On Figure", null, p, _AddValueArgs);
        }
        #endregion

        #region Virtual Methods

        /// <summary>
        /// Used for the figure code whenever UseFirstPointCodeAsFigureCode returns false.
        /// </summary>
        protected virtual string ExtractFigureCodeFromName(string RawName)
        {
            return Misc.ExtractFeatureCode(RawName);
        }

        protected virtual bool UseFirstPointCodeAsFigureCode()
        {
            return false;
        }

        /// <summary>
        /// Default leaves the name unchanged and reports no old grouping.
        /// </summary>
        protected virtual string StripOldGroupingFromName(string RawName, string FeatureCode, out string OldGroupingName)
        {
            OldGroupingName = string.Empty;
            return RawName;
        }

        /// <summary>
        /// Called after settings, log and figure tables are reset and before the source file is
        /// opened.
        /// </summary>
        protected virtual void DoFirst()
        {

        }

        protected virtual bool UseReferencePointFeature()
        {
            return true;
        }

        protected virtual string GetReferencePointFeature()
        {
            return "RP";
        }

        protected virtual void AddFeatureElementToFigure(PlanFeature fig)
        {

        }

        /// <summary>
        /// Joins description and comment with the configured delimiter when the comment is not
        /// blank. Example: with delimiter " - ", "EP" and "edge" yield "EP - edge"; a blank comment
        /// yields just "EP".
        /// </summary>
        protected virtual string GetFigureDescFromPoint(CgPoint p)
        {
            string comment = GetPointComment(p);
            if (comment != null && comment.Trim() != string.Empty)
            {
                return string.Format("{0}{1}{2}", GetPointDescription(p), LandXmlUtilities.AppendedDescriptionDelimiter, comment);
            }
            else
            {
                return GetPointDescription(p);
            }
        }
        #endregion

        #region Private Methods

        /// <summary>
        /// Wrapper for calling ProcessDataElementImplement(object) that logs any error
        /// against the element's line and always decrements the spawned thread count.
        /// </summary>
        /// <param name="state"></param>
        private void ProcessDataElement(object state)
        {
            try
            {
                ProcessDataElementImplement(state);
            }
            catch (Exception e)
            {
                // Worker arguments deriving from ProcessDataElementArgsBase let the error be
                // logged against its source line; otherwise it goes to Misc.
                ProcessDataElementArgsBase podeArgs = state as ProcessDataElementArgsBase;
                int lineIndex = _UnknownLocationLogIndex;
                if (podeArgs != null)
                {
                    lineIndex = podeArgs.LineIndex();
                }

                AppendToLog(lineIndex, string.Format("Subroutine ProcessDataElement Error: {0}", e.Message), LogEntryTypeEnum.Error);
            }
            finally
            {
                // Runs even after a failure, which is what lets ConvertFile's wait loop finish.
                DecrementThreadCount();
            }
        }

        /// <summary>
        /// Files a point under its trimmed figure id; a null or blank id is ignored, and errors are
        /// logged instead of thrown.
        /// </summary>
        private void AddPointToFigure(string FigureId, string FigureData, CgPoint point)
        {
            Monitor.Enter(_FigurePointsThreadLock);
            try
            {
                if (FigureId != null)
                {
                    if ((FigureId = FigureId.Trim()) != string.Empty)
                    {
                        List<CgPoint> points = null;

                        if (_FigurePoints.Keys.Contains(FigureId))
                        {
                            points = _FigurePoints[FigureId];
                            if (points.TrueForAll(q => q.GlobalIndex > point.GlobalIndex))
                                _FigureData[FigureId] = FigureData; // the figure's first point holds its data, whichever line the pool ran first
                        }
                        else
                        {
                            points = new List<CgPoint>();
                            _FigurePoints.Add(FigureId, points);
                            _FigureData.Add(FigureId, FigureData); //adding prefix/postfix data from survey file

                        }

                        points.Add(point);
                    }
                }
            }
            catch (Exception e)
            {
                // The figure id is logged with any '|' characters removed.
                AppendToLog(_FigureLogIndex, string.Format("Error adding point {0} to figure {1}: {2}", point.name, FigureId.Replace("|", string.Empty), e.Message), LogEntryTypeEnum.Error);
            }
            finally
            {
                Monitor.Exit(_FigurePointsThreadLock);
            }
        }

        /// <summary>
        /// Interlocked is used because decrements happen on pool threads while the reading thread
        /// increments and polls.
        /// </summary>
        private void IncrementThreadCount()
        {
            Interlocked.Increment(ref _SpawnedThreadCount);
        }

        private void DecrementThreadCount()
        {
            Interlocked.Decrement(ref _SpawnedThreadCount);
        }

        /// <summary>
        /// Clears counters, every log bucket and the log file name in one locked step at the start
        /// of a conversion.
        /// </summary>
        private void ResetLog()
        {
            lock (LogThreadLock)
            {
                _ErrorCount = 0;
                _WarningCount = 0;

                _LogHeaderEntries.Clear();
                _FigureLogEntries.Clear();
                _PositionlessLogEntries.Clear();
                _LogFooterEntries.Clear();
                _LogEntries.Clear();

                _logFileName = string.Empty;
            }
        }

        /// <summary>
        /// Builds the log path by replacing the last three characters with "log", e.g. "survey.txt"
        /// to "survey.log", and overwrites that file in ASCII; failures while writing are
        /// swallowed.
        /// </summary>
        private void WriteLogFile(string SrcFilename)
        {
            if (_UseLog && SrcFilename != null && SrcFilename.Trim().Length > 3)
            {
                _logFileName = SrcFilename.Substring(0, SrcFilename.Length - 3) + "log";

                StringBuilder sb = new StringBuilder();
                System.IO.StreamWriter logFile = null;

                try
                {
                    logFile = new System.IO.StreamWriter(_logFileName, false, Encoding.ASCII);

                    sb.AppendLine("***** PribeNia Survey File Conversion Log *****");
                    sb.AppendLine("\r\n");

                    foreach (string s in _LogHeaderEntries)
                    {
                        sb.AppendLine(s);
                    }

                    sb.AppendLine("\r\n--Points:");
                    // Workers log out of order, so line entries are sorted by line number; the
                    // number is right-aligned in five characters.
                    foreach (int key in _LogEntries.Keys.OrderBy(key => key))
                    {
                        sb.AppendLine(string.Format("Line {0,5}: {1}", key.ToString(), _LogEntries[key]));
                    }

                    sb.AppendLine("\r\n--Figures:");
                    foreach (string s in _FigureLogEntries)
                    {
                        sb.AppendLine(s);
                    }

                    sb.AppendLine("\r\n--Misc:");
                    foreach (string s in _PositionlessLogEntries)
                    {
                        sb.AppendLine(s);
                    }

                    sb.AppendLine("\r\n--Result:");
                    foreach (string s in _LogFooterEntries)
                    {
                        sb.AppendLine(s);
                    }

                    logFile.WriteLine(sb.ToString());
                }
                catch (Exception)
                {

                }
                finally
                {
                    if (logFile != null)
                    {
                        logFile.Close();
                        logFile.Dispose();
                    }

                    sb.Length = 0;
                    sb = null;
                }
            }
        }
        #endregion

        #region Abstract Methods

        protected abstract string GetApplicationElementDescription();
        /// <summary>
        /// Returning false skips the line, but its line number is still consumed.
        /// </summary>
        protected abstract bool ValidateLine(string line, int lineIdx);
        /// <summary>
        /// The returned object becomes the state passed to ProcessDataElementImplement; deriving it
        /// from ProcessDataElementArgsBase lets errors be logged against the line.
        /// </summary>
        protected abstract object GetWorkerMethodArgs(int LineNumber, string line, int NameOption, int GlobalIndex);
        /// <summary>
        /// Runs concurrently on pool threads, so shared state should go through the locked
        /// AddPointToPointsCollection, AppendToLog and the _AddValueArgs callbacks.
        /// </summary>
        protected abstract void ProcessDataElementImplement(object state);
        #endregion

        #region Public Delegate(s)

        /// <summary>
        /// ConvertFile always passes true for EchoInAcad; Err is true only on the final call after
        /// a failure or logged errors.
        /// </summary>
        public delegate void UpdateProgressBarDelegate(double PercentComplete, string Message, bool EchoInAcad, bool Err);
        #endregion

        #region Protected Enum(s)

        /// <summary>
        /// GeneralComment entries are neither counted nor prefixed.
        /// </summary>
        protected enum LogEntryTypeEnum
        {
            GeneralComment = 0,
            Warning = 1,
            Error = 2
        }
        #endregion
    }
}
