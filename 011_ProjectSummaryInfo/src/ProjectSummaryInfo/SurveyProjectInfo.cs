/*
 * Gathers the state of the active AutoCAD document and its current Civil 3D survey project for the
 * project summary. The constructor runs initialize, which makes sure a drawing is open. Then,
 * under a document lock, it wraps the current survey project and the drawing in SurveyDatabase and
 * Drawing objects, each given the ProjectSummary's XmlDocument. The properties re-read live state
 * from the survey document, and the open and close methods switch which survey project is current.
 */
using System;
using Autodesk.AutoCAD.ApplicationServices;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AECC.Interop.Survey;
using Autodesk.AECC.Interop.UiSurvey;
using System.Xml;
using System.Windows.Forms;
using System.Collections.Generic;
using System.Resources;
using SymeZo;
using Application = Autodesk.AutoCAD.ApplicationServices.Core.Application;

namespace ProjectSummaryInfo
{
    public class SurveyProjectInfo
    {
        private Civil3dApi m_c3d;
        private DocumentCollection m_dm;
        private Document m_docCur;
        private Database m_dbCur;
        private IAeccSurveyDocument m_svDoc;
        private IAeccSurveyProject m_svCurProj;
        private SurveyDatabase m_sdbCur;
        private Drawing m_dwgCur;
        private string m_sSvWorkingFolder = string.Empty;
        private ProjectSummary m_ps = new ProjectSummary();
        private List<SurveyDatabase> m_surveyDBs = new List<SurveyDatabase>();
        private ResourceManager m_rm;


        public SurveyProjectInfo()
        {
            m_rm = UiResourceManager.ResourceManager;
            initialize();
        }

        public void initialize()
        {
            try
            {
                m_c3d = new Civil3dApi();

                XmlDocument xmlDoc = m_ps.xmlDoc;

                m_dm = Application.DocumentManager;

                
                // A drawing is created only when no document is active, because everything below
                // reads from MdiActiveDocument.
                if (m_dm.MdiActiveDocument == null)
                {
                    // -----------------------------------------------------------------------------------------------
                    // AcadCivilDocument does not exist, create a new AcadCivilDocument from the QNEW template
                    // -----------------------------------------------------------------------------------------------
                    createNewDwg();

                }




                m_docCur = m_dm.MdiActiveDocument;
                m_dbCur = m_docCur.Database;

                // The survey document and drawing info are read while the document lock is held;
                // the lock is released when the using block ends.
                using (m_docCur.LockDocument())
                {

                
                    m_svDoc = m_c3d.pSvDoc;
                

                    if (m_svDoc.CurrentProject != null)
                    {
                        m_svCurProj = m_svDoc.CurrentProject;
                        m_sdbCur = new SurveyDatabase(ref xmlDoc, m_svCurProj.Name, m_svCurProj.Path);
                        m_sdbCur.SvDoc = m_svDoc;
                        m_sdbCur.SvProj = m_svCurProj;

                        m_sdbCur.getUnitInfo();
                    }

                    m_dwgCur = new Drawing(ref xmlDoc);
                    m_dwgCur.getUnitInfo();
                }
            }
            catch (Exception ex)
            {
                // Any failure is shown in a message box and not rethrown, so fields assigned after
                // the failing step stay null.
                MessageBox.Show(ex.ToString());
            }
        }

        public void closeCurrentSvDb()
        {
            // An empty name means no project is open, so nothing is closed.
            if (this.CurrentSvDbName != string.Empty)
            {
                m_c3d.pSvDoc.CurrentProject.Close();
            }
        }

        public void openSvDb(string sName)
        {
            // The current project is closed before the named one is looked up and opened.
            closeCurrentSvDb();

            m_c3d.pSvDoc.Projects.FindItem(sName).Open();
        }

        private void createNewDwg()

        {
            // use Add method to create a new drawing based on the QNEW template, if the current drawing is untitled
            object value = Application.GetSystemVariable("DWGTITLED");

            bool ok = false;
            // DWGTITLED is 0 for a drawing never saved under a name; only then does the method go
            // on to add one.
            if (Convert.ToInt16(value) == 0)
            {
                ok = true;
            }

            // -------------------------------------------------
            // If no current drawing check template file 
            // -------------------------------------------------
            if (ok == false)
            {
                return;
            }
              
            UserConfigurationManager ucMan = Application.UserConfigurationManager;
            IConfigurationSection pUserConfigData = ucMan.OpenCurrentProfile();
            string sTemplatePathIni = "";
            if (pUserConfigData.ContainsSubsection("General"))
            {
                IConfigurationSection pProfileData = pUserConfigData.OpenSubsection("General");
                // The QNEW template path comes from the profile's General section; when that
                // section is missing, Add receives an empty string.
                sTemplatePathIni = pProfileData.ReadProperty("QnewTemplate", "").ToString();

            }

            // call Add method to create a new drawing
            m_dm.Add(sTemplatePathIni);
        }


        public string SvWorkingFolder
        {
            get
            {
                try
                {

                    // When no survey document is cached, this access only fetches it and returns
                    // the folder cached earlier, which is empty at first. The folder itself is
                    // read on the next access, and any exception resets it to empty.
                    if (m_svDoc == null)
                    {
                        m_svDoc = m_c3d.pSvDoc;
                    }
                    else
                    {
                        m_sSvWorkingFolder = m_svDoc.Projects.GetWorkingFolder();
                    }



                }
                catch
                {
                    m_sSvWorkingFolder = string.Empty;
                }

                return m_sSvWorkingFolder;

            }
            set
            {
                // As in the getter, a call made while no survey document is cached only fetches it
                // and does not apply the new folder.
                if (m_svDoc == null)
                {
                    m_svDoc = m_c3d.pSvDoc;
                }
                else
                {
                    try
                    {
                        m_svDoc.Projects.SetWorkingFolder(value);
                        m_sSvWorkingFolder = value;
                    }
                    catch
                    {
                        m_sSvWorkingFolder = "";
                    }
                }

            }
        }

        public SurveyDatabase CurrentSvDb
        {
            get
            {
                // Each read rebuilds the SurveyDatabase from the current project. If no project is
                // open, or an exception is swallowed, the last built instance is returned, which
                // may be null.
                try
                {

                    XmlDocument xmlDoc = m_ps.xmlDoc;

                    if (m_svDoc.CurrentProject != null)
                    {
                        m_svCurProj = m_svDoc.CurrentProject;
                        m_sdbCur = new SurveyDatabase(ref xmlDoc, m_svCurProj.Name, m_svCurProj.Path);
                        m_sdbCur.SvDoc = m_svDoc;
                        m_sdbCur.SvProj = m_svCurProj;
                        m_sdbCur.getUnitInfo();
                    }
                }
                catch
                {
                }

                return m_sdbCur;

            }
        }

        public Drawing CurrentDwg
        {
            get
            {
                // Unit info is re-read on every access before the drawing object is returned.
                m_dwgCur.getUnitInfo();
                return m_dwgCur;
            }
        }

        public string CurrentSvDbName
        {
            get
            {
                string sCurrentSvDbName = string.Empty;
                if (m_c3d.pSvDoc.CurrentProject != null)
                {
                    sCurrentSvDbName = m_c3d.pSvDoc.CurrentProject.Name;
                }
                return sCurrentSvDbName;
            }
        }


        public string[] SurveyDatabaseNames
        {
            get
            {
                if (m_c3d != null)
                {
                    return m_c3d.pSvDatabaseNames;
                }
                else
                {
                    // Returns null, not an empty array, when the API wrapper was never created.
                    return null;
                }
            }
        }

    }



}
