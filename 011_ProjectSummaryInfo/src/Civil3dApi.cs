/*
 * Wraps the AutoCAD and Civil 3D object models behind one class. Most properties look up the
 * running AutoCAD application, the Civil document and the survey objects again through COM on
 * every access, using ProgIDs that initialize picks from the registry root key. Survey work is
 * stateful: choosing a network fills the traverse name and description arrays, which
 * setCurrentTraverse and getTraverse then search, and the point, direction and setup loaders read
 * the same stored network. Parcel methods copy each parcel's properties and user-defined values
 * into ParcelInfo objects and write edited values back by matching site and parcel names. Style
 * reflection shares the static transaction m_ts, which the calling method starts and disposes
 * around the lookups.
 */
using System;
using System.Reflection;
using System.Runtime.CompilerServices;
using System.IO;
using System.Collections;
using System.ComponentModel;
using System.Drawing;
using System.Runtime.InteropServices;
using System.Windows.Forms;
using System.Collections.Generic;
using Microsoft.Win32;
using AutoCAD = Autodesk.AutoCAD.Interop;
using AeccDb = Autodesk.AECC.Interop.Land;
using AeccDrawings = Autodesk.AECC.Interop.UiLand;
using AeccSurvey = Autodesk.AECC.Interop.Survey;
using AeccSurveyDrawings = Autodesk.AECC.Interop.UiSurvey;
using AcadApp = Autodesk.AutoCAD.ApplicationServices.Application;
using Acad;

using Autodesk.Civil.DatabaseServices;
using Autodesk.Civil.DatabaseServices.Styles;
using Autodesk.Civil.ApplicationServices;
using Autodesk.AutoCAD.ApplicationServices;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.Geometry;
using Autodesk.AutoCAD.EditorInput;
using System.Security.Cryptography;
using System.Drawing.Imaging;

/// <summary>
/// Instances keep only survey selection state and cached name arrays in fields; the application,
/// document and database objects are looked up again on each property access rather than stored.
/// </summary>
public class Civil3dApi
{
	#region private variables
	/// <summary>
	/// Active document captured in initialize; getSurveyFigure reads its database to compare object
	/// ids, and terminate sets it to null.
	/// </summary>
	private Document m_doc;
	/// <summary>
	/// Network chosen by getSurveyNetwork or setCurrentSurveyNetwork; getControlPoints,
	/// getNonControlPoints, getDirections, getSetups and the no-argument getTraverses all read it,
	/// so one of those setters must run first.
	/// </summary>
	private AeccSurvey.IAeccSurveyNetwork m_oAeccSvNetwork;
	private AeccSurvey.IAeccSurveyControlPoints m_oAeccSvControlPoints;
	private AeccSurvey.IAeccSurveyNonControlPoints m_oAeccSvNonControlPoints;
	private AeccSurvey.IAeccSurveyDirections m_oAeccSvDirections;
	private AeccSurvey.IAeccSurveySetups m_oAeccSvSetups;
	/// <summary>
	/// Traverse collection last loaded by either getTraverses overload; setCurrentTraverse,
	/// getTraverse and createNewTraverse all work against it.
	/// </summary>
	private AeccSurvey.IAeccSurveyTraverses m_oAeccSvTraverses;
	/// <summary>
	/// Traverse selected by getTraverse, setCurrentTraverse or createNewTraverse, and exposed
	/// through pSvCurrentTraverse and getCurrentTraverse.
	/// </summary>
	private AeccSurvey.IAeccSurveyTraverse m_oAeccSvTraverse;
	/// <summary>
	/// The three ProgID fields stay unset unless initialize recognizes the registry key, and every
	/// COM-backed property below depends on them.
	/// </summary>
	private string m_sAcadProdID;
	private string m_sAeccAppProgId;
	private string m_sAeccSvAppProgId;
	private string m_sSvDatabase;
	private string[] m_sSvDatabases;
	private string[] m_sSvNetworks;
	/// <summary>
	/// m_sSvTraverses and m_sSvTraverseDescriptions are filled together in the same loop, so index
	/// i in both refers to the same traverse.
	/// </summary>
	private string[] m_sSvTraverses;
	private string[] m_sSvTraverseDescriptions;
	private string m_sSvCurrentNetwork;
	private string m_sSvCurrentTraverse;
	private string[] m_sSvFigures;
	/// <summary>
	/// Set once in initialize from pIsSurveyDatabaseOpen; opening or closing a survey database
	/// later does not change it.
	/// </summary>
	private bool m_bIsSvDBOpen;
	/// <summary>
	/// Static, so all instances share one transaction slot; getStyle(scb, int) opens objects
	/// through whatever transaction is stored here at the time of the call.
	/// </summary>
	private static Autodesk.AutoCAD.DatabaseServices.Transaction m_ts = null;
	#endregion

	#region CONSTRUCTORS
	/// <summary>
	/// The constructor clears the shared transaction before initialize runs, so creating a new
	/// instance also drops the reference that any other instance held in m_ts.
	/// </summary>
	public Civil3dApi()
	{
		InitializeComponent();
		m_ts = null;
		initialize();
	}
	#endregion

	#region FIELDS
	/// <summary>
	/// Same surface styles as pSurfaceStyles, reached through the managed Civil API as a collection
	/// of ObjectIds instead of through the COM database.
	/// </summary>
	public Autodesk.Civil.DatabaseServices.Styles.SurfaceStyleCollection pSurfaceStyleCol
	{ get { return pCvDoc.Styles.SurfaceStyles; } }

	public AeccDb.IAeccSurfaceStyles pSurfaceStyles
	{ get { return pAeccDb.SurfaceStyles; } }

	/* C3D Api Fields*/
	public Autodesk.Civil.ApplicationServices.CivilDocument pCvDoc
	{
		//Returns the current instance of Civil document
		get
		{
			return Autodesk.Civil.ApplicationServices.CivilApplication.ActiveDocument;
		}
	}

	//SURVEY FIELDS
	public bool pIsSDBReadOnly
	{ get { return getIsSurveyDatabaseReadOnly(); } }

	/// <summary>
	/// Reports whether the survey document has a current project; any lookup along the pSvDoc chain
	/// that throws propagates to the caller.
	/// </summary>
	public bool pIsSurveyDatabaseOpen
	{
		get
		{
			if (pSvDoc.CurrentProject != null) { return true; } return false;
		}
	}

	/// <summary>
	/// Refreshes m_sSvDatabases before returning it; if the project collection is unavailable, the
	/// previous array is returned, which starts out empty.
	/// </summary>
	public string[] pSvDatabaseNames
	{ get { getSurveyDatabaseNames(); return m_sSvDatabases; } }

	public string pSvDatabaseName
	{
		// Reading the name also stores it in m_sSvDatabase; with no current project the result is
		// an empty string and the field is left unchanged.
		get { if (pSvDb != null) { return m_sSvDatabase = pSvDb.Name; } return ""; }
		// Assigning a name closes the current survey database and opens the named one through
		// setCurrentSurveyDatabase.
		set { setCurrentSurveyDatabase(value); }
	}

	public string[] pSvNetworkNames
	{ get { getSurveyNetworkNames(); return m_sSvNetworks; } }

	/// <summary>
	/// Returns the array left by the last getTraverses call without refreshing it, so it is empty
	/// until a network has been selected.
	/// </summary>
	public string[] pSvTraverseNames
	{ get { return m_sSvTraverses; } }

	public string[] pSvTraverseDescriptions
	{ get { return m_sSvTraverseDescriptions; } }

	/// <summary>
	/// The getter returns the stored name; the setter searches the networks for an exact match and
	/// also reloads the traverse arrays.
	/// </summary>
	public string pSvCurrentNetwork
	{
		get { return m_sSvCurrentNetwork; }
		set { setCurrentSurveyNetwork(value); }
	}

	public AeccSurvey.IAeccSurveyTraverse pSvCurrentTraverse
	{ get { return m_oAeccSvTraverse; } }

	public string[] pSvFigureNames
	{ get { getSurveyFigureNames(); return m_sSvFigures; } }

	public AeccSurvey.IAeccSurveyFigures pSvFiguresCol
	{ get { return getSurveyFiguresCol(); } }

	public AutoCAD.IAcadApplication pAcApp
	{
		get
		{
			// Finds the running AutoCAD instance registered under the ProgID chosen in initialize;
			// the lookup runs again on every access and on every property built on top of it.
			return (AutoCAD.IAcadApplication)Marshal.GetActiveObject(m_sAcadProdID);
		}
	}

	public AutoCAD.IAcadDocument pAcDoc
	{
		get
		{
			return pAcApp.ActiveDocument;
		}
	}

	public AeccDrawings.IAeccDocument pAeccDoc
	{
		get
		{
			return (AeccDrawings.IAeccDocument)pAeccApp.ActiveDocument;
		}
	}

	public AeccDrawings.IAeccApplication pAeccApp
	{
		get
		{
			// Gets the Civil land application object from the running AutoCAD through
			// GetInterfaceObject with the land ProgID.
			return (AeccDrawings.IAeccApplication)pAcApp.GetInterfaceObject(m_sAeccAppProgId);
		}
	}

	public AutoCAD.Common.AcadDatabase pAcDb
	{
		get
		{
			return pAcApp.ActiveDocument.Database;
		}
	}

	public AeccDb.IAeccDatabase pAeccDb
	{
		get
		{
			return (AeccDb.IAeccDatabase)pAeccDoc.Database;
		}
	}

	public AeccSurveyDrawings.IAeccSurveyApplication pSvApp
	{
		get
		{
			// Same pattern as pAeccApp, using the survey application ProgID.
			return (AeccSurveyDrawings.IAeccSurveyApplication)pAcApp.GetInterfaceObject(m_sAeccSvAppProgId);
		}
	}

	public AeccSurveyDrawings.IAeccSurveyDocument pSvDoc
	{
		get
		{
			return (AeccSurveyDrawings.IAeccSurveyDocument)pSvApp.ActiveDocument;
		}
	}

	public AeccSurvey.IAeccSurveyUserSettings pSvUserSettings
	{
		get
		{
			return pSvDoc.GetUserSettings();
		}
	}

	public AeccSurvey.IAeccSurveyProjectSettings pSvDbSettings
	{
		get
		{
			// Yields null when no survey database is current; any other failure is shown in a
			// message box and also yields null.
			AeccSurvey.IAeccSurveyProjectSettings oSvDBSettings = null;
			try
			{
				if (pSvDb != null)
				{ oSvDBSettings = pSvDb.GetProjectSettings(); }
			}
			catch (Exception ex)
			{ System.Windows.Forms.MessageBox.Show(ex.ToString()); }
			return oSvDBSettings;
		}
	}

	public string pSvCurrentFigPrefDbName
	{
		get
		{
			return pSvUserSettings.CurrentFigurePrefixDatabase;
		}
	}

	public AeccSurvey.IAeccSurveyFigurePrefixDatabase pSvCurrentFigPrefDb
	{
		get
		{
			// Looks up the prefix database named in the user settings; getFigurePrefixDatabase
			// falls back to the first one when that name is not found.
			return getFigurePrefixDatabase(pSvUserSettings.CurrentFigurePrefixDatabase);
		}
	}

	public AeccSurvey.IAeccSurveyFigurePrefixDatabases pSvFigPrefDbs
	{
		get
		{
			return pSvDoc.FigurePrefixDatabases;
		}
	}

	public AeccSurvey.IAeccSurveyProjects pSvDbCol
	{
		get
		{
			AeccSurvey.IAeccSurveyProjects oSvDBCol = null;
			// Any failure, of whatever type, is turned into a null result here instead of an
			// exception.
			try { oSvDBCol = pSvDoc.Projects; }
			catch { oSvDBCol = null; }
			return oSvDBCol;
		}
	}

	public AeccSurvey.IAeccSurveyProject pSvDb
	{
		get
		{
			AeccSurvey.IAeccSurveyProject oSvDb = null;
			try
			{
				// Reading the current project also records its name in m_sSvDatabase, which keeps
				// pSvDatabaseName and this property in step.
				oSvDb = pSvDoc.CurrentProject;
				if (oSvDb != null) { m_sSvDatabase = oSvDb.Name; }
			}
			catch (Autodesk.AutoCAD.Runtime.Exception) { }
			return oSvDb;
		}
	}

	public AeccSurvey.IAeccSurveyNetworks SvNetworks
	{
		get
		{
			AeccSurvey.IAeccSurveyNetworks oSvNetworks = null;
			try
			{
				// Every read of this property queries the current project's networks again and
				// rebuilds m_sSvNetworks as a side effect.
				oSvNetworks = pSvDb.Networks;

				m_sSvNetworks = new string[oSvNetworks.Count];
				for (int i = 0; i < oSvNetworks.Count; i++)
				{
					m_sSvNetworks[i] = oSvNetworks[i].Name;
				}
			}
			catch (Autodesk.AutoCAD.Runtime.Exception ex)
			{ System.Windows.Forms.MessageBox.Show(ex.ToString()); }
			return oSvNetworks;
		}
	}
	#endregion

	#region C3D API METHODS
	// COGO POINTS
	public AeccDb.IAeccPoint setCogoPoint(double dX, double dY, double dZ, string sDesc)
	{
		AeccDb.IAeccPoint oPt;
		double[] adCoordinates = new double[] { dX, dY, dZ };
		// The COM Add call takes the coordinates as an array in X, Y, Z order and returns the new
		// point, whose description is set afterwards.
		oPt = pAeccDb.Points.Add(adCoordinates);
		oPt.Description = sDesc;
		return oPt;
	}

	//SURFACE STYLES
	public void getSurfaceStyleProperties(string sName)
	{
		// Starts the shared static transaction; every surface style below is opened read-only
		// through it before it is disposed at the end.
		m_ts = AcApi.pTm.StartTransaction();
		int iCount = pCvDoc.Styles.SurfaceStyles.Count;
		ObjectId objId;
		for (int i = 0; i < iCount; i++)
		{
			objId = pCvDoc.Styles.SurfaceStyles[i];
			SurfaceStyle oSvSty = (SurfaceStyle)m_ts.GetObject(objId, OpenMode.ForRead);

			Type oSvStyType = oSvSty.GetType();
			// DeclaredOnly limits the result to public instance properties declared on the style's
			// runtime type itself, leaving out inherited ones; the grid style gets the same
			// treatment below.
			PropertyInfo[] oSvStyProperties = oSvStyType.GetProperties(BindingFlags.DeclaredOnly | BindingFlags.Instance | BindingFlags.Public);
			SurfaceGridStyle oSvGridStyle = oSvSty.GridStyle;
			Type oSvGridType = oSvGridStyle.GetType();
			PropertyInfo[] oSvGridStyleProperties = oSvGridType.GetProperties(BindingFlags.DeclaredOnly | BindingFlags.Instance | BindingFlags.Public);
		}
		m_ts.Dispose();
	}
	#endregion

	#region STYLE INFO
	/// <summary>
	/// Builds one flat list in which each style collection property of the styles root is followed
	/// by the declared properties of every style in that collection, so collection and style
	/// entries sit side by side in one list.
	/// </summary>
	public ArrayList getAllStyleProperties()
	{
		ArrayList alPropertyNames = new ArrayList();

		// getStyle(scb, j) below opens objects through m_ts, so the transaction has to be started
		// here before the loop and stays open until the Dispose after it.
		m_ts = AcApi.pTm.StartTransaction();
		try
		{
			PropertyInfo[] propInfos = getStylesRootProperties();
			for (int i = 0; i < propInfos.Length; i++)
			{
				alPropertyNames.Add(propInfos[i]);
				// If a root property is not a style collection, getStyleCollection returns null
				// and the Count access throws; the catch below then shows the error and the list
				// keeps only the entries added so far.
				StyleCollectionBase scb = getStyleCollection(propInfos[i].Name);
				for (int j = 0; j < scb.Count; j++)
				{
					StyleBase sb = getStyle(scb, j);
					PropertyInfo[] styleProperties = getStyleProperties(sb);
					if (styleProperties.Length > 0) { alPropertyNames.AddRange(styleProperties); }
				}
			}
		}
		catch (Exception e)
		{ System.Windows.Forms.MessageBox.Show(e.ToString()); }
		m_ts.Dispose();
		return alPropertyNames;
	}

	//STYLE PROPERTIES
	public PropertyInfo[] getStylesRootProperties()
	{
		PropertyInfo[] allProperties = null;
		try
		{
			// Reflects on the runtime type of the document's styles root; each returned
			// PropertyInfo names one member that getStyleCollection can look up. Returns null if
			// the lookup throws.
			allProperties = pCvDoc.Styles.GetType().GetProperties(BindingFlags.DeclaredOnly | BindingFlags.Instance | BindingFlags.Public);
		}
		catch (Exception e)
		{ }
		return allProperties;
	}

	public PropertyInfo[] getStyleCollectionProperties(StyleCollectionBase scb)
	{
		PropertyInfo[] myProperties = null;
		try
		{ myProperties = scb.GetType().GetProperties(BindingFlags.DeclaredOnly | BindingFlags.Instance | BindingFlags.Public); }
		catch (Exception e)
		{ }
		return myProperties;
	}

	public PropertyInfo[] getStyleProperties(StyleBase sb)
	{
		PropertyInfo[] myProperties = null;
		try
		{
			Type myType = sb.GetType();
			myProperties = myType.GetProperties(BindingFlags.DeclaredOnly | BindingFlags.Instance | BindingFlags.Public);
		}
		catch (Exception e)
		{ }
		return myProperties;
	}

	public StyleCollectionBase getStyleCollection(string sStyleCollection)
	{
		StyleCollectionBase scb = null;
		try
		{
			// Reads the property whose name matches sStyleCollection through late binding; a wrong
			// name or a value that is not a StyleCollectionBase ends in the empty catch, and null
			// is returned.
			object style = pCvDoc.Styles.GetType().InvokeMember(sStyleCollection, BindingFlags.GetProperty, null, pCvDoc.Styles, null);
			scb = (StyleCollectionBase)style;
		}
		catch (Exception e)
		{ }
		return scb;
	}

	public StyleBase getStyle(StyleCollectionBase scb, string sStyle)
	{
		StyleBase sb = null;
		try
		{
			// Same late-bound property read as getStyleCollection, applied to the collection
			// object with a style name; any failure yields null.
			object style = scb.GetType().InvokeMember(sStyle, BindingFlags.GetProperty, null, scb, null);
			sb = (StyleBase)style;
		}
		catch (Exception e)
		{ }
		return sb;
	}

	public StyleBase getStyle(StyleCollectionBase scb, int iIndex)
	{
		StyleBase sb = null;
		try
		{
			ObjectId objid = scb[iIndex];
			// Opens the style through the static m_ts, so a caller must have started that
			// transaction and not yet disposed it; otherwise the catch returns null.
			sb = (StyleBase)m_ts.GetObject(objid, OpenMode.ForRead);
		}
		catch (Exception e)
		{ }
		return sb;
	}
	#endregion

	#region SURVEY CLASS METHODS
	private void initialize()
	{
		string acadRegPath = Autodesk.AutoCAD.DatabaseServices.HostApplicationServices.Current.UserRegistryProductRootKey;
		// The registry product root key is checked against six known release markers, and each
		// match sets the AutoCAD, land and survey ProgIDs as a set of three.
		if (acadRegPath.Contains(@"R23.0\ACAD-2000"))
		{
			m_sAcadProdID = "AutoCAD.Application.23";
			m_sAeccAppProgId = "AeccXUiLand.AeccApplication.13.0";
			m_sAeccSvAppProgId = "AeccXUiSurvey.AeccSurveyApplication.13.0";
		}
		else if (acadRegPath.Contains(@"R23.1\ACAD-3000"))
		{
			m_sAcadProdID = "AutoCAD.Application.23.1";
			m_sAeccAppProgId = "AeccXUiLand.AeccApplication.13.2";
			m_sAeccSvAppProgId = "AeccXUiSurvey.AeccSurveyApplication.13.2";
		}
		else if (acadRegPath.Contains(@"R24.0\ACAD-4100"))
		{
			m_sAcadProdID = "AutoCAD.Application.24";
			m_sAeccAppProgId = "AeccXUiLand.AeccApplication.13.3";
			m_sAeccSvAppProgId = "AeccXUiSurvey.AeccSurveyApplication.13.3";
		}
		else if (acadRegPath.Contains(@"R24.1\ACAD-5100"))
		{
			m_sAcadProdID = "AutoCAD.Application.24.1";
			m_sAeccAppProgId = "AeccXUiLand.AeccApplication.13.4";
			m_sAeccSvAppProgId = "AeccXUiSurvey.AeccSurveyApplication.13.4";
		}
		else if (acadRegPath.Contains(@"R24.2\ACAD-6100"))
		{
			m_sAcadProdID = "AutoCAD.Application.24.2";
			m_sAeccAppProgId = "AeccXUiLand.AeccApplication.13.5";
			m_sAeccSvAppProgId = "AeccXUiSurvey.AeccSurveyApplication.13.5";
		}
		else if (acadRegPath.Contains(@"R24.3\ACAD-7100"))
		{
			m_sAcadProdID = "AutoCAD.Application.24.3";
			m_sAeccAppProgId = "AeccXUiLand.AeccApplication.13.6";
			m_sAeccSvAppProgId = "AeccXUiSurvey.AeccSurveyApplication.13.6";
		}
		else
		{
			// For an unrecognized key, only a message box is shown and the ProgIDs stay null, so
			// later COM lookups built on them cannot succeed.
			System.Windows.Forms.MessageBox.Show("Unsupported version of Civil 3D" + Environment.NewLine +
				Environment.NewLine + "Registry key:" + Environment.NewLine + acadRegPath);
		}

		m_doc = AcadApp.DocumentManager.MdiActiveDocument;
		m_sSvCurrentNetwork = "";
		m_sSvCurrentTraverse = "";
		m_sSvDatabase = "";
		m_sSvDatabases = new string[0];
		m_sSvNetworks = new string[0];
		m_sSvTraverses = new string[0];
		m_sSvTraverseDescriptions = new string[0];
		m_bIsSvDBOpen = false;
		m_oAeccSvControlPoints = null;
		m_oAeccSvNonControlPoints = null;
		m_oAeccSvDirections = null;
		m_oAeccSvSetups = null;
		m_oAeccSvTraverse = null;
		m_oAeccSvTraverses = null;
		m_oAeccSvNetwork = null;
		// Runs last because pIsSurveyDatabaseOpen reaches AutoCAD through pAcApp, which needs the
		// ProgIDs set above.
		m_bIsSvDBOpen = pIsSurveyDatabaseOpen;
	}

	/// <summary>
	/// Reports read-only only when a survey database is open and its Survey.sdbx file, in the
	/// project's path folder, has the read-only attribute; with no open database it returns false.
	/// </summary>
	private bool getIsSurveyDatabaseReadOnly()
	{
		bool bSvDBIsReadOnly = false;
		bool bSvDBOpen = false;
		bSvDBOpen = pIsSurveyDatabaseOpen;

		if (bSvDBOpen == true)
		{
			string sSvDBPath = pSvDb.Path + @"\" + "Survey.sdbx";
			FileInfo oFileInfo = new FileInfo(sSvDBPath);
			if (oFileInfo.IsReadOnly == true)
			{
				bSvDBIsReadOnly = true;
			}
			else { bSvDBIsReadOnly = false; }
		}
		return bSvDBIsReadOnly;
	}

	private void getSurveyDatabaseNames()
	{
		try
		{
			if (pSvDbCol != null)
			{
				// pSvDbCol queries the project collection again on each access, so the array size
				// and every name read in the loop come from separate lookups.
				m_sSvDatabases = new string[pSvDbCol.Count];
				for (int i = 0; i < pSvDbCol.Count; i++)
				{ m_sSvDatabases[i] = pSvDbCol[i].Name; }
			}
		}
		catch (Autodesk.AutoCAD.Runtime.Exception ex)
		{ System.Windows.Forms.MessageBox.Show(ex.ToString()); }
	}

	/// <summary>
	/// Same lookup as pSvDb, but an AutoCAD runtime exception is only converted to a string and not
	/// shown, and null is returned.
	/// </summary>
	private AeccSurvey.IAeccSurveyProject getCurrentSurveyDatabase()
	{
		AeccSurvey.IAeccSurveyProject oSvDB = null;
		try
		{
			oSvDB = pSvDoc.CurrentProject;
			m_sSvDatabase = oSvDB.Name;
		}
		catch (Autodesk.AutoCAD.Runtime.Exception ex) { ex.ToString(); }
		return oSvDB;
	}

	public AeccSurvey.IAeccSurveyFigurePrefixDatabase getFigurePrefixDatabase(string sFigPrefDbName)
	{
		AeccSurvey.IAeccSurveyFigurePrefixDatabase oSvFigPrefDb = null;

		for (int i = 0; i < pSvFigPrefDbs.Count; i++)
		{
			// Names are compared in lower case, so the match ignores differences in letter case.
			if (pSvFigPrefDbs[i].Name.ToLower() == sFigPrefDbName.ToLower())
			{
				oSvFigPrefDb = pSvFigPrefDbs[i];
				break;
			}
		}
		// When no database has the requested name, the first prefix database is returned instead
		// of null, so callers cannot tell a missing name from a match.
		if (oSvFigPrefDb == null) { return pSvFigPrefDbs[0]; }
		else { return oSvFigPrefDb; }
	}

	public AeccSurvey.IAeccSurveyFigurePrefix getFigurePrefix(string sFigPrefDbName, string sFigPrefName)
	{
		AeccSurvey.IAeccSurveyFigurePrefix oSvFigPrefx = null;
		AeccSurvey.IAeccSurveyFigurePrefixDatabase oSvFigPrefDb = null;
		oSvFigPrefDb = getFigurePrefixDatabase(sFigPrefDbName);
		for (int i = 0; i < oSvFigPrefDb.Count; i++)
		{
			if (oSvFigPrefDb[i].Name.ToLower() == sFigPrefName.ToLower())
			{
				oSvFigPrefx = oSvFigPrefDb[i];
				break;
			}
		}
		// Same fallback one level down: a missing prefix name yields the first prefix of the
		// chosen database.
		if (oSvFigPrefx == null) { return oSvFigPrefDb[0]; }
		else { return oSvFigPrefx; }
	}

	public void closeSurveyDatabase(string sName)
	{
		try
		{
			// Looks the project up by name in the project collection and closes it; a failure of
			// type AutoCAD runtime exception is shown in a message box.
			pSvDbCol.FindItem(sName).Close();
		}
		catch (Autodesk.AutoCAD.Runtime.Exception e)
		{ System.Windows.Forms.MessageBox.Show(e.ToString()); }
	}

	private AeccSurvey.IAeccSurveyProject setCurrentSurveyDatabase(string sName)
	{
		AeccSurvey.IAeccSurveyProject oCurrSvDB = null;
		try
		{
			// Closing comes before opening, so if opening the new database then throws, the
			// previously current one has already been closed and the method returns null.
			if (pSvDb != null)
			{ pSvDbCol.FindItem(pSvDb.Name).Close(); }
			pSvDbCol.FindItem(sName).Open();
			oCurrSvDB = pSvDoc.CurrentProject;
		}
		catch (Autodesk.AutoCAD.Runtime.Exception e)
		{
			System.Windows.Forms.MessageBox.Show(e.ToString());
		}
		return oCurrSvDB;
	}

	public void getSurveyNetworkNames()
	{
		try
		{
			// Each SvNetworks access re-queries the networks and rebuilds m_sSvNetworks; after the
			// final access inside the loop, every slot of the array holds a network name.
			m_sSvNetworks = new string[SvNetworks.Count];
			for (int i = 0; i < SvNetworks.Count; i++)
			{ m_sSvNetworks[i] = SvNetworks[i].Name; }
		}
		catch (Autodesk.AutoCAD.Runtime.Exception e)
		{ System.Windows.Forms.MessageBox.Show(e.ToString()); }
	}

	public void getSurveyNetwork(string sNetwork)
	{
		try
		{
			// Stores the network found by name and its name, then reloads the traverse arrays for
			// it through getTraverses.
			m_oAeccSvNetwork = SvNetworks.FindItem(sNetwork);
			m_sSvCurrentNetwork = m_oAeccSvNetwork.Name;
			getTraverses();
		}
		catch (Autodesk.AutoCAD.Runtime.Exception e)
		{ System.Windows.Forms.MessageBox.Show(e.ToString()); }
	}

	/// <summary>
	/// Needs m_oAeccSvNetwork to be set; with no network selected the property access throws and
	/// the error is shown in a message box.
	/// </summary>
	public void getControlPoints()
	{
		try
		{ m_oAeccSvControlPoints = m_oAeccSvNetwork.ControlPoints; }
		catch (Exception e)
		{ System.Windows.Forms.MessageBox.Show(e.ToString()); }
	}

	public void getNonControlPoints()
	{
		try
		{ m_oAeccSvNonControlPoints = m_oAeccSvNetwork.NonControlPoints; }
		catch (Exception e)
		{
			System.Windows.Forms.MessageBox.Show(e.ToString());
		}
	}

	public void getDirections()
	{
		try
		{ m_oAeccSvDirections = m_oAeccSvNetwork.Directions; }
		catch (Exception e)
		{ System.Windows.Forms.MessageBox.Show(e.ToString()); }
	}

	public void getSetups()
	{
		try
		{ m_oAeccSvSetups = m_oAeccSvNetwork.Setups; }
		catch (Exception e)
		{ System.Windows.Forms.MessageBox.Show(e.ToString()); }
	}

	public AeccSurvey.IAeccSurveyProjectSettings getSurveyDatabaseSettings()
	{
		AeccSurvey.IAeccSurveyProjectSettings oSvDbSettings = null;
		try
		{ oSvDbSettings = pSvDb.GetProjectSettings(); }
		catch (Exception e)
		{ System.Windows.Forms.MessageBox.Show(e.ToString()); }
		return oSvDbSettings;
	}

	/// <summary>
	/// Order matters: getSurveyNetwork stores the network first, and the four loaders after it read
	/// their collections from that stored network.
	/// </summary>
	public void getNetworkData(string sNetwork)
	{
		getSurveyNetwork(sNetwork);
		getControlPoints();
		getNonControlPoints();
		getDirections();
		getSetups();
	}

	public double convertAngleToRadians(double dAngle)
	{
		getSurveyDatabaseSettings();
		// The settings object is fetched again through pSvDbSettings, so with no current survey
		// database this access fails on a null settings value.
		switch (pSvDbSettings.AngleUnit)
		{
			// decimal degrees
			case AeccSurvey.AeccSurveyAngleUnit.aeccSurveyAngleUnitDecimalDegree:
				dAngle = ConvertAngle.toRadians(dAngle, AngleUnit.DecimalDegrees);
				break;

			// degrees - minutes - seconds
			case AeccSurvey.AeccSurveyAngleUnit.aeccSurveyAngleUnitDegreeDMS:
				dAngle = ConvertAngle.toRadians(dAngle, AngleUnit.DegreesMinutesSeconds);
				break;
			// grads
			case AeccSurvey.AeccSurveyAngleUnit.aeccSurveyAngleUnitGrads:
				dAngle = ConvertAngle.toRadians(dAngle, AngleUnit.Gradians);
				break;
			//mils
			case AeccSurvey.AeccSurveyAngleUnit.aeccSurveyAngleUnitMils:
				dAngle = ConvertAngle.toRadians(dAngle, AngleUnit.Mils);
				break;
			//radians
			case AeccSurvey.AeccSurveyAngleUnit.aeccSurveyAngleUnitRadians:
				// For radians, and for any unit not listed, the input is returned unchanged.
				break;
			default:
				break;
		}
		return dAngle;
	}

	public double convertAngleFromRadians(double dAngle)
	{
		getSurveyDatabaseSettings();
		switch (pSvDbSettings.AngleUnit)
		{
			// decimal degrees
			case AeccSurvey.AeccSurveyAngleUnit.aeccSurveyAngleUnitDecimalDegree:
				dAngle = ConvertAngle.toDecimalDegrees(dAngle, AngleUnit.Radians);
				break;

			// degrees - minutes - seconds
			case AeccSurvey.AeccSurveyAngleUnit.aeccSurveyAngleUnitDegreeDMS:
				dAngle = ConvertAngle.toDegreesMinutesSeconds(dAngle, AngleUnit.Radians);
				break;
			// grads
			case AeccSurvey.AeccSurveyAngleUnit.aeccSurveyAngleUnitGrads:
				dAngle = ConvertAngle.toGradians(dAngle, AngleUnit.Radians);
				break;
			//mils
			case AeccSurvey.AeccSurveyAngleUnit.aeccSurveyAngleUnitMils:
				dAngle = ConvertAngle.toMils(dAngle, AngleUnit.Radians);
				break;
			//radians
			case AeccSurvey.AeccSurveyAngleUnit.aeccSurveyAngleUnitRadians:
				break;
			default:
				break;
		}
		return dAngle;
	}

	/// <summary>
	/// Maps the survey database's angle unit to the matching AngleUnit constant; radians and any
	/// unlisted unit both map to AngleUnit.Radians.
	/// </summary>
	public uint getAngleUnit()
	{
		getSurveyDatabaseSettings();
		switch (pSvDbSettings.AngleUnit)
		{
			// decimal degrees
			case AeccSurvey.AeccSurveyAngleUnit.aeccSurveyAngleUnitDecimalDegree:
				return AngleUnit.DecimalDegrees;

			// degrees - minutes - seconds
			case AeccSurvey.AeccSurveyAngleUnit.aeccSurveyAngleUnitDegreeDMS:
				return AngleUnit.DegreesMinutesSeconds;
			// grads
			case AeccSurvey.AeccSurveyAngleUnit.aeccSurveyAngleUnitGrads:
				return AngleUnit.Gradians;
			//mils
			case AeccSurvey.AeccSurveyAngleUnit.aeccSurveyAngleUnitMils:
				return AngleUnit.Mils;
			//radians
			case AeccSurvey.AeccSurveyAngleUnit.aeccSurveyAngleUnitRadians:
				return AngleUnit.Radians;
			default:
				return AngleUnit.Radians;
		}
	}

	/// <summary>
	/// Rotates a stored direction by dRotationAngle radians; each bearing type is first turned into
	/// a full-circle azimuth, with north at 0, before rotating, and each case saves the direction
	/// after the change.
	/// </summary>
	private void newDirectionFromRotationAngle(ref AeccSurvey.IAeccSurveyDirection dir, double dRotationAngle)
	{
		double dAz = 0;
		switch (dir.DirectionType)
		{
			case AeccSurvey.AeccSurveyDirectionType.aeccSurveyDirectionTypeAzimuth:
				// Azimuths are wrapped back into [0, 2π): for example 6.0 + 0.5 = 6.5 is at least
				// 2π (about 6.2832), so 2π is subtracted and the stored direction becomes about
				// 0.2168.
				dir.Direction += dRotationAngle;
				if (dir.Direction >= 2.0 * Math.PI) { dir.Direction -= (2.0 * Math.PI); }
				if (dir.Direction < 0.0) { dir.Direction = (2.0 * Math.PI) + dir.Direction; }
				dir.Save();
				break;
			case AeccSurvey.AeccSurveyDirectionType.aeccSurveyDirectionTypeBearingNE:
				dAz = dir.Direction;
				newBearingFromRotationAngle(ref dir, dAz, dRotationAngle); dir.Save();
				break;
			case AeccSurvey.AeccSurveyDirectionType.aeccSurveyDirectionTypeBearingSE:
				// A southeast bearing lies between south and east, so its azimuth is π minus the
				// bearing angle.
				dAz = Math.PI - dir.Direction;
				newBearingFromRotationAngle(ref dir, dAz, dRotationAngle); dir.Save();
				break;
			case AeccSurvey.AeccSurveyDirectionType.aeccSurveyDirectionTypeBearingSW:
				// A southwest bearing adds its angle to due south, giving π plus the bearing
				// angle.
				dAz = Math.PI + dir.Direction;
				newBearingFromRotationAngle(ref dir, dAz, dRotationAngle); dir.Save();
				break;
			case AeccSurvey.AeccSurveyDirectionType.aeccSurveyDirectionTypeBearingNW:
				// A northwest bearing is measured back from north, giving 2π minus the bearing
				// angle.
				dAz = (2.0 * Math.PI) - dir.Direction;
				newBearingFromRotationAngle(ref dir, dAz, dRotationAngle); dir.Save();
				break;
		}
	}

	/// <summary>
	/// Rotates an azimuth, wraps it into [0, 2π) and writes it back as a quadrant bearing, setting
	/// both the direction type and an angle measured from north or south.
	/// </summary>
	private void newBearingFromRotationAngle(ref AeccSurvey.IAeccSurveyDirection dir, double dAz, double dRotationAngle)
	{
		dAz += dRotationAngle;
		// One subtraction or addition of 2π is enough only while the rotation stays within one
		// full turn either way.
		if (dAz >= 2.0 * Math.PI) { dAz -= (2.0 * Math.PI); }
		if (dAz < 0.0) { dAz = (2.0 * Math.PI) + dAz; }
		// Trace: SE bearing 0.5 gives azimuth π - 0.5 ≈ 2.6416; rotating by 1.0 gives 3.6416,
		// which falls in [π, 1.5π), so the direction becomes SW with bearing 3.6416 - π = 0.5.
		if (dAz <= Math.PI / 2.0)
		{
			dir.DirectionType = AeccSurvey.AeccSurveyDirectionType.aeccSurveyDirectionTypeBearingNE;
			dir.Direction = dAz;
		}
		else if (dAz == 2.0 * Math.PI)
		{
			dir.DirectionType = AeccSurvey.AeccSurveyDirectionType.aeccSurveyDirectionTypeBearingNE;
			dir.Direction = 0.0;
		}
		else if (dAz < Math.PI && dAz > Math.PI / 2.0)
		{
			// Between east and south, the bearing is measured from south, so it is π minus the
			// azimuth.
			dir.DirectionType = AeccSurvey.AeccSurveyDirectionType.aeccSurveyDirectionTypeBearingSE;
			dir.Direction = Math.PI - dAz;
		}
		else if (dAz >= Math.PI && dAz < 1.5 * Math.PI)
		{
			// Between south and west, the bearing is the azimuth minus π.
			dir.DirectionType = AeccSurvey.AeccSurveyDirectionType.aeccSurveyDirectionTypeBearingSW;
			dir.Direction = dAz - Math.PI;
		}
		else if (dAz >= 1.5 * Math.PI && dAz < 2.0 * Math.PI)
		{
			// Between west and north, the bearing is measured back from north as 2π minus the
			// azimuth.
			dir.DirectionType = AeccSurvey.AeccSurveyDirectionType.aeccSurveyDirectionTypeBearingNW;
			dir.Direction = 2.0 * Math.PI - dAz;
		}
	}

	/// <summary>
	/// Observation counterpart of newDirectionFromRotationAngle, working on AngleType and Angle
	/// instead of DirectionType and Direction; unlike that method it does not call Save, and any
	/// exception is shown in a message box.
	/// </summary>
	private void newObsDirectionFromRotationAngle(ref AeccSurvey.IAeccSurveyObservation obs, double dRotationAngle)
	{
		try
		{
			double dAz = 0.0;
			switch (obs.AngleType)
			{
				case AeccSurvey.AeccSurveyAngleType.aeccSurveyAngleTypeAzimuth:
					// Same wrap into [0, 2π) as for directions, but computed in a local value and
					// assigned to obs.Angle once.
					dAz = obs.Angle + dRotationAngle;
					if (dAz >= 2.0 * Math.PI) { dAz -= (2.0 * Math.PI); }
					if (dAz < 0.0) { dAz = (2.0 * Math.PI) + dAz; }
					obs.Angle = dAz;
					break;

				case AeccSurvey.AeccSurveyAngleType.aeccSurveyAngleTypeBearingNE:
					dAz = obs.Angle;
					newObsBearingFromRotationAngle(ref obs, dAz, dRotationAngle);
					break;
				case AeccSurvey.AeccSurveyAngleType.aeccSurveyAngleTypeBearingSE:
					dAz = Math.PI - obs.Angle;
					newObsBearingFromRotationAngle(ref obs, dAz, dRotationAngle);
					break;
				case AeccSurvey.AeccSurveyAngleType.aeccSurveyAngleTypeBearingSW:
					dAz = Math.PI + obs.Angle;
					newObsBearingFromRotationAngle(ref obs, dAz, dRotationAngle);
					break;
				case AeccSurvey.AeccSurveyAngleType.aeccSurveyAngleTypeBearingNW:
					dAz = (2.0 * Math.PI) - obs.Angle;
					newObsBearingFromRotationAngle(ref obs, dAz, dRotationAngle);
					break;
			}
		}
		catch (Exception e)
		{
			System.Windows.Forms.MessageBox.Show(e.ToString());
		}
	}

	/// <summary>
	/// Applies the same quadrant rules as newBearingFromRotationAngle to the observation's angle
	/// type and angle.
	/// </summary>
	private void newObsBearingFromRotationAngle(ref AeccSurvey.IAeccSurveyObservation obs, double dAz, double dRotationAngle)
	{
		try
		{
			dAz += dRotationAngle;
			if (dAz >= 2.0 * Math.PI) { dAz -= (2.0 * Math.PI); }
			if (dAz < 0.0) { dAz = (2.0 * Math.PI) + dAz; }
			if (dAz <= Math.PI / 2.0)
			{
				obs.AngleType = AeccSurvey.AeccSurveyAngleType.aeccSurveyAngleTypeBearingNE;
				obs.Angle = dAz;
			}
			else if (dAz == 2.0 * Math.PI)
			{
				obs.AngleType = AeccSurvey.AeccSurveyAngleType.aeccSurveyAngleTypeBearingNE;
				obs.Angle = 0.0;
			}
			else if (dAz < Math.PI && dAz > Math.PI / 2.0)
			{
				obs.AngleType = AeccSurvey.AeccSurveyAngleType.aeccSurveyAngleTypeBearingSE;
				obs.Angle = Math.PI - dAz;
			}
			else if (dAz >= Math.PI && dAz < 1.5 * Math.PI)
			{
				obs.AngleType = AeccSurvey.AeccSurveyAngleType.aeccSurveyAngleTypeBearingSW;
				obs.Angle = dAz - Math.PI;
			}
			else if (dAz >= 1.5 * Math.PI && dAz < 2.0 * Math.PI)
			{
				obs.AngleType = AeccSurvey.AeccSurveyAngleType.aeccSurveyAngleTypeBearingNW;
				obs.Angle = (2.0 * Math.PI) - dAz;
			}
		}
		catch (Exception ex)
		{
			System.Windows.Forms.MessageBox.Show(ex.ToString());
		}
	}

	/// <summary>
	/// Reads the traverses of the stored network and rebuilds the name and description arrays so
	/// that both have one entry per traverse, in collection order.
	/// </summary>
	public void getTraverses()
	{
		try
		{
			m_oAeccSvTraverses = m_oAeccSvNetwork.Traverses;
			m_sSvTraverses = new string[m_oAeccSvTraverses.Count];
			m_sSvTraverseDescriptions = new string[m_oAeccSvTraverses.Count];

			for (int i = 0; i < m_oAeccSvTraverses.Count; i++)
			{
				m_sSvTraverses[i] = m_oAeccSvTraverses[i].Name;
				m_sSvTraverseDescriptions[i] = m_oAeccSvTraverses[i].Description;
			}
		}
		catch (Autodesk.AutoCAD.Runtime.Exception e)	{ System.Windows.Forms.MessageBox.Show(e.ToString()); }
	}

	/// <summary>
	/// Loads the traverses of the named network without changing m_oAeccSvNetwork or
	/// m_sSvCurrentNetwork, so afterwards the traverse arrays can belong to a different network
	/// than the stored one.
	/// </summary>
	public void getTraverses(string sNetwork)
	{
		try
		{
			AeccSurvey.IAeccSurveyNetwork oCurrNetwork = SvNetworks.FindItem(sNetwork);
			m_oAeccSvTraverses = oCurrNetwork.Traverses;
			m_sSvTraverses = new string[m_oAeccSvTraverses.Count];
			m_sSvTraverseDescriptions = new string[m_oAeccSvTraverses.Count];

			for (int i = 0; i < m_oAeccSvTraverses.Count; i++)
			{
				m_sSvTraverses[i] = m_oAeccSvTraverses[i].Name;
				m_sSvTraverseDescriptions[i] = m_oAeccSvTraverses[i].Description;
			}
		}
		catch (Autodesk.AutoCAD.Runtime.Exception ex)
		{ System.Windows.Forms.MessageBox.Show(ex.ToString()); }
	}

	/// <summary>
	/// Needs the traverse collection to be loaded by getTraverses; only AutoCAD runtime exceptions
	/// are caught and shown.
	/// </summary>
	public void getTraverse(string sTraverse)
	{
		try
		{ m_oAeccSvTraverse = m_oAeccSvTraverses.FindItem(sTraverse); }
		catch (Autodesk.AutoCAD.Runtime.Exception ex)
		{ System.Windows.Forms.MessageBox.Show(ex.ToString()); }
	}

	private string getTraverseName()
	{ return m_oAeccSvTraverse.Name; }

	private string getTraverseDescription()
	{ return m_oAeccSvTraverse.Description; }

	public string[] getTraverseNames()
	{ return m_sSvTraverses; }

	public string[] getTraverseDescriptions()
	{ return m_sSvTraverseDescriptions; }

	private void setCurrentSurveyNetwork(string sNetwork)
	{
		// An empty name clears the selection and stores a null network without touching the
		// traverse arrays.
		if (sNetwork == "")
		{
			m_sSvCurrentNetwork = "";
			m_oAeccSvNetwork = null;
			return;
		}
		try
		{
			for (int i = 0; i < SvNetworks.Count; i++)
			{
				// Exact, case-sensitive name match; when no network matches, the previous
				// selection and traverse arrays stay as they were.
				if (sNetwork == SvNetworks[i].Name)
				{
					m_oAeccSvNetwork = SvNetworks[i];
					m_sSvCurrentNetwork = m_oAeccSvNetwork.Name;
					getTraverses();
					break;
				}
			}
		}
		catch (Autodesk.AutoCAD.Runtime.Exception e)
		{ System.Windows.Forms.MessageBox.Show(e.ToString()); }
	}

	public void setCurrentTraverse(string sTraverse)
	{
		// An empty name clears only the stored traverse name; m_oAeccSvTraverse keeps the traverse
		// chosen earlier.
		if (sTraverse == "")
		{
			m_sSvCurrentTraverse = "";
			return;
		}
		try
		{
			for (int i = 0; i < m_oAeccSvTraverses.Count; i++)
			{
				// Case-sensitive match against the loaded traverse collection; no match leaves the
				// current traverse unchanged.
				if (sTraverse == m_oAeccSvTraverses[i].Name)
				{
					m_oAeccSvTraverse = m_oAeccSvTraverses[i];
					m_sSvCurrentTraverse = m_oAeccSvTraverse.Name;
					break;
				}
			}
		}
		catch (Autodesk.AutoCAD.Runtime.Exception e)
		{ System.Windows.Forms.MessageBox.Show(e.ToString()); }
	}

	public void createNewTraverse(string sTraverse, int nInitialStationPointNumber,
			int nInitialBacksightPointNumber, int[] varStationPointNumbers,
				int nFinalForesightPointNumber)
	{
		try
		{
			// Create receives the final foresight point number before the station point array,
			// which is the reverse of this method's own parameter order.
			m_oAeccSvTraverse = m_oAeccSvTraverses.Create(sTraverse, nInitialStationPointNumber,
				nInitialBacksightPointNumber, nFinalForesightPointNumber, varStationPointNumbers);
			m_sSvCurrentTraverse = m_oAeccSvTraverse.Name;
		}
		catch (Autodesk.AutoCAD.Runtime.Exception e)
		{ System.Windows.Forms.MessageBox.Show(e.ToString()); }
	}

	public AeccSurvey.IAeccSurveyTraverse getCurrentTraverse()
	{
		return m_oAeccSvTraverse;
	}

	public AeccSurvey.IAeccSurveyNetwork getCurrentSurveyNetwork()
	{
		return m_oAeccSvNetwork;
	}

	public void getSurveyFigureNames()
	{
		try
		{
			// Figures that come back null leave their slot in the array as null rather than being
			// skipped, so the array length matches the figure count.
			m_sSvFigures = new string[pSvFiguresCol.Count];

			for (int i = 0; i < pSvFiguresCol.Count; i++)
			{ if (pSvFiguresCol[i] != null) { m_sSvFigures[i] = pSvFiguresCol[i].Name; } }
		}
		catch (Autodesk.AutoCAD.Runtime.Exception e)
		{ System.Windows.Forms.MessageBox.Show(e.ToString()); }
	}

	public AeccSurvey.IAeccSurveyFigures getSurveyFiguresCol()
	{
		AeccSurvey.IAeccSurveyFigures oFigsCol = null;
		try
		{ oFigsCol = pSvDb.Figures; }
		catch (Autodesk.AutoCAD.Runtime.Exception e)
		{ System.Windows.Forms.MessageBox.Show(e.ToString()); }
		return oFigsCol;
	}

	/// <summary>
	/// Finds the figure whose object id equals oId by comparing both ids as integers; returns an
	/// empty string for a zero id or when no figure matches.
	/// </summary>
	public string getSurveyFigure(ObjectId oId)
	{
		string sName = "";
		// OldIdPtr is cast to int so it can be compared directly with the integer id that each COM
		// figure reports for the active database.
		int iId = (int)oId.OldIdPtr;
		if (iId == 0) { return sName; }
		AutoCAD.Common.AcadDatabase oAcDb = (AutoCAD.Common.AcadDatabase)m_doc.Database.AcadDatabase;
		try
		{
			for (int i = 0; i < pSvFiguresCol.Count; i++)
			{
				if (pSvFiguresCol[i] != null)
				{
					// Each figure reports its id for the active document's COM database, taken
					// from m_doc, so m_doc must still be set.
					int iFigId = (int)pSvFiguresCol[i].GetObjectId(oAcDb);
					if (iFigId == iId)
					{ sName = pSvFiguresCol[i].Name; break; }
				}
			}
		}
		catch (Autodesk.AutoCAD.Runtime.Exception e)
		{ System.Windows.Forms.MessageBox.Show(e.ToString()); }
		return sName;
	}

	/// <summary>
	/// Returns the Point0 numbers of the first figure whose name matches sName exactly, in node
	/// order; no match gives an empty array.
	/// </summary>
	public int[] getFigurePointNumbers(string sName)
	{
		ArrayList alFigPointNumbers = new ArrayList();
		int[] varPointNumbers = new int[0];

		try
		{
			for (int i = 0; i < pSvFiguresCol.Count; i++)
			{
				if (pSvFiguresCol[i] != null && sName.Equals(pSvFiguresCol[i].Name))
				{
					AeccSurvey.IAeccSurveyFigure oCurrFig = pSvFiguresCol[i];
					for (int j = 0; j < oCurrFig.FigureNodes.Count; j++)
					{
						// Nodes whose Point0 is 0 are left out, so the result can be shorter than
						// the figure's node count.
						if (oCurrFig.FigureNodes[j].Point0 != 0)
						{
							alFigPointNumbers.Add(oCurrFig.FigureNodes[j].Point0);
						}
					}
					break;
				}
			}
			// The ArrayList is copied into an int array only after the search ends; if an AutoCAD
			// runtime exception is thrown before this, the empty array created above is returned.
			varPointNumbers = new int[alFigPointNumbers.Count];
			for (int i = 0; i < alFigPointNumbers.Count; i++)
			{
				varPointNumbers[i] = (int)alFigPointNumbers[i];
			}
		}
		catch (Autodesk.AutoCAD.Runtime.Exception e)
		{
			System.Windows.Forms.MessageBox.Show(e.ToString());
		}
		return varPointNumbers;
	}

	/// <summary>
	/// Fills the geodetic fields of spt from its easting and northing, converting to metric first
	/// and returning latitude and longitude in the survey database's angle unit.
	/// </summary>
	public SurveyPoint getLatLongFromNorthEast(SurveyPoint spt)
	{
		double dblEasting = 0.0;
		double dblNorthing = 0.0;
		double dblLatitude = 0.0;
		double dblLongitude = 0.0;
		try
		{
			getSurveyDatabaseSettings();
			// The projection call below works in metric units, so the point's display-unit
			// coordinates are converted first.
			dblEasting = pSvDbSettings.ConvertUiToMetric(spt.pEasting);
			dblNorthing = pSvDbSettings.ConvertUiToMetric(spt.pNorthing);

			// The survey database zone, turned to lower-case text, decides whether a conversion is
			// possible at all.
			String strZone = pSvDbSettings.Zone.ToString().ToLower();
			AeccDb.IAeccSettingsDrawing iaeccsettingsdrawing = pAeccDoc.Settings.DrawingSettings;
			AeccDb.IAeccSettingsUnitZone iaeccsettingsunitzone = iaeccsettingsdrawing.UnitZoneSettings;
			AeccDb.IAeccSettingsCoordinateSystem iaeccsettingscoordinatesystem = iaeccsettingsunitzone.CoordinateSystem;
			AeccDb.IAeccSettingsTransformation iaeccsettingstransformation = iaeccsettingsdrawing.TransformationSettings;
			Boolean blnApply = iaeccsettingstransformation.ApplyTransformSettings;
			String strCSC = iaeccsettingscoordinatesystem.CSCode.ToString().ToLower();
			// With an empty zone string no conversion is attempted and the point is only marked as
			// not geodetic.
			if (strZone != "")
			{
				pSvDbSettings.ConvertEastingNorthingToLongitudeLatitude(dblEasting, dblNorthing, out dblLongitude, out dblLatitude);
				// The conversion call returns radians, so both values go through
				// convertAngleFromRadians to match the database's angle unit.
				spt.pLongitude = convertAngleFromRadians(dblLongitude);
				spt.pLatitude = convertAngleFromRadians(dblLatitude);
				spt.pIsGeodetic = true;
			}
			else
			{ spt.pIsGeodetic = false; }
		}
		catch (Exception ex)
		{ System.Windows.Forms.MessageBox.Show(ex.ToString()); }
		return spt;
	}

	/// <summary>
	/// Has no body; the constructor calls it before initialize.
	/// </summary>
	private void InitializeComponent()
	{
	}
	#endregion

	#region SURVEY XML PROPERTIES
	// FIGURE XML PROPERTIES
	public string[] getFigureLandXMLPropXMLNames()
	{
		AeccSurvey.IAeccSurveyLandXMLXPropertyDefinitionsRoot oLandXMLXPropDefRoot;
		AeccSurvey.IAeccSurveyLandXMLXPropertyDefinitions oLandXMLXPropDefs;

		// Figure and survey point name lookups differ only in the feature type passed here; the
		// returned names keep the order of the definitions collection.
		oLandXMLXPropDefRoot = pSvDb.GetLandXMLXPropertyDefinitionsRoot(AeccSurvey.AeccSurveyFeatureType.aeccSurveyFeatureTypeFigure);
		oLandXMLXPropDefs = oLandXMLXPropDefRoot.GetItems();

		string[] sXMLNames = new string[oLandXMLXPropDefs.Count];

		for (int i = 0; i < oLandXMLXPropDefs.Count; i++)
		{ sXMLNames[i] = oLandXMLXPropDefs.Item(i).XmlName; }

		oLandXMLXPropDefRoot = null;
		oLandXMLXPropDefs = null;

		return sXMLNames;
	}

	public string[] getFigureUserDefinedPropXMLNames()
	{
		AeccSurvey.IAeccSurveyUserDefinedXPropertyDefinitions oUserDefinedXPropDefs;

		// User-defined definitions come straight from the project, without the root object that
		// the LandXML lookups go through.
		oUserDefinedXPropDefs = pSvDb.GetUserDefinedXPropertyDefinitions(AeccSurvey.AeccSurveyFeatureType.aeccSurveyFeatureTypeFigure);

		string[] sXMLNames = new string[oUserDefinedXPropDefs.Count];

		for (int i = 0; i < oUserDefinedXPropDefs.Count; i++)
		{ sXMLNames[i] = oUserDefinedXPropDefs.Item(i).XmlName; }
		oUserDefinedXPropDefs = null;
		return sXMLNames;
	}

	// SVPT XML PROPERTIES
	public string[] getSvPtLandXMLPropXMLNames()
	{
		AeccSurvey.IAeccSurveyLandXMLXPropertyDefinitionsRoot oLandXMLXPropDefRoot;
		AeccSurvey.IAeccSurveyLandXMLXPropertyDefinitions oLandXMLXPropDefs;

		oLandXMLXPropDefRoot = pSvDb.GetLandXMLXPropertyDefinitionsRoot(AeccSurvey.AeccSurveyFeatureType.aeccSurveyFeatureTypePoint);
		oLandXMLXPropDefs = oLandXMLXPropDefRoot.GetItems();

		string[] sXMLNames = new string[oLandXMLXPropDefs.Count];

		for (int i = 0; i < oLandXMLXPropDefs.Count; i++)
		{ sXMLNames[i] = oLandXMLXPropDefs.Item(i).XmlName; }

		oLandXMLXPropDefRoot = null;
		oLandXMLXPropDefs = null;

		return sXMLNames;
	}

	public string[] getSvPtUserDefinedPropXMLNames()
	{
		AeccSurvey.IAeccSurveyUserDefinedXPropertyDefinitions oUserDefinedXPropDefs;

		oUserDefinedXPropDefs = pSvDb.GetUserDefinedXPropertyDefinitions(AeccSurvey.AeccSurveyFeatureType.aeccSurveyFeatureTypePoint);

		string[] sXMLNames = new string[oUserDefinedXPropDefs.Count];

		for (int i = 0; i < oUserDefinedXPropDefs.Count; i++)
		{ sXMLNames[i] = oUserDefinedXPropDefs.Item(i).XmlName; }
		oUserDefinedXPropDefs = null;
		return sXMLNames;
	}

	public uint getFiguretLandXMLPropType(string sXMLName)
	{
		AeccSurvey.IAeccSurveyLandXMLXPropertyDefinitionsRoot oLandXMLXPropDefRoot;
		AeccSurvey.IAeccSurveyLandXMLXPropertyDefinitions oLandXMLXPropDefs;

		oLandXMLXPropDefRoot = pSvDb.GetLandXMLXPropertyDefinitionsRoot(AeccSurvey.AeccSurveyFeatureType.aeccSurveyFeatureTypeFigure);
		oLandXMLXPropDefs = oLandXMLXPropDefRoot.GetItems();

		// The definition is looked up by its XML name, and its type is returned as an unsigned
		// code.
		uint iType = (uint)oLandXMLXPropDefs.Item(sXMLName).Type;

		// A type code of 18 whose definition carries a non-empty StringArray is reported as
		// uint.MaxValue; every other code, and 18 with an empty list, is returned unchanged.
		if (iType == 18)
		{
			string[] saListedValues = oLandXMLXPropDefs.Item(sXMLName).StringArray;
			if (saListedValues.Length > 0) { iType = uint.MaxValue; }
		}

		oLandXMLXPropDefs = null;
		return iType;
	}

	public uint getSvPtLandXMLPropType(string sXMLName)
	{
		AeccSurvey.IAeccSurveyLandXMLXPropertyDefinitionsRoot oLandXMLXPropDefRoot;
		AeccSurvey.IAeccSurveyLandXMLXPropertyDefinitions oLandXMLXPropDefs;

		oLandXMLXPropDefRoot = pSvDb.GetLandXMLXPropertyDefinitionsRoot(AeccSurvey.AeccSurveyFeatureType.aeccSurveyFeatureTypePoint);
		oLandXMLXPropDefs = oLandXMLXPropDefRoot.GetItems();

		uint iType = (uint)oLandXMLXPropDefs.Item(sXMLName).Type;

		if (iType == 18)
		{
			string[] saListedValues = oLandXMLXPropDefs.Item(sXMLName).StringArray;
			if (saListedValues.Length > 0) { iType = uint.MaxValue; }
		}

		oLandXMLXPropDefs = null;
		return iType;
	}

	/// <summary>
	/// Same type rule as the LandXML variants, applied to user-defined figure property definitions.
	/// </summary>
	public uint getFigureUserDefinedPropType(string sXMLName)
	{
		AeccSurvey.IAeccSurveyUserDefinedXPropertyDefinitions oUDXPropDefs;
		oUDXPropDefs = pSvDb.GetUserDefinedXPropertyDefinitions(AeccSurvey.AeccSurveyFeatureType.aeccSurveyFeatureTypeFigure);
		uint iType = (uint)oUDXPropDefs.Item(sXMLName).Type;
		if (iType == 18)
		{
			string[] saListedValues = oUDXPropDefs.Item(sXMLName).StringArray;
			if (saListedValues.Length > 0) { iType = uint.MaxValue; }
		}
		oUDXPropDefs = null;
		return iType;
	}

	public uint getSvPtUserDefinedPropType(string sXMLName)
	{
		AeccSurvey.IAeccSurveyUserDefinedXPropertyDefinitions oUDXPropDefs;
		oUDXPropDefs = pSvDb.GetUserDefinedXPropertyDefinitions(AeccSurvey.AeccSurveyFeatureType.aeccSurveyFeatureTypePoint);
		uint iType = (uint)oUDXPropDefs.Item(sXMLName).Type;
		if (iType == 18)
		{
			string[] saListedValues = oUDXPropDefs.Item(sXMLName).StringArray;
			if (saListedValues.Length > 0) { iType = uint.MaxValue; }
		}
		oUDXPropDefs = null;
		return iType;
	}
	#endregion

	#region PARCEL METHODS
	/// <summary>
	/// For every parcel in every site, reads each user-defined property of one fixed classification
	/// after applying it to the site's parcels; values are read and discarded, and read errors are
	/// shown per property.
	/// </summary>
	public void TEST_getParcelUserDefindProperties()
	{
		try
		{
			AeccDb.IAeccDatabase oAeccDb = (AeccDb.IAeccDatabase)pAeccDoc.Database;
			AeccDb.IAeccUserDefinedPropertyClassification oPropertyClassification = oAeccDb.ParcelUserDefinedPropertyClassifications.Item("Caltrans");
			AeccDb.IAeccUserDefinedProperties oUDPProperties = oPropertyClassification.UserDefinedProperties;
			AeccDb.IAeccSites oAeccSites = null;
			AeccDb.IAeccSite oAeccSite = null;
			AeccDb.IAeccParcels oAeccParcels = null;
			AeccDb.IAeccParcel oAeccParcel = null;
			AeccDb.IAeccUserDefinedProperty oUDP = null;
			object oValue = new object();

			oAeccSites = oAeccDb.Sites;
			for (int i = 0; i < oAeccSites.Count; i++)
			{
				oAeccSite = oAeccSites.Item(i);
				oAeccParcels = oAeccSite.Parcels;

				// Applying the classification to the whole parcel collection comes before the
				// value reads, so each parcel carries that classification's properties when they
				// are read.
				oAeccParcels.Properties.SetUserDefinedPropertyClassification(AeccDb.AeccUDPClassificationApplyWay.aeccUDPClassificationApplyAll, oPropertyClassification);

				for (int j = 0; j < oAeccParcels.Count; j++)
				{
					oAeccParcel = oAeccParcels.Item(j);
					for (int z = 0; z < oUDPProperties.Count; z++)
					{
						oUDP = oUDPProperties.Item(z);
						try
						{
							// Only string and boolean fields are read, and both results are cast
							// to string.
							if (oUDP.PropertyFieldType == AeccDb.AeccUDPPropertyFieldType.aeccUDPPropertyFieldTypeString) { string sVal = (string)oAeccParcel.GetUserDefinedPropertyValue(oUDP); }
							if (oUDP.PropertyFieldType == AeccDb.AeccUDPPropertyFieldType.aeccUDPPropertyFieldTypeBoolean) { string sVal = (string)oAeccParcel.GetUserDefinedPropertyValue(oUDP); }
						}
						catch (Exception ex)
						{
							MessageBox.Show(ex.ToString());
						}
					}
				}
			}
		}
		catch (Exception e)
		{ }
	}

	/// <summary>
	/// Sums the parcel counts of all sites; if a lookup throws, the sum gathered up to that point
	/// is returned.
	/// </summary>
	public int getTotalParcelCount()
	{
		int iParcelCnt = 0;
		try
		{
			AeccDb.IAeccDatabase oAeccDb = (AeccDb.IAeccDatabase)pAeccDoc.Database;
			AeccDb.IAeccSites oAeccSites = null;
			AeccDb.IAeccSite oAeccSite = null;
			oAeccSites = oAeccDb.Sites;
			for (int i = 0; i < oAeccSites.Count; i++)
			{
				oAeccSite = oAeccSites.Item(i);
				iParcelCnt += oAeccSite.Parcels.Count;

			}
		}
		catch (Exception e)
		{ }
		return iParcelCnt;
	}

	public string getParcelAreaSuffix()
	{
		string sSuffix = "";
		try
		{
			// The ambient area unit is read as an integer code, and the switch below maps each
			// known code to a display suffix.
			int iUnits = (int)pAeccDb.Settings.ParcelSettings.AmbientSettings.AreaSettings.Unit.Value;
			switch (iUnits)
			{
				// For example a code of 3 gives "acres"; code 6 and any unlisted code give an
				// empty suffix.
				case 3: { sSuffix = "acres"; break; }
				case 4: { sSuffix = "hectares"; break; }
				case 2: { sSuffix = "sq.ft."; break; }
				case 5: { sSuffix = "sq.km"; break; }
				case 1: { sSuffix = "sq.m"; break; }
				case 6: { sSuffix = ""; break; }
				case 7: { sSuffix = "sq.yd"; break; }
			}
		}
		catch (Exception e) { MessageBox.Show(e.ToString()); }
		return sSuffix;
	}

	public string getParcelDistanceSuffix()
	{
		string sSuffix = "";
		try
		{
			// Distance units use a separate code table from areas: here 3 means "ft" and 1 means
			// "m", and unlisted codes give an empty suffix.
			int iUnits = (int)pAeccDb.Settings.ParcelSettings.AmbientSettings.DistanceSettings.Unit.Value;
			switch (iUnits)
			{
				case 8: { sSuffix = "cm"; break; }
				case 9: { sSuffix = "dm"; break; }
				case 3: { sSuffix = "ft"; break; }
				case 4: { sSuffix = "in"; break; }
				case 2: { sSuffix = "km"; break; }
				case 1: { sSuffix = "m"; break; }
				case 6: { sSuffix = "mi"; break; }
				case 7: { sSuffix = "mm"; break; }
				case 5: { sSuffix = "yd"; break; }
			}
		}
		catch (Exception e)
		{ MessageBox.Show(e.ToString()); }
		return sSuffix;
	}

	/// <summary>
	/// Replaces parcelInfos with a new list and adds one ParcelInfo per parcel, site by site,
	/// holding its basic properties and every user-defined property of every classification.
	/// </summary>
	public void getParcelUserDefinedProperties(ref List<ParcelInfo> parcelInfos)
	{
		try
		{
			AeccDb.IAeccUserDefinedPropertyClassification oPropertyClassification = null;
			AeccDb.IAeccUserDefinedProperties oUDPProperties = null;
			AeccDb.IAeccSites oAeccSites = null;
			AeccDb.IAeccSite oAeccSite = null;
			AeccDb.IAeccParcels oAeccParcels = null;
			AeccDb.IAeccParcel oAeccParcel = null;
			AeccDb.IAeccUserDefinedProperty oUDP = null;
			string sValue = "";
			string sName = "";
			string sClassName = "";
			string sDescription = "";
			string sFieldType = "";
			ParcelInfo oParcelInfo = new ParcelInfo();
			int iTotalParcelCnt = getTotalParcelCount();
			// The caller's list is replaced before any parcel is read, so if the outer try fails,
			// the caller gets an empty or partly filled list and no message is shown.
			parcelInfos = new List<ParcelInfo>();
			// Area and perimeter are rounded to the drawing's ambient precision: with an area
			// precision of 2, an area of 1234.5678 is stored as the text "1234.57".
			int iAreaPrecision = pAeccDb.Settings.ParcelSettings.AmbientSettings.AreaSettings.Precision.Value;
			int iDistancePrecision = pAeccDb.Settings.ParcelSettings.AmbientSettings.DistanceSettings.Precision.Value;
			int parcelCount = 0, udpClassCnt = pAeccDb.ParcelUserDefinedPropertyClassifications.Count;
			oAeccSites = pAeccDb.Sites;
			for (int i = 0; i < oAeccSites.Count; i++)
			{
				oAeccSite = oAeccSites.Item(i);
				oAeccParcels = oAeccSite.Parcels;
				for (int j = 0; j < oAeccParcels.Count; j++)
				{
					oParcelInfo = new ParcelInfo();
					oAeccParcel = oAeccParcels.Item(j);
					// Each property is read in its own try, so one failing read leaves only that
					// field unset and the rest of the parcel is still recorded.
					try { oParcelInfo.Properties.Area = Math.Round(oAeccParcel.Statistics.Area, iAreaPrecision).ToString(); }
					catch (Exception e) { }
					try { oParcelInfo.Properties.AreaLabelStyle = oAeccParcel.AreaLabelStyle.Name; }
					catch (Exception e) { }
					try { oParcelInfo.Properties.Description = oAeccParcel.Description; }
					catch (Exception e) { }
					try { oParcelInfo.Properties.Name = oAeccParcel.Name; }
					catch (Exception e) { }
					try { oParcelInfo.Properties.Number = oAeccParcel.Number.ToString(); }
					catch (Exception e) { }
					try { oParcelInfo.Properties.Perimeter = Math.Round(oAeccParcel.Statistics.Perimeter, iDistancePrecision).ToString(); }
					catch (Exception e) { }
					try { oParcelInfo.Properties.Style = oAeccParcel.StyleName; }
					catch (Exception e) { }
					try { oParcelInfo.Properties.Site = oAeccSite.Name; }
					catch (Exception e) { }
					// Every classification is applied to the site's parcels before its properties
					// are read, so each parcel gets values from all classifications in turn.
					for (int z = 0; z < udpClassCnt; z++)
					{
						oPropertyClassification = pAeccDb.ParcelUserDefinedPropertyClassifications.Item(z);
						oUDPProperties = oPropertyClassification.UserDefinedProperties;
						oAeccParcels.Properties.SetUserDefinedPropertyClassification(AeccDb.AeccUDPClassificationApplyWay.aeccUDPClassificationApplyAll, oPropertyClassification);

						for (int k = 0; k < oUDPProperties.Count; k++)
						{
							oUDP = oUDPProperties.Item(k);
							try { sClassName = oPropertyClassification.Name; }
							catch (Exception e) { }
							try { sName = oUDP.Name; }
							catch (Exception e) { }
							// A failed value read is recorded as an empty string; the other reads
							// here keep the value from the previous property if they fail.
							try { sValue = oAeccParcel.GetUserDefinedPropertyValue(oUDP).ToString(); }
							catch (Exception e) { sValue = ""; }
							try { sDescription = oUDP.Description; }
							catch (Exception e) { }
							try { sFieldType = oUDP.PropertyFieldType.ToString(); }
							catch (Exception e) { }
							// Each user-defined property is stored under its classification name,
							// property name, field type, value and description.
							oParcelInfo.setUDP(sClassName, sName, sFieldType, sValue, sDescription);
						}
					}
					parcelInfos.Add(oParcelInfo);
					parcelCount++;
				}
			}
		}
		catch (Exception ex)
		{ }
	}

	/// <summary>
	/// Collects the names of all parcel styles in collection order.
	/// </summary>
	public string[] getParcelStyleNames()
	{
		AeccDb.IAeccParcelStyles oAeccParcelStyles = pAeccDb.ParcelStyles;
		string[] sStyleNames = new string[oAeccParcelStyles.Count];
		for (int i = 0; i < oAeccParcelStyles.Count; i++)
		{
			sStyleNames[i] = oAeccParcelStyles[i].Name;
		}
		return sStyleNames;
	}

	/// <summary>
	/// Collects the names of all parcel area label styles in collection order.
	/// </summary>
	public string[] getParcelAreaLabelStyleNames()
	{
		AeccDb.IAeccLabelStyles oAeccAreaLabelStyles = pAeccDb.ParcelLabelStyles.AreaLabelStyles;
		string[] sStyleNames = new string[oAeccAreaLabelStyles.Count];

		for (int i = 0; i < oAeccAreaLabelStyles.Count; i++)
		{
			sStyleNames[i] = oAeccAreaLabelStyles[i].Name;
		}
		return sStyleNames;
	}

	/// <summary>
	/// Writes each ParcelInfo back to every parcel whose site name and parcel name both match it,
	/// setting the area label style, description, style and user-defined values.
	/// </summary>
	public void setParcelUserDefinedProperties(ref List<ParcelInfo> parcelInfos)
	{
		try
		{
			// An empty list returns right away, before any database settings are read.
			if (parcelInfos.Count == 0) { return; }

			AeccDb.IAeccUserDefinedPropertyClassification oPropertyClassification = null;
			AeccDb.IAeccUserDefinedProperties oUDPProperties = null;
			AeccDb.IAeccSites oAeccSites = null;
			AeccDb.IAeccSite oAeccSite = null;
			AeccDb.IAeccParcels oAeccParcels = null;
			AeccDb.IAeccParcel oAeccParcel = null;
			AeccDb.IAeccUserDefinedProperty oUDP = null;
			ParcelInfo oParcelInfo = new ParcelInfo();
			int iTotalParcelCnt = getTotalParcelCount();
			int iAreaPrecision = pAeccDb.Settings.ParcelSettings.AmbientSettings.AreaSettings.Precision.Value;
			int iDistancePrecision = pAeccDb.Settings.ParcelSettings.AmbientSettings.DistanceSettings.Precision.Value;
			int udpClassCnt = pAeccDb.ParcelUserDefinedPropertyClassifications.Count;

			//WRITE TO ACAD OBJECTS (PARCELS) FROM LIST
			for (int z = 0; z < parcelInfos.Count; z++)
			{
				oParcelInfo = new ParcelInfo();
				// The freshly created ParcelInfo is replaced at once by the list entry; the list
				// entry is what the loop uses.
				oParcelInfo = parcelInfos[z];
				oAeccSites = pAeccDb.Sites;
				for (int i = 0; i < oAeccSites.Count; i++)
				{
					oAeccSite = oAeccSites.Item(i);
					oAeccParcels = oAeccSite.Parcels;
					for (int j = 0; j < oAeccParcels.Count; j++)
					{
						oAeccParcel = oAeccParcels.Item(j);
						// Matching uses names only, so if two parcels in one site share a name,
						// both receive the same values.
						if ((oAeccSite.Name == oParcelInfo.Properties.Site) && (oAeccParcel.Name == oParcelInfo.Properties.Name))
						{
							// The area label style is looked up by the name stored in the
							// ParcelInfo.
							oAeccParcel.AreaLabelStyle = pAeccDb.ParcelLabelStyles.AreaLabelStyles[oParcelInfo.Properties.AreaLabelStyle];
							oAeccParcel.Description = oParcelInfo.Properties.Description;
							oAeccParcel.set_Style(oParcelInfo.Properties.Style);

							for (int k = 0; k < udpClassCnt; k++)
							{
								oPropertyClassification = pAeccDb.ParcelUserDefinedPropertyClassifications.Item(k);
								oUDPProperties = oPropertyClassification.UserDefinedProperties;
								// Applying each classification to the site's parcels is needed
								// before its user-defined properties can be set on a parcel.
								oAeccParcels.Properties.SetUserDefinedPropertyClassification(AeccDb.AeccUDPClassificationApplyWay.aeccUDPClassificationApplyAll, oPropertyClassification);

								for (int l = 0; l < oUDPProperties.Count; l++)
								{
									oUDP = oUDPProperties.Item(l);
									foreach (xUserDefinedProperty oUDProp in oParcelInfo.getUDPs())
									{
										// Properties are matched by name alone, not by
										// classification, so a name used in several
										// classifications gets the same value in each.
										if (oUDProp.Name == oUDP.Name)
										{
											// A failed write of one property is ignored, and the
											// remaining properties are still written.
											try { oAeccParcel.SetUserDefinedPropertyValue(oUDP, oUDProp.Value); }
											catch (Exception e) { }
										}
									}
								}
							}
						}
					}
				}
			}
		}
		catch (Exception ex)
		{ MessageBox.Show(ex.ToString()); }
	}

	/// <summary>
	/// Collects a two-vertex polyline for each line or curve piece of every parcel segment whose
	/// label count differs from its element count, then draws them all as red transient graphics.
	/// </summary>
	public void TEST_getParcelSegmentLabels()
	{
		Transaction tr = AcApi.pTm.StartTransaction();
		try
		{
			AeccDb.IAeccSites oSites = null;
			AeccDb.IAeccSite oSite = null;
			AeccDb.IAeccParcels oParcels = null;
			AeccDb.IAeccParcel oParcel = null;
			List<Polyline> pLines = new List<Polyline>();
			int iTotalParcelCnt = getTotalParcelCount();
			int iAreaPrecision = pAeccDb.Settings.ParcelSettings.AmbientSettings.AreaSettings.Precision.Value;
			int iDistancePrecision = pAeccDb.Settings.ParcelSettings.AmbientSettings.DistanceSettings.Precision.Value;
			oSites = pAeccDb.Sites;
			for (int i = 0; i < oSites.Count; i++)
			{
				oSite = oSites.Item(i);
				oParcels = oSite.Parcels;
				for (int j = 0; j < oParcels.Count; j++)
				{
					oParcel = oParcels.Item(j);
					for (int k = 0; k < oParcel.ParcelLoops.Count; k++)
					{
						AeccDb.IAeccParcelLoop oLoop = oParcel.ParcelLoops[k];
						for (int l = 0; l < oLoop.Count; l++)
						{
							AeccDb.IAeccParcelSegmentElement oSegment = oLoop[l];
							AeccDb.IAeccParcelSegmentLabels oCheck = oSegment.ParcelSegment.SegmentLabels;

							int sheckCnt = oCheck.Count;
							int loopCnt = oLoop.Count;
							int elementCnt = oSegment.ParcelSegment.Count;
							// Only segments whose label count and element count differ are drawn,
							// which marks segments that have fewer or more labels than pieces.
							if (sheckCnt != elementCnt)
							{
								for (int z = 0; z < oSegment.ParcelSegment.Count; z++)
								{
									AeccDb.IAeccParcelSegmentLine oTemp = null;
									AeccDb.IAeccParcelSegmentCurve oTemp2 = null;
									object oTemp3 = oSegment.ParcelSegment.Item(z);
									if (oTemp3 is AeccDb.IAeccParcelSegmentLine)
									{
										oTemp = (AeccDb.IAeccParcelSegmentLine)oTemp3;
										Polyline oLine = new Polyline();
										// Line pieces become straight two-vertex polylines from
										// start to end.
										oLine.AddVertexAt(0, new Point2d(oTemp.StartX, oTemp.StartY), 0, 0, 0);
										oLine.AddVertexAt(1, new Point2d(oTemp.EndX, oTemp.EndY), 0, 0, 0);
										pLines.Add(oLine);
									}
									else if (oTemp3 is AeccDb.IAeccParcelSegmentCurve)
									{
										oTemp2 = (AeccDb.IAeccParcelSegmentCurve)oTemp3;
										Polyline oLine = new Polyline();
										oLine.AddVertexAt(0, new Point2d(oTemp2.StartX, oTemp2.StartY), 0, 0, 0);
										// Curve pieces also use two vertices, with the curve's
										// bulge passed on the end vertex.
										oLine.AddVertexAt(1, new Point2d(oTemp2.EndX, oTemp2.EndY), oTemp2.Bulge, 0, 0);
										pLines.Add(oLine);
									}
								}
							}
						}
					}
				}
			}
			for (int i = 0; i < pLines.Count; i++)
			{
				Polyline oPl = pLines[i];
				// All polylines are drawn as red transient graphics, and the screen is refreshed
				// once after the loop.
				AcApi.drawTransientGraphic(oPl, System.Drawing.Color.Red);
			}
			AcadApp.UpdateScreen();
		}
		catch (Exception ex)
		{ MessageBox.Show(ex.ToString()); }
	}

	/// <summary>
	/// Adds to parcelSegments every site parcel segment whose label count differs from its
	/// elements' piece counts, keyed by site name and handle.
	/// </summary>
	public void checkForMissingParcelSegmentLabels(ref Dictionary<String, AeccDb.IAeccParcelSegment> parcelSegments)
	{
		AeccDb.IAeccSites oSites = null;
		AeccDb.IAeccSite oSite = null;
		AeccDb.IAeccParcelSegments oParcelSegments = null;
		AeccDb.IAeccParcelSegment oParcelSegment = null;
		AeccDb.IAeccParcelSegmentLabels oAreaLabels = null;
		AeccDb.IAeccParcelSegmentElement oSegment = null;
		// The transaction is disposed when the using block ends, whether the loop finishes or the
		// catch runs.
		using (Transaction tr = AcApi.pTm.StartTransaction())
		{
			try
			{
				oSites = pAeccDb.Sites;
				for (int i = 0; i < oSites.Count; i++)
				{
					oSite = oSites.Item(i);
					oParcelSegments = oSite.ParcelSegments;
					for (int j = 0; j < oParcelSegments.Count; j++)
					{
						oParcelSegment = oParcelSegments.Item(j);
						oAreaLabels = oParcelSegment.SegmentLabels;
						for (int k = 0; k < oParcelSegment.Count; k++)
						{
							oSegment = oParcelSegment.Item(k);
							int iParcelCnt = oSegment.ParcelSegment.Count;
							int iLabelCnt = oAreaLabels.Count;
							// The comparison runs once per element, so one segment can fail it
							// several times; the key check below stops duplicates.
							if (iLabelCnt != iParcelCnt)
							{
								// A key such as "Site 1|1A2" (site name, a pipe, then the handle)
								// keeps segments of different sites apart, and entries already in
								// the dictionary, including ones added by the caller, are not
								// replaced.
								string sKey = oSite.Name + "|" + oParcelSegment.Handle.ToString();
								if (!parcelSegments.ContainsKey(sKey))
								{
									parcelSegments.Add(sKey, oParcelSegment);
								}
							}

						}
					}
				}
			}
			catch (Exception e)
			{
				MessageBox.Show(e.ToString());
			}
		}
	}
	#endregion

	/// <summary>
	/// Releases the stored survey COM objects in field order and then drops the document reference.
	/// </summary>
	public void terminate()
	{
		try
		{
			// All releases share one try, so the first field that cannot be released ends the
			// sequence; later fields and m_doc are then left as they are, and the error is
			// ignored.
			System.Runtime.InteropServices.Marshal.ReleaseComObject(m_oAeccSvControlPoints);
			System.Runtime.InteropServices.Marshal.ReleaseComObject(m_oAeccSvNonControlPoints);
			System.Runtime.InteropServices.Marshal.ReleaseComObject(m_oAeccSvDirections);
			System.Runtime.InteropServices.Marshal.ReleaseComObject(m_oAeccSvSetups);
			System.Runtime.InteropServices.Marshal.ReleaseComObject(m_oAeccSvTraverse);
			System.Runtime.InteropServices.Marshal.ReleaseComObject(m_oAeccSvTraverses);
			System.Runtime.InteropServices.Marshal.ReleaseComObject(m_oAeccSvNetwork);
			m_doc = null;
		}
		catch (Exception e)
		{ }
	}
}
