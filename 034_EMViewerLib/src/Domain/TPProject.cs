/*
 * Holds the one shared project model for the mapping tool. It has three parts: a product breakdown
 * (PBS) tree of cost objects, activities and resources, loaded through a bridge to the planning
 * back end or from a map file; a WBS tree loaded from a spreadsheet or map XML; and the percentage
 * assignments that link resources to WBS elements. Callers reach it through Instance, and the log
 * and string mapper are dereferenced without null checks in several methods, so SetLog and
 * SetStringMapper come first. Every loading method replaces the trees and then calls
 * RebuildDictionaries, whose name and tuple lookups serve spreadsheet import, validation and id
 * queries. Drop, copy and pattern methods add assignments and flip the dirty flag through
 * ProjectDirtyStatusChanged. Output methods roll the assignments up into DataTables, workbooks,
 * XML map files and per-year rows for external tools, and saved patterns persist as JSON rows in a
 * SQLite table.
 */
using System;
using System.Data;
using System.IO;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using System.Text.RegularExpressions;
using System.Collections.Specialized;
using System.Data.SQLite;
using LaunchPadUtility;
using SpreadsheetGear;
using SpreadsheetGear.Data;
using SpreadsheetGear.Utility;
using TPDotNetDll;
using Newtonsoft.Json;
using EMViewerLib.DAL;
using System.Diagnostics;
using System.Reflection;
using Microsoft.Win32;
using EMViewerLib.BL;
using XMLSchemaV1_4 = LaunchPadUtility.XMLSchemaV1_4;
using ExcelAccess = EMViewerLib.DAL.ExcelAccess;
using System.Collections;

namespace EMViewerLib.Domain
{
	public class TPProject
	{
		/// <summary>
		/// Created once at type initialisation. The constructor is private, so Instance is the only
		/// way to reach the model and all of its state is shared across the process.
		/// </summary>
		private static readonly TPProject instance = new TPProject();
		/// <summary>
		/// Static connection holder. SavePatternToDB and LoadPatternsFromDB switch it to the
		/// connection named "UserCache" before running any SQL.
		/// </summary>
		private static TPDotNetDll.Database.Connections _connections = new TPDotNetDll.Database.Connections();
		/// <summary>
		/// Static bridge to the back end. It stays null until OpenTruePlanning or
		/// OpenTruePlanningForFile creates it, and many methods choose between bridge-based and
		/// file-only behaviour by testing it for null.
		/// </summary>
		private static ITruePlanningBridge _tpBridge;
		/// <summary>
		/// True while a project counts as open. CloseProject returns early when it is false, and
		/// NewWBSFileOpened does nothing until it is set.
		/// </summary>
		private bool projectOpenFlag;
		private bool projectDirtyFlag;
		/// <summary>
		/// True once a bridge session has been opened. The private open methods therefore create a
		/// bridge only once, and CloseTruePlanning closes the session only when this is set.
		/// </summary>
		private bool tpOpen;
		/// <summary>
		/// Set to true only by FillPbsAndWbsFromFile. While it is true, GetNoteInfo reads notes
		/// from the PBS tree and CloseProject does not ask the bridge to close a project.
		/// </summary>
		bool OpenFromFile;
		private string projCurrencySymbol; // set based on the project currency

		/// <summary>
		/// Registry value name used by SetLastVersionUsed and GetLastVersionUsed.
		/// </summary>
		private const string lastUsedVersionKeyName = "TrueMapperLastUsedVersion";
		/// <summary>
		/// Default returned by the registry read when the value is absent.
		/// </summary>
		public const string VersionNotSet = "NotFound";

		#region Project Data

		string projName;
		string projOwner;
		Guid projId;
		/// <summary>
		/// Version text that ConfigureEnvironment and IsTPLicensed log, and that GetLastVersionUsed
		/// returns.
		/// </summary>
		public const string TPName = "TruePlanning_16_4";

		/// <summary>
		/// Column headers of the mapping worksheet. GetMappingColumnAndTypes fixes their order as
		/// Cost Object, Activity, Resource, WBS, Mapping Percentage, and ValidateDataSource checks
		/// them in that order.
		/// </summary>
		public const string PercentText = "Mapping Percentage";
		public const string MappingText = "Mapping";
		public const string PBSText = "PBS";
		public const string CostObjectText = "Cost Object";
		public const string ActivityText = "Activity";
		public const string ResourceText = "Resource";
		public const string WBSText = "WBS";
		public const string WorksheetMappingName = "Mapping";
		/// <summary>
		/// Reserved columns of the WBS and attribute sheets. IsReservedColumn matches them
		/// case-sensitively, and FromMappingAttributesDataTable never stores them as custom
		/// attributes.
		/// </summary>
		public const string ReservedColumn_KeyId = "KeyId";
		public const string ReservedColumn_Name = "Name";
		public const string ReservedColumn_ProvidedCost = "ProvidedCost";

		/// <summary>
		/// Name of the attribute worksheet. GenerateMappingAttributesTable sets it to the name of
		/// the order-0 WBS element, and FromMappingDataSet and ValidateResourceType find the
		/// attribute table only by this name, so those lookups miss while it is still empty.
		/// </summary>
		public string WorksheetMappingAttName = "";

		/// <summary>
		/// Flat WBS element list kept beside the WBS tree. Key-id lookups, attribute import and
		/// spreadsheet export read the list, while cost, path and order queries go through the
		/// tree.
		/// </summary>
		private WbsTreeList _wbsTreeList;
		private WbsTreeNode _wbsTreeNode;

		/// <summary>
		/// Flat PBS cost-object list. Its coList drives report rows, mapping import and export, and
		/// dictionary rebuilding, while _pbsTreeNode answers lookups by id.
		/// </summary>
		private PBSTreeList _pbsList;
		private PBSTreeNode _pbsTreeNode;

		/// <summary>
		/// Global tree of cost-object types with their activities and resources. The pattern drop
		/// methods match names against it.
		/// </summary>
		private GCOTreeCostObject _gcoTreeNode;

		/// <summary>
		/// Pattern database records. SavePatternToModel keeps this list in step with _patternList
		/// by name.
		/// </summary>
		private List<PatternDB> _patternDBList;
		private List<Pattern> _patternList;
		/// <summary>
		/// Pattern being built by pattern drops or applied by ApplyPattern. It is null until a drop
		/// or SetPattern supplies one.
		/// </summary>
		private Pattern _curPattern;

		/// <summary>
		/// Map file name shown in the main window title.
		/// </summary>
		string tpMapName;

		IEMVLog _myLog;

		/// <summary>
		/// Life-cycle input and metric lists built by SetLifeCycle and handed to the PBS and XML
		/// loaders.
		/// </summary>
		LifeCylcleList lcList;
		/// <summary>
		/// Maps each activity name to its display order. It is rebuilt from the PBS tree whenever a
		/// PBS is loaded, and GetActivityInfoIncKids throws for any activity name missing here.
		/// </summary>
		SortedDictionary<string, int> actOrderList;

		/// <summary>
		/// String resource lookup passed to the bridge and XML handler factories and used for
		/// validation messages.
		/// </summary>
		IStringMapper myStringMapper = null;

		// Used to speed up tree search
		Dictionary<string, WbsTreeBase> _wbsElementFullNameDict;
		/// <summary>
		/// Rebuilt by RebuildDictionaries after each load. One maps a WBS full name to its element.
		/// Another maps a (cost-object path, activity, resource) tuple to a PBS id, using empty
		/// strings for the shorter cost-object and activity keys. The last maps the same three-part
		/// key to the resource type name.
		/// </summary>
		Dictionary<Tuple<string, string, string>, Guid> _pbsGuidCoActResDict;
		Dictionary<Tuple<string, string, string>, string> _resTupleToResTypeDict;
		#endregion

		/// <summary>
		/// Launch details for the session. StoreMappingXml and SaveToExternalProduct branch on its
		/// external product name, and ProcessExternalFile records the launch and target file names
		/// here.
		/// </summary>
		LaunchInfo myLaunchInfo = null;

		#region Events

		/// <summary>
		/// The events fire at different points. CloseTruePlanning raises Closing before anything is
		/// torn down, CloseProject raises Closed after the trees are cleared, Open follows a
		/// successful project open, and DirtyStatusChanged fires only when the dirty flag actually
		/// flips.
		/// </summary>
		public event EventHandler<TPProject_ProjectClosedArgs> ProjectClosedEvent;
		public event EventHandler<TPProject_ProjectClosingArgs> ProjectClosingEvent;
		public event EventHandler<EventArgs> ProjectOpenEvent;
		public event EventHandler<TPProject_ProjectDirtyStatusArgs> ProjectDirtyStatusChangedEvent;	

		#endregion

		public void SetLaunchInfo(LaunchInfo li)
		{
			// Stores a new LaunchInfo built from li rather than li itself.
			myLaunchInfo = new LaunchInfo(li);			
		}
		
		/// <summary>
		/// The Application Path.
		/// </summary>
		/// <value>The app path.</value>
		public static string AppPath { get; set;}

		/// <summary>
		/// Sets the App Path.
		/// </summary>
		/// <param name="apath">The apath.</param>
		public void SetAppPath(string apath)
		{
			// The property is static, so every caller sees the same path.
			AppPath = apath;
		}
		/// <summary>
		/// The scroll row.
		/// </summary>
		/// <value>The scroll row.</value>
		public uint ScrollRow { get; private set;}
		
		/// <summary>
		/// The scroll column.
		/// </summary>
		/// <value>The scroll column.</value>
		public uint ScrollColumn { get; private set;}

		/// <summary>
		/// The get wbstree base.
		/// </summary>
		/// <value>The wbs tree.</value>
		public WbsTreeBase WbsTree
		{
			get
			{
				// Null until a WBS is loaded.
				return _wbsTreeNode;
			}
		}
		
		/// <summary>
		/// The get g co tree.
		/// </summary>
		/// <value>The g co tree.</value>
		public GCOTreeCostObject GCOTree
		{
			get
			{
				return _gcoTreeNode;
			}
		}


		/// <summary>
		/// Gets the pbs tree base.
		/// </summary>
		/// <returns>The pbs tree base.</returns>
		public PBSTreeBase GetPbsTreeBase()
		{
			// Null until a PBS is loaded. FillPBSTreeFromProject creates an empty root when the
			// project has no cost objects.
			return _pbsTreeNode;
		}


		/// <summary>
		/// Determines whether the project is open
		/// </summary>
		/// <returns>True if project is open</returns>
		public bool IsProjectOpen()
		{
			return projectOpenFlag;
		}

		/// <summary>
		/// Set the project to open
		/// </summary>
		/// <param name="isOpen"></param>
		public void SetProjectOpen(bool isOpen)
		{
			projectOpenFlag = isOpen;
		}

		/// <summary>
		/// Determines whether the project was opened from a file (*.tpmap or *.launch).
		/// </summary>
		/// <returns>True project was opened from a file</returns>
		public bool IsOpenProjectFromFile()
		{
			return OpenFromFile;
		}

		/// <summary>
		/// Gets the project dirty flag.
		/// </summary>
		/// <returns>The project dirty flag.</returns>
		public bool IsProjectDirty()
		{
			return projectDirtyFlag;
		}

		/// <summary>
		/// Gets the currency symbol for the project currency
		/// </summary>
		public string CurrencySymbol
		{
			get
			{
				return projCurrencySymbol;
			}
		}

		/// <summary>
		/// Initializes new instance of the <see cref="TPProject"/> class.
		/// </summary>
		private TPProject()
		{
			// Starts with no project, no bridge and no trees. The lookup dictionaries, activity
			// order and pattern lists are created empty so that later Clear and lookup calls never
			// meet null.
			projectOpenFlag = false;
			projectDirtyFlag = false;
			tpOpen = false;
			_tpBridge = null;
			_myLog = null;
			_wbsTreeList = null;
			_wbsTreeNode = null;
			_gcoTreeNode = null;
			OpenFromFile = false;
			projCurrencySymbol = String.Empty;

			// A default launch in normal mode with empty launch and target file names.
			myLaunchInfo = new LaunchInfo();
			myLaunchInfo.LaunchFileName = String.Empty;
			myLaunchInfo.TargetFile = String.Empty;
			myLaunchInfo.curLaunchMode = LaunchInfo.LaunchMode.NormalLaunch;

			lcList = null;
			actOrderList = new SortedDictionary<string, int>();

			_patternList =  new List<Pattern>();
			_patternDBList = new List<PatternDB>();

			ScrollRow = 0;
			ScrollColumn = 0;

			_wbsElementFullNameDict = new Dictionary<string, WbsTreeBase>();
			_pbsGuidCoActResDict = new Dictionary<Tuple<string, string, string>, Guid>();
			_resTupleToResTypeDict = new Dictionary<Tuple<string, string, string>, string>();
		}
		
		/// <summary>
		/// The get instance.
		/// </summary>
		/// <value>The instance.</value>
		public static TPProject Instance
		{
			get
			{
				return instance;
			}
		}

		/// <summary>
		/// The connections.
		/// </summary>
		public static TPDotNetDll.Database.Connections Connections
		{
			get
			{
				return _connections;
			}
		}
		
		public List<PatternDB> PatternDBs
		{
			get
			{
				return _patternDBList;
			}
		}

		/// <summary>
		/// The set log.
		/// </summary>
		/// <param name="log">The log.</param>
		public void SetLog(IEMVLog log)
		{
			_myLog = log;
		}

		public void SetStringMapper(IStringMapper sm)
		{
			myStringMapper = sm;
		}

		/// <summary>
		/// The log msg.
		/// </summary>
		/// <param name="msg">The msg.</param>
		private void LogMsg(string msg)
		{
			if(_myLog != null)
				_myLog.AddMessage(msg, "Normal");
		}

		/// <summary>
		/// The log msg.
		/// </summary>
		/// <param name="msg">The msg.</param>
		/// <param name="detail">The detail.</param>
		private void LogMsg(string msg, String detail)
		{
			if(_myLog != null)
				_myLog.AddMessage(msg, detail);
		}

		public void SetLifeCycle()
		{
			// lcList stays null until this runs, and it is the value FillPbsTreeList,
			// FillWbsAndPbsNodeFromXml and GetGenericAssignments receive.
			if (AppPath == String.Empty)
				throw new Exception("LifeCycle data cannot be set without AppPath being set");

			// No separator is inserted, so with an AppPath ending in a backslash this names
			// LCInputList.txt inside that folder.
			String lcInputListFile = AppPath + @"LCInputList.txt";
			String lcMetricListFile = AppPath + @"LCMetricList.txt";
			lcList = new LifeCylcleList(lcInputListFile, lcMetricListFile);
		}

		public LifeCylcleList GetLifeCycleList()
		{
			return lcList;
		}

		#region Project Save
		

		private void SaveTPProject()
		{
		}

		public void OpenTruePlanning(TPProjectDetails td)
		{
			// Opens only a back-end session without loading a project. A different open project
			// and its session are closed first, and then the open flag and dirty state are reset.
			LogMsg("called: OpenTruePlanning");
			LogMsg("Start: " + this.ToString() + ".OpenTruePlanning");
			try
			{
				if (td == null)
					return;

				// projName is overwritten before the check below, so the check compares the
				// requested name with the name the bridge reports as open.
				projName = td.Name;
				projOwner = td.Owner;

				// If the same project is already open nothing happens. Otherwise the project and
				// the session are both closed, so the new session starts clean.
				if (projectOpenFlag)
				{
					if (projName == _tpBridge.GetOpenProjectName())
					{
						return; //already open
					}
					else
					{
						CloseProject();
						CloseTruePlanning();
					}
				}
				projectOpenFlag = false;
				ProjectDirtyStatusChanged(false);
				OpenTruePlanning();
				
			}
			catch (Exception e)
			{
				LogMsg("Err: " + e.Message);
				throw;
			}
		}

		/// <summary>
		/// A null or empty FileName opens from the database through the bridge, and any other value
		/// opens that project file.
		/// </summary>
		public void OpenProject(TPProjectDetails td)
		{
			if (String.IsNullOrEmpty(td.FileName))
				OpenProjectFromDB(td);
			else
				OpenProjectWithTPFile(td);
		}


		public void OpenProjectFromDB(TPProjectDetails td)
		{
			LogMsg("called: OpenProject");
			LogMsg("Start: " + this.ToString() + ".OpenProject");
			try
			{
				if (td == null)
					return;

				projName = td.Name;
				projOwner = td.Owner;

				// Same rule as in OpenTruePlanning: the same name returns at once, and a different
				// name closes both the project and the session first.
				if (projectOpenFlag)
				{
					if (projName == _tpBridge.GetOpenProjectName())
					{
						return; //already open
					}
					else
					{
						CloseProject();
						CloseTruePlanning();
					}
				}
				// The flag is set before opening so the catch below can reset it if the open
				// fails. The dirty flag is raised so the newly opened project counts as unsaved.
				projectOpenFlag = true;
				ProjectDirtyStatusChanged(true);
				try
				{
					OpenTruePlanning();
					_tpBridge.OpenProject(td);
					// Subscribers are told only after the bridge has loaded the project.
					if (ProjectOpenEvent != null)
					{
						ProjectOpenEvent(this, new EventArgs());
					}
				} 
				catch
				{
					// On any failure the open flag is cleared again and the exception rethrown.
					projectOpenFlag = false;
					throw;
				}
			}
			catch (Exception e)
			{
				LogMsg("Err: " + e.Message);
				throw;
			}
		}

		public void OpenProjectWithTPFile(TPProjectDetails td)
		{
			LogMsg("called: OpenProject");
			LogMsg("Start: " + this.ToString() + ".OpenProject");
			try
			{
				if (td == null)
					return;

				// A file-based open has no project name or owner of its own.
				projName = String.Empty;
				projOwner = String.Empty;

				projectOpenFlag = true;
				ProjectDirtyStatusChanged(true);
				try
				{
					// Uses the bridge's no-session open. Unlike the database path, it never
					// compares or closes an already open project.
					OpenTruePlanningForFile();
					_tpBridge.OpenProjectFromFile(td);
					if (ProjectOpenEvent != null)
					{
						ProjectOpenEvent(this, new EventArgs());
					}
				}
				catch
				{
					projectOpenFlag = false;
					throw;
				}
			}
			catch (Exception e)
			{
				LogMsg("Err: " + e.Message);
				throw;
			}
		}

		/// <summary>
		/// Order matters. The PBS tree is built first, the global cost-object tree is filled from
		/// the bridge next, and only then are activity percentages computed on the PBS tree.
		/// Requires an open bridge and a set log, both dereferenced directly.
		/// </summary>
		public void FillTrees()
		{
			LogMsg("called: FillTrees");
			_myLog.AddMessage("TPProject.FillTrees: FillPbsTreeFromProject");
			FillPBSTreeFromProject();
			_myLog.AddMessage("TPProject.FillTrees FillGlobalCOTree");
			_gcoTreeNode = new GCOTreeCostObject();
			_tpBridge.FillGlobalCOTree(ref _gcoTreeNode);
			_myLog.AddMessage("TPProject.FillTrees: CalcPercentUsedForActivities");
			_pbsTreeNode.CalcPercentUsedForActivities();
			
		}

		public void ClearData()
		{
			// Drops the map name and all trees. The open and dirty flags, the bridge and the
			// lookup dictionaries are left as they are.
			tpMapName = String.Empty;
			_pbsList = null;
			_pbsTreeNode = null;
			_wbsTreeList = null;
			_wbsTreeNode = null;
			_gcoTreeNode = null;
		}

		public void CloseProject()
		{
			LogMsg("called: CloseProject");
			LogMsg("Start: " + this.ToString() + ".CloseProject");
			try
			{
				// Does nothing when nothing is open. The bridge project is closed only for
				// database opens, because a project loaded from a file has no bridge project.
				if (!projectOpenFlag)
					return;
				if (!OpenFromFile)
				{
					_tpBridge.CloseProject();
				}
				_pbsList = null;
				_pbsTreeNode = null;
				_wbsTreeList = null;
				_wbsTreeNode = null;
				_gcoTreeNode = null;
				OpenFromFile = false;
				projectOpenFlag = false;
				ProjectDirtyStatusChanged(false);
				// Raised after the trees are cleared and the flags reset, so handlers see an empty
				// model.
				if (ProjectClosedEvent != null)
				{
					ProjectClosedEvent(this, new TPProject_ProjectClosedArgs(this));
				}
			}
			catch (Exception e)
			{
				LogMsg("Err: " + e.Message);
				throw;
			}
		}

		public void CloseTruePlanning()
		{
			LogMsg("called: CloseTruePlanning");
			LogMsg("Start: " + this.ToString() + "CloseTruePlanning");
			try
			{
				// Raised first so handlers can still read the loaded project before CloseProject
				// clears it.
				if (ProjectClosingEvent != null)
				{
					ProjectClosingEvent(this, new TPProject_ProjectClosingArgs(this));
				}
				CloseProject();
				// The session is closed only if one was opened. tpOpen is cleared either way, so
				// the next open creates a fresh bridge.
				if (tpOpen)
					_tpBridge.CloseTruePlanning();
				tpOpen = false;
				ProjectDirtyStatusChanged(false);
			}
			catch (Exception e)
			{
				LogMsg("Err: " + e.Message);
				throw;
			}
		}
		#endregion

		/// <summary>
		/// The get top wbs id.
		/// </summary>
		/// <returns>The get top wbs id.</returns>
		public Guid GetTopWbsId()
		{
			// Returns Guid.Empty when no WBS is loaded, and otherwise the id of the root's first
			// child.
			if (_wbsTreeNode == null)
				return Guid.Empty;
			return _wbsTreeNode.GetFirstChildsUniqueId();
		}
		
		#region Retrieval Functions

		/// <summary>
		/// The get co name.
		/// </summary>
		/// <param name="Id">The id.</param>
		/// <returns>The co name.</returns>
		public string GetCOName(Guid Id)
		{
			// Needs an open bridge and a log. The name comes from the back end, not from the
			// in-memory trees.
			LogMsg("called: GetCOName");
			_myLog.AddMessage("Start: " + this.ToString() + ".GetCOName");
			string name = string.Empty;
			try
			{
				name = _tpBridge.GetCOName(Id);
			}
			catch (Exception e)
			{
				_myLog.AddMessage("Err: " + e.Message);
				throw;
			}
			return name;
		}

		/// <summary>
		/// The get inputs from pbs node.
		/// </summary>
		/// <param name="Id">The id.</param>
		/// <param name="incLifeCycle">The inc life cycle.</param>
		/// <param name="hideZeroVal">The hide zero val.</param>
		/// <returns>The get inputs from pbs node.</returns>
		public List<TPInput> GetInputsFromPbsNode(Guid Id, bool incLifeCycle, bool hideZeroVal)
		{
			// Filters the node's inputs. Life-cycle inputs are dropped unless incLifeCycle is
			// true, and with hideZeroVal only non-numeric values or numbers above zero remain:
			// "abc" is kept, while "0" and "-5" are dropped.
			List<TPInput> retInputs = new List<TPInput>();

			List<PBSTreeInput> myInputs = new List<PBSTreeInput>();
			myInputs = _pbsTreeNode.GetInputsForBase(Id);
			if (myInputs != null)
			{
				foreach (PBSTreeInput tpi in myInputs)
				{
					if (incLifeCycle || !(tpi.IsLifeCycle))
					{
						double dblVal = 0;
						bool NonNumeric = false;
						// Parsing uses Global.NumStyle and Global.EngCulture, so the zero test
						// does not depend on the machine culture.
						if (!double.TryParse(tpi.Value, Global.NumStyle, Global.EngCulture, out dblVal))
						{
							dblVal = 0;
							NonNumeric = true;
						}
						if (!(hideZeroVal) || NonNumeric || dblVal > 0)
						{
							TPInput myInput = new TPInput();
							myInput.Name = tpi.Name;
							myInput.Unit = tpi.Unit;
							myInput.Note = tpi.Note;
							// The shown value is reformatted by GetFormattedInput, so numbers gain
							// grouping and a fixed number of decimals.
							myInput.Value = GetFormattedInput(tpi.Value, tpi);
							retInputs.Add(myInput);
						}
					}
				}
			}

			return retInputs;
		}

		public List<TPInput> GetInputs(Guid Id, bool incLifeCycle, bool hideZeroVal)
		{
			return GetInputsFromPbsNode(Id, incLifeCycle, hideZeroVal);
		}

		public void ConfigureEnvironment()
		{
			// Asks a freshly built bridge to configure its environment. Every failure, including a
			// null bridge, is logged and swallowed, so callers get no exception when configuration
			// does not happen.
			LogMsg("TPProject.IsTPLicensed started", "Normal");
			string tpVersion;

			try
			{
				tpVersion = TPProject.TPName;
			}
			catch (Exception ex)
			{
				LogMsg(String.Format("TPProject.ConfigureEnvironment ", ex.ToString()));
				return;
			}

			// Don't return the old TPBridge

			try
			{
				// Declared locally, so the shared _tpBridge field is left unchanged.
				ITruePlanningBridge _tpBridge = TPBridgeFactory.GetTPBridge(myStringMapper, _myLog);

				if (_tpBridge == null)
					throw new Exception("TruePlanning version: " + tpVersion + " is invalid");

				LogMsg("TPProject.ConfigureEnvironment Checking: " + tpVersion, "Verbose");

				_tpBridge.ConfigureEnvironment();


				LogMsg(tpVersion + " configured");
			}
			catch (Exception e)
			{
				LogMsg(String.Format("TPProject.ConfigureEnvironment  ", e.ToString()));
				return;
			}
		}

		public bool IsTPLicensed()
		{
			// Builds a separate bridge only to ask about licensing. Any exception, including the
			// one thrown for a null bridge, yields false.
			LogMsg("TPProject.IsTPLicensed started", "Normal");
			bool isLic = false;
			try
			{
				string tpVersion = TPProject.TPName;
				LogMsg("TPProject.IsTPLicensed Checking " + tpVersion, "Verbose");

				ITruePlanningBridge _tpBridge = TPBridgeFactory.GetTPBridge(myStringMapper, _myLog);

				if (_tpBridge == null)
					throw new Exception("TruePlanning version: " + tpVersion + " is invalid");

				LogMsg("TPProject.IsTPLicensed Checking: " + tpVersion, "Verbose");
				if (_tpBridge.IsTPLicensed())
				{
					isLic = true;
					LogMsg(tpVersion + " is Licensed");
				}
				else
				{
					LogMsg(tpVersion + " is NOT Licensed");
				}
			}
			catch (Exception e)
			{
				LogMsg(String.Format("TPProject.IsTPLicensed  ", e.ToString()));
				return false;
			}
			return isLic;
		}

		#endregion

		#region Tree Info 

		/// <summary>
		/// The get project list.
		/// </summary>
		/// <returns>The get project list.</returns>
		public List<TPProjectDetails> GetProjectList()
		{
			// Opens a temporary bridge, reads the project list and closes the bridge again,
			// independently of the shared bridge and tpOpen. Errors are logged and rethrown.
			LogMsg("Start: " + this.ToString() + ".GetProjectList");
			List<TPProjectDetails> returnList = null;
			try
			{
				ITruePlanningBridge _tp = TPBridgeFactory.GetTPBridge(myStringMapper, _myLog);
				_tp.OpenTruePlanning();
				returnList = _tp.GetProjectList();
				_tp.CloseTruePlanning();
			}
			catch (Exception e)
			{
				_myLog.AddMessage("Err: " + e.Message);
				throw;
			}
			LogMsg("End: " + this.ToString() + ".GetProjectList");
			return returnList;
		}

		public bool IsReservedColumn(string columnName)
		{
			// Exact, case-sensitive comparison against KeyId, Name and ProvidedCost.
			if (columnName == ReservedColumn_KeyId || columnName == ReservedColumn_Name || columnName == ReservedColumn_ProvidedCost)
				return true;

			return false;
		}

		#endregion


		/// <summary>
		/// The open true planning.
		/// </summary>
		private void OpenTruePlanning()
		{
			// Resets OpenFromFile, so notes and closing go through the bridge. A new bridge is
			// created only when no session is open; an open session is reused as is.
			OpenFromFile = false;
			LogMsg("called: OpenTruePlanning");
			_myLog.AddMessage("Start: " + this.ToString() + ".OpenTruePlanning");
			try
			{
				if (!(tpOpen))
				{
					if (tpOpen)
						CloseTruePlanning();
					// The new bridge is stored before GetConnectionName runs, because that method
					// asks _tpBridge for its first connection name.
					_tpBridge = TPBridgeFactory.GetTPBridge(myStringMapper, _myLog);

					_tpBridge.SetConnectionName(GetConnectionName());
					_tpBridge.SetLog(_myLog);
					_tpBridge.OpenTruePlanning();
					tpOpen = true;
				}
			}
			catch (Exception e)
			{
				_myLog.AddMessage("Err: " + e.Message);
				throw;
			}
		}

		/// <summary>
		/// The open true planning.
		/// </summary>
		private void OpenTruePlanningForFile()
		{
			// File variant of OpenTruePlanning. It follows the same reset and reuse rules, but
			// sets no connection name and opens the bridge without a session.
			OpenFromFile = false;
			LogMsg("called: OpenTruePlanning");
			_myLog.AddMessage("Start: " + this.ToString() + ".OpenTruePlanning");
			try
			{
				if (!(tpOpen))
				{
					if (tpOpen)
						CloseTruePlanning();
					_tpBridge = TPBridgeFactory.GetTPBridge(myStringMapper, _myLog);

					_tpBridge.SetLog(_myLog);
					_tpBridge.OpenTruePlanningNoSession();
					tpOpen = true;
				}
			}
			catch (Exception e)
			{
				_myLog.AddMessage("Err: " + e.Message);
				throw;
			}
		}

		/// <summary>
		/// Gets the number of cost objects in the pbs list.
		/// </summary>
		/// <returns>The cost object count.</returns>
		public int GetPBSCostObjectCount()
		{
			// Zero when no PBS list has been loaded.
			if (_pbsList == null || _pbsList.coList == null)
				return 0;
			return _pbsList.coList.Count;
		}

		/// <summary>
		/// The get activity info.
		/// </summary>
		/// <param name="Id">The id.</param>
		/// <returns>The get activity info.</returns>
		public List<TPActivityDetails> GetActivityInfo(Guid Id)
		{
			// Returns the node's activity rows followed by a row named "Total" that sums the raw
			// cost, labor cost and labor values of the rows above it.
			List<TPActivityDetails> retDetails = GetActivityInfoFromPbsNode(Id);
			double totalRawCostLabor = 0;
			double totalRawCost = 0;
			double totalRawLabor = 0;
			foreach (TPActivityDetails ad in retDetails)
			{
				totalRawCostLabor += ad.GetRawEstimatedCostLabor();
				totalRawCost += ad.GetRawEstimatedCost();
				totalRawLabor += ad.GetRawLaborRequirement();
			}
			// The total row carries the project currency symbol like the detail rows.
			TPActivityDetails tadTotal = new TPActivityDetails(projCurrencySymbol);
			tadTotal.Name = "Total";
			tadTotal.AddValues(totalRawCost, totalRawCostLabor, totalRawLabor);
			retDetails.Add(tadTotal);
			return retDetails;
		}


		public List<TPActivityDetails> GetActivityInfoIncKids(Guid Id)
		{
			// Collects the node itself followed by its child cost-object ids, then merges activity
			// rows across all of them by activity display order.
			List<Guid> kids = new List<Guid>();
			kids.Add(_pbsTreeNode.GetCObyId(Id).Id);
			_pbsTreeNode.GetCObyId(Id).GetChildCOGuids(ref kids);
			double totalRawCostLabor = 0;
			double totalRawCost = 0;
			double totalRawLabor = 0;

			SortedDictionary<int, TPActivityDetails> totActInOrderDict = new SortedDictionary<int, TPActivityDetails>();

			foreach (Guid planetWhoDoesntWantToBeAChild in kids)
			{
				List<TPActivityDetails> retDetailsFromChildren = null;

				retDetailsFromChildren = GetActivityInfoFromPbsNode(planetWhoDoesntWantToBeAChild);
				foreach (TPActivityDetails tadChild in retDetailsFromChildren)
				{
					totalRawCostLabor += tadChild.GetRawEstimatedCostLabor();
					totalRawCost += tadChild.GetRawEstimatedCost();
					totalRawLabor += tadChild.GetRawLaborRequirement();

					int actOrder = -1;

					// Every activity name must be present in actOrderList, which is rebuilt on
					// each PBS load. An unknown name aborts the whole call.
					if (!actOrderList.Keys.Contains(tadChild.Name))
						throw new Exception("Activity not found in Activity order list");
					actOrder = actOrderList[tadChild.Name];

					// The first row seen for an order becomes the accumulator, and later rows with
					// that order are added into it. Design with cost 100 on the node and Design
					// with cost 40 on a child become one Design row of 140.
					if (totActInOrderDict.Keys.Contains(actOrder))
					{
						totActInOrderDict[actOrder].AddValues(tadChild.GetRawEstimatedCost(), tadChild.GetRawEstimatedCostLabor(), tadChild.GetRawLaborRequirement());
												
					}
					else
					{
						totActInOrderDict.Add(actOrder, tadChild);
					}
					
				}
			}
			TPActivityDetails tadTotal = new TPActivityDetails(projCurrencySymbol);
			tadTotal.Name = "Total";
			tadTotal.AddValues(totalRawCost, totalRawCostLabor, totalRawLabor);

			List<TPActivityDetails> retInOrder = new List<TPActivityDetails>();
			// Iterating the SortedDictionary returns the merged rows in ascending activity order,
			// and the total row is appended last.
			foreach (KeyValuePair<int,TPActivityDetails> k in totActInOrderDict)
				retInOrder.Add(k.Value);
			retInOrder.Add(tadTotal);
			return retInOrder;
		}

		/// <summary>
		/// The get activity info from pbs node.
		/// </summary>
		/// <param name="Id">The id.</param>
		/// <returns>The get activity info from pbs node.</returns>
		public List<TPActivityDetails> GetActivityInfoFromPbsNode(Guid Id)
		{
			List<TPActivityDetails> retDetails = new List<TPActivityDetails>();
			List<PBSTreeAct> myActs = new List<PBSTreeAct>();
			
			myActs = _pbsTreeNode.GetActivitiesForBase(Id);
			if (myActs != null)
			{
				foreach (PBSTreeAct tpa in myActs)
				{
					//We do not wish to display the titles associated with Relative Assembly Cost 
					if (Math.Round(tpa.LaborRequirement) <= 0 && Math.Round(tpa.EstimatedCost) <= 0)
					{
						// An activity with cost 0.4 and labor 0.3 rounds to 0 and 0 and is left
						// out, while cost 0.6 rounds to 1 and is shown.
						continue;
					}
					TPActivityDetails TPActDetail = new TPActivityDetails(projCurrencySymbol);
					TPActDetail.Name = tpa.Name;
					TPActDetail.EstimatedCost = tpa.EstimatedCost.ToString();
					TPActDetail.EstimatedCostLabor = tpa.EstimatedCostLabor.ToString();
					TPActDetail.LaborRequirement = tpa.LaborRequirement.ToString();

					retDetails.Add(TPActDetail);
				}
			}
			return retDetails;
		}


		/// <summary>
		/// The get metric info.
		/// </summary>
		/// <param name="Id">The id.</param>
		/// <param name="incLifeCycle">The inc life cycle.</param>
		/// <param name="hideZeroMetrics">The hide zero metrics.</param>
		/// <returns>The get metric info.</returns>
		public List<TPMetricDetails> GetMetricInfo(Guid Id, bool incLifeCycle, bool hideZeroMetrics)
		{
			return GetMetricInfoFromPbsNode(Id, incLifeCycle, hideZeroMetrics);			
		}
		/// <summary>
		/// The get metric info from pbs node.
		/// </summary>
		/// <param name="Id">The id.</param>
		/// <param name="incLifeCycle">The inc life cycle.</param>
		/// <param name="hideZeroMetrics">The hide zero metrics.</param>
		/// <returns>The get metric info from pbs node.</returns>
		public List<TPMetricDetails> GetMetricInfoFromPbsNode(Guid Id, bool incLifeCycle, bool hideZeroMetrics)
		{
			// Uses the same filtering as GetInputsFromPbsNode. Numeric values go through
			// GetFormattedMetric, and non-numeric text is shown unchanged.
			List<TPMetricDetails> retDetails = new List<TPMetricDetails>();
			List<PBSTreeMetric> myMetrics = new List<PBSTreeMetric>();

			myMetrics = _pbsTreeNode.GetMetricsForBase(Id);
			if (myMetrics != null)
			{
				foreach (PBSTreeMetric tpm in myMetrics)
				{
					if (incLifeCycle || !(tpm.IsLifeCycle))
					{
						double dblVal = 0;
						bool NonNumeric = false;
						if (!double.TryParse(tpm.Value, Global.NumStyle, Global.EngCulture, out dblVal))
						{
							dblVal = 0;
							NonNumeric = true;
						}
						if (!(hideZeroMetrics) || NonNumeric || dblVal > 0)
						{
							TPMetricDetails tmd = new TPMetricDetails();
							tmd.Name = tpm.Name;
							tmd.Unit = tpm.Unit;
							if(!NonNumeric)
								tmd.Value = GetFormattedMetric(tpm.Value, tpm);
							else
								tmd.Value = tpm.Value;
							retDetails.Add(tmd);
						}
					}
				}
			}

			return retDetails;
		}

		/// <summary>
		/// Currency and hours values get no decimals and other numbers get two, with the current
		/// culture's grouping. Under an English culture 1234.567 becomes 1,235 or 1,234.57. Text
		/// that does not parse under the English culture is returned unchanged.
		/// </summary>
		private string GetFormattedInput(string value, PBSTreeInput m)
		{
			string formattedText = string.Empty;
			double valueDouble = 0;

			if (double.TryParse(value, Global.NumStyle, Global.EngCulture, out valueDouble))
			{
				if (m.IsCurrencyType || m.IsHoursType)
				{
					formattedText = string.Format("{0:N0}", valueDouble);
				}
				else
				{
					formattedText = string.Format("{0:N2}", valueDouble);
				}
			}
			else
			{
				formattedText = value;
			}
			return formattedText;
		}

		/// <summary>
		/// Same rules as GetFormattedInput, applied to metrics.
		/// </summary>
		private string GetFormattedMetric(string value, PBSTreeMetric m)
		{
			string formattedText = string.Empty;
			double valueDouble = 0;

			if (double.TryParse(value, Global.NumStyle, Global.EngCulture, out valueDouble))
			{
				if (m.IsCurrencyType || m.IsHoursType)
				{
					formattedText = string.Format("{0:N0}", valueDouble);
				}
				else
				{
					formattedText = string.Format("{0:N2}", valueDouble);
				}
			}
			else
			{
				formattedText = value;
			}
			return formattedText;
		}

		/// <summary>
		/// The get note info.
		/// </summary>
		/// <param name="Id">The id.</param>
		/// <returns>The get note info.</returns>
		public List<TPNoteDetail> GetNoteInfo(Guid Id)
		{
			// Projects loaded from a map file have no bridge project, so their notes come from the
			// PBS tree. Database projects ask the bridge.
			if (OpenFromFile)
			{
				return GetNoteInfoFromPbsNode(Id);
			}
			else
			{
				return GetNoteInfoFromProject(Id);
			}
		}

		public List<TPNoteDetail> GetNoteInfoFromPbsNode(Guid Id)
		{
			List<TPNoteDetail> retDetails = new List<TPNoteDetail>();

			// Returns a one-item list holding the note of the PBS base that owns the cost object.
			PBSTreeBase pbsNode = _pbsTreeNode.GetBaseForCO(Id);

			TPNoteDetail tnd = new TPNoteDetail();

			tnd.Note = pbsNode.Note;
			retDetails.Add(tnd);

			return retDetails;
		}

		public List<TPNoteDetail> GetNoteInfoFromProject(Guid Id)
		{
			LogMsg("called: GetNoteInfo");
			_myLog.AddMessage("Start: " + this.ToString() + ".GetNoteInfo");
			List<TPNoteDetail> retDetails = null;
			try
			{
				retDetails = new List<TPNoteDetail>();
				TPNoteDetail Note = new TPNoteDetail();
				// Returns a one-item list holding the note the bridge reports for the cost object.
				Note.Note = _tpBridge.GetNoteInfoFromCO(Id);
				retDetails.Add(Note);
			}
			catch (Exception e)
			{
				_myLog.AddMessage("Err: " + e.Message);
				throw;
			}
			return retDetails;
		}

		/// <summary>
		/// The get connection name.
		/// </summary>
		/// <returns>The get connection name.</returns>
		private string GetConnectionName()
		{
			LogMsg("called: GetConnectionName");
			_myLog.AddMessage("Start: " + this.ToString() + ".GetConnectionName");
			string name = null;
			try
			{
				// Needs _tpBridge to be set; OpenTruePlanning assigns it just before calling here.
				name = _tpBridge.GetFirstConnectionName();
			}
			catch (Exception e)
			{
				_myLog.AddMessage("Err: " + e.Message);
				throw;
			}
			return name;
		}

		#region Mapping

		/// <summary>
		/// Clears every assignment on the PBS tree and calls Clear on the WBS tree, skipping
		/// whichever tree is not loaded.
		/// </summary>
		public void ClearExistingMappings()
		{
			LogMsg("called: ClearExistingMappings");
			_myLog.AddMessage("Calling: ClearExistingWBSMappingTags");
			_myLog.AddMessage("ClearAssignments");

			if(_pbsTreeNode != null)
				_pbsTreeNode.ClearAssignments();
			if(_wbsTreeNode != null)
				_wbsTreeNode.Clear();
		}


		public string ValidateMappingFile(string fileName)
		{
			// Only the first worksheet named "Mapping", compared without regard to case, is
			// validated. A workbook without one yields an empty string, as a valid one does.
			IWorkbook workbook = Factory.GetWorkbook(fileName);
			foreach (IWorksheet worksheet in workbook.Worksheets)
			{
				if (String.Compare(worksheet.Name, WorksheetMappingName, true) == 0)
				{
					// The used range becomes a DataTable whose column names ValidateDataSource
					// then checks.
					DataTable table1 = worksheet.UsedRange.GetDataTable(GetDataFlags.None);
					table1.TableName = worksheet.Name;
					return ValidateDataSource(table1);
				}
			}

			return string.Empty;
		}

		public void NewWBSFileOpened(string fileName, bool importMappings, bool isLogOn, ref string importError)
		{
			LogMsg("called: NewWBSFileOpened");

			// Ignored until a project is open. Existing mappings are cleared before the new WBS is
			// read. The global cost-object tree is then rebuilt from the bridge when one exists,
			// or from the PBS list otherwise.
			if (!projectOpenFlag)
				return;

			_myLog.AddMessage("Opening wbs file from inside NewWBSFileOpened: " + fileName);
			ClearExistingMappings();
			_myLog.AddMessage("CreateXMLForWBS");
			FillObjectsWithNewWBS(fileName, importMappings, isLogOn, ref importError);
			_myLog.AddMessage("StoreFullWBS");
			_myLog.AddMessage("ProcessWBSElementsParentStatus");
			_gcoTreeNode = new GCOTreeCostObject();
			if (_tpBridge == null)
				FillGCOTreeFromPBS();
			else
				_tpBridge.FillGlobalCOTree(ref _gcoTreeNode);
		}

		private void FillObjectsWithNewWBS(string fileName, bool importMappings, bool isLogOn, ref string importError)
		{
			// Any file name containing ".csv" anywhere is rejected, and every other name goes to
			// the spreadsheet reader.
			if (fileName.Contains(".csv"))
			{
				throw new Exception("Unsupported file extension. Only 'excel' file type is supported.");
			}
			else
			{
				FillObjectsWithNewWBSFromExcel(fileName, importMappings, isLogOn, ref importError);
			}
		}
		/// <summary>
		/// Fill the WBS objects with the new wbs tree in the specified excel file.
		/// </summary>
		/// <param name="fileName"></param>
		private void FillObjectsWithNewWBSFromExcel(string fileName, bool importMappings, bool isLogOn, ref string importError)
		{
			string suffix;
			// The hint appended to an import error depends on whether logging is on, because
			// ValidateWBS and FromMappingDataTable write their detailed "Mapping error:" lines
			// through the log.
			if(isLogOn)
				suffix = "\n\nClick the link below to open the \"Documents\\TrueMapperLog\\\" directory and open the latest, generated log file. Check that log file for lines containing \"Mapping error:\", adjust the mapping structure, and re-import it.";
			else
				suffix = "\n\nPlease turn on logging in the Help menu and re - import the mapping structure.";
			
			// Both WBS references are cleared before reading, so a file that fails validation
			// leaves no WBS loaded and importError set.
			_wbsTreeList = null;
			_wbsTreeNode = null;
			ExcelAccess excelAccess = new ExcelAccess(_myLog);
			string myWBSName = string.Empty;
			int startRowIndex = 1;
			// The reader returns one dictionary of column name to attribute per data row, fills in
			// the WBS name, and through startRowIndex gives the offset that turns row indexes into
			// sheet row numbers for messages.
			List<Dictionary<string, XMLSchemaV1_4.WbsAttribute>> myWBS = excelAccess.GetWBS(fileName, ref myWBSName, ref startRowIndex);
			string valid = ValidateWBS(myWBS, startRowIndex);
			if (!string.IsNullOrEmpty(valid))
			{
				importError = valid + suffix;
				return;
			}

			_wbsTreeList = new WbsTreeList();
			_wbsTreeList.FillList(myWBS, myWBSName);

			// The first list element becomes the tree root, and BuildTree attaches the rest.
			_wbsTreeNode = new WbsTreeNode(_wbsTreeList.eleList.First());

			_myLog.AddMessage("BuildTree");
			_wbsTreeNode.BuildTree(_wbsTreeList);


			// Dictionaries are rebuilt before the mapping sheet is read, because
			// FromMappingDataTable resolves WBS names through _wbsElementFullNameDict.
			RebuildDictionaries();

			// process the mapping
			if (importMappings)
			{
				// The workbook is opened again to read the "Mapping" sheet, and the first error
				// message returned stops the loop.
				IWorkbook workbook = Factory.GetWorkbook(fileName);
				foreach (IWorksheet worksheet in workbook.Worksheets)
				{
					if (String.Compare(worksheet.Name, WorksheetMappingName, true) == 0)
					{
						DataTable table = worksheet.UsedRange.GetDataTable(GetDataFlags.None);
						valid = FromMappingDataTable(table);

						if (!string.IsNullOrEmpty(valid))
						{
							importError = valid + Environment.NewLine + suffix;
							break;
						}
					}
				}
			}
		}
		
		/// <summary>
		/// Runs every check on every row and logs each problem as a "Mapping error:" line. It
		/// returns "Could not import WBS." if any check failed and an empty string otherwise.
		/// Checks cover empty or malformed ids, misplaced children, empty names, duplicate ids,
		/// orphans, and siblings sharing a name.
		/// </summary>
		private string ValidateWBS(List<Dictionary<string, XMLSchemaV1_4.WbsAttribute>> wbsData, int startRowIndex)
		{
			string log1 = string.Empty;
			string log = string.Empty;
			// Becomes true as soon as any check fails, which makes the method return the failure
			// text.
			bool isValidWbs = false;

			// check for duplicates and parentness
			HashSet<string> dict1 = new HashSet<string>();
			// These sets make each malformed row, orphan and empty name be reported only once.
			HashSet<string> mappingItemsWithOrphans = new HashSet<string>();
			HashSet<int> emptyIdRows = new HashSet<int>();
			HashSet<string> mappingItemsWithEmptyName = new HashSet<string>();

			// Maps each id seen so far to its name, for duplicate detection. Because rows are read
			// top-down, a parent must appear above its child or the child is reported as an
			// orphan.
			Dictionary<string, string> wbsIdToNameDict = new Dictionary<string,string>();
			
			// mapping item and the immediate children
			Dictionary<string, List<Tuple<string, string>>> mappingItemToChildrenDict = new Dictionary<string, List<Tuple<string, string>>>();
			// parent indent and the id
			Dictionary<int, string> indentToMappingItemDict = new Dictionary<int, string>();

			// Messages report row i + startRowIndex, so with startRowIndex 2 the first data row is
			// called row 2.
			for (int i = 0; i < wbsData.Count; i++)
			{
				Dictionary<string, XMLSchemaV1_4.WbsAttribute> dict = wbsData[i];

				string wbsId = String.Empty;
				string wbsName = string.Empty;
				if(dict.Keys.Contains(ReservedColumn_KeyId) && dict[ReservedColumn_KeyId].Value != null)
					wbsId = dict[ReservedColumn_KeyId].Value.ToString().Trim();
				if(dict.Keys.Contains(ReservedColumn_Name) && dict[ReservedColumn_Name].Value != null)
					wbsName = dict[ReservedColumn_Name].Value.ToString();

				// check empty Id
				if (string.IsNullOrEmpty(wbsId))
				{
					log1 = string.Format("Mapping error: Empty mapping Id at row: {0}", i + startRowIndex);
					log1 += Environment.NewLine;
					isValidWbs = true;
					LogMsg(log1);
				}
				else
				{
					bool hasLetter = false;
					// Ids must be dot-separated groups of ASCII letters or digits, checked after
					// trimming. "1.2.3" and "A.b1" pass, while "1..2", "1.2.", ".1" and "1 2"
					// fail.
					Regex regex = new Regex(@"^[a-zA-Z0-9]+(\.[a-zA-Z0-9]+)*$");
					Match match = regex.Match(wbsId);
					if (!match.Success)
						hasLetter = true;

					// check Id format
					if (hasLetter)
					{
						if(!emptyIdRows.Contains(i))
						{
							emptyIdRows.Add(i);
							log1 = "Mapping error: Invalid mapping Id: " + wbsId;
							log1 += Environment.NewLine;
							isValidWbs = true;
							LogMsg(log1);
						}
					}
					else
					{
						// store all elements with children at this level
						string newItemWithChildren;
						// Groups each id under its parent prefix, or under itself when it has no
						// dot. "1.2.3" goes under "1.2", and "1" goes under "1" together with
						// "1.1" and "1.2". The groups feed the sibling-name check after the loop.
						if (wbsId.Contains("."))
						{
							var split = wbsId.Split('.');
							newItemWithChildren = String.Join(".", split.Take(split.Length - 1));
						}
						else
							newItemWithChildren = wbsId;
						if (!mappingItemToChildrenDict.ContainsKey(newItemWithChildren))
							mappingItemToChildrenDict[newItemWithChildren] = new List<Tuple<string, string>>();
						mappingItemToChildrenDict[newItemWithChildren].Add(new Tuple<string, string>(wbsId, wbsName));

						// check the wrong children belongings, check here to exclude HasLetter cases
						int newIndent = 0;
						// Depth is the number of dots, and the last id seen one level up must be
						// this id's prefix. After rows 1, 1.1 and 2, a row 1.2 is reported as
						// misplaced under parent 2.
						newIndent = wbsId.Count(c => c == '.');
						if (newIndent > 0)
						{
							int parentIndent = newIndent - 1;
							// check inconsistent indent within same parent
							string itemWithChildren2 = wbsId.Substring(0, wbsId.LastIndexOf('.'));
							string oldItemWithChildren;
							if (indentToMappingItemDict.TryGetValue(parentIndent, out oldItemWithChildren))
							{
								if (oldItemWithChildren != itemWithChildren2)
								{
									log1 = string.Format("Mapping error: Misplaced child node {0} under parent: {1} at row: {2}", wbsId, oldItemWithChildren, i + startRowIndex);
									log1 += Environment.NewLine;
									isValidWbs = true;
									LogMsg(log1);
								}
							}
						}

						// store the indent and wbs id
						indentToMappingItemDict[newIndent] = wbsId;
					}
				}

				// check empty name
				if (string.IsNullOrEmpty(wbsName))
				{
					// An empty name is reported once per id.
					if (!mappingItemsWithEmptyName.Contains(wbsId))
					{
						mappingItemsWithEmptyName.Add(wbsId);
						log1 = "Mapping error: Empty mapping name: " + wbsId;
						log1 += Environment.NewLine;
						isValidWbs = true;
						LogMsg(log1);
					}
				}

				// check duplicates
				if (wbsIdToNameDict.ContainsKey(wbsId))
				{
					// A repeated id is reported once however often it recurs, and only the name
					// from its first occurrence is kept.
					if (! dict1.Contains(wbsId))
					{
						dict1.Add(wbsId);
						log1 = "Mapping error: Duplicated Ids: " + wbsId +" ";
						log1 += Environment.NewLine;
						isValidWbs = true;
						LogMsg(log1);
					}
				}
				else
				{
					wbsIdToNameDict.Add(wbsId, wbsName);
				}

				// check orphan
				int lastDotIndex = wbsId.LastIndexOf(".");
				if ((lastDotIndex > 0) && (lastDotIndex != wbsId.Length - 1))
				{
					string parentWbsId = wbsId.Substring(0, lastDotIndex);
					if (!wbsIdToNameDict.ContainsKey(parentWbsId))
					{
						if (! mappingItemsWithOrphans.Contains(wbsId))
						{
							mappingItemsWithOrphans.Add(wbsId);
							log1 = "Mapping error: Orphan node: " + wbsId + " ";
							log1 += Environment.NewLine;
							isValidWbs = true;
							LogMsg(log1);
						}
					}
				}
			}

			// Within each group, any name used more than once is reported with all of its ids, for
			// example 1.1 Pump and 1.2 Pump under 1.
			foreach (string mappingItem in mappingItemToChildrenDict.Keys) 
			{
				List<Tuple<string,string>> children = mappingItemToChildrenDict[mappingItem];

				// check duplicated children
				var dupGroups = from i in children
							   group i by i.Item2 into g
							   where g.Count() > 1
							   select g.ToList();
				var DuplicatedChildren = dupGroups.SelectMany(g => g).ToList();

				if (DuplicatedChildren.Any())
				{
					string dupedChildren = "";
					foreach (Tuple<string, string> child in DuplicatedChildren)
					{
						if (dupedChildren.Length > 0)
							dupedChildren += ", ";
						dupedChildren += child.Item1 + " " + child.Item2;
					}
					log1 = "Mapping error: Mapping item " + mappingItem + " has children with same names: " + dupedChildren;
					log1 += Environment.NewLine;
					isValidWbs = true;
					LogMsg(log1);
				}
			}

			// Only the summary line is returned; the details are in the log.
			if (isValidWbs)
				log = "Could not import WBS.";
			return log;
		}


		/// <summary>
		/// The store mapping xml.
		/// </summary>
		/// <param name="fileName">The file name.</param>
		public void StoreMappingXml(string fileName)
		{
			// Saving through this overload always clears the dirty flag.
			StoreMappingXml(fileName, true);
		}

		/// <summary>
		/// Stores the mapping xml.
		/// </summary>
		/// <param name="fileName">Name of the file.</param>
		/// <param name="impactDirtyFlag">if set to <c>true</c> [impact dirty flag].</param>
		public void StoreMappingXml(string fileName, bool impactDirtyFlag)
		{
			LogMsg("called: StoreMappignXML");
			string myXml = string.Empty;
			// Without a bridge, the product named in the launch info decides the project name and
			// id written to the XML. With a bridge, the open project's name and id are used.
			if (_tpBridge == null)
			{
				// For this product, DefaultName must hold a GUID string, which becomes the project
				// id, and ExePath is passed as the project name.
				if (myLaunchInfo.CurExternalProduct.Name == "TruePlanning")  // use the updated TPBridge
				{
					IXmlHandler xmlHandler = XmlHandlerFactory.GetCurrentHandler(myStringMapper);
					xmlHandler.SaveFullXmlToFile(myLaunchInfo.CurExternalProduct.ExePath, new Guid(myLaunchInfo.CurExternalProduct.DefaultName), projCurrencySymbol, _wbsTreeNode, _pbsTreeNode, GetWbsFiscalYearDataForExport(), null,  fileName);
				}
				else if (myLaunchInfo.CurExternalProduct.Name == "TPQDV")
				{
					IXmlHandler xmlHandler = XmlHandlerFactory.GetCurrentHandler(myStringMapper);
					// The file name doubles as the project name, and a new random id is generated
					// on each save.
					xmlHandler.SaveFullXmlToFile(fileName, System.Guid.NewGuid(), projCurrencySymbol, _wbsTreeNode, _pbsTreeNode, GetWbsFiscalYearDataForExport(), null, fileName);
				}
				else if (myLaunchInfo.CurExternalProduct.Name == "commandline" || myLaunchInfo.CurExternalProduct.Name == "MapFromFile")
				{
					IXmlHandler xmlHandler = XmlHandlerFactory.GetCurrentHandler(myStringMapper);
					// Same handling as the branch above, for command-line and map-from-file
					// launches.
					xmlHandler.SaveFullXmlToFile(fileName, System.Guid.NewGuid(), projCurrencySymbol, _wbsTreeNode, _pbsTreeNode, GetWbsFiscalYearDataForExport(), null, fileName);
				}
				else
				{
					// Any other product only builds an empty PBS/WBS XML string named after the
					// file without its extension.
					IXmlHandler xmlHandler = XmlHandlerFactory.GetCurrentHandler(myStringMapper);
					myXml = xmlHandler.GetEmptyPbsWbsXml(Path.GetFileNameWithoutExtension(fileName));
				}
			}
			else
			{
				Guid myProjectId = _tpBridge.GetOpenProjectdId();
				IXmlHandler xmlHandler = XmlHandlerFactory.GetCurrentHandler(myStringMapper); 
				xmlHandler.SaveFullXmlToFile(_tpBridge.GetOpenProjectName(), myProjectId, projCurrencySymbol, _wbsTreeNode, _pbsTreeNode, GetWbsFiscalYearDataForExport(), null,  fileName);
			}
	
			// Callers pass false to save without marking the project clean.
			if(impactDirtyFlag)
				ProjectDirtyStatusChanged(false);

		}

		/// <summary>
		/// Writes the full map to the launch file and then hands that file to the external tool for
		/// packaging. Without a bridge, only the product checked by name below gets the full map;
		/// any other product gets an empty XML string.
		/// </summary>
		public void SaveToExternalProduct()
		{
			LogMsg("called: StoreMappignXML");
			string myXml = string.Empty;
			if (_tpBridge == null)
			{
				if (myLaunchInfo.CurExternalProduct.Name == "TPQDV")
				{
					IXmlHandler xmlHandler = XmlHandlerFactory.GetCurrentHandler(myStringMapper);
					xmlHandler.SaveFullXmlToFile(myLaunchInfo.CurExternalProduct.Name, System.Guid.NewGuid(), projCurrencySymbol, _wbsTreeNode, _pbsTreeNode, GetWbsFiscalYearDataForExport(), myLaunchInfo,myLaunchInfo.LaunchFileName);
				}
				else
				{
					IXmlHandler xmlHandler = XmlHandlerFactory.GetCurrentHandler(myStringMapper);
					myXml = xmlHandler.GetEmptyPbsWbsXml(Path.GetFileNameWithoutExtension(myLaunchInfo.TargetFile));
				}
			}
			else
			{
				Guid myProjectId = _tpBridge.GetOpenProjectdId();
				IXmlHandler xmlHandler = XmlHandlerFactory.GetCurrentHandler(myStringMapper);
				xmlHandler.SaveFullXmlToFile(_tpBridge.GetOpenProjectName(), myProjectId, projCurrencySymbol, _wbsTreeNode, _pbsTreeNode, GetWbsFiscalYearDataForExport(), myLaunchInfo, myLaunchInfo.LaunchFileName);
			}

			// PackageExternalFile picks the tool from the end of the product's executable path and
			// passes it the quoted launch file name.
			PackageExternalFile(myLaunchInfo.CurExternalProduct, myLaunchInfo.LaunchFileName);
		}

		/// <summary>
		/// The store full xml.
		/// </summary>
		/// <param name="fileName">The file name.</param>
		public void StoreFullXml(string fileName)
		{
			LogMsg("called: StoreFullXML");
			// A random id is used unless a bridge can supply the open project's id. The launch
			// info is passed on to the handler.
			Guid myProjectId = Guid.NewGuid();
			if(_tpBridge != null)
				myProjectId = _tpBridge.GetOpenProjectdId();
			IXmlHandler xmlHandler = XmlHandlerFactory.GetCurrentHandler(myStringMapper);
			xmlHandler.SaveFullXmlToFile(projName, myProjectId, projCurrencySymbol, _wbsTreeNode, _pbsTreeNode, GetWbsFiscalYearDataForExport(), myLaunchInfo, fileName);
		}

		private void SaveXMLToFile(string fileName, string xml)
		{
			LogMsg("called: SaveXMLToFile");
			// Writes in 10,000-character chunks, flushing after each. A 25,000-character string
			// goes out as chunks starting at 0, 10,000 and 20,000, the last one 5,000 long.
			int xmlLen = xml.Length;
			int chunkSize = 10000;
			using (StreamWriter sw = new StreamWriter(fileName, false))
			{
				int idx = 0;
				while (idx < xmlLen)
				{
					int lenToUse = chunkSize;
					if (idx + lenToUse > xmlLen)
						lenToUse = xmlLen - idx;

					string chunk = xml.Substring(idx, lenToUse);
					sw.Write(chunk);
					sw.Flush();
					LogMsg(String.Format("Wrote chunk starting at: {0}", idx.ToString()), "Verbose");
					idx = idx + lenToUse;
				}
				sw.Close();
			}
		}

		/// <summary>
		/// The get wbs xml from file.
		/// </summary>
		/// <param name="fileName">The file name.</param>
		/// <returns>The get wbs xml from file.</returns>
		private string GetWbsXmlFromFileInChunks(string fileName)
		{
			LogMsg("called: GetWBSXmlfromFile");
			string retVal = string.Empty;
			StringBuilder sb = new StringBuilder();
			// ReadLine strips line endings and the lines are appended with nothing between them,
			// so a file with lines "<a>" and "</a>" comes back as "<a></a>".
			using (StreamReader sr = new StreamReader(fileName))
			{
				while (sr.Peek() >= 0)
				{
					sb.Append(sr.ReadLine());
				}
				sr.Close();
			}

			return sb.ToString();
		}

		private string GetWbsXmlFromFile(string fileName)
		{
			LogMsg("called: GetWBSXmlfromFile");
			string retVal = string.Empty;
			// Reads the whole file and keeps its line endings, unlike GetWbsXmlFromFileInChunks.
			using (StreamReader sr = new StreamReader(fileName))
			{
				retVal = sr.ReadToEnd();
				sr.Close();
			}
			
			return retVal;
		}


		#endregion

		#region Building Data

		/// <summary>
		/// The fill pbs tree from project.
		/// </summary>
		private void FillPBSTreeFromProject()
		{
			// Rebuilds the PBS from the back end. The bridge fills the flat list, parent status is
			// set, a tree is built from the first cost object, the activity order is rebuilt, and
			// costs and labor are rolled up. Needs an open bridge and a set log.
			LogMsg("called: FillPBSTreeFromProject");
			if (!projectOpenFlag)
			{
				_pbsList = new PBSTreeList();
				_pbsTreeNode = null;
			}

			_pbsList = new PBSTreeList();
			_myLog.AddMessage("FillPBSTreeFromProject: Filling PBS");
			_myLog.AddMessage(string.Format("FillPBSTreeFromProject: AppPath: {0}", AppPath), "Verbose");
			//NOTE: IMPORTANT FUNCTION
			_tpBridge.FillPbsTreeList(ref _pbsList, AppPath, lcList);
			
			//IsParent is controlled in this function:
			_myLog.AddMessage("FillPBSTreeFromProject: Setting Parentness");
			_pbsList.SetParentStatus(_myLog);
			// Each cost object's name, order, indent and parent flag are logged for diagnosis.
			foreach (PBSTreeCO tco in _pbsList.coList)
			{
				_myLog.AddMessage(String.Format("Sysfolder info: Name: {0}, Order: {1}, indent {2}, isparent {3}"
					, tco.Name, tco.Order, tco.Indent, tco.isParent.ToString()));
			}



			if (_pbsList.coList.Count() > 0)
			{
				//Here we take the list and make a tree from it.
				//NOTE: IMPORTANT FUNCTION
				_myLog.AddMessage("FillPBSTreeFromProject: Buiding PBSTree");
				_pbsTreeNode = new PBSTreeNode(_pbsList.coList.First(), _myLog);
				//NOTE: IMPORTANT FUNCTION
				_pbsTreeNode.BuildTree(_pbsList, _myLog);

				// Cleared before rebuilding so activity names from a previous project do not
				// linger.
				actOrderList.Clear();
				_pbsTreeNode.BuildActivityOrderList(ref actOrderList);

				CostBucket myGlobalCost = new CostBucket();
				//NOTE: IMPORTANT FUNCTION
				_pbsTreeNode.SetCOCostAndLabor(ref myGlobalCost);

			}
			else // if there is no pbslist then create an empty one.  We need an empty pbs so we can tell if a wbs node is 
			//mapped or not.
			{
				_pbsTreeNode = new PBSTreeNode(null, _myLog);
			}
		}

		/// <summary>
		/// Function to pass back a collection of data for the purpose of putting it into the Mapping and Assign tabs.
		/// </summary>
		/// <param name="fileName"></param>
		public void FillPBSAssignmentsAndWbsFromFile(string fileName)
		{
			// Loads the WBS and its assignments from a map XML file onto the existing PBS tree.
			// Mappings are cleared before the file check, so a missing file leaves the PBS with no
			// assignments.
			string fileToUse = fileName;
			
			// clear existing mapping on the pbs tree if any
			ClearExistingMappings();
			
			if (!File.Exists(fileName))
				return;

			// A file with a bad encoding label is copied to a corrected temporary file, which is
			// read instead and deleted at the end.
			if (XmlHandlerFactory.FileContainsBadEncodingLabel(fileToUse))
				fileToUse = XmlHandlerFactory.FixBadEncodingLabel(fileToUse);

			string newProjCurrSym = string.Empty;
			IXmlHandler xmlHandler = XmlHandlerFactory.GetXmlHandler(fileToUse, myStringMapper);  // use the current prefix ID to determine the handler
			// Also replaces projCurrencySymbol with the currency stored in the file.
			_wbsTreeNode = xmlHandler.FillWbsNodeFromXml(_pbsTreeNode, fileToUse, AppPath, out projCurrencySymbol);
		
			// create empty gco thats just going to be used for global mapping later.
			_gcoTreeNode = new GCOTreeCostObject();
			// The global cost-object tree comes from the bridge when one exists and from the PBS
			// list otherwise.
			if (_tpBridge == null)
				FillGCOTreeFromPBS();
			else
				_tpBridge.FillGlobalCOTree(ref _gcoTreeNode); 

			if (fileToUse != fileName)
				XmlHandlerFactory.DeleteTempXmlFile(fileToUse);

			// The flat WBS list is created, or emptied if it exists, and then refilled from the
			// new tree. Only then are the lookup dictionaries rebuilt from both trees.
			if (_wbsTreeList == null)
			{
				_wbsTreeList = new WbsTreeList();
			}
			else
			{
				if (_wbsTreeList.eleList == null)
				{
					_wbsTreeList.eleList = new List<WbsTreeElement>();
				}
				else
				{
					_wbsTreeList.eleList.Clear();
				}
			}
			_wbsTreeNode.FillWBSTreeList(ref _wbsTreeList);
			RebuildDictionaries();
		}

		/// <summary>
		/// Function to fill the NPM structure with the assignment and wbs only from xml, so we don't have to query TP to do this.
		/// </summary>
		/// <param name="fileName"></param>
		public void FillPBSAssignmentsAndWbsFromFileNoCOM(string fileName)
		{
			// Variant for sessions without a bridge. It also reads the project name and id from
			// the file, and always builds the global cost-object tree from the PBS list. _pbsList
			// must already exist because its parent status is recomputed here.
			string fileToUse = fileName;
			// clear existing mapping on the pbs tree if any
			ClearExistingMappings();
			
			if (!File.Exists(fileName))
				return;

			if (XmlHandlerFactory.FileContainsBadEncodingLabel(fileToUse))
				fileToUse = XmlHandlerFactory.FixBadEncodingLabel(fileToUse);

			string newProjCurrSym = string.Empty;
			IXmlHandler xmlHandler = XmlHandlerFactory.GetXmlHandler(fileToUse, myStringMapper);  // use the current prefix ID to determine the handler
			xmlHandler.GetProjectNameandId(out projName, out projId, fileToUse);
			
			// to match the proper wbs tree
			_wbsTreeNode = xmlHandler.FillWbsNodeFromXml(_pbsTreeNode, fileToUse, AppPath, out projCurrencySymbol);  // we are not clearing the dictionary....
		
			if (_wbsTreeList == null)
			{
				_wbsTreeList = new WbsTreeList();
			}
			else
			{
				if (_wbsTreeList.eleList == null)
				{
					_wbsTreeList.eleList = new List<WbsTreeElement>();
				}
				else
				{
					_wbsTreeList.eleList.Clear();
				}
			}
			if (_wbsTreeNode != null)
				_wbsTreeNode.FillWBSTreeList(ref _wbsTreeList);  // we are not clearing the dictionary....

			_pbsList.SetParentStatus(_myLog);
			
			//This is a shell filled in from the data in the PBSTree: 
			FillGCOTreeFromPBS(); // we are not clearing the dictionary....

			if (fileToUse != fileName)
				XmlHandlerFactory.DeleteTempXmlFile(fileToUse);

			RebuildDictionaries();
		}

		public void FillPBSAssignmentsAndWbsFromFileForTPQDV(string fileName)
		{
			string fileToUse = fileName;

			// Merges assignments from a map file into the current WBS without replacing it. Both
			// trees are numbered with dynamic ids starting at "1", and every dynamic id of the
			// incoming tree must exist in the current one, or an exception reports the mismatch.
			WbsTreeNode incomingTemporaryWbsTreeNode = new WbsTreeNode(null);
			
			string incomingCurrencySymbol = string.Empty;
			string newProjCurrSym = string.Empty;

			if (XmlHandlerFactory.FileContainsBadEncodingLabel(fileToUse))
				fileToUse = XmlHandlerFactory.FixBadEncodingLabel(fileToUse);

			IXmlHandler xmlHandler = XmlHandlerFactory.GetXmlHandler(fileToUse, myStringMapper);  // use the current prefix ID to determine the handler

			// The incoming WBS is read without assignments into a separate tree, so the current
			// WBS and currency are untouched.
			incomingTemporaryWbsTreeNode = xmlHandler.FillWbsNodeFromXmlNoAssignment(_pbsTreeNode, fileToUse, AppPath, out newProjCurrSym);  // we don't want it to modify any existing projects stuff.

			 
			// Number the elements that were just brought in
			int counter = 1;
			incomingTemporaryWbsTreeNode.AssignDynamicWbsNumber(counter.ToString());

			// Number the elements that have this current structure
			_wbsTreeNode.AssignDynamicWbsNumber(counter.ToString());

			// Now get the maps that will link the elements to each other,
			SortedDictionary<int, List<string>> dynamicMap = new SortedDictionary<int,List<string>>();
			incomingTemporaryWbsTreeNode.GetDynamicWbsMap(ref dynamicMap);


			// Create the old to new Id list
			//Get the guid for the old id/name and assign to new id/name
			SortedDictionary<Guid,Guid> wbsOldToNewTranslation=new SortedDictionary<Guid,Guid>();

			// The first string of each entry is a dynamic id. The incoming element's UniqueId is
			// paired with the current element's UniqueId so that assignments in the file can be
			// moved onto current elements.
			foreach(KeyValuePair<int,List<string>> kvp in dynamicMap)
			{
				//Check to make sure the dynamic wbs exists, if not the structure of incoming does not match the existing wbs node
				if(! _wbsTreeNode.DynamicWbsIdFound(kvp.Value[0]))
					throw new Exception("Selected *.tpmap file's WBS does not match the WBS file provided by QDV");

				// Everything is OK, so map this element from the incoming map ... to the existing map.
				wbsOldToNewTranslation.Add(incomingTemporaryWbsTreeNode.GetWbsElementByDynamicWbsId(kvp.Value[0]).UniqueId,_wbsTreeNode.GetWbsElementByDynamicWbsId(kvp.Value[0]).UniqueId);
			}

			// Pull returning assignments from the file.
			xmlHandler.AddAssignmentsToExistingWbsPBSFromFile(ref _pbsTreeNode, _wbsTreeNode, fileToUse, AppPath, wbsOldToNewTranslation);
			if (fileToUse != fileName)
				XmlHandlerFactory.DeleteTempXmlFile(fileToUse);

			RebuildDictionaries();

		}
		
		/// <summary>
		/// The fill pbs and wbs from file.
		/// </summary>
		/// <param name="fileName">The file name.</param>
		public void FillPbsAndWbsFromFile(string fileName)
		{
			// Loads both trees from a map file with no back end involved, and sets OpenFromFile,
			// which changes how notes are read and how CloseProject behaves. The file's currency
			// replaces the project currency.
			string fileToUse = fileName;
			OpenFromFile = true;
			string newProjCurrSym = string.Empty;
			if (XmlHandlerFactory.FileContainsBadEncodingLabel(fileToUse))
				fileToUse = XmlHandlerFactory.FixBadEncodingLabel(fileToUse);
			// standard tpxml
			IXmlHandler xmlHandler = XmlHandlerFactory.GetXmlHandler(fileToUse, myStringMapper);  // use the current prefix ID to determine the handler
			xmlHandler.FillWbsAndPbsNodeFromXml(out _wbsTreeNode, out _pbsTreeNode, out projCurrencySymbol, fileToUse, AppPath, lcList); // in this case we can change currency to the mapping file
			
			// Flat lists and the activity order are rebuilt from whichever trees the handler
			// returned. A null tree leaves its list empty.
			_pbsList = new PBSTreeList();
			if (_pbsTreeNode != null)
			{
				_pbsTreeNode.FillPBSTreeList(ref _pbsList);
				actOrderList.Clear();
				_pbsTreeNode.BuildActivityOrderList(ref actOrderList);
			}

			_wbsTreeList = new WbsTreeList();
			if (_wbsTreeNode != null)
				_wbsTreeNode.FillWBSTreeList(ref _wbsTreeList);

			if (fileToUse != fileName)
				XmlHandlerFactory.DeleteTempXmlFile(fileToUse);

			RebuildDictionaries();
		}


		/// <summary>
		/// The fill g co tree from pbs.
		/// </summary>
		private void FillGCOTreeFromPBS()
		{
			// Builds the global cost-object tree from the flat PBS list. The cost object whose
			// InternalName is "System Folder" names the root. Every other InternalName contributes
			// one child, taken from the first cost object with that name, along with its
			// activities and resources in order.
			_gcoTreeNode = new GCOTreeCostObject();
			SortedDictionary<string, GCOTreeCostObject> childCOList = new SortedDictionary<string, GCOTreeCostObject>();

			foreach (PBSTreeCO c in _pbsList.coList)
			{
				if (c.InternalName == "System Folder")
				{
					_gcoTreeNode.Name = c.Name;
					_gcoTreeNode.InternalName = c.DefinitionName;
				}
				else if (!(childCOList.Keys.Contains(c.InternalName)))
				{

					GCOTreeCostObject childCo = new GCOTreeCostObject();
					childCo.Name = c.DefinitionName;
					childCo.InternalName = c.InternalName;

					foreach (PBSTreeAct pbsa in c.GetAllActivitiesInOrder())
					{
						GCOTreeActivity myAct = new GCOTreeActivity();
						myAct.Name = pbsa.DefinitionName;
						myAct.InternalName = pbsa.InternalName;

						foreach (PBSTreeResource pbsr in pbsa.myRes)
						{
							GCOTreeResource myRes = new GCOTreeResource();
							myRes.Name = pbsr.DefinitionName;
							myRes.InternalName = pbsr.InternalName;
							// Resource types map one to one, and anything other than Labor,
							// Material and OtherCost becomes Undefined.
							if (pbsr.Type == PBSTreeResource.PBSTreeResourceType.Labor)
								myRes.Type = GCOTreeResource.ResourceType.Labor;
							else if (pbsr.Type == PBSTreeResource.PBSTreeResourceType.Material)
								myRes.Type = GCOTreeResource.ResourceType.Material;
							else if (pbsr.Type == PBSTreeResource.PBSTreeResourceType.OtherCost)
								myRes.Type = GCOTreeResource.ResourceType.Other;
							else
								myRes.Type = GCOTreeResource.ResourceType.Undefined;

							myAct.AddResource(myRes);
						}
						childCo.AddActivity(myAct);
					}

					childCOList.Add(childCo.InternalName, childCo);
				}
			}
			// Children are added in sorted InternalName order, not in PBS order.
			foreach (KeyValuePair<string, GCOTreeCostObject> child in childCOList)
			{
				_gcoTreeNode.AddChild(child.Value);
			}
		}


		/// <summary>
		/// The add generic assignments.
		/// </summary>
		/// <param name="fileName">The file name.</param>
		public void AddGenericAssignments(string fileName)
		{
			// Applies generic assignments from a map file. The project is marked dirty and open
			// even without a database project, and existing mappings are cleared. The file's WBS
			// then replaces the current one, and the generic assignments are rewritten to current
			// WBS ids before being added to the PBS tree.
			string fileToUse = fileName;
			ProjectDirtyStatusChanged(true);
			projectOpenFlag = true; // not actually open in the database but data needs to be copied back to it.
			// clear existing mapping on the pbs tree if any
			ClearExistingMappings();
			
			if (XmlHandlerFactory.FileContainsBadEncodingLabel(fileToUse))
				fileToUse = XmlHandlerFactory.FixBadEncodingLabel(fileToUse);

			IXmlHandler xmlHandler = XmlHandlerFactory.GetXmlHandler(fileToUse, myStringMapper);  // use the current prefix ID to determine the handler
			// Also replaces projCurrencySymbol with the file's currency.
			_wbsTreeNode = xmlHandler.FillWbsNodeFromXmlNoAssignment(_pbsTreeNode, fileToUse, AppPath, out projCurrencySymbol);
			SortedDictionary<string, PbsTreeWbsAssignmentElement> AssignList = xmlHandler.GetGenericAssignments(fileToUse, AppPath, lcList);
			_wbsTreeNode.UpdateWbsIdsInGenericAssigmentsBatch(ref AssignList);
			_pbsTreeNode.AddGenericAssignments(AssignList);

			if (_wbsTreeList == null)
			{
				_wbsTreeList = new WbsTreeList();
			}
			else
			{
				if (_wbsTreeList.eleList == null)
				{
					_wbsTreeList.eleList = new List<WbsTreeElement>();
				}
				else
				{
					_wbsTreeList.eleList.Clear();
				}
			}
			if (_wbsTreeNode != null)
				_wbsTreeNode.FillWBSTreeList(ref _wbsTreeList);
			if(fileToUse != fileName)
				XmlHandlerFactory.DeleteTempXmlFile(fileToUse);

			RebuildDictionaries();
		}

		#endregion

		#region Mapping functions

		/// <summary>
		/// Assigns an activity to a WBS element with separate labor and non-labor percentages and
		/// optional hours. The activity's cost object decides whether the drop is allowed. A
		/// refused drop returns silently without marking the project dirty.
		/// </summary>
		public void RecordDrop(Guid ActId, Guid wbsId
												, double percentLabor
												, double percentNonLabor
												, bool hoursSpecified
												, double hours)
		{
			LogMsg("called: RecordDrop");
			Guid CostId = _pbsList.FindCOByActId(ActId);
			
			if (!DropAllowedByHierarchy(CostId,PbsTreeWbsAssignmentElement.PbsTreeWbsAssignmentElementType.ActivityInstance, ActId, wbsId ))		
				return;

			ProjectDirtyStatusChanged(true);

			// The WBS full name and order are stored with the assignment.
			string wbsName = _wbsTreeNode.GetWbsFullNameById(wbsId);
			int order = _wbsTreeNode.GetWbsOrder(wbsId);

			_pbsTreeNode.AddAssignment(ActId, wbsId, order, percentLabor, percentNonLabor, hoursSpecified, hours, wbsName);

			SaveTPProject();
		}

		/// <summary>
		/// Resource version of RecordDrop. The owning cost object and activity are looked up from
		/// the resource id before the hierarchy check.
		/// </summary>
		public void RecordResourceDrop(Guid ResId, Guid wbsId
												, double percentLabor
												, double percentNonLabor
												, bool hoursSpecified
												, double hours)
		{
			LogMsg("called: RecordResourceDrop");
			Guid CostId = _pbsList.FindCOByResId(ResId);
			Guid ActId = _pbsList.FindActByResId(CostId, ResId);
						
			if (!DropAllowedByHierarchy(CostId, PbsTreeWbsAssignmentElement.PbsTreeWbsAssignmentElementType.ResourceInstance, ResId, wbsId ))		
				return;

			ProjectDirtyStatusChanged(true);

			string wbsName = _wbsTreeNode.GetWbsFullNameById(wbsId);
			int order = _wbsTreeNode.GetWbsOrder(wbsId);

			_pbsTreeNode.AddAssignment(ResId, ActId, wbsId, order, percentLabor, percentNonLabor, hoursSpecified, hours, wbsName);

			SaveTPProject();
		}

		/// <summary>
		/// Delegates the rule to the PBS base that owns the cost object.
		/// </summary>
		private bool DropAllowedByHierarchy(Guid CostObjectId, PbsTreeWbsAssignmentElement.PbsTreeWbsAssignmentElementType aType, Guid TargetId, Guid WbsId)
		{
			LogMsg("called: DropAllowedByHierarchy", "Super Verbose");
			PBSTreeBase baseForPbs = _pbsTreeNode.GetBaseForCO(CostObjectId);
			return (baseForPbs.DropAllowedByHierarchy(aType, TargetId, WbsId));
		}

		/// <summary>
		/// Single-percentage drop used by the batch methods. Unlike RecordDrop it never calls
		/// SaveTPProject, so the batch callers call it once after their loops.
		/// </summary>
		public void RecordDropInternal(Guid ActId, Guid wbsId, double percent, PbsTreeWbsAssignmentElement.PbsTreeWbsAssignmentElementType atype)
		{
			LogMsg("called: RecordDropInternal", "Super Verbose");
				
			Guid CostId = _pbsList.FindCOByActId(ActId);
			
			if (!DropAllowedByHierarchy(CostId, atype, ActId, wbsId ))		
				return;

			ProjectDirtyStatusChanged(true);

			string wbsName = _wbsTreeNode.GetWbsFullNameById(wbsId);
			int order = _wbsTreeNode.GetWbsOrder(wbsId);

			_pbsTreeNode.AddAssignment(ActId, wbsId, order, percent, atype, wbsName);
		}

		public void RecordDropInternalResource(Guid ResId, Guid wbsId, double percent, PbsTreeWbsAssignmentElement.PbsTreeWbsAssignmentElementType atype)
		{
			LogMsg("called: RecordDropInternal", "Super Verbose");
			Guid CostId = _pbsList.FindCOByResId(ResId);
			
			if (!DropAllowedByHierarchy(CostId, atype, ResId, wbsId ))		
				return;

			ProjectDirtyStatusChanged(true);

			string wbsName = _wbsTreeNode.GetWbsFullNameById(wbsId);
			int order = _wbsTreeNode.GetWbsOrder(wbsId);

			_pbsTreeNode.AddResourceAssignment(ResId, wbsId, order, percent, atype, wbsName);
		}

		/// <summary>
		/// Applies one percentage to every activity whose cost-object and activity definition names
		/// match, recording each as a Global assignment. Each drop is still checked against the
		/// hierarchy.
		/// </summary>
		public void RecordGlobalActivityDrop(string coName, string actName, Guid wbsId, double percent)
		{
			LogMsg("called: RecordGlobalActivityDrop");

			List<Guid> myActsList =_pbsList.GetActivitiesForCOByActDefName(coName, actName, _myLog);

			foreach (Guid myAct in myActsList)
			{
				RecordDropInternal(myAct, wbsId, percent, PbsTreeWbsAssignmentElement.PbsTreeWbsAssignmentElementType.Global);
			}
			SaveTPProject();
		}

		/// <summary>
		/// Same as RecordGlobalActivityDrop, but for every resource that matches the cost-object,
		/// activity and resource definition names.
		/// </summary>
		public void RecordGlobalResourceDrop(string coName, string actName, string resName, Guid wbsId, double percent)
		{
			LogMsg("called: RecordGlobalActivityDrop");
			List<Guid> myResList = _pbsList.GetResourcesForCOByActAndResDefName(coName, actName, resName);
			foreach (Guid myRes in myResList)
			{
				RecordDropInternalResource(myRes, wbsId, percent, PbsTreeWbsAssignmentElement.PbsTreeWbsAssignmentElementType.Global);
			}
			SaveTPProject();
		}
		
		/// <summary>
		/// Spreads one percentage over every activity of the cost object, and over those of its
		/// child cost objects when includeChildren is true, recording each as a CostObject
		/// assignment.
		/// </summary>
		public void RecordCostObjectDropped(Guid coId, Guid wbsId, double percent, bool includeChildren)
		{
			LogMsg("called: RecordCostObjectDropped");
			PBSTreeBase co = _pbsTreeNode.GetCObyId(coId);
			List<Guid> myActs = new List<Guid>();
			if (includeChildren)
				co.GetAllActsForCOAndChildrenCOs(ref myActs);
			else
				co.GetAllActsForCO(ref myActs);

			foreach (Guid myAct in myActs)
			{
				RecordDropInternal(myAct, wbsId, percent, PbsTreeWbsAssignmentElement.PbsTreeWbsAssignmentElementType.CostObject);
			}

			SaveTPProject();
		
		}

		public void RecordPatternActivityDrop(string coName, string actName, Guid wbsId, double percent)
		{
			// The current pattern is tied to the WBS root's first child, so a drop under a
			// different top element starts a new pattern.
			Guid firstChildsGuid = _wbsTreeNode.GetFirstChildsUniqueId();
			if (_curPattern == null)
			{
				_curPattern = new Pattern(firstChildsGuid);
				_curPattern.SetLog(_myLog);
			}

			if (firstChildsGuid != _curPattern.TopWbsNodeId)
			{
				_curPattern = new Pattern(firstChildsGuid);
				_curPattern.SetLog(_myLog);
			}

			WbsTreeBase baseEle = _wbsTreeNode.GetWbsElement(wbsId);
			// Adds the WBS element, then records the percentage for every resource of each global
			// activity whose cost-object and activity names match.
			_curPattern.AddAssignement(_wbsTreeNode, wbsId);

			//Foreach kid
			foreach (GCOTreeCostObject kidco in _gcoTreeNode.GetChildNodes())
			{
				if (kidco.Name == coName)
				{
					foreach (GCOTreeActivity act in kidco.GetActs())
					{
						if (act.Name == actName)
						{
							foreach (GCOTreeResource res in act.GetResources())
							{
							_myLog.AddMessage("Calling Patter::UpdateAssgignmentWithPbsInfo "+kidco.InternalName+":"+act.InternalName+":"+res.InternalName,"Verbose");
								_curPattern.UpdateAssignmentWithPbsInfo(wbsId, kidco.InternalName, act.InternalName, res.InternalName, percent);
							}
						}
					}
				}
			}
			ShowPattern("Pattern from Activity Drop");
		}

		/// <summary>
		/// Like RecordPatternActivityDrop, but only the named resource is recorded.
		/// </summary>
		public void RecordPatternResourceDrop(string coName, string actName, string resName, Guid wbsId, double percent)
		{
			Guid firstChildsGuid = _wbsTreeNode.GetFirstChildsUniqueId();

			if (_curPattern == null)
			{
				_curPattern = new Pattern(firstChildsGuid);
			}

			if (firstChildsGuid != _curPattern.TopWbsNodeId)
			{
				_curPattern = new Pattern(firstChildsGuid);
			}

			WbsTreeBase baseEle = _wbsTreeNode.GetWbsElement(wbsId);

			_curPattern.AddAssignement(_wbsTreeNode, wbsId);

			//Foreach kid
			foreach (GCOTreeCostObject kidco in _gcoTreeNode.GetChildNodes())
			{
				if (kidco.Name == coName)
				{
					foreach (GCOTreeActivity act in kidco.GetActs())
					{
						if (act.Name == actName)
						{
							foreach (GCOTreeResource res in act.GetResources())
							{
								if (res.Name == resName)
								{
									_curPattern.UpdateAssignmentWithPbsInfo(wbsId, kidco.InternalName, act.InternalName, res.InternalName, percent);
								}
							}
						}
					}
				}
			}
			ShowPattern("Pattern from Resource Drop");
		}

		public void ShowPattern(string title)
		{
		}

		/// <summary>
		/// Saves a copy of the current pattern under the given name, so a current pattern must
		/// exist; a blank name is ignored. A pattern that already has this name keeps its id. The
		/// in-memory lists are updated only when the database write returns a record.
		/// </summary>
		public void SavePattern(string patternName)
		{
			if (string.IsNullOrWhiteSpace(patternName))
				return;

			Pattern copiedPattern = _curPattern.Create();
			copiedPattern.Name = patternName;

			Pattern exPattern = _patternList.FirstOrDefault(x => x.Name == patternName);
			if (exPattern != null)
				copiedPattern.Id = exPattern.Id;

			PatternDB patternDB = SavePatternToDB(copiedPattern);

			if (patternDB != null)
				SavePatternToModel(copiedPattern, patternDB);
		}

		/// <summary>
		/// Replaces a same-named entry in place, keeping list positions, or appends a new one. This
		/// is done separately for the pattern and for its database record.
		/// </summary>
		private void SavePatternToModel(Pattern pattern, PatternDB patternDB)
		{
			// SAVE PATTERN
			Pattern savePattern = _patternList.FirstOrDefault(x => x.Name == pattern.Name);
			if (savePattern == null)
			{
				_patternList.Add(pattern);
			}
			else
			{
				int index = _patternList.IndexOf(savePattern);
				_patternList.RemoveAt(index);
				_patternList.Insert(index, pattern);
			}

			// SAVE PATTERNDB
			PatternDB savePatternDB = _patternDBList.FirstOrDefault(x => x.Name == patternDB.Name);
			if (savePatternDB == null)
			{
				_patternDBList.Add(patternDB);
			}
			else
			{
				int index = _patternDBList.IndexOf(savePatternDB);
				_patternDBList.RemoveAt(index);
				_patternDBList.Insert(index, patternDB);
			}
		}

		/// <summary>
		/// Writes the pattern as JSON into the Patterns table. It uses an INSERT with the new id
		/// when no loaded record has the name, and otherwise an UPDATE matched by name. The
		/// statement runs in a transaction that is rolled back on failure, and any exception is
		/// logged with null returned.
		/// </summary>
		private PatternDB SavePatternToDB(Pattern pattern)
		{
			try
			{
				Connections.SwitchConnection("UserCache");

				PatternDB patternDB = new PatternDB(pattern);

				string sqlCmd = string.Empty;

				bool upgrading = true;
				PatternDB exPatternDB = _patternDBList.FirstOrDefault(x => x.Name == pattern.Name);
				if (exPatternDB != null)
				{
					patternDB.Id = exPatternDB.Id;
					upgrading = false;
				}


				string patternJson = JsonConvert.SerializeObject(patternDB).Replace("'", "''");

				if (upgrading)
					sqlCmd = "INSERT INTO Patterns (PatternId, Name, Pattern) VALUES (@PatternDBId, @PatternDBName, @PatternJson)";
				else
					sqlCmd = "UPDATE Patterns SET Pattern = @PatternJson WHERE Name = @PatternDBName";


				using (SQLiteCommand command = new SQLiteCommand(sqlCmd, Connections.Connection))
				{
					if (upgrading)
						command.Parameters.AddWithValue("@PatternDBId", patternDB.Id);

					command.Parameters.AddWithValue("@PatternDBName", patternDB.Name);
					command.Parameters.AddWithValue("@PatternJson", patternJson);
					using (SQLiteTransaction trans = Connections.Connection.BeginTransaction())
					{
						try
						{
							command.ExecuteNonQuery();
							trans.Commit();
						}
						catch
						{
							trans.Rollback();
							throw;
						}
					}
				}
				return patternDB;
			}
			catch (Exception ex)
			{
				LogMsg("SavePatternToDB failed: $" + ex.Message);
			}
			return null;
		}

		/// <summary>
		/// Reloads every stored pattern record. The list is emptied first, so a failure leaves it
		/// empty or partly filled, with the error only logged.
		/// </summary>
		public void LoadPatternsFromDB()
		{
			_patternDBList.Clear();
			try
			{
				Connections.SwitchConnection("UserCache");

				DataTable patternDBTable = new DataTable();
				string sqlData = "SELECT * FROM patterns";
				patternDBTable = TPDotNetDll.Database.Recordset.ReadDataTable(Connections.Connection, sqlData);

				patternDBTable.PrimaryKey = new DataColumn[] { patternDBTable.Columns["PatternId"] };
				foreach (DataRow row in patternDBTable.Rows)
				{
					// The id and name columns override whatever the JSON holds. A PatternId that
					// does not parse as a GUID throws and ends the load.
					PatternDB patternDB = JsonConvert.DeserializeObject<PatternDB>(row["Pattern"].ToString());
					patternDB.Id = Guid.Parse(row["PatternId"].ToString());
					patternDB.Name = row["Name"].ToString();
					_patternDBList.Add(patternDB);
				}
			}
			catch (Exception ex)
			{
				LogMsg("LoadPatternsFromDB failed: $" + ex.Message);
			}
		}

		public void ClearAssignmentsFromGlobal(string coName, string actName, string resName)
		{
			// Clears the assignments of every resource matched by the three names, which may
			// contain wildcards, and marks the project dirty.
			List<Guid> myResources = _pbsList.GetResourceForCOByActAndResDefNameSupportWildcard(coName, actName, resName);
			foreach (Guid myResId in myResources)
			{
				_pbsTreeNode.GetResource(myResId).ClearAssignments();
			}
			ProjectDirtyStatusChanged(true);
		}

		public bool PatternExists()
		{
			if (_curPattern == null)
				return false;
			else
				return true;
		}

		public bool PatternExists(string patternName)
		{
			if (_patternList == null || string.IsNullOrWhiteSpace(patternName))
				return false;

			Pattern findPattern = _patternList.FirstOrDefault(x => x.Name == patternName);
			if (findPattern != null)
				return true;
			return false;
		}

		/// <summary>
		/// Keeps a copy, so later changes to the caller's pattern do not reach the current one.
		/// </summary>
		public void SetPattern(Pattern pattern)
		{
			if (pattern == null)
			{
				_curPattern = null;
			}
			else
				_curPattern = pattern.Copy();
		}

		public void ClearPattern()
		{
			_curPattern = null;
		}

		/// <summary>
		/// Applies the current pattern beneath the parent of the chosen WBS element. That parent is
		/// renumbered with dynamic ids from "1", and every dynamic id in the pattern must exist
		/// there. If any is missing, the exception message lists the failing id and both numbering
		/// maps.
		/// </summary>
		public void ApplyPattern(Guid wbsId, Guid PbsId)
		{
			WbsTreeBase wbsNode = _wbsTreeNode.GetWbsElementParent(wbsId);
			wbsNode.AssignDynamicWbsNumber("1");
			// Compare the assignedGuid.DynamicWBSID to the base
			bool allFound = true;
			string nodeNotFound = string.Empty;
			foreach (KeyValuePair<Guid, PatternWbsElement> patEle in _curPattern.GetPatternElements())
			{
				// search the wbsNode for that DynamicWBSID
				if (!wbsNode.DynamicWbsIdFound(patEle.Value.DynamicWbsId))
				{
					allFound = false;
					nodeNotFound = patEle.Value.DynamicWbsId;
				}
			}
			if (!allFound)
			{
				// Spew the map to the screen...for diag reasons..........
				SortedDictionary<int, List<string>> patternDynamicWbsMap = new SortedDictionary<int, List<string>>();
				foreach (KeyValuePair<Guid, PatternWbsElement> patEle in _curPattern.GetPatternElements())
					patternDynamicWbsMap.Add(patEle.Value.Order, new List<string>() { patEle.Value.DynamicWbsId, patEle.Value.Id });

				StringBuilder message = new StringBuilder();
				message.Append("WBS element selected does not support pattern\n");
				message.Append("Dynamic WBS element failing to match: ");
				message.Append(nodeNotFound + "\n\n");
				message.Append("Pattern Dynamic Wbs\n");
				foreach (KeyValuePair<int, List<string>> item in patternDynamicWbsMap)
					message.Append(item.Key.ToString() + " ** " + item.Value[0] + " ** " + item.Value[1] + "\n");
				message.Append("\n\n");

				message.Append("Wbs Dynamic Wbs\n");
				SortedDictionary<int, List<string>> wbsMap = new SortedDictionary<int, List<string>>();
				wbsNode.GetDynamicWbsMap(ref wbsMap);
				foreach (KeyValuePair<int, List<string>> item in wbsMap)
				{
					message.Append(item.Key.ToString() + " ** " + item.Value[0] + " ** " + item.Value[1] + "\n");
				}
				throw new Exception(message.ToString());
			}
			else
			{
				// Findout what Cost Object was dropped
				PBSTreeBase costNode = _pbsTreeNode.GetCObyId(PbsId);
				// Covers the dropped cost object and its child cost objects, and skips those whose
				// type is not in the pattern.
				List<Guid> kidsAndMe = new List<Guid>();
				kidsAndMe.Add(costNode.Id);
				costNode.GetChildCOGuids(ref kidsAndMe);

	
				foreach (Guid kidGuid in kidsAndMe) 
				{
					PBSTreeCO grandChild = costNode.GetCObyId(kidGuid).GetCO();
					if (!_curPattern.PatternContainsCOType(grandChild.InternalName))
						// If the Cost Object is not in the pattern then skip.
						continue;
					
					// Each leaf path has the form costobject.activity.resource in internal names,
					// so parts[1] and parts[2] name the activity and resource. Every matching WBS
					// element gets the pattern's percentage as a Global resource assignment.
					List<string> allLeafPaths = grandChild.GetInternalNamePaths();
					foreach (string leafPath in allLeafPaths)
					{
						//find the dwbs that alings with this
						List<string> dynamicWbsIds = _curPattern.GetDynamicWbsIdForPath(leafPath);
						foreach (string dynamicWbsId in dynamicWbsIds)
						{
							WbsTreeBase wbsElementMatchingDynamicWbsId = wbsNode.GetWbsElementByDynamicWbsId(dynamicWbsId);
							if (wbsElementMatchingDynamicWbsId != null)
							{
								string[] parts = leafPath.Split('.');
								PBSTreeAct activity = grandChild.GetActivityByInternalName(parts[1]);
								PBSTreeResource resource = activity.GetResourceByInternalName(parts[2]);
								double percent = _curPattern.GetPercentByDynamicWbsId(dynamicWbsId, leafPath);
								RecordDropInternalResource(resource.Id, wbsElementMatchingDynamicWbsId.UniqueId, percent, PbsTreeWbsAssignmentElement.PbsTreeWbsAssignmentElementType.Global);
							}
						}
					}
				}
			}
		}


		public bool COIsParent(Guid coId)
		{
			return _pbsTreeNode.GetCObyId(coId).IsElementParent();
		}
		#endregion

		#region Output

		/// <summary>
		/// Builds the six tables with GetFullOutput and writes each one as a worksheet. The
		/// SortedDictionary passes them to the writer in name order.
		/// </summary>
		public void ExportAllData(string fileName, bool showZeroActs)
		{
			LogMsg("called: ExportAllData");
			DataTable dtPercentl = new DataTable();
			DataTable dtPercentnl = new DataTable();
			DataTable dtHours = new DataTable();
			DataTable dtCostl = new DataTable();
			DataTable dtCost = new DataTable();
			DataTable dtCostnl = new DataTable();
			SortedDictionary<int, DataFormatInfo> formatData = null;

			formatData = GetFullOutput(showZeroActs, ref dtPercentl, ref dtPercentnl, ref dtHours, ref dtCostl, ref dtCost, ref dtCostnl);


			ExcelAccess excelAccess = new ExcelAccess(_myLog);
			SortedDictionary<string, DataTable> sheetsToSave = new SortedDictionary<string, DataTable>();
			sheetsToSave.Add("Percent_Labor", dtPercentl);
			sheetsToSave.Add("Percent_Non_Labor", dtPercentnl);
			sheetsToSave.Add("Hours", dtHours);
			sheetsToSave.Add("Cost_Labor", dtCostl);
			sheetsToSave.Add("Cost_Total", dtCost);
			sheetsToSave.Add("Cost_NonLabor", dtCostnl);
			excelAccess.PlayWithExcel(sheetsToSave, fileName);
		}

		/// <summary>
		/// Get the data for the device to be displayed.
		/// This returns 11 data tables containing the labor and non-labor percentages, hours and costs for
		/// each pbs instance in the pbs tree, and the wbs totals and fiscal year data.
		/// </summary>
		/// <param name="formatData">Formatting data if it needs colored.</param>
		/// <returns>Returns the data for the form to be displayed.</returns>
		public DataSet GetDataForDisplay(bool showZeroActs, ref SortedDictionary<int, DataFormatInfo> formatData)
		{
			LogMsg("called: GetDataForDiplay");
			DataTable dtPercentl = new DataTable();
			DataTable dtPercentnl = new DataTable();
			DataTable dtHours = new DataTable();
			DataTable dtCostl = new DataTable();
			DataTable dtCost = new DataTable();
			DataTable dtCostnl = new DataTable();           
			DataTable dtWbsTotals = new DataTable();                        // Totals for WBS elements for each row
			DataTable dtWbsFiscalYearInfo = new DataTable();
			DataTable dtWbsFiscalYearInfoDev = new DataTable();
			DataTable dtWbsFiscalYearInfoProd = new DataTable();
			DataTable dtWbsFiscalYearInfoOnS= new DataTable();

			// With no WBS loaded, both the result and formatData are null.
			if (_wbsTreeNode == null)
			{
				formatData = null;
				return null;
			}

			// Six cost and percentage tables come from GetFullOutput. The WBS totals table and
			// four fiscal-year tables, one per activity type including "Undefined", follow.
			formatData = GetFullOutput(showZeroActs, ref dtPercentl, ref dtPercentnl, ref dtHours, ref dtCostl, ref dtCost, ref dtCostnl);
			dtWbsTotals = GetWbsReportData();
			dtWbsFiscalYearInfo = GetWbsFiscalYearData("Undefined");
			dtWbsFiscalYearInfoDev = GetWbsFiscalYearData("Development");
			dtWbsFiscalYearInfoProd= GetWbsFiscalYearData("Production");
			dtWbsFiscalYearInfoOnS = GetWbsFiscalYearData("Maintenance");
		

			DataSet dsReport = new DataSet();
			dtPercentl.TableName = "Percent_Labor";
			dtPercentnl.TableName = "Percent_Non_Labor";
			dtHours.TableName = "Hours";
			dtCostl.TableName = "Cost_Labor";
			dtCostnl.TableName = "Cost_NonLabor";
			dtCost.TableName = "Cost_Total";
			dtWbsTotals.TableName="Wbs_Totals";
			dtWbsFiscalYearInfo.TableName="Wbs_FiscalYear";
			dtWbsFiscalYearInfoDev.TableName = "Wbs_FY_Dev";
			dtWbsFiscalYearInfoProd.TableName = "Wbs_FY_Prod";
			dtWbsFiscalYearInfoOnS.TableName = "Wbs_FY_OnS";
			
			dsReport.Tables.Add(dtPercentl);
			dsReport.Tables.Add(dtPercentnl);
			dsReport.Tables.Add(dtHours);
			dsReport.Tables.Add(dtCostl);
			dsReport.Tables.Add(dtCost);
			dsReport.Tables.Add(dtCostnl);
			dsReport.Tables.Add(dtWbsTotals);
			dsReport.Tables.Add(dtWbsFiscalYearInfo);
			dsReport.Tables.Add(dtWbsFiscalYearInfoDev);
			dsReport.Tables.Add(dtWbsFiscalYearInfoProd);
			dsReport.Tables.Add(dtWbsFiscalYearInfoOnS);
			return dsReport;
		}

		/// <summary>
		/// Builds six parallel tables with identical layout. Columns are CO 0 to CO n, where n is
		/// the PBS depth plus one, then Total, Total Applied, and one column per WBS element named
		/// by its id and name. Rows are the PBS root, then each cost object followed by its
		/// activities. Returns formatting info keyed by row number.
		/// </summary>
		public SortedDictionary<int, DataFormatInfo> GetFullOutput(bool showZeroActs, ref DataTable dtPercentl, ref DataTable dtPercentnl, ref DataTable dtHours, ref DataTable dtCostl, ref DataTable dtCost, ref DataTable dtCostnl)
		{
			LogMsg("called: GetFullOutput");
			dtPercentl.Clear();
			dtPercentnl.Clear();
			dtHours.Clear();
			dtCost.Clear();
			dtCostl.Clear();
			dtCostnl.Clear();

			SortedDictionary<int, DataFormatInfo> formatData = new SortedDictionary<int, DataFormatInfo>();

			int maxIndenture = _pbsTreeNode.GetMaxIndenture(0);
			// With a deepest indent of 2, maxIndenture becomes 3 and columns CO 0 to CO 3 are
			// added.
			maxIndenture++;
			for (int i = 0; i <= maxIndenture; i++)
			{
				dtPercentl.Columns.Add("CO " + i, typeof(string));
				dtPercentnl.Columns.Add("CO " + i, typeof(string));
				dtHours.Columns.Add("CO " + i, typeof(string));
				dtCostl.Columns.Add("CO " + i, typeof(string));
				dtCost.Columns.Add("CO " + i, typeof(string));
				dtCostnl.Columns.Add("CO " + i, typeof(string));
			}
			dtPercentl.Columns.Add("Total",typeof(string));
			dtPercentnl.Columns.Add("Total",typeof(string));
			dtHours.Columns.Add("Total",typeof(string));
			dtCostl.Columns.Add("Total",typeof(string));
			dtCost.Columns.Add("Total",typeof(string));
			dtCostnl.Columns.Add("Total",typeof(string));


			dtPercentl.Columns.Add("Total Applied",typeof(string));
			dtPercentnl.Columns.Add("Total Applied",typeof(string));
			dtHours.Columns.Add("Total Applied",typeof(string));
			dtCostl.Columns.Add("Total Applied",typeof(string));
			dtCost.Columns.Add("Total Applied",typeof(string));
			dtCostnl.Columns.Add("Total Applied",typeof(string));
			
			SortedDictionary<int, WbsTreeBase> wbsElements;
			wbsElements = new SortedDictionary<int, WbsTreeBase>();

			_wbsTreeNode.GetWbsElementInFlatList(ref wbsElements);
			int count = 0;
			foreach (KeyValuePair<int, WbsTreeBase> k in wbsElements)
			{
				String colName = k.Value.Id + " " + k.Value.Name;
				dtPercentl.Columns.Add(colName,typeof(string));
				dtPercentnl.Columns.Add(colName,typeof(string));
				dtHours.Columns.Add(colName,typeof(string));
				dtCostl.Columns.Add(colName, typeof(string));
				dtCost.Columns.Add(colName,typeof(string));
				dtCostnl.Columns.Add(colName, typeof(string));

				count++;
			}

			// Entry 0 is added before any table row exists, so format entry n+1 describes table
			// row n.
			int rowCount = 0;
			DataFormatInfo dfi = new DataFormatInfo();
			dfi.rowId = rowCount;
			dfi.bold = false;
			formatData.Add(rowCount, dfi);
			rowCount++;
			int totalElements = wbsElements.Count;

			List<object> percentlList = new List<object>();
			List<object> percentnlList = new List<object>();
			List<object> hoursList = new List<object>();
			List<object> costlList = new List<object>();
			List<object> costList = new List<object>();
			List<object> costnlList = new List<object>();

			percentlList.Add(_pbsTreeNode.Name);
			percentnlList.Add(_pbsTreeNode.Name);
			hoursList.Add(_pbsTreeNode.Name);
			costlList.Add(_pbsTreeNode.Name);
			costList.Add(_pbsTreeNode.Name);
			costnlList.Add(_pbsTreeNode.Name);
			// The root row holds the name in CO 0 and nulls through CO maxIndenture.
			for(int i = 1; i < maxIndenture+1; i++)
				{
					percentlList.Add(null);
					percentnlList.Add(null);
					hoursList.Add(null);
					costlList.Add(null);
					costList.Add(null);
					costnlList.Add(null);
				}
			percentlList.Add(null);
			percentnlList.Add(null);
			// The Total column holds the back end's figures, with non-labor taken as estimated
			// cost minus labor cost. The percent tables leave Total and Total Applied empty for
			// the root.
			hoursList.Add(Math.Round(_pbsTreeNode.TPLaborRequirement()));
			costlList.Add(Math.Round(_pbsTreeNode.TPEstimatedLaborCost()));
			costList.Add(Math.Round(_pbsTreeNode.TPEstimatedCost()));
			costnlList.Add(Math.Round(_pbsTreeNode.TPEstimatedCost() - _pbsTreeNode.TPEstimatedLaborCost()));
			CostBucket totCost = new CostBucket();
			_pbsTreeNode.GetTotalAppliedCostForProject(ref totCost);

			percentlList.Add(null);
			percentnlList.Add(null);
			// Applied amounts that round to 0.00 or below show as blank. An amount of 0.3 passes
			// the two-decimal test but is shown as 0 after rounding to a whole number, while 0.004
			// is blank.
			hoursList.Add(RoundDouble2(totCost.Hours) <= 0 ? null : (object)(Math.Round(totCost.Hours)));
			costlList.Add(RoundDouble2(totCost.LaborCost) <= 0 ? null : (object)(Math.Round(totCost.LaborCost)));
			// Total and non-labor cost are tested after whole-number rounding instead, so an
			// amount of 0.4 is blank here.
			costList.Add(Math.Round(totCost.TotalCost) <= 0 ? null : (object)(Math.Round(totCost.TotalCost)));
			costnlList.Add(Math.Round(totCost.NonLaborCost) <= 0 ? null : (object)(Math.Round(totCost.NonLaborCost)));


			foreach (KeyValuePair<int, WbsTreeBase> k in wbsElements)
			{
				SortedDictionary<string, double> percentUsedByDrop = new SortedDictionary<string, double>();
				CostBucket totalCostDataForWBSElement = new CostBucket();
				_pbsTreeNode.GetTotalWBSElementCost(k.Value.UniqueId, ref totalCostDataForWBSElement);

				percentlList.Add(null);
				percentnlList.Add(null);
				hoursList.Add(RoundDouble2(totalCostDataForWBSElement.Hours) <= 0 ? null : (object)(Math.Round(totalCostDataForWBSElement.Hours)));
				costlList.Add(RoundDouble2(totalCostDataForWBSElement.LaborCost) <= 0 ? null : (object)(Math.Round(totalCostDataForWBSElement.LaborCost)));
				costList.Add(RoundDouble2(totalCostDataForWBSElement.TotalCost) <= 0 ? null : (object)(Math.Round(totalCostDataForWBSElement.TotalCost)));
				costnlList.Add(RoundDouble2(totalCostDataForWBSElement.NonLaborCost) <= 0 ? null : (object)(Math.Round(totalCostDataForWBSElement.NonLaborCost)));
			}
				dtPercentl.Rows.Add(percentlList.ToArray());
				dtPercentnl.Rows.Add(percentnlList.ToArray());
				dtHours.Rows.Add(hoursList.ToArray());
				dtCostl.Rows.Add(costlList.ToArray());
				dtCost.Rows.Add(costList.ToArray());
				dtCostnl.Rows.Add(costnlList.ToArray());

			dfi = new DataFormatInfo();
			dfi.rowId = rowCount;
			dfi.colId = 0;
			dfi.bold = true;
			formatData.Add(rowCount, dfi);
			rowCount++;


			foreach (PBSTreeCO co in _pbsList.coList)
			{
				// The indent-0 cost object is skipped because the root row already covers it.
				if (co.Indent == 0)
					continue;
				percentlList.Clear();
				percentnlList.Clear();
				hoursList.Clear();
				costlList.Clear();
				costList.Clear();
				costnlList.Clear();
				// The name goes in column CO Indent. With maxIndenture 3 and indent 1 the row
				// holds null, name, null, and the extra null added below fills CO 3, keeping Total
				// aligned.
				for (int i = 0; i < co.Indent; i++)
				{
					percentlList.Add(null);
					percentnlList.Add(null);
					hoursList.Add(null);
					costlList.Add(null);
					costList.Add(null);
					costnlList.Add(null);
				}
				percentlList.Add(co.Name);
				percentnlList.Add(co.Name);
				hoursList.Add(co.Name);
				costlList.Add(co.Name);
				costList.Add(co.Name);
				costnlList.Add(co.Name);
				
				for (int i = co.Indent+1; i < maxIndenture; i++)
				{
					percentlList.Add(null);
					percentnlList.Add(null);
					hoursList.Add(null);
					costlList.Add(null);
					costList.Add(null);
					costnlList.Add(null);
				}

				percentlList.Add(null);
				percentnlList.Add(null);
				hoursList.Add(null);
				costlList.Add(null);
				costList.Add(null);
				costnlList.Add(null);

				percentlList.Add(null);
				percentnlList.Add(null);
				// The Total column holds the cost object's own figures, excluding its children.
				hoursList.Add(Math.Round(_pbsTreeNode.GetCObyId(co.Id).TPLaborRequirementNoChildren()));
				costlList.Add(Math.Round(_pbsTreeNode.GetCObyId(co.Id).TPEstimatedLaborCostNoChildren()));
				costList.Add(Math.Round(_pbsTreeNode.GetCObyId(co.Id).TPEstimatedCostNoChildren()));
				costnlList.Add(Math.Round(_pbsTreeNode.GetCObyId(co.Id).TPEstimatedNonLaborCostNoChildren()));

				CostBucket totCostForCO = new CostBucket();
				totCostForCO = _pbsTreeNode.GetCObyId(co.Id).GetTotalAppliedCostForCO();
				percentlList.Add(null);
				percentnlList.Add(null);
				hoursList.Add(RoundDouble2(totCostForCO.Hours) <= 0 ? null : (object)(Math.Round(totCostForCO.Hours)));
				costlList.Add(RoundDouble2(totCostForCO.LaborCost) <= 0 ? null : (object)(Math.Round(totCostForCO.LaborCost)));
				costList.Add(RoundDouble2(totCostForCO.TotalCost) <= 0 ? null : (object)(Math.Round(totCostForCO.TotalCost)));
				costnlList.Add(RoundDouble2(totCostForCO.NonLaborCost) <= 0 ? null : (object)(Math.Round(totCostForCO.NonLaborCost)));

				foreach (KeyValuePair<int, WbsTreeBase> k in wbsElements)
				{
					CostBucket totalCostDataForWBSElement = new CostBucket();
					// Per-WBS cells for a cost object use the "Undefined" activity type.
					totalCostDataForWBSElement = _pbsTreeNode.GetCObyId(co.Id).GetCostDataForWBSElement(k.Value.UniqueId, "Undefined");
					percentlList.Add(null);
					percentnlList.Add(null);
					hoursList.Add(RoundDouble2(totalCostDataForWBSElement.Hours) <= 0 ? null : (object)(Math.Round(totalCostDataForWBSElement.Hours)));
					costlList.Add(RoundDouble2(totalCostDataForWBSElement.LaborCost) <= 0 ? null : (object)(Math.Round(totalCostDataForWBSElement.LaborCost)));
					costList.Add(RoundDouble2(totalCostDataForWBSElement.TotalCost) <= 0 ? null : (object)(Math.Round(totalCostDataForWBSElement.TotalCost)));
					costnlList.Add(RoundDouble2(totalCostDataForWBSElement.NonLaborCost) <= 0 ? null : (object)(Math.Round(totalCostDataForWBSElement.NonLaborCost)));
				}
				dtPercentl.Rows.Add(percentlList.ToArray());
				dtPercentnl.Rows.Add(percentnlList.ToArray());
				dtHours.Rows.Add(hoursList.ToArray());
				dtCostl.Rows.Add(costlList.ToArray());
				dtCost.Rows.Add(costList.ToArray());
				dtCostnl.Rows.Add(costnlList.ToArray());

				dfi = new DataFormatInfo();
				dfi.rowId = rowCount;
				dfi.colId = co.Indent;
				dfi.bold = true;
				// Colour is set only for cost objects with a positive own cost, from their applied
				// totals through SetColorBasedOnPercent.
				if (_pbsTreeNode.GetCObyId(co.Id).TPEstimatedCostNoChildren() > 0)
				{
					dfi.SetColorBasedOnPercent(totCostForCO);
				}
				formatData.Add(rowCount, dfi);
				rowCount++;
				PBSTreeBase coBase = _pbsTreeNode.GetBaseForCO(co.Id);
				// Activities with zero or negative estimated cost are left out unless showZeroActs
				// is true.
				foreach (PBSTreeAct act in co.GetActivitiesInOrder(showZeroActs))
				{
					// Don't display activities with an Activity Total of zero.
					if (act.EstimatedCost <= 0 && !showZeroActs)
					{
						continue;
					}

					percentlList.Clear();
					percentnlList.Clear();
					hoursList.Clear();
					costlList.Clear();
					costList.Clear();
					costnlList.Clear();
					// Activity names sit one column right of their cost object: Indent+1 nulls,
					// then the name.
					for (int i = 0; i <= co.Indent; i++)
					{
						percentlList.Add(null);
						percentnlList.Add(null);
						hoursList.Add(null);
						costlList.Add(null);
						costList.Add(null);
						costnlList.Add(null);
					}
					percentlList.Add(act.Name);
					percentnlList.Add(act.Name);
					hoursList.Add(act.Name);
					costlList.Add(act.Name);
					costList.Add(act.Name);
					costnlList.Add(act.Name);

					for (int i = co.Indent + 1; i < maxIndenture; i++)
					{
						percentlList.Add(null);
						percentnlList.Add(null);
						hoursList.Add(null);
						costlList.Add(null);
						costList.Add(null);
						costnlList.Add(null);
					}
					percentlList.Add(null);
					percentnlList.Add(null);
					hoursList.Add(Math.Round(act.LaborRequirement));
					costlList.Add(Math.Round(act.EstimatedCostLabor));
					costList.Add(Math.Round(act.EstimatedCost));
					costnlList.Add(Math.Round(act.EstimatedCost - act.EstimatedCostLabor));

					CostBucket actCost = _pbsTreeNode.GetCObyId(co.Id).GetTotalCostForActivity(act.Id);

					// The Total Applied column of the percent tables holds the activity's applied
					// labor and non-labor percentages.
					percentlList.Add(actCost.LaborPercent);
					percentnlList.Add(actCost.NonLaborPercent);
					
					hoursList.Add(RoundDouble2(actCost.Hours) <= 0 ? null : (object)(Math.Round(actCost.Hours)));
					costlList.Add(RoundDouble2(actCost.LaborCost) <= 0 ? null : (object)(Math.Round(actCost.LaborCost)));
					costList.Add(RoundDouble2(actCost.TotalCost) <= 0 ? null : (object)(Math.Round(actCost.TotalCost)));
					costnlList.Add(RoundDouble2(actCost.NonLaborCost) <= 0 ? null : (object)(Math.Round(actCost.NonLaborCost)));

					foreach (KeyValuePair<int, WbsTreeBase> k in wbsElements)
					{
						// Per-WBS activity cells are not rounded, and any value of zero or less is
						// left blank.
						CostBucket thingToDisplay = act.GetCostDataForWBSElement(k.Value.UniqueId);

						if (thingToDisplay.LaborPercent <= 0) percentlList.Add(null);
						else
							percentlList.Add(thingToDisplay.LaborPercent);

						if (thingToDisplay.NonLaborPercent <= 0) percentnlList.Add(null);
						else
							percentnlList.Add(thingToDisplay.NonLaborPercent);

						hoursList.Add(thingToDisplay.Hours <= 0 ? null : (object)(thingToDisplay.Hours));
						costlList.Add(thingToDisplay.LaborCost <= 0 ? null : (object)(thingToDisplay.LaborCost));
						costnlList.Add(thingToDisplay.NonLaborCost <= 0 ? null : (object)(thingToDisplay.NonLaborCost));
						costList.Add(thingToDisplay.TotalCost <= 0 ? null : (object)(thingToDisplay.TotalCost));
					}

					dtPercentl.Rows.Add(percentlList.ToArray());
					dtPercentnl.Rows.Add(percentnlList.ToArray());
					dtHours.Rows.Add(hoursList.ToArray());
					dtCostl.Rows.Add(costlList.ToArray());
					dtCost.Rows.Add(costList.ToArray());
					dtCostnl.Rows.Add(costnlList.ToArray());

					dfi = new DataFormatInfo();
					dfi.rowId = rowCount;
					dfi.colId = co.Indent + 1;
					dfi.bold = false;
					if (act.EstimatedCost > 0)
					{
						dfi.SetColorBasedOnPercent(actCost);
					}
					formatData.Add(rowCount, dfi);
					rowCount++;
				}
			}
			return formatData;
		}
		
		private double RoundDouble(double val)
		{
			return Math.Round(val);
		}

		private double RoundDouble2(double val)
		{
			return Math.Round(val, 2);
		}
		/// <summary>
		/// Rounds only when the text parses under the current culture, and returns other text
		/// unchanged. Under an English culture "3.14159" with 2 places becomes "3.14".
		/// </summary>
		private string RoundDoubleIfDouble(string value, int decPlaces)
		{
			string retVal = value;
			double d;
			if (double.TryParse(value, out d))
			{
				retVal = Math.Round(d, decPlaces).ToString();
			}
			return retVal;
		}

		#endregion

		#region event handling

		/// <summary>
		/// True whenever a WBS is loaded, whether or not it has assignments.
		/// </summary>
		public bool ProjectHasMappingAssignments()
		{
			bool retVal = false;
			if (_wbsTreeNode != null)
				retVal = true;
			return retVal;
		}
		
		/// <summary>
		/// The project dirty status changed.
		/// </summary>
		/// <param name="curStatus">The cur status.</param>
		public void ProjectDirtyStatusChanged(bool curStatus)
		{
			// The event fires only on a real change, so repeated calls with the same value raise
			// nothing.
			if (curStatus != projectDirtyFlag)
			{
				projectDirtyFlag = curStatus;
				if (ProjectDirtyStatusChangedEvent != null)
					ProjectDirtyStatusChangedEvent(this, new TPProject_ProjectDirtyStatusArgs(projectDirtyFlag));
			}
		}

		/// <summary>
		/// The version comes from the executing assembly's file version as major.minor. The
		/// bracketed part, with the map name, a dirty star and the project name, is added only when
		/// tpMapName differs from the empty string.
		/// </summary>
		public string GetCurrentMainWindowTitle()
		{
			StringBuilder TitleBarText = new StringBuilder();
			TitleBarText.Append("Contoso TrueMapper ");

			// get the version number for the DPW
			Assembly asmSelf = Assembly.GetExecutingAssembly();
			System.Diagnostics.FileVersionInfo fv = System.Diagnostics.FileVersionInfo.GetVersionInfo(asmSelf.Location);
			string ver = fv.ProductMajorPart.ToString() + "." + fv.ProductMinorPart.ToString();

			TitleBarText.Append(ver + " ");
			if (tpMapName != string.Empty)
			{
				TitleBarText.Append(" - [");

				TitleBarText.Append("TPMap file: ");
				TitleBarText.Append(tpMapName);

				if (IsProjectDirty())
					TitleBarText.Append("*");

				if (IsProjectOpen())
				{
					TitleBarText.Append(" -- TP Project Name: ");
					TitleBarText.Append(projName);
				}
				TitleBarText.Append("]");

			}
			return TitleBarText.ToString();
		}

		/// <summary>
		/// A star marks unsaved changes.
		/// </summary>
		public string GetCurrentMapperWindowTitle()
		{
			StringBuilder TitleBarText = new StringBuilder();
			TitleBarText.Append("TruePlanning Mapper Data");
			if (IsProjectDirty())
				TitleBarText.Append("*");
			return TitleBarText.ToString();

		}

		public string GetCurrentMapperAssignWindowTitle()
		{
			StringBuilder TitleBarText = new StringBuilder();
			TitleBarText.Append("TruePlanning Mapper Assign");
			if (IsProjectDirty())
				TitleBarText.Append("*");
			return TitleBarText.ToString();
	
		}

	
		#endregion

		#region Report Data


		/// <summary>
		/// Builds one row per WBS element in tree order with id, name, provided cost, top-down cost
		/// and spreadsheet formula text for variance. Top-down cost is the rolled-up total from
		/// GetRolledUpWbsDataByGuid, and an element missing from it gets 0.
		/// </summary>
		public DataTable GetWbsReportData()
		{
			// cost data
			SortedDictionary<Guid, CostBucket> idToTotalCostDict = GetRolledUpWbsDataByGuid("Undefined");


			//Content: A table value containing one row for each WBS element in the entire WBS tree, with values having the following layout: 
			//Column 1: WBS ELEMENT ID, a String of characters that uniquely identifies the element within the enclosing WBS tree. 
			//Column 2: DESCRIPTION, a String of characters containing the element's description. 
			//Column 3: PROVIDED COST, a real number containing the provided cost for the element. 
			//Column 4: TOP-DOWN COST, a real number containing the top-down cost for the element, which is the sum of the simulated costs for the elements mapped directly and indirectly to the element. 
			//Column 5: VARIANCE, a formula for the difference between the element's provided cost and its top-down cost. 
			//Column 6: VARIANCE %, a formula for the element's variance given in percentage format.


			DataTable dt = new DataTable();
			dt.Columns.Add("Id");
			dt.Columns.Add("Desc");
			dt.Columns.Add("Provided Cost");
			dt.Columns.Add("Top Down Cost");
			dt.Columns.Add("Variance");
			dt.Columns.Add("Variance %");

			// Data rows are counted from 1 and row k lands on sheet row k+1 below the header. The
			// second element therefore gets "=C3-D3" and "=if(C3 = 0,0,(E3/C3)*100)", and the
			// first row gets no formulas.
			int rowCountToUseInFormulas = 1;
			foreach (WbsTreeBase wbs in _wbsTreeNode.GetWbsBasesInOrder())
			{
				//Column 4 : Top down cost
				double topDownCost = 0;
				if (idToTotalCostDict.ContainsKey(wbs.UniqueId))
					topDownCost = idToTotalCostDict[wbs.UniqueId].TotalCost;

				#region "Variance Calcs"
				//Column 5
				string varianceText = string.Empty;

				//Column 6
				String variancePercentText = string.Empty;
								
				//Column 5 : "=C2-D2" where C# is PC and D# is TDC
				//Column 6 : "=if(C2 = 0,0,(E2/C2)*100)"
				if (rowCountToUseInFormulas > 1)
				{
					varianceText = String.Format("=C{0}-D{1}", rowCountToUseInFormulas + 1, rowCountToUseInFormulas + 1);
					variancePercentText = string.Format("=if(C{0} = 0,0,(E{2}/C{1})*100)", rowCountToUseInFormulas + 1, rowCountToUseInFormulas + 1, rowCountToUseInFormulas + 1);
				}
				#endregion

				String tmpCost = string.Empty;

				List<int> myChildren = wbs.GetChildrensOrder();
				String wbsCost = String.Empty;
				StringBuilder cost = new StringBuilder();

				// Leaf elements get the plain top-down number, and parents get it as a formula
				// such as "=1500". An element named "Wbs" gets empty cost cells and no formulas.
				if ((wbs.Name != "Wbs") && (myChildren.Count == 0))
				{
					wbsCost = topDownCost.ToString();
					tmpCost = wbs.BottomsUpCost.ToString();
				}
				else if ((wbs.Name != "Wbs") && (myChildren.Count > 0))
				{
					cost.Append(String.Format("={0}",topDownCost.ToString()));
					foreach (int i in myChildren)
					{
						if (topDownCost > 0)
							wbsCost = topDownCost.ToString() + " + ";
					}
					wbsCost = cost.ToString();
					tmpCost = wbs.BottomsUpCost.ToString();
				}
				else
				{
					varianceText = string.Empty;
					variancePercentText = string.Empty;
				}

				List<String> data = new List<string>()
                {
                  wbs.Id,
                  wbs.Name,
                  tmpCost, 
                  wbsCost,
                  varianceText,
                  variancePercentText
                };
				dt.Rows.Add(data.ToArray());

				rowCountToUseInFormulas++;
			}
			return dt;

		}
		/// <summary>
		/// Fiscal-year breakdown for one activity type. The year range spans the earliest and
		/// latest years in any element's labor or non-labor cost series. With no data the range
		/// stays 4000 to 0, so no FY columns are added.
		/// </summary>
		public DataTable GetWbsFiscalYearData(string actType)
		{
			// The earliest and latest fiscal year dates need to be determined before populating the data.
			SortedDictionary<Guid, CostBucket> idToTotalCostDict = GetRolledUpWbsDataByGuid(actType);
			int earliestDate = 4000;
			int latestDate = 0;
			foreach (WbsTreeBase wbs in _wbsTreeNode.GetWbsBasesInOrder())
			{
				if (idToTotalCostDict.ContainsKey(wbs.UniqueId))
				{
					List<SortedDictionary<int, double>> tmp = new List<SortedDictionary<int, double>>();
					if (idToTotalCostDict[wbs.UniqueId].LaborCostOverTime != null)
						tmp.Add(idToTotalCostDict[wbs.UniqueId].LaborCostOverTime);
					if (idToTotalCostDict[wbs.UniqueId].NonLaborCostOverTime != null)
						tmp.Add(idToTotalCostDict[wbs.UniqueId].NonLaborCostOverTime);

					int tmpEnd = GetEarliestDate(tmp);
					int tmpStart = GetLatestDate(tmp);

					if (tmpEnd < earliestDate)
						earliestDate = tmpEnd;
					if (tmpStart > latestDate)
						latestDate = tmpStart;
				}
			}

			// build columns
			DataTable myFyTable = new DataTable();

			myFyTable.Columns.Add("Id");
			myFyTable.Columns.Add("Desc");
			myFyTable.Columns.Add("Provided Cost");
			myFyTable.Columns.Add("Top Down Cost");
			
			for (int i = earliestDate; i <= latestDate; i++)
			{
				myFyTable.Columns.Add("FY" + i.ToString());
			}

			//Build Rows
			foreach (WbsTreeBase wbs in _wbsTreeNode.GetWbsBasesInOrder())
			{
				//Column 4 : Top down cost
				double topDownCost = 0;
				if (idToTotalCostDict.ContainsKey(wbs.UniqueId))
					topDownCost = idToTotalCostDict[wbs.UniqueId].TotalCost;

				List<string> myRow = new List<string>();
				myRow.Add(wbs.Id);
				myRow.Add(wbs.Name);
				myRow.Add(wbs.BottomsUpCost.ToString());
				myRow.Add(topDownCost.ToString());
				// Each FY cell sums labor and non-labor cost for that year, or 0 when neither
				// series has the year. Every element has an entry because GetRolledUpWbsDataByGuid
				// adds one per element of the same enumeration.
				for (int fy = earliestDate; fy <= latestDate; fy++)
				{
					double cost = 0.0;
					if (idToTotalCostDict[wbs.UniqueId].LaborCostOverTime != null)
						if (idToTotalCostDict[wbs.UniqueId].LaborCostOverTime.Keys.Contains(fy))
							cost = cost + idToTotalCostDict[wbs.UniqueId].LaborCostOverTime[fy];
					if (idToTotalCostDict[wbs.UniqueId].NonLaborCostOverTime != null)
						if (idToTotalCostDict[wbs.UniqueId].NonLaborCostOverTime.Keys.Contains(fy))
							cost = cost + idToTotalCostDict[wbs.UniqueId].NonLaborCostOverTime[fy];
					myRow.Add(cost.ToString());
				}

				myFyTable.Rows.Add(myRow.ToArray());
			}
			return myFyTable;
		}

		// This is used for Export to Belrotix.
		private List<List<string>> GetWbsFiscalYearDataForExport()
		{
			// this will hold all the rows for the wbs
			List<List<string>> theWholeEnchalada = new List<List<string>>();

			// Builds export rows of element UniqueId, top-down cost and earliest start date or
			// empty. Then come labor cost, labor hours and non-labor cost, each as a per-year
			// string followed by its total. Returns no rows when no WBS is loaded.
			if (_wbsTreeNode == null)
				return theWholeEnchalada;

			// The earliest and latest fiscal year dates need to be determined before populating the data.
			SortedDictionary<Guid, CostBucket> idToTotalCostDict = GetRolledUpWbsDataByGuid("Undefined");
			int earliestDate = 4000;
			int latestDate = 0;
			foreach (WbsTreeBase wbs in _wbsTreeNode.GetWbsBasesInOrder())
			{
				if (idToTotalCostDict.ContainsKey(wbs.UniqueId))
				{
					List<SortedDictionary<int, double>> tmp = new List<SortedDictionary<int, double>>();
					if (idToTotalCostDict[wbs.UniqueId].LaborCostOverTime != null)
						tmp.Add(idToTotalCostDict[wbs.UniqueId].LaborCostOverTime);
					if (idToTotalCostDict[wbs.UniqueId].NonLaborCostOverTime != null)
						tmp.Add(idToTotalCostDict[wbs.UniqueId].NonLaborCostOverTime);
					// Labor hours also widen the year range here.
					if (idToTotalCostDict[wbs.UniqueId].LaborOverTime != null)
						tmp.Add(idToTotalCostDict[wbs.UniqueId].LaborOverTime);
					int tmpEnd = GetEarliestDate(tmp);
					int tmpStart = GetLatestDate(tmp);

					if (tmpEnd < earliestDate)
						earliestDate = tmpEnd;
					if (tmpStart > latestDate)
						latestDate = tmpStart;
				}
			}

			//Build Rows
			foreach (WbsTreeBase wbs in _wbsTreeNode.GetWbsBasesInOrder())
			{
				// GUID is the Id used by Belrotix
				string projectStartDate = string.Empty;
				//Provided Cost is the provided cost
				double topDownCost = 0;
				if (idToTotalCostDict.ContainsKey(wbs.UniqueId))
				{
					topDownCost = idToTotalCostDict[wbs.UniqueId].TotalCost;
					// DateTime.MaxValue means no start date, which gives an empty cell.
					if (idToTotalCostDict[wbs.UniqueId].EarliestStartDate < DateTime.MaxValue)
						projectStartDate = idToTotalCostDict[wbs.UniqueId].EarliestStartDate.ToShortDateString();
					else
						projectStartDate = string.Empty;
				}

				List<string> myRow = new List<string>();
				myRow.Add(wbs.UniqueId.ToString());
				myRow.Add(topDownCost.ToString());
				myRow.Add(projectStartDate);

				StringBuilder laborCostString = new StringBuilder();
				StringBuilder nonLaborCostString = new StringBuilder();
				StringBuilder laborMhsString = new StringBuilder();
				double laborCost = 0.0;
				double nonLaborCost = 0.0;
				double laborMhs = 0.0;
				bool firstItem = true;
				// Year entries are "FY" + year + delimiter + value, joined by ";", with "0" for
				// missing years. For years 5 to 6 with labor cost 100 only in year 5, the string
				// is FY5<d>100;FY6<d>0 and the total is 100, where <d> is Utility.GetDelimiter().
				for (int fy = earliestDate; fy <= latestDate; fy++)
				{
					if (firstItem)
					{
						firstItem = false;
					}
					else
					{
						laborCostString.Append(";");
						nonLaborCostString.Append(";");
						laborMhsString.Append(";");
					}

					if (idToTotalCostDict[wbs.UniqueId].LaborCostOverTime != null)
					{
						if (idToTotalCostDict[wbs.UniqueId].LaborCostOverTime.Keys.Contains(fy))
						{
							laborCostString.Append("FY" + fy.ToString() + Utility.GetDelimiter() + idToTotalCostDict[wbs.UniqueId].LaborCostOverTime[fy]);
							laborCost = laborCost + idToTotalCostDict[wbs.UniqueId].LaborCostOverTime[fy];
						}
						else
						{
							laborCostString.Append("FY" + fy.ToString() + Utility.GetDelimiter() + "0");
						}
					}
					else
					{
						laborCostString.Append("FY" + fy.ToString() + Utility.GetDelimiter() + "0");
					}

					if (idToTotalCostDict[wbs.UniqueId].NonLaborCostOverTime != null)
					{
						if (idToTotalCostDict[wbs.UniqueId].NonLaborCostOverTime.Keys.Contains(fy))
						{
							nonLaborCostString.Append("FY" + fy.ToString() + Utility.GetDelimiter() + idToTotalCostDict[wbs.UniqueId].NonLaborCostOverTime[fy]);
							nonLaborCost = nonLaborCost + idToTotalCostDict[wbs.UniqueId].NonLaborCostOverTime[fy];
						}
						else
						{
							nonLaborCostString.Append("FY" + fy.ToString() + Utility.GetDelimiter() + "0");
						}
					}
					else
					{
						nonLaborCostString.Append("FY" + fy.ToString() + Utility.GetDelimiter() + "0");
					}

					if (idToTotalCostDict[wbs.UniqueId].LaborOverTime != null)
					{
						if (idToTotalCostDict[wbs.UniqueId].LaborOverTime.Keys.Contains(fy))
						{
							laborMhsString.Append("FY" + fy.ToString() + Utility.GetDelimiter() + idToTotalCostDict[wbs.UniqueId].LaborOverTime[fy]);
							laborMhs = laborMhs + idToTotalCostDict[wbs.UniqueId].LaborOverTime[fy];
						}
						else
						{
							laborMhsString.Append("FY" + fy.ToString() + Utility.GetDelimiter() + "0");
						}
					}
					else
					{
						laborMhsString.Append("FY" + fy.ToString() + Utility.GetDelimiter() + "0");
					}
				}
				myRow.Add(laborCostString.ToString());
				myRow.Add(laborCost.ToString());
				myRow.Add(laborMhsString.ToString());
				myRow.Add(laborMhs.ToString());
				myRow.Add(nonLaborCostString.ToString());
				myRow.Add(nonLaborCost.ToString());

				theWholeEnchalada.Add(myRow);
			}
			return theWholeEnchalada;
		}

		/// <summary>
		/// Returns the smallest year key across non-empty series, or 4000 when none has data.
		/// </summary>
		private int GetEarliestDate(List<SortedDictionary<int, double>> stuff)
		{
			int minVal = 4000;
			foreach (var dict in stuff)
			{
				if (dict.Keys.Count > 0)
				{
					if (dict.Keys.Min() < minVal)
						minVal = dict.Keys.Min();
				}
			}
			return minVal;
		}

		/// <summary>
		/// Returns the largest year key across non-empty series, or 0 when none has data.
		/// </summary>
		private int GetLatestDate(List<SortedDictionary<int, double>> stuff)
		{
			int maxVal = 0;
			foreach (var dict in stuff)
			{
				if (dict.Keys.Count > 0)
				{
					if (dict.Keys.Max() > maxVal)
						maxVal = dict.Keys.Max();
				}
			}
			return maxVal;
		}

		/// <summary>
		/// Maps every WBS element to a bucket holding its own directly assigned cost plus that of
		/// every element GetAllChildren returns for it. If parent P has direct cost 10 and children
		/// A and B have 5 and 7, P gets 22, A gets 5 and B gets 7. Returns an empty map when no WBS
		/// is loaded.
		/// </summary>
		private SortedDictionary<Guid, CostBucket> GetRolledUpWbsDataByGuid(string actType)
		{
			// The calculated values are not actually stored in the xml, so we are going to need to compute the values
			SortedDictionary<Guid, CostBucket> idToTotalCostDict = new SortedDictionary<Guid, CostBucket>();

			SortedDictionary<Guid, CostBucket> implicitCostDictionary = new SortedDictionary<Guid, CostBucket>();

			if (_wbsTreeNode == null)
			{
				// no wbs so do nothing
				return idToTotalCostDict;
			}

			// Explicit mapping
			// Get the values that were explicitly mapped.
			_pbsTreeNode.GetFullWbsData(ref implicitCostDictionary, actType);

			// Implicit mapping
			// Here we are going to determine the implicit mapping.....
			foreach (WbsTreeBase wbs in _wbsTreeNode.GetWbsBasesInOrder())
			{
				// get inital accum values from explicitly mapped wbs
				if (!idToTotalCostDict.Keys.Contains(wbs.UniqueId))
				{
					idToTotalCostDict.Add(wbs.UniqueId, new CostBucket());
					if (implicitCostDictionary.Keys.Contains(wbs.UniqueId))
						idToTotalCostDict[wbs.UniqueId].AddCostFromOtherBucket(implicitCostDictionary[wbs.UniqueId]);
				}

				// get any children 
				List<Guid> childrenGuids = new List<Guid>();
				wbs.GetAllChildren(ref childrenGuids);

				CostBucket totFoundInChildren = new CostBucket();
				foreach (Guid childGuid in childrenGuids)
				{
					// skip self...
					if (childGuid == wbs.UniqueId)
						continue;
					if (implicitCostDictionary.Keys.Contains(childGuid))
						idToTotalCostDict[wbs.UniqueId].AddCostFromOtherBucket(implicitCostDictionary[childGuid]);
				}
			}

			return idToTotalCostDict;
		}
		/// <summary>
		/// Sets the registry entry for viewing a map.
		/// </summary>
		public void SetQdvRegistryEntry()
		{
			// Opens the product key under HKEY_CURRENT_USER for writing and stores the viewer
			// path. Throws when the key does not exist.
			RegistryKey key = Registry.CurrentUser.OpenSubKey(@"Software\PRICE Systems", true);

			if (key == null)
				throw new Exception("Couldn't find Contoso registry entry in Current User");

			key.SetValue("TPViewMap", AppPath + @"QDVInt.exe");
		}

		public void SetLastVersionUsed(string version)
		{
			// Same key, opened for writing; throws when it does not exist.
			RegistryKey key = Registry.CurrentUser.OpenSubKey(@"Software\PRICE Systems", true);

			if (key == null)
				throw new Exception("Couldn't find Contoso registry entry in Current User");

			key.SetValue(lastUsedVersionKeyName, version);
		}

		public string GetLastVersionUsed()
		{
			// The key must exist even though the value read from it is replaced by TPName below.
			RegistryKey key = Registry.CurrentUser.OpenSubKey(@"Software\PRICE Systems", false);

			if (key == null)
				throw new Exception("Couldn't find Contoso registry entry in Current User");


			string version = key.GetValue(lastUsedVersionKeyName, VersionNotSet).ToString();

			// always return the latest one by default
			version = TPName;

			return version;
		}

		#endregion

		#region Copy/Paste functions

		/// <summary>
		/// The matches the two and makes the next selected the WBS target id for the selected pbs source
		/// </summary>
		/// <param name="wl">The wl.</param>
		public SortedDictionary<int, int> GetWbsOrderDistance(List<WbsCopyBucket> wl)
		{
			// Collects the distinct WBS orders of all copied assignments and maps each to its
			// distance from the smallest. Orders 5, 7 and 8 give 5→0, 7→2 and 8→3. Throws when
			// nothing is selected.
			SortedDictionary<int, int> returnList = new SortedDictionary<int, int>();

			// write all bucket elements to one list and sort
			foreach (WbsCopyBucket wcb in wl)
			{
				foreach (WbsCopyBucketAssignmentElement wcbae in wcb.elementList)
				{
					if (!returnList.Keys.Contains(wcbae.element.WbsElementOrder))
						returnList.Add(wcbae.element.WbsElementOrder, wcbae.element.WbsElementOrder);
				}
			}

			if (returnList.Count < 1)
				throw new Exception("WBS Copy: no WBS elements selected");

			// calculate the distance from first element in the list
			SortedDictionary<int, int> myMap = new SortedDictionary<int, int>();
			int firstEle = returnList.First().Key;

			foreach (KeyValuePair<int, int> item in returnList)
			{
				int distance = item.Key - firstEle;

				myMap.Add(item.Key, distance);
			}

			return myMap;
		}


		/// <summary>
		/// Copies assignments from a source PBS branch to a matching target branch, shifted in the
		/// WBS so the first source order lands on the chosen target element. The project is marked
		/// dirty before any check runs.
		/// </summary>
		public void CopyWbs(Guid sourcePbsElement, Guid targetPbsElement, Guid targetWbsElementId, bool includeKids)
		{
			ProjectDirtyStatusChanged(true);

			PBSTreeBase baseEle = _pbsTreeNode.GetCObyId(sourcePbsElement);
			PBSTreeBase targetBase = _pbsTreeNode.GetCObyId(targetPbsElement);

			List<WbsCopyBucket> wl = new List<WbsCopyBucket>();

			baseEle.BuildBranchMap(0, 0, ref wl, includeKids);
			// The copy is refused when the source bucket count minus one exceeds the branch count
			// the target reports.
			int branchCount = targetBase.CompareBrancheMap(0, 0, ref wl, includeKids);

			// did the target paster branch?
			if ( wl.Count() - 1 > branchCount)
			{
				throw new Exception(String.Format("Target PBS branch smaller than source PBS branch. Please copy elements individually"));
			}

			// make sure the WBS contains enough elements selected as destination
			SortedDictionary<int, int> orderDistanceList = GetWbsOrderDistance(wl);

			// we assume the first element selected is the 0 distance
			int firstTargetElementOrder = _wbsTreeNode.GetWbsElement(targetWbsElementId).Order;
			// This shift is applied to every order: with a smallest source order of 5 and a target
			// element order of 12, the shift is 7.
			int firstDistance = firstTargetElementOrder - orderDistanceList.First().Key;

			// do the update on order numbers
			foreach (WbsCopyBucket wcb in wl)
			{
				// All new orders are checked before anything is written. An order with no WBS
				// element, or one that lands on a parent element, aborts the copy with no
				// assignments added.
				wcb.UpdateOrder(orderDistanceList, firstDistance);
				foreach (WbsCopyBucketAssignmentElement wcbae in wcb.elementList)
				{
					WbsTreeBase wbs = _wbsTreeNode.GetWbsElementByOrder(wcbae.NewOrder);
					if (wbs == null)
						throw new Exception(String.Format("WBS Copy: Invalid WBS element order calculated: {0}", wcbae.NewOrder));

					if (wbs.IsElementParnet())
						throw new Exception(String.Format("WBS Copy: Cannot copy WBS because one of the targeted WBS elements is not a child WBS element: {0}", wbs.Name));

				}
			}

			// record the copy...
			foreach (WbsCopyBucket wcb in wl)
			{
				PBSTreeBase tPBG = _pbsTreeNode.GetCObyId(wcb.PbsTargetId);

				foreach (WbsCopyBucketAssignmentElement wcbae in wcb.elementList)
				{
					WbsTreeBase wbs = _wbsTreeNode.GetWbsElementByOrder(wcbae.NewOrder);
					tPBG.AddAssignmentByWbsCostBucketAssignmentElement(wcbae, wbs.UniqueId, wbs.Name,wbs.Order);
				}
			}
		}
		#endregion
		#region Integrations

		public void GetWBSfromBelroTix()
		{
			// Writes a launch map to a fresh temporary .tpmap path and runs the integration
			// executable on it, waiting up to 240 minutes. It then loads whatever the tool wrote
			// back, through the bridge loader or the file-only loader, and deletes the file.
			string tempFileName = Path.GetTempFileName();

			// Remove .tmp disaster
			File.Delete(tempFileName);
			// GetTempFileName creates a .tmp file, which is deleted and its name reused with
			// .tpmap. That path is deleted too in case it exists. Replace acts on every ".tmp" in
			// the path.
			tempFileName = tempFileName.Replace(".tmp", ".tpmap");

			// delete temp file
			File.Delete(tempFileName);

			IXmlHandler xmlHandler = XmlHandlerFactory.GetCurrentHandler(myStringMapper);
			xmlHandler.CreateAndSavetpMapFileforBelroTix(tempFileName);

			string fileName = AppPath + @"\PP\BelroTixInt_9_2_106.exe";
			ProcessStartInfo pStart = new ProcessStartInfo(fileName, LaunchPadUtility.Utility.AddQuotes(tempFileName));

			Process myProc = Process.Start(pStart);
			myProc.EnableRaisingEvents = true;
			myProc.Exited += new EventHandler(myProcExited);

			// 1000 × 60 × 240 ms is 14,400,000 ms, and execution continues after that even if the
			// tool is still running.
			myProc.WaitForExit(1000 * 60 * 240);   // four hours

			if (_tpBridge != null)
				FillPBSAssignmentsAndWbsFromFile(tempFileName);
			else
				FillPBSAssignmentsAndWbsFromFileNoCOM(tempFileName);

			File.Delete(tempFileName);
		}
		public void GetWBSfromBOEMax()
		{
			 // Same temporary-file steps as GetWBSfromBelroTix, but the map is written in
			 // TargetInOutModule mode and the result is always read with the bridge-based loader.
			 string tempFileName = Path.GetTempFileName();
 
			 // Remove .tmp disaster
			 File.Delete(tempFileName);
			 tempFileName = tempFileName.Replace(".tmp", ".tpmap");
 
			 // delete temp file
			 File.Delete(tempFileName);
 
			 IXmlHandler xmlHandler = XmlHandlerFactory.GetCurrentHandler(myStringMapper);
			 xmlHandler.CreateLaunchingTPMapFile(LaunchInfo.LaunchMode.TargetInOutModule, tempFileName, string.Empty);
 
			 string fileName = AppPath + @"BOEMaxInt.exe";
			 ProcessStartInfo pStart = new ProcessStartInfo(fileName, LaunchPadUtility.Utility.AddQuotes(tempFileName));
			 
			 Process myProc = Process.Start(pStart);
			 myProc.EnableRaisingEvents = true;
			 myProc.Exited += new EventHandler(myProcExited);
			 
			 myProc.WaitForExit(1000 * 60 * 240);   // four hours

			 FillPBSAssignmentsAndWbsFromFile(tempFileName);
			 File.Delete(tempFileName);
		}
		private  void myProcExited(object sender, System.EventArgs e) 
		{
		}

		public string ProcessExternalFile(ExternalProduct ep, string extFileName)
		{
			// Creates a launch map for the target file and records both names in the launch info
			// for the later save. It then runs the tool matching the end of ExePath; an unknown
			// tool throws after the map file has been created.
			string tempFileName = CreateLaunchingTPMap(extFileName);

			myLaunchInfo.LaunchFileName = tempFileName;
			myLaunchInfo.TargetFile = extFileName;

			if (ep.ExePath.EndsWith("QDVInt.exe"))
				TPDotNetDll.Utility.RunShell(AppPath, "QDVInt.exe", true, false, LaunchPadUtility.Utility.AddQuotes(tempFileName));
			else if (ep.ExePath.EndsWith("BOEMaxInt.exe"))
				TPDotNetDll.Utility.RunShell(AppPath, "BOEMaxInt.exe", true, false, LaunchPadUtility.Utility.AddQuotes(tempFileName));
			else if (ep.ExePath.EndsWith("AceitInt.exe"))
				TPDotNetDll.Utility.RunShell(Path.Combine(AppPath, "Aceit"), "AceitInt.exe", true, false, LaunchPadUtility.Utility.AddQuotes(tempFileName));
			else
				throw new Exception("Invaid External Tool: " + ep.ExePath);

			return tempFileName;
		}

		/// <summary>
		/// Runs the matching tool on the finished map file. It recognises the same three executable
		/// suffixes as ProcessExternalFile and throws for any other.
		/// </summary>
		public void PackageExternalFile(ExternalProduct ep, string tempMapFile)
		{
			if (ep.ExePath.EndsWith("QDVInt.exe"))
				TPDotNetDll.Utility.RunShell(AppPath, "QDVInt.exe", true, false, LaunchPadUtility.Utility.AddQuotes(tempMapFile));
			else if (ep.ExePath.EndsWith("BOEMaxInt.exe"))
				TPDotNetDll.Utility.RunShell(AppPath, "BOEMaxInt.exe", true, false, LaunchPadUtility.Utility.AddQuotes(tempMapFile));
			else if (ep.ExePath.EndsWith("AceitInt.exe"))
				TPDotNetDll.Utility.RunShell(Path.Combine(AppPath, "Aceit"), "AceitInt.exe", true, false, LaunchPadUtility.Utility.AddQuotes(tempMapFile));
			else
				throw new Exception("Invaid External Tool: " + ep.ExePath);
		}

		/// <summary>
		/// Returns a unique temporary path with a .tpmap extension and no file at it.
		/// </summary>
		public string CreateTempTPMapFile()
		{
			string tempFileName = Path.GetTempFileName();

			// Remove .tmp disaster
			File.Delete(tempFileName);
			tempFileName = tempFileName.Replace(".tmp", ".tpmap");

			// delete temp file
			File.Delete(tempFileName);

			return tempFileName;
		}
		/// <summary>
		/// Writes a launch map in MapFromExternalProduct mode that points at targetFile.
		/// </summary>
		private string CreateLaunchingTPMap(string targetFile)
		{
			string tempFileName = CreateTempTPMapFile();

			IXmlHandler xmlHandler = XmlHandlerFactory.GetCurrentHandler(myStringMapper);
			xmlHandler.CreateLaunchingTPMapFile(LaunchInfo.LaunchMode.MapFromExternalProduct, tempFileName, targetFile);

			return tempFileName;
		}

		#endregion

		public string GetPbsElementPath(Guid Id, bool escapeDot)
		{
			return _pbsTreeNode.GetPath(Id, escapeDot);
		}

		public string GetWbsElementPath(Guid Id)
		{
			return _wbsTreeNode.GetPath(Id);
		}


		public PBSTreeCO GetPBSCO(Guid coId)
		{
			
			PBSTreeBase myCO = _pbsTreeNode.GetCObyId(coId);
			if (myCO != null)
				return myCO.GetCO();
			
			return null;
		}

		public PBSTreeAct GetPBSAct(Guid actId)
		{
			if (_pbsTreeNode == null)
				return null;
			else
			return _pbsTreeNode.GetActivity(actId);
		}

		public PBSTreeResource GetPBSRes(Guid resId)
		{
			if (_pbsTreeNode == null)
				return null;
			else
				return _pbsTreeNode.GetResource(resId);
		}

		/// <summary>
		/// Keys are (path, "", "") for a cost object, (path, activity, "") for an activity and
		/// (path, activity, resource) for a resource, and unknown keys give Guid.Empty. The lookup
		/// holds only after RebuildDictionaries has run.
		/// </summary>
		public Guid GetPBSItemId(string co, string act, string res)
		{
			Tuple<string, string, string> coActResTuple = new Tuple<string, string, string>(co, act, res);
			if(_pbsGuidCoActResDict.ContainsKey(coActResTuple))
				return _pbsGuidCoActResDict[coActResTuple];
			else
				return Guid.Empty;
		}

		public WbsTreeBase GetWBSItem(Guid wbsId)
		{
			if (_wbsTreeNode == null)
				return null;
			else
				return _wbsTreeNode.GetWbsElement(wbsId);
		}

		/// <summary>
		/// Returns Guid.Empty when the full name is unknown.
		/// </summary>
		public Guid GetWBSItemGuid(string wbsIdName)
		{
			if (_wbsElementFullNameDict.ContainsKey(wbsIdName))
				return _wbsElementFullNameDict[wbsIdName].UniqueId;
			else
				return Guid.Empty;
		}

		public WbsTreeElement GetWBSElement(string wbsId)
		{
			if (_wbsTreeList == null)
				return null;
			else
				return _wbsTreeList.GetWbsTreeElement(wbsId);
		}

		public string GetWBSItemFullName(string entry)
		{
			if (string.IsNullOrEmpty(entry))
				return string.Empty;

			if (_wbsElementFullNameDict.ContainsKey(entry))
				return entry;
			else
			{
				WbsTreeElement wbsEle = null;

				if (_wbsTreeNode.Name == entry)
				{
					return _wbsTreeNode.GetWbsFullNameById(_wbsTreeNode.UniqueId);
				}
				else
				{
					wbsEle = GetWBSElement(entry);   // "1.1.2.3"
					if (wbsEle != null)
					{
						WbsTreeBase myWbs = GetWBSItem(wbsEle.UniqueId);
						if (myWbs != null)
							return myWbs.GetWbsFullNameById(wbsEle.UniqueId);
					}
					return String.Empty;
				}
			}
		}

		/// <summary>
		/// Unknown names become null so the result lines up with the input by index.
		/// </summary>
		public List<string> GetValidatedWBSFullNames(List<string> wbsFullNames)
		{
			List<string> wbsElementFullNames = new List<string>();

			foreach (string wbsFullName in wbsFullNames)
			{
				if (_wbsElementFullNameDict.ContainsKey(wbsFullName))
					wbsElementFullNames.Add(wbsFullName);
				else
					wbsElementFullNames.Add(null);
			}
			return wbsElementFullNames;
		}

		public bool IsValidWBSFullName(string wbsFullName)
		{
			if (_wbsElementFullNameDict.ContainsKey(wbsFullName))
				return true;
			else
				return false;
		}

		/// <summary>
		/// Compare whether the resource types are equal between the mapping sheet and the 
		/// mapping attribute sheet.
		/// </summary>
		/// <param name="mappingDataSet"></param>
		public bool ValidateResourceType(DataSet mappingDataSet, List<int> invalidMappingRowIndexes, ref int invalidMappingAttributeRow)
		{
			// Return true if no need to validate
			if (mappingDataSet == null || mappingDataSet.Tables.Count == 0)
				return true;

			// Return true if can't find either table
			DataTable mappingTable = GetDataTable(mappingDataSet, WorksheetMappingName);
			// Only attribute rows marked Resource are checked. Their "KeyId Name" must match WBS
			// cells in the mapping table, and each matching row's resource type in the PBS must
			// equal the attribute row's Type when one is given. At the first attribute row with a
			// mismatch, its index and the mismatching mapping row indexes are returned with false.
			DataTable mappingAttTable = GetDataTable(mappingDataSet, WorksheetMappingAttName);
			if (mappingTable == null || mappingAttTable == null)
				return true;

			invalidMappingRowIndexes.Clear();
			foreach (DataRow attRow in mappingAttTable.Rows)
			{
				string taskOrResource = attRow["Task/Resource"].ToString();
				if (taskOrResource != ResourceText)
					continue;
				string keyId = attRow[ReservedColumn_KeyId].ToString();
				string name = attRow[ReservedColumn_Name].ToString();
				string type = attRow["Type"].ToString();

				string keyIdName = GetFullWBSIdName(keyId, name);
				var query = mappingTable.AsEnumerable().Where(x => x.Field<string>(WBSText) != null && x.Field<string>(WBSText).ToString() == keyIdName);
				if (!query.Any())
					continue;

				foreach (DataRow mappingRow in query)
				{

					string co = mappingRow[CostObjectText].ToString();
					string act = mappingRow[ActivityText].ToString();
					string res = mappingRow[ResourceText].ToString();

					Tuple<string, string, string> coActResTuple = new Tuple<string, string, string>(co, act, res);
					// Every mapped resource must exist in the loaded PBS, or the check throws.
					if (!_resTupleToResTypeDict.ContainsKey(coActResTuple))
						throw new Exception("Can't find the resource: " + co + "." + act + "." + res);

					string typeInPbs = _resTupleToResTypeDict[coActResTuple];

					if (!string.IsNullOrEmpty(type) && typeInPbs != type)
						invalidMappingRowIndexes.Add(mappingTable.Rows.IndexOf(mappingRow));
				}

				if (invalidMappingRowIndexes.Count > 0)
				{
					invalidMappingAttributeRow = mappingAttTable.Rows.IndexOf(attRow);
					return false;
				}	
			}

			return true;
		}

		public void SetTPMapName(string name)
		{
			tpMapName = name;
		}

		/// <summary>
		/// Sets the name of the New TP map.
		/// </summary>
		/// <param name="name">The name.</param>
		public void SetNewTPMapName(string name)
		{
			// Unlike SetTPMapName, this also marks the project dirty.
			tpMapName = name;
			ProjectDirtyStatusChanged(true);
		}

		public void MakeProjectDirty()
		{
			ProjectDirtyStatusChanged(true);
		}

		public void ExportBelroTix(string fileName)
		{
			// temp file to the the map file
			string tempFileName = Path.GetTempFileName();

			// Remove .tmp disaster
			File.Delete(tempFileName);
			tempFileName = tempFileName.Replace(".tmp", ".tpmap");

			// delete temp file
			File.Delete(tempFileName);
			// This local LaunchInfo shadows the field, so the session's launch info is left
			// unchanged.
			LaunchInfo myLaunchInfo = new LaunchInfo();
			myLaunchInfo.TargetFile = fileName;
			myLaunchInfo.LaunchFileName = tempFileName;
			myLaunchInfo.curLaunchMode = LaunchInfo.LaunchMode.MapToExternalProduct;
			myLaunchInfo.CurExternalProduct.Name = "ExportToBelroTix";
			myLaunchInfo.CurExternalProduct.DefaultName = "ExportToBelroTix";
			myLaunchInfo.CurExternalProduct.ExePath = string.Empty;
			myLaunchInfo.CurExternalProduct.Extension = "csv";

			IXmlHandler xmlHandler = XmlHandlerFactory.GetCurrentHandler(myStringMapper);

			string projectName = projName;
			Guid guid = Guid.NewGuid();
			// Uses the open project's name and id when a bridge exists, and otherwise projName
			// with a new random id.
			if (_tpBridge != null)
			{
				projectName = _tpBridge.GetOpenProjectName();
				guid = _tpBridge.GetOpenProjectdId();
			}
			xmlHandler.CreateTPMapforBelroTixExport(projectName, guid, projCurrencySymbol, _wbsTreeNode, _pbsTreeNode, GetWbsFiscalYearDataForExport(), myLaunchInfo, tempFileName);

			string fileName2 = AppPath + @"\PP\BelroTixInt_9_2_106.exe";
			ProcessStartInfo pStart2 = new ProcessStartInfo(fileName2, LaunchPadUtility.Utility.AddQuotes(tempFileName));

			Process myProc2 = Process.Start(pStart2);
			myProc2.EnableRaisingEvents = true;
			myProc2.Exited += new EventHandler(myProcExited);

			myProc2.WaitForExit(1000 * 60 * 240);   // four hours

			File.Delete(tempFileName);
		}

		public void ExportBOEMax()
		{
			// temp file to the the map file
			string tempFileName = Path.GetTempFileName();

			// Remove .tmp disaster
			File.Delete(tempFileName);
			tempFileName = tempFileName.Replace(".tmp", ".tpmap");

			// delete temp file
			File.Delete(tempFileName);

			// Needs a bridge, since the project name and id come from it. After the tool exits or
			// the wait ends, the file is read back into the WBS and assignments.
			LaunchInfo myLaunchInfo = new LaunchInfo();
			myLaunchInfo.TargetFile = string.Empty;
			myLaunchInfo.LaunchFileName = tempFileName;
			myLaunchInfo.curLaunchMode = LaunchInfo.LaunchMode.TargetInOutModule;
			myLaunchInfo.CurExternalProduct.Name = "ExportToBOEMax";
			myLaunchInfo.CurExternalProduct.DefaultName = "ExportToBOEMax";
			myLaunchInfo.CurExternalProduct.ExePath = string.Empty;
			myLaunchInfo.CurExternalProduct.Extension = "csv";
			
			IXmlHandler xmlHandler = XmlHandlerFactory.GetCurrentHandler(myStringMapper);
			xmlHandler.CreateTPMapforBelroTixExport(_tpBridge.GetOpenProjectName(), _tpBridge.GetOpenProjectdId(), projCurrencySymbol, _wbsTreeNode, _pbsTreeNode, GetWbsFiscalYearDataForExport(), myLaunchInfo, tempFileName);
		
			string fileName2 = AppPath + @"BOEMaxInt.exe";
			ProcessStartInfo pStart2 = new ProcessStartInfo(fileName2, LaunchPadUtility.Utility.AddQuotes(tempFileName));

			Process myProc2 = Process.Start(pStart2);
			myProc2.EnableRaisingEvents = true;
			myProc2.Exited += new EventHandler(myProcExited);

			myProc2.WaitForExit(1000 * 60 * 240);   // four hours

			FillPBSAssignmentsAndWbsFromFile(tempFileName);
			File.Delete(tempFileName);
		}

		#region Mapping

		public DataTable ToMappingAttributesTable()
		{
			return GenerateMappingAttributesTable();
		}

		public DataTable ToMappingTable()
		{
			// Cost-object paths are exported with their dots unescaped, unlike in
			// ExportMappingToFile.
			return GenerateMappingTable(escapeDot: false);
		}

		public void FromMappingDataSet(DataSet mappingDataSet)
		{
			// Tables are routed by name, and the attribute table is recognised only once
			// WorksheetMappingAttName has been set.
			if (mappingDataSet == null || mappingDataSet.Tables.Count == 0)
				return;

			foreach (DataTable dt in mappingDataSet.Tables)
			{
				if (dt.TableName == WorksheetMappingName)
					FromMappingDataTable(dt);
				else if (dt.TableName == WorksheetMappingAttName)
					FromMappingAttributesDataTable(dt);
			}
		}

		private Dictionary<Tuple<string, string, string>, List<int>> GetCoActResToRowDict(DataTable dt)
		{
			if (dt == null)
				return null;

			Dictionary<Tuple<string, string, string>, List<int>> coActResToRowDict = new Dictionary<Tuple<string, string, string>, List<int>>();

			for (int rowIdx = 0; rowIdx < dt.Rows.Count; rowIdx++)
			{
				DataRow drMapping = dt.Rows[rowIdx]; //a single row is the cost object, activity,resource ,wbs, percent tagline from the mapping sheet 

				// Escaped dots are undone so that "A\.B" matches the in-memory path "A.B". Rows
				// with the same cost object, activity and resource are grouped under one key
				// holding all their row indexes.
				string cost = drMapping[CostObjectText].ToString().Replace("\\.", ".");
				string act = drMapping[ActivityText].ToString();
				string res = drMapping[ResourceText].ToString();
				Tuple<string, string, string> costActResTuple = new Tuple<string, string, string>(cost, act, res);

				if (coActResToRowDict.ContainsKey(costActResTuple))
				{
					List<int> rowIndexes = coActResToRowDict[costActResTuple];
					rowIndexes.Add(rowIdx);
				}
				else
				{
					List<int> rowIndexes = new List<int>();
					rowIndexes.Add(rowIdx);
					coActResToRowDict.Add(costActResTuple, rowIndexes);
				}
			}
			return coActResToRowDict;
		}

		/// <summary>
		/// Rebuilds every resource's assignments from the sheet, so resources not listed lose all
		/// of theirs. Each listed row whose WBS name resolves and whose percentage is present adds
		/// one assignment, using that value for both labor and non-labor. Unknown names are logged,
		/// and "The WBS is imported but with errors." is returned if anything failed to resolve.
		/// </summary>
		private string FromMappingDataTable(DataTable mappingTable)
		{
			Dictionary<Tuple<string, string, string>, List<int>> costActResToRowDict = GetCoActResToRowDict(mappingTable);
			if (costActResToRowDict == null)
				return string.Empty;

			// store the pbs co path
			HashSet<string> pbsPathInMemoryHashset = new HashSet<string>();
			// store the co act tuple
			HashSet<Tuple<string, string>> coActInMemoryTupleHashset = new HashSet<Tuple<string, string>>();
			//store the co act res tuple
			HashSet<Tuple<string, string, string>> coActResTupleInMemoryHashset = new HashSet<Tuple<string, string, string>>();

			string log = string.Empty;
			ProjectDirtyStatusChanged(true);
			foreach (PBSTreeCO thisCO in _pbsList.coList)
			{
				string path = GetPbsElementPath(thisCO.Id, false);
				pbsPathInMemoryHashset.Add(path);

				foreach (PBSTreeAct act in thisCO.GetAllActivitiesInOrder())
				{
					Tuple<string, string> coActTuple = new Tuple<string, string>(path, act.Name);
					coActInMemoryTupleHashset.Add(coActTuple);
					foreach (PBSTreeResource res in act.myRes)
					{
                        // Assignment types are remembered per WBS element before clearing, so
                        // re-imported assignments keep their earlier type. New ones default to
                        // ResourceInstance.
                        Dictionary<Guid, PbsTreeWbsAssignmentElement.PbsTreeWbsAssignmentElementType> assgnTypeDict = new Dictionary<Guid, PbsTreeWbsAssignmentElement.PbsTreeWbsAssignmentElementType>();
                        foreach (KeyValuePair<Guid, PbsTreeWbsAssignmentElement> item in res.AssignmentElements)
                            assgnTypeDict.Add(item.Key, item.Value.Type);

                        res.AssignmentElements.Clear();

						Tuple<string, string, string> costActResTuple = new Tuple<string, string, string>(path, act.Name, res.Name);
						coActResTupleInMemoryHashset.Add(costActResTuple);
						if (costActResToRowDict.ContainsKey(costActResTuple))
						{
							List<int> rowsInDt = costActResToRowDict[costActResTuple];

							foreach (int rowIndexInDt in rowsInDt)
							{
								DataRow stuff = mappingTable.Rows[rowIndexInDt];

								object wbsElementFullName = stuff[WBSText];
								object valObj = stuff[PercentText];

								if (wbsElementFullName == null)
								{
									continue;
								}

								string wbsValAtRow = wbsElementFullName.ToString();
								if (!_wbsElementFullNameDict.ContainsKey(wbsValAtRow))
								{
									if (!string.IsNullOrEmpty(wbsValAtRow))
									{
										string newLog = "Mapping error: Can not find mapping node: \"" + wbsValAtRow + "\" in current mapping structure.";
										if (string.IsNullOrEmpty(log))
											log = "The WBS is imported but with errors.";
										LogMsg(newLog);
									}

									continue;
								}
								WbsTreeBase thisWBSSItem = _wbsElementFullNameDict[wbsValAtRow];

								double? valDouble = null;

								if (!IsObjectNullOrEmpty(valObj))
									valDouble = Convert.ToDouble(valObj);

								if (valDouble != null)
								{
									// A second row for the same resource and WBS element is
									// ignored; the first one wins.
									if (res.AssignmentElements.Keys.Contains(thisWBSSItem.UniqueId))
										continue;

									PbsTreeWbsAssignmentElement.PbsTreeWbsAssignmentElementType atype = PbsTreeWbsAssignmentElement.PbsTreeWbsAssignmentElementType.ResourceInstance;
									if (assgnTypeDict.ContainsKey(thisWBSSItem.UniqueId))
										atype = assgnTypeDict[thisWBSSItem.UniqueId];

									res.AddAssignment(thisWBSSItem.UniqueId, thisWBSSItem.Order, atype,  Convert.ToDouble(valDouble), Convert.ToDouble(valDouble), false, 0, thisWBSSItem.Name);
								}
								
							}
						}
					}
				}
			}

			#region "Check if something is missing in import"

			// Reports sheet keys that matched nothing, at the first level that fails: the
			// cost-object path, then the activity, then the resource.
			foreach (KeyValuePair<Tuple<string, string, string>, List<int>> rec in costActResToRowDict)
			{
				Tuple<string, string, string> CostActResTuple = rec.Key;
				string mappingText = CostActResTuple.Item1;

				if (!pbsPathInMemoryHashset.Contains(mappingText))
				{
					string newLog = "Mapping error: Can not find \"" + mappingText + "\" in current project.";
					if (string.IsNullOrEmpty(log))
						log = "The WBS is imported but with errors.";
					LogMsg(newLog);
				}
				else
				{
					Tuple<string, string> coActTuple = new Tuple<string, string>(CostActResTuple.Item1, CostActResTuple.Item2);
					if (!coActInMemoryTupleHashset.Contains(coActTuple))
					{
						string newLog = "Mapping error: Can not find \"" + coActTuple.Item1 + "." + coActTuple.Item2 + "\" in current project.";
						if (string.IsNullOrEmpty(log))
							log = "The WBS is imported but with errors.";
						LogMsg(newLog);
					}
					else
					{
						if (!coActResTupleInMemoryHashset.Contains(CostActResTuple))
						{
							string newLog = "Mapping error: Can not find \"" + CostActResTuple.Item1 + "." + CostActResTuple.Item2 + "." + CostActResTuple.Item3 + "\" in current project.";
							if (string.IsNullOrEmpty(log))
								log = "The WBS is imported but with errors.";
							LogMsg(newLog);
						}
					}
				}
			}

			#endregion

			return log;
		}
		
		private void FromMappingAttributesDataTable(DataTable mappingAttTable)
		{
			// Each row's element is found by key id, and an unknown key id throws. The element's
			// custom attributes are replaced by the row's non-reserved columns, and ProvidedCost
			// sets BottomsUpCost only when it parses.
			ProjectDirtyStatusChanged(true);
			foreach (DataRow dr in mappingAttTable.Rows)
			{
				string wbsKeyId = dr[ReservedColumn_KeyId].ToString();

				WbsTreeElement wbsEle = _wbsTreeList.GetWbsTreeElement(wbsKeyId);
				if (wbsEle == null) throw new Exception("Can't find the wbs item with this KeyId: " + wbsKeyId);

				WbsTreeBase wbsNode = _wbsTreeNode.GetWbsElement(wbsEle.UniqueId);
				if (wbsNode == null) throw new Exception("Can't find the wbs tree node with this name: " + wbsEle.Name);

				wbsEle.Attributes.Clear();
				foreach (DataColumn dc in mappingAttTable.Columns)
				{
					if (IsReservedColumn(dc.ColumnName))
					{
						if (dc.ColumnName == ReservedColumn_ProvidedCost)
						{
							if (dr[dc] != null && dr[dc] != System.DBNull.Value)
							{
								double tmp = 0.0;
								if (Double.TryParse(dr[dc].ToString(), out tmp))
									wbsEle.BottomsUpCost = tmp;
							}
						}

						continue;
					}

					XMLSchemaV1_4.WbsAttribute wbsAtt = new XMLSchemaV1_4.WbsAttribute();
					wbsAtt.Type = dc.DataType;
					wbsAtt.Value = dr[dc];
					Tuple<string, XMLSchemaV1_4.WbsAttribute> att = new Tuple<string, XMLSchemaV1_4.WbsAttribute>(dc.ColumnName, wbsAtt);
					Tuple<string, XMLSchemaV1_4.WbsAttribute> item = new Tuple<string, XMLSchemaV1_4.WbsAttribute>(dc.ColumnName, wbsAtt);
					// store the wbs attribute
					wbsEle.Attributes.Add(att);
				}
			}
		}

		private bool IsObjectNullOrEmpty(object objValue)
		{
			// Null, DBNull and values whose text is empty all count as empty.
			if (objValue != null && objValue != System.DBNull.Value && !(string.IsNullOrEmpty(objValue.ToString())))
				return false;

			return true;
		}

		private string ValidateDataSource(DataTable mappingTable)
		{
			// Checks the mapping sheet against the required layout. It needs at least as many
			// columns as required, the first five named Cost Object, Activity, Resource, WBS,
			// Mapping Percentage in that order, and every non-empty percentage cell parseable as a
			// number. Returns the first problem as a string-mapper message with zero-based row and
			// column numbers, or an empty string.
			if (mappingTable == null)
				return myStringMapper.GetValue("Err_MissingMappingWorksheet") ?? "";

			// check whether the mapping sheet has required columns
			List<string> requiredColumns = new List<string>();
			OrderedDictionary requiredColumnsAndTypes = GetMappingColumnAndTypes(Global.WorksheetType.Mapping);
			
			IDictionaryEnumerator dicEnumerator = requiredColumnsAndTypes.GetEnumerator();
			while (dicEnumerator.MoveNext())
			{
				string columnName = dicEnumerator.Key.ToString();
				requiredColumns.Add(columnName);
			}
			if (mappingTable.Columns.Count < requiredColumnsAndTypes.Count)
			{
				string cols = string.Join(",", requiredColumns);
				return myStringMapper.GetValue("Err_MissingRequiredMappingColumns") + " [" + cols + "]";
			}

			// check whether the column names and types match the required
			int colIdx = 0;
			dicEnumerator.Reset();
			while (dicEnumerator.MoveNext())
			{
				string columnName = mappingTable.Columns[colIdx].ToString();
				string requiredColumnName = dicEnumerator.Key.ToString();
				if (columnName != requiredColumnName)
					return string.Format(myStringMapper.GetValue("Err_InvalidMappingColumnName"), columnName, requiredColumnName, Environment.NewLine);

				Type requiredColumnType = (Type)dicEnumerator.Value;
				if (requiredColumnType == typeof(double))
				{
					for (int rowIdx = 0; rowIdx < mappingTable.Rows.Count; rowIdx++)
					{
						object objVal = mappingTable.Rows[rowIdx][requiredColumnName];
						if (objVal == null || objVal == System.DBNull.Value)
							continue;

						double dVal = 0.0;
						if (!double.TryParse(objVal.ToString(), out dVal))
							return string.Format(myStringMapper.GetValue("Err_CannotConvertObjectAtRowCol"), objVal.ToString(), rowIdx, colIdx);
					}
				}
				colIdx++;
			}
			return string.Empty;
		}
		
		public OrderedDictionary GetMappingColumnAndTypes(Global.WorksheetType worksheetType)
		{
			OrderedDictionary requiredColumnsAndTypes = new OrderedDictionary();
			if (worksheetType == Global.WorksheetType.Mapping)
			{
				requiredColumnsAndTypes.Add(CostObjectText, typeof(string));
				requiredColumnsAndTypes.Add(ActivityText, typeof(string));
				requiredColumnsAndTypes.Add(ResourceText, typeof(string));
				requiredColumnsAndTypes.Add(WBSText, typeof(string));
				requiredColumnsAndTypes.Add(PercentText, typeof(double));
			}
			else if (worksheetType == Global.WorksheetType.Attribute)
			{
				requiredColumnsAndTypes.Add(ReservedColumn_KeyId, typeof(string));
				requiredColumnsAndTypes.Add(ReservedColumn_Name, typeof(string));
				requiredColumnsAndTypes.Add(ReservedColumn_ProvidedCost, typeof(string));

				// Custom attribute columns follow the three reserved ones.
				List<Tuple<string, Type>> customColumnAndTypes = GetAttributeNameAndTypes();
				foreach (Tuple<string, Type> customAttribute in customColumnAndTypes)
					requiredColumnsAndTypes.Add(customAttribute.Item1, customAttribute.Item2);
			}
			else
			{
				throw new Exception(string.Format("Invalid worksheet type: {0}", worksheetType));
			}
			return requiredColumnsAndTypes;
		}
		
		/// <summary>
		/// Names and types come from the first element that has any attributes, and that element
		/// alone defines the list.
		/// </summary>
		public List<Tuple<string, Type>> GetAttributeNameAndTypes()
		{
			List<Tuple<string, Type>> customColumnAndTypes = new List<Tuple<string, Type>>();
			foreach (WbsTreeElement wbsEle in _wbsTreeList.eleList)
			{
				if (wbsEle.Attributes.Count == 0)
					continue;

				foreach (Tuple<string, XMLSchemaV1_4.WbsAttribute> att in wbsEle.Attributes)
				{
					Tuple<string, Type> customColumnAndtype = new Tuple<string, Type>(att.Item1, att.Item2.Type);
					customColumnAndTypes.Add(customColumnAndtype);
				}
				break;
			}
			return customColumnAndTypes;
		}

		public void ExportMappingToFile(string fileName, bool includingMapping)
		{
			// Writes the WBS sheet first and, if asked, a mapping sheet with dot-escaped
			// cost-object paths, a frozen header row and a filter. The WBS sheet is selected
			// before saving.
			IWorkbook workbook = Factory.GetWorkbook();
			DataTable WBSTable = GenerateWBSTable();

			IWorksheet worksheet1 = workbook.ActiveWorksheet;
			worksheet1.Name = Global.GetValidWorksheetName(WBSTable.TableName);
			WorksheetUtilityFunctions.CopyFromDataTable(worksheet1, WBSTable, SetDataFlags.None);
			worksheet1.UsedRange.Columns.AutoFit();

			if (includingMapping)
			{
				DataTable mappingTable = GenerateMappingTable(escapeDot: true);

				IWorksheet worksheet2 = workbook.Worksheets.Add();
				worksheet2.Name = Global.GetValidWorksheetName(mappingTable.TableName);
				WorksheetUtilityFunctions.CopyFromDataTable(worksheet2, mappingTable, SetDataFlags.None);
				worksheet2.WindowInfo.ScrollColumn = 0;
				worksheet2.WindowInfo.SplitColumns = 0;
				worksheet2.WindowInfo.ScrollRow = 0;
				worksheet2.WindowInfo.SplitRows = 1;
				worksheet2.WindowInfo.FreezePanes = true;
				worksheet2.UsedRange.Columns.AutoFit();
				worksheet2.UsedRange.AutoFilter();

			}

			worksheet1.Select();
			workbook.SaveAs(fileName, FileFormat.Excel8);
		}
		
		public static string GetFullWBSIdName(string id, string name)
		{
			// For id "1.2" and name "Pump" this gives "1.2 Pump", the form ValidateResourceType
			// compares against the mapping sheet's WBS column.
			return id + " " + name;
		}

		/// <summary>
		/// Given a dataset and a table name, return the first matching table.
		/// </summary>
		/// <param name="ds"></param>
		/// <param name="tableName"></param>
		/// <returns></returns>
		private DataTable GetDataTable(DataSet ds, string tableName)
		{
			// Returns the first table with exactly this name, or null for a null set or an empty
			// name.
			if (ds == null || String.IsNullOrEmpty(tableName))
				return null;

			for (int i = 0; i < ds.Tables.Count; i++)
			{
				DataTable dt = ds.Tables[i];
				if (dt.TableName == tableName)
					return dt;
			}
			return null;
		}
		
		/// <summary>
		/// Writes one row per WBS element except the order-0 element, whose name becomes the table
		/// and attribute sheet name. Reserved columns come from the element's key id, name and
		/// provided cost, and custom columns from matching attributes, left empty when absent.
		/// </summary>
		private DataTable GenerateMappingAttributesTable()
		{
			// build a data table out of wbskeyid, and each attribute (including the default ones, and custom ones)
			DataTable dtMappingAtts = new DataTable();
			OrderedDictionary cols = GetMappingColumnAndTypes(Global.WorksheetType.Attribute);
			IDictionaryEnumerator dicEnm = cols.GetEnumerator();
			while (dicEnm.MoveNext())
				dtMappingAtts.Columns.Add(dicEnm.Key.ToString(), (Type)dicEnm.Value);

			foreach (WbsTreeElement wbsElement in _wbsTreeList.eleList)
			{
				if (wbsElement.Order == 0)
				{
					WorksheetMappingAttName = wbsElement.Name;
					continue;
				}
				DataRow dr = dtMappingAtts.NewRow();
				foreach (DataColumn col in dtMappingAtts.Columns)
				{
					if (col.ColumnName == ReservedColumn_KeyId)
						dr[col.ColumnName] = wbsElement.WbsId;
					else if (col.ColumnName == ReservedColumn_Name)
						dr[col.ColumnName] = wbsElement.Name;
					else if (col.ColumnName == ReservedColumn_ProvidedCost)
						dr[col.ColumnName] = wbsElement.BottomsUpCost;
					else
					{
						Tuple<string, XMLSchemaV1_4.WbsAttribute> att = wbsElement.Attributes.FirstOrDefault(x => x.Item1 == col.ColumnName);
						if (att != null && att.Item2.Value != null)
							dr[col.ColumnName] = att.Item2.Value;
					}
				}
				dtMappingAtts.Rows.Add(dr);
			}
			dtMappingAtts.TableName = WorksheetMappingAttName;
			return dtMappingAtts;
		}

		/// <summary>
		/// Generated mapping table from the internal data model.
		/// </summary>
		/// <returns></returns>
		private DataTable GenerateMappingTable(bool escapeDot)
		{
			// Returns a table with no columns when no PBS or WBS is loaded or either list is
			// empty.
			DataTable dtMapping = new DataTable();
			
			// do not generate if no input file or no wbs loaded
			if (_pbsList == null || _wbsTreeList == null)
				return dtMapping;

			if (_pbsList.coList == null || _pbsList.coList.Count == 0 )
				return dtMapping;

			if (_wbsTreeList.eleList == null || _wbsTreeList.eleList.Count == 0)
				return dtMapping;

			dtMapping.TableName = WorksheetMappingName;
			OrderedDictionary dicCols = GetMappingColumnAndTypes(Global.WorksheetType.Mapping);
			IDictionaryEnumerator dicEnm = dicCols.GetEnumerator();

			while (dicEnm.MoveNext())
				dtMapping.Columns.Add(dicEnm.Key.ToString(), (Type)dicEnm.Value);

			foreach (PBSTreeCO co in _pbsList.coList)
			{
				string path = GetPbsElementPath(co.Id, escapeDot);

				foreach (PBSTreeAct act in co.GetAllActivitiesInOrder())
				{
					foreach (PBSTreeResource res in act.myRes)
					{
						// A resource with no assignments still gets one row with empty WBS and
						// percentage, so it appears in the sheet.
						if (res.AssignmentElements.Count == 0)
						{
							DataRow dr = dtMapping.NewRow();
							dr[CostObjectText] = path;
							dr[ActivityText] = act.Name;
							dr[ResourceText]=res.Name;
							dtMapping.Rows.Add(dr);
						}
						else
						{
							Dictionary<string, DataRow> dict = new Dictionary<string, DataRow>();  // dictionary for sorting the map id while exporting to excel

                            foreach (KeyValuePair<Guid, PbsTreeWbsAssignmentElement> kvp in res.AssignmentElements)
							{
								Guid wbsEle = kvp.Key;

                                WbsTreeBase w = _wbsTreeNode.Get(wbsEle);
                                if (w == null) continue;
								double percent = 0;

								// Labor resources export the labor percentage and all other types
								// the non-labor percentage. Zero or negative values are not
								// exported.
								if (res.Type == PBSTreeResource.PBSTreeResourceType.Labor)
								{
									if (kvp.Value.PercentLabor > 0)
										percent = kvp.Value.PercentLabor;
								}
								else
								{
									if (kvp.Value.PercentNonLabor > 0)
										percent = kvp.Value.PercentNonLabor;
								}

								if (percent > 0)
								{
									DataRow dr = dtMapping.NewRow();
									dr[CostObjectText] = path;
									dr[ActivityText] = act.Name;
									dr[ResourceText] = res.Name;
									dr[WBSText] = w.GetWbsFullNameById(w.UniqueId);
									dr[PercentText] = percent;

									dict.Add(w.Id, dr);

								}
							}
							// Rows are ordered by WBS id through ComparableMappingItemId when
							// every id is comparable. Otherwise they follow the dictionary's
							// enumeration order.
							if (dict.Count > 0)
							{
								var keyOrderedList = dict.Keys.ToList();

								// try to sort the wbs numbers
								bool isComparable = true;
								List<ComparableMappingItemId> comparableList = new List<ComparableMappingItemId>();
								foreach (string id in keyOrderedList)
								{
									ComparableMappingItemId cmpId = new ComparableMappingItemId(id);
									if (cmpId.IsComparable() == false)
									{
										isComparable = false;
										break;
									}
									comparableList.Add(cmpId);
								}
								if (isComparable)
								{
									comparableList.Sort();
									keyOrderedList.Clear();
									for (int i = 0; i < comparableList.Count; i++)
										keyOrderedList.Add(comparableList[i].Id);

								}

								foreach (string key in keyOrderedList)
									dtMapping.Rows.Add(dict[key]);
							}
							else
							{
								// The resource has assignments but none with a positive
								// percentage, so a single bare row is written.
								DataRow dr = dtMapping.NewRow();
								dr[CostObjectText] = path;
								dr[ActivityText] = act.Name;
								dr[ResourceText] = res.Name;
								dtMapping.Rows.Add(dr);
							}
						}
					}
				}
			}
			return dtMapping;
		}

		private DataTable GenerateWBSTable()
		{
			// The sheet layout is KeyId, Name, ProvidedCost, then the custom attributes of the
			// second list element, so a non-empty list needs at least two elements. The first
			// element gets key "0" and no provided cost.
			DataTable dtWBS = new DataTable();
			if (_wbsTreeList.eleList.Count < 1)
				return dtWBS;
			dtWBS.TableName = _wbsTreeList.eleList[0].Name;
			dtWBS.Columns.Add(ReservedColumn_KeyId, typeof(string));
			dtWBS.Columns.Add(ReservedColumn_Name, typeof(string));
			dtWBS.Columns.Add(ReservedColumn_ProvidedCost, typeof(double));
			WbsTreeElement wbsEle2 = _wbsTreeList.eleList[1];

			foreach (Tuple<string, XMLSchemaV1_4.WbsAttribute> attTuple in wbsEle2.Attributes)
			{
				string attName = attTuple.Item1;
				XMLSchemaV1_4.WbsAttribute att = attTuple.Item2;
				dtWBS.Columns.Add(attName, att.Type);
			}
			for (int i = 0; i < _wbsTreeList.eleList.Count; i++ )
			{
				WbsTreeElement wbsEle = _wbsTreeList.eleList[i];
				DataRow dr = dtWBS.NewRow();
				if (i == 0)
				{
					dr[ReservedColumn_KeyId] = "0";
				} 
				else
				{
					dr[ReservedColumn_KeyId] = wbsEle.WbsId;

					dr[ReservedColumn_ProvidedCost] = wbsEle.BottomsUpCost;
				}
				dr[ReservedColumn_Name] = wbsEle.Name;

				foreach (Tuple<string, XMLSchemaV1_4.WbsAttribute> attTuple in wbsEle.Attributes)
				{
					string attName = attTuple.Item1;
					XMLSchemaV1_4.WbsAttribute att = attTuple.Item2;
					dr[attName] = att.Value;
				}
				dtWBS.Rows.Add(dr);
			}
			return dtWBS;
		}

		/// <summary>
		/// Rebuilds the three lookups from the current trees. Every cost object, activity and
		/// resource in the flat list must also be found in the tree, or the rebuild throws. Each
		/// combination of path, activity and resource must be unique, since Dictionary.Add throws
		/// on a repeat.
		/// </summary>
		private void RebuildDictionaries()
		{
			// Build the Key Name dictionary:
			_wbsElementFullNameDict.Clear();
			_pbsGuidCoActResDict.Clear();
			_resTupleToResTypeDict.Clear();

			if (_wbsTreeNode != null)
				_wbsElementFullNameDict = _wbsTreeNode.GetWbsElementFullNameDict();

			if (_pbsTreeNode != null && _pbsList != null)
			{
				foreach (PBSTreeCO thisCO in _pbsList.coList)
				{
					string path = GetPbsElementPath(thisCO.Id, false);

					// Add the CO element
					Tuple<string, string, string> coActResTupleInMemoryCoOnly = new Tuple<string, string, string>(path, string.Empty, string.Empty);
					PBSTreeBase ptco = _pbsTreeNode.GetCObyId(thisCO.Id);
					if (ptco == null)
						throw new Exception("Cost Object is not found in the tree: " + path);
					_pbsGuidCoActResDict.Add(coActResTupleInMemoryCoOnly, ptco.Id);

					foreach (PBSTreeAct act in thisCO.GetAllActivitiesInOrder())
					{
						// Add the CO Act element
						Tuple<string, string, string> coActResTupleInMemoryCoAct = new Tuple<string, string, string>(path, act.Name, string.Empty);
						PBSTreeAct ptact = _pbsTreeNode.GetActivity(act.Id);
						if (ptact == null)
							throw new Exception("Activity is not found in the tree: " + path + "." + act.Name);
						_pbsGuidCoActResDict.Add(coActResTupleInMemoryCoAct, ptact.Id);


						foreach (PBSTreeResource res in act.myRes)
						{
							// Add the CO Act Res element
							Tuple<string, string, string> coActResTupleInMemoryCoActRes = new Tuple<string, string, string>(path, act.Name, res.Name);
							PBSTreeResource ptpbc = _pbsTreeNode.GetResource(res.Id);
							if (ptpbc == null)
								throw new Exception("Resource is not found in the tree: " + path + "." + act.Name + "." + res.Name);

							_pbsGuidCoActResDict.Add(coActResTupleInMemoryCoActRes, ptpbc.Id);
							// The type is stored as the enum's name text, which
							// ValidateResourceType compares with the attribute sheet's Type.
							_resTupleToResTypeDict.Add(coActResTupleInMemoryCoActRes, res.Type.ToString());
						}
					}
				}
			}
		}
		#endregion
	}
}
