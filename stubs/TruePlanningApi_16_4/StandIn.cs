// Plain stand-in of the cost tool itself (a host program that is not rebuilt here). It opens a project
// from a plain XML file of its own (see README: "the cost tool's stand-in"), keeps what the callers set,
// saves it back and returns what it holds. Called members only.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Runtime.InteropServices;
using System.Xml.Linq;

namespace TruePlanningApi_16_4
{
    /// <summary>The application: reached by new Application(), its CLSID or its ProgId.</summary>
    [ComVisible(true), Guid("3BAE8E9D-BB27-4EEB-A41F-E9C4D5D06612"), ProgId("TruePlanningApi_16_4.Application.1"), ClassInterface(ClassInterfaceType.None)]
    public class ApplicationClass : Application
    {
        /// <summary>Folder of the "(local)" connection's projects; TRUEPLANNING_PROJECTS overrides it.</summary>
        public static string ProjectFolder = Environment.GetEnvironmentVariable("TRUEPLANNING_PROJECTS")
            ?? Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.Personal), "TruePlanning Projects");

        internal readonly List<ProjectClass> OpenProjects = new List<ProjectClass>();
        readonly Dictionary<string, PropertyClass> _properties = CatalogDataSet.Catalog.Elements("Property")
            .ToDictionary(p => (string)p.Attribute("Name"), p => new PropertyClass { Value = (string)p.Attribute("Value") });

        public Connections Connections => new Items(new ConnectionClass("(local)", ProjectFolder));

        public Session Login(object ConnectionString)
        {
            string folder = ProjectFolder;
            if (ConnectionString is ConnectionClass c) folder = c.DataServer;
            else if (ConnectionString is string s && s != "(local)") folder = Directory.Exists(s) ? s : throw new COMException("Unable to connect to " + s);
            return new SessionClass(this, folder);
        }

        public Project OpenProject(string filePath, object OwnerName, object connString)
        {
            string owner = OwnerName as string;
            if (!string.IsNullOrEmpty(owner))
            {
                foreach (ProjectClass p in ((SessionClass)Login(connString)).Projects)
                    if (p.Name == filePath && p.OwnerName == owner) { p.Open(); return p; }
                throw new COMException("Project not found: " + filePath);
            }
            var project = new ProjectClass(this, filePath);
            project.Open();
            return project;
        }

        public Projects Projects => new Items(OpenProjects.ToArray());

        /// <summary>The tool's calibration engine is not rebuilt: the answer is one empty result grid, so no row is calibrated.</summary>
        public DataSet RunBatchCalibrations(string FindingsFile, string InputName, string TargetName, string CostObjectName, double Tolerance, int Iterations, DateTime StartDate, DateTime EndDate)
        {
            if (!File.Exists(FindingsFile)) throw new COMException("Cannot open " + FindingsFile);
            return new CalibrationResultsClass();
        }

        class CalibrationResultsClass : DataSet
        {
            public int GetDataGridCount() => 1;
            public int GetRowCount(int gridIndex) => 0;
            public int GetColumnCount(int gridIndex) => 3;
            public Array GetGrid(int gridIndex) => new object[0, 3];
            public Array GetColumnDescriptor(int gridIndex) => new object[,] { { "Id" }, { "Name" }, { "Value" } };
            public Array GetRowDescriptor(int gridIndex) => new object[0, 3];
            public string GetGridName(int gridIndex) => "Calibrations";
            public Value GetValue(int gridIndex, int rowIndex, int columnIndex) => throw new COMException("No row " + rowIndex);
            public void SetString(int gridIndex, GridOptions GridOptions, int rowIndex, int columnIndex, string pVal) => throw new COMException("Read only");
            public void SetValue(int gridIndex, GridOptions GridOptions, int rowIndex, int columnIndex, Value pVal) => throw new COMException("Read only");
            public void SetGrid(int gridIndex, GridOptions GridOptions, Array pVal) => throw new COMException("Read only");
            public void ClearData() { }
            public void ClearDataButKeepThisGrid(string gridName) { }
        }

        public CostObjectDefinitions CostObjectDefinitions =>
            new Items(OpenProjects.SelectMany(p => p.AllCostObjects).GroupBy(c => c.DefinitionName).Select(g => (object)g.First().Definition).ToArray());

        public ActivityTypes ActivityTypes => new Items(Enum.GetValues(typeof(ActivityTypeEnum)).Cast<ActivityTypeEnum>().Select(t => (object)new Named(t.ToString())).ToArray());

        public Countries Countries =>
            new Items(OpenProjects.Select(p => p.Root.Attribute("Country")?.Value).Where(n => n != null).Distinct().Select(n => (object)new Named(n)).ToArray());

        public GlobalEscalations GlobalEscalations =>
            new Items(OpenProjects.SelectMany(p => p.Root.Elements("Escalation").Where(e => (bool?)e.Attribute("Global") ?? false).Select(e => (object)new ElementItem(p, e))).ToArray());

        public Properties Properties => new PropertyBag(_properties);

        public GridOptions NewGridOptions(string GridType) => new GridOptionsClass(GridType);

        public void GetGridOptions(GridOptions GridOptions)
        {
            var options = (GridOptionsClass)GridOptions;
            if (options.GetFeatureValue("GridName") == null) options.SetFeatureValue("GridName", options.GridType);
            // The input, metric and attribute engines' default columns: the PBS (for inputs with the worksheet columns
            // and the start date), then every input or metric of the project, or the cost objects' own attributes
            // beyond those the PBS shows, their Id and their costs (which the metric grid shows).
            ProjectClass project = OpenProjects.FirstOrDefault(p => p.Id == options.GetFeatureValue("ProjectToken"));
            string[] columns = DataSetClass.FixedColumns(options.GridType);
            if (project == null || columns.Length == 0) return;
            var names = options.GridType == "CProjectElementAttributeDataEngine"
                ? project.AllCostObjects.SelectMany(c => c.Element.Attributes()).Select(a => a.Name.LocalName).Except(new[] { "Name", "Level", "Definition", "Id", "EstimatedCost", "LaborRequirement" })
                : project.AllCostObjects.SelectMany(c => c.Element.Elements(options.GridType == "CProjectElementInputDataEngine" ? "Input" : "Metric")).Select(e => (string)e.Attribute("Name"));
            options.SetFeatureList("ColumnInfo", string.Join(";", columns.Union(names)));
        }

        public DataSet GetDataSet(GridOptions GridOptions)
        {
            var options = (GridOptionsClass)GridOptions;
            string token = options.GetFeatureValue("ProjectToken");
            ProjectClass project = OpenProjects.FirstOrDefault(p => p.Id == token);
            // The catalog's grids of a project's own data (its mappings) read the file of the project the request names.
            if (options.GetFeatureValue("ProjectPath") == null) options.SetFeatureValue("ProjectPath", project?.FilePath);
            DataSet catalog = CatalogDataSet.For(options);
            if (catalog != null) return catalog;
            if (project == null) throw new COMException("No open project has the token " + token);
            if (options.GridType == "CProjectResourceMonthlyDataEngine") return new ResourceMonthlyDataSet(project, options);
            if (options.GridType == "CProjectElementInputDiffDataEngine") return new InputDiffDataSet(project);
            return new DataSetClass(project, options);
        }

        public object CreateDataSet(GridOptions GridOptions, object values)
        {
            var options = (GridOptionsClass)GridOptions;
            if (options.GetFeatureValue("ProjectToken") == null) return CreateProject(options, (object[,])values);
            DataSet dataSet = GetDataSet(GridOptions);
            dataSet.SetGrid(0, GridOptions, (Array)values);
            return dataSet;
        }

        /// <summary>
        /// A new, open project from a grid of (row, column, value): row 0 names the columns ("Indent",
        /// "Name", "Cost Object Name" = the definition), each other row is a cost object. The data set's
        /// one grid, "ReturnInfo", holds {"projectId": id}.
        /// </summary>
        DataSet CreateProject(GridOptionsClass options, object[,] cells)
        {
            var rows = new SortedDictionary<int, Dictionary<string, string>>();
            var headers = new Dictionary<int, string>();
            for (int k = 0; k < cells.GetLength(0); k++)
            {
                int row = Convert.ToInt32(cells[k, 0]), column = Convert.ToInt32(cells[k, 1]);
                if (row == 0) headers[column] = Convert.ToString(cells[k, 2]);
                else (rows.TryGetValue(row, out var r) ? r : rows[row] = new Dictionary<string, string>())[column.ToString()] = Convert.ToString(cells[k, 2], CultureInfo.InvariantCulture);
            }
            string Get(Dictionary<string, string> r, string header) =>
                headers.Where(h => h.Value == header).Select(h => r.TryGetValue(h.Key.ToString(), out string v) ? v : null).FirstOrDefault();
            var root = new XElement("Project", new XAttribute("Country", options.GetFeatureValue("DefaultCountry") ?? ""),
                new XAttribute("Escalation", options.GetFeatureValue("DefaultEscalation") ?? ""), new XAttribute("FiscalYear", options.GetFeatureValue("DefaultPPPYear") ?? "1"),
                rows.Values.Select(r => new XElement("CostObject", new XAttribute("Name", Get(r, "Name") ?? ""), new XAttribute("Level", Get(r, "Indent") ?? "1"),
                    new XAttribute("Definition", Get(r, "Cost Object Name") ?? ""), new XAttribute("EstimatedCost", "0"), CatalogDataSet.NewItems(Get(r, "Cost Object Name")))));
            string file = Path.Combine(Path.GetTempPath(), Guid.NewGuid() + ".tpprj");
            new XDocument(root).Save(file);
            var project = new ProjectClass(this, file);
            project.Open();
            return new JsonDataSet("ReturnInfo", "{\"projectId\":\"" + project.Id + "\"}");
        }

        public void CloseApplication()
        {
            foreach (ProjectClass p in OpenProjects.ToArray()) p.Close();
        }
    }

    /// <summary>A project connection: a folder of project files.</summary>
    public class ConnectionClass : Connection, Keyed
    {
        public ConnectionClass(string name, string folder) { Name = name; DataServer = folder; }
        public string Name { get; }
        public string Id => Name;
        public string DataServer { get; }
        public string DataBase => Name;
        public string _GetConnectionString() => DataServer;
    }

    public class SessionClass : Session
    {
        readonly ApplicationClass _app;
        readonly string _folder;
        bool _loggedOut;

        public SessionClass(ApplicationClass app, string folder) { _app = app; _folder = folder; }

        public Projects Projects
        {
            get
            {
                if (_loggedOut) throw new COMException("The session has logged out.");
                var files = Directory.Exists(_folder) ? Directory.GetFiles(_folder, "*.xml").OrderBy(f => f) : Enumerable.Empty<string>();
                return new Items(files.Select(f => (object)(_app.OpenProjects.FirstOrDefault(p => p.FilePath == f) ?? new ProjectClass(_app, f))).ToArray());
            }
        }

        public void Logout() => _loggedOut = true;
    }

    /// <summary>Named string features of one grid request, such as ProjectToken and the ColumnInfo list.</summary>
    public class GridOptionsClass : GridOptions
    {
        readonly Dictionary<string, string> _features = new Dictionary<string, string>();
        public GridOptionsClass(string gridType) { GridType = gridType; if (gridType.Contains("DataItem")) SetFeatureList("ColumnInfo", DataSetClass.ItemColumns); }
        public string GridType { get; }
        public void SetFeatureValue(string featureName, string Value) => _features[featureName] = Value;
        public string GetFeatureValue(string featureName) => _features.TryGetValue(featureName, out string v) ? v : null;
        public void SetFeatureList(string featureListName, string Value) => _features[featureListName] = Value;
        public string GetFeatureList(string featureListName) => GetFeatureValue(featureListName) ?? "";
    }

    /// <summary>A project held as its XML file: a Project root with CostObject elements in tree order.</summary>
    public class ProjectClass : Project, TruePlannerApi_16_4.Project, Keyed
    {
        readonly ApplicationClass _app;
        internal XElement Root;
        bool _dirty;

        public ProjectClass(ApplicationClass app, string filePath)
        {
            _app = app;
            FilePath = Path.GetFullPath(filePath);
            Root = XDocument.Load(FilePath).Root;
            if (Root.Attribute("Id") == null) Root.SetAttributeValue("Id", Guid.NewGuid().ToString());
        }

        public string FilePath { get; private set; }
        public string Name { get => Root.Attribute("Name")?.Value ?? Path.GetFileNameWithoutExtension(FilePath); set => Root.SetAttributeValue("Name", value); }
        public string OwnerName => Root.Attribute("Owner")?.Value ?? "";
        public string Id => Root.Attribute("Id").Value;
        internal IEnumerable<CostObjectClass> AllCostObjects => Root.Elements("CostObject").Select((e, i) => new CostObjectClass(this, e, i));

        public void Open() { if (!_app.OpenProjects.Contains(this)) _app.OpenProjects.Add(this); }
        public void Close() => _app.OpenProjects.Remove(this);

        public CostObjects CostObjects => new Items(AllCostObjects.ToArray());
        TruePlannerApi_16_4.CostObjects TruePlannerApi_16_4.Project.CostObjects => (Items)CostObjects;
        public TruePlannerApi_16_4.CostObject SelectedCostObject { get; set; }

        public Country Country => new Named(Root.Attribute("Country")?.Value ?? "", Root.Attribute("CurrencySymbol")?.Value ?? "$");
        public decimal EstimatedCost => AllCostObjects.Where(c => c.Level == 1).Sum(c => c.EstimatedCost);
        public object LastModified => Root.Attribute("LastModified")?.Value ?? File.GetLastWriteTime(FilePath).ToString(CultureInfo.InvariantCulture);
        public bool LockState => (bool?)Root.Attribute("Locked") ?? false;
        public int FiscalYear => (int?)Root.Attribute("FiscalYear") ?? 1;
        public bool IsProjectResultDirty => _dirty;
        internal void MarkDirty() => _dirty = true;
        public bool TPXLRun { get; set; }
        public string BOEConfiguration { get => Root.Element("BOEConfiguration")?.Value ?? "{}"; set => Root.SetElementValue("BOEConfiguration", value); }
        public Calibrations Calibrations => new Items(Root.Elements("Calibration").Select(e => (object)new ElementItem(this, e)).ToArray());
        public Escalations Escalations => new Items(Root.Elements("Escalation").Select(e => (object)new ElementItem(this, e)).ToArray());
        public TemplateWizards TemplateWizards => new Items(Root.Elements("TemplateWizard").Select(e => (object)new ElementItem(this, e)).ToArray());
        public WorksheetSets WorksheetSets => new Items(Root.Elements("WorksheetSet").Select(e => (object)new ElementItem(this, e)).ToArray()) { Owner = Root };

        /// <summary>Rolls costs up: a resource's cost into its activity, an activity's into its cost object, children into parents.</summary>
        public void Calculate()
        {
            var costObjects = AllCostObjects.ToList();
            foreach (CostObjectClass co in costObjects)
            {
                var activities = co.Element.Elements("Activity").ToList();
                foreach (XElement a in activities.Where(a => a.Elements("Resource").Any()))
                    a.SetAttributeValue("EstimatedCost", a.Elements("Resource").Sum(r => (decimal?)r.Attribute("EstimatedCost") ?? 0m));
                if (activities.Count > 0)
                    co.Element.SetAttributeValue("EstimatedCost", activities.Sum(a => (decimal?)a.Attribute("EstimatedCost") ?? 0m));
            }
            for (int i = costObjects.Count - 1; i >= 0; i--)
            {
                var children = costObjects.Skip(i + 1).TakeWhile(c => c.Level > costObjects[i].Level).Where(c => c.Level == costObjects[i].Level + 1).ToList();
                if (children.Count > 0) costObjects[i].Element.SetAttributeValue("EstimatedCost", children.Sum(c => c.EstimatedCost));
            }
            _dirty = false;
        }

        public void Save() => Root.Document.Save(FilePath);
        public void SaveAs(string filePath) { FilePath = Path.GetFullPath(filePath); Save(); }
        public void Export(string fileName, string path) => Root.Document.Save(Path.Combine(path, fileName));

        /// <summary>
        /// Sets each &lt;input name="Path:Input:Item" value="..."/&gt; of the run, calculates, and fills
        /// each output's value from the cost object's metric or input; unknown names get an error attribute.
        /// An input's value comes as markup: the text it holds is set, and returned as the input's value.
        /// </summary>
        public string RunIteration(string inputXml)
        {
            XDocument doc = XDocument.Parse(inputXml);
            var runs = doc.Root.Elements("run").ToList();
            foreach (XElement run in runs)
            {
                foreach (XElement e in run.Elements("input")) e.SetAttributeValue("value", XElement.Parse("<v>" + (string)e.Attribute("value") + "</v>").Value);
                foreach (XElement e in run.Elements("input")) Resolve(e, item => item.SetAttributeValue("Value", (string)e.Attribute("value")));
                Calculate();
                foreach (XElement e in run.Elements("output"))
                    Resolve(e, item => e.SetAttributeValue("value", item.Name == "Metric" || item.Name == "Input" ? item.Attribute("Value")?.Value : item.Attribute(ItemName(e))?.Value));
            }
            return doc.ToString();
        }

        static string ItemName(XElement e) { string name = (string)e.Attribute("name"); return name.Substring(name.LastIndexOf(':') + 1); }

        void Resolve(XElement request, Action<XElement> use)
        {
            string name = (string)request.Attribute("name");
            int colon = name.IndexOf(':');
            string path = colon < 0 ? "" : name.Substring(0, colon), item = ItemName(request);
            CostObjectClass co = AllCostObjects.FirstOrDefault(c => c.Path == path);
            XElement element = co == null ? null
                : co.Element.Elements().FirstOrDefault(x => (x.Name == "Input" || x.Name == "Metric") && (string)x.Attribute("Name") == item)
                  ?? (co.Element.Attribute(item) != null ? co.Element : null);
            if (element == null) request.SetAttributeValue("error", "Not found");
            else use(element);
        }
    }

    /// <summary>One cost object: a CostObject element with Level, Name, Definition and its Input, Metric and Activity elements.</summary>
    public class CostObjectClass : CostObject, TruePlannerApi_16_4.CostObject, Keyed
    {
        readonly ProjectClass _project;
        internal readonly XElement Element;
        internal readonly int Row;

        public CostObjectClass(ProjectClass project, XElement element, int row)
        {
            _project = project; Element = element; Row = row;
            if (element.Attribute("Id") == null) element.SetAttributeValue("Id", Guid.NewGuid().ToString());
        }

        public string Name { get => (string)Element.Attribute("Name"); set => Element.SetAttributeValue("Name", value); }
        public string Note { get => (string)Element.Attribute("Note") ?? ""; set => Element.SetAttributeValue("Note", value); }
        public decimal EstimatedCost => (decimal?)Element.Attribute("EstimatedCost") ?? 0m;
        public double LaborRequirement => (double?)Element.Attribute("LaborRequirement") ?? 0;
        public int Level => (int?)Element.Attribute("Level") ?? 1;
        public string Id => (string)Element.Attribute("Id");
        internal string DefinitionName => (string)Element.Attribute("Definition") ?? "";
        public CostObjectDefinition Definition => new Named(DefinitionName, (string)Element.Attribute("InternalName") ?? DefinitionName);

        /// <summary>The names from the top cost object down to this one, joined by "." (a "." in a name is written "\.").</summary>
        public string Path
        {
            get
            {
                var names = new List<string> { Name.Replace(".", "\\.") };
                int level = Level;
                foreach (XElement e in Element.ElementsBeforeSelf("CostObject").Reverse())
                {
                    int l = (int?)e.Attribute("Level") ?? 1;
                    if (l < level) { names.Insert(0, ((string)e.Attribute("Name")).Replace(".", "\\.")); level = l; }
                }
                return string.Join(".", names);
            }
        }

        public Inputs Inputs => new Items(Element.Elements("Input").Select(e => (object)new ItemClass(_project, e)).ToArray());
        TruePlannerApi_16_4.Inputs TruePlannerApi_16_4.CostObject.Inputs => (Items)Inputs;
        public Metrics Metrics => new Items(Element.Elements("Metric").Select(e => (object)new ItemClass(_project, e)).ToArray());
        public Activities Activities => new Items(Element.Elements("Activity").Select(e => (object)new ElementItem(_project, e)).ToArray());
    }

    /// <summary>An Input or Metric element: Name, Definition, DataType, Unit, Value, and for inputs RiskInput and ApplyRisk.</summary>
    public class ItemClass : Input, Metric, InputDefinition, MetricDefinition, TruePlannerApi_16_4.Input, TruePlannerApi_16_4.InputDefinition, Keyed
    {
        readonly ProjectClass _project;
        internal readonly XElement Element;

        public ItemClass(ProjectClass project, XElement element)
        {
            _project = project; Element = element;
            if (element.Attribute("Id") == null) element.SetAttributeValue("Id", Guid.NewGuid().ToString());
        }

        public string Name => (string)Element.Attribute("Name");
        public string Id => (string)Element.Attribute("Id");
        public string Note { get => (string)Element.Attribute("Note") ?? ""; set => Element.SetAttributeValue("Note", value); }
        public string Unit { get => (string)Element.Attribute("Unit") ?? ""; set => Element.SetAttributeValue("Unit", value); }
        public DataTypes DataType => Enum.TryParse((string)Element.Attribute("DataType"), out DataTypes t) ? t : DataTypes.Text;

        /// <summary>Text for Text data, otherwise a number; null when the file holds none.</summary>
        public object Value
        {
            get
            {
                string text = (string)Element.Attribute("Value");
                if (text == null || DataType == DataTypes.Text) return text;
                return double.TryParse(text, NumberStyles.Float, CultureInfo.InvariantCulture, out double d) ? (object)d : text;
            }
            set { Element.SetAttributeValue("Value", Convert.ToString(value, CultureInfo.InvariantCulture)); _project.MarkDirty(); }
        }

        string InputDefinition.Name => (string)Element.Attribute("Definition") ?? Name;
        string MetricDefinition.Name => (string)Element.Attribute("Definition") ?? Name;
        public string InternalName => (string)Element.Attribute("InternalName") ?? ((InputDefinition)this).Name;
        public InputDefinition Definition => this;
        MetricDefinition Metric.Definition => this;
        TruePlannerApi_16_4.InputDefinition TruePlannerApi_16_4.Input.Definition => this;
        public bool IsRiskInput => (bool?)Element.Attribute("RiskInput") ?? false;
        public bool ApplyRisk { get => (bool?)Element.Attribute("ApplyRisk") ?? false; set => Element.SetAttributeValue("ApplyRisk", value ? "true" : "false"); }
    }

    /// <summary>A plain element of the project file: Activity, Resource, Calibration, Escalation, TemplateWizard, WizardInput or WorksheetSet.</summary>
    public class ElementItem : Activity, ActivityDefinition, Resource, ResourceDefinition, Calibration, TemplateWizard, WizardInput, Escalation, GlobalEscalation, Keyed
    {
        readonly ProjectClass _project;
        readonly XElement _e;

        public ElementItem(ProjectClass project, XElement e)
        {
            _project = project; _e = e;
            if (e.Attribute("Id") == null && (e.Name == "Activity" || e.Name == "Resource")) e.SetAttributeValue("Id", Guid.NewGuid().ToString());
        }

        public string Name { get => (string)_e.Attribute("Name"); set => _e.SetAttributeValue("Name", value); }
        public string Id => (string)_e.Attribute("Id");
        public DateTime CalculatedStartDate => (DateTime?)_e.Attribute("StartDate") ?? DateTime.MinValue;
        public double LaborRequirement => (double?)_e.Attribute("LaborRequirement") ?? 0;
        public decimal EstimatedCost => (decimal?)_e.Attribute("EstimatedCost") ?? 0m;
        public Resources Resources => new Items(_e.Elements("Resource").Select(r => (object)new ElementItem(_project, r)).ToArray());
        string ActivityDefinition.Name => (string)_e.Attribute("Definition") ?? Name;
        string ResourceDefinition.Name => (string)_e.Attribute("Definition") ?? Name;
        public string InternalName => (string)_e.Attribute("InternalName") ?? ((ActivityDefinition)this).Name;
        public ActivityTypeEnum ActivityType => Enum.TryParse((string)_e.Attribute("ActivityType"), out ActivityTypeEnum t) ? t : ActivityTypeEnum.Development;
        public ResourceTypes ResourceType => Enum.TryParse((string)_e.Attribute("ResourceType"), out ResourceTypes t) ? t : ResourceTypes.OtherCost;
        public ActivityDefinition Definition => this;
        ResourceDefinition Resource.Definition => this;
        public Array EstimatedCostVector => Vector("EstimatedCostVector");
        public Array LaborRequirementVector => Vector("LaborRequirementVector");
        Array Vector(string name) => ((string)_e.Attribute(name) ?? "").Split(new[] { ' ' }, StringSplitOptions.RemoveEmptyEntries).Select(s => (object)double.Parse(s, CultureInfo.InvariantCulture)).ToArray();

        public object Value { get => (string)_e.Attribute("Value"); set => _e.SetAttributeValue("Value", Convert.ToString(value, CultureInfo.InvariantCulture)); }
        public WizardInputs Inputs => new Items(_e.Elements("WizardInput").Select(w => (object)new ElementItem(_project, w)).ToArray());

        /// <summary>A template wizard sets each of its inputs on every cost object input of the same name.</summary>
        public void Run()
        {
            if (_e.Name != "TemplateWizard") { _project.Calculate(); return; }
            foreach (XElement w in _e.Elements("WizardInput"))
                foreach (XElement input in _project.Root.Elements("CostObject").Elements("Input").Where(i => (string)i.Attribute("Name") == (string)w.Attribute("Name")))
                    input.SetAttributeValue("Value", (string)w.Attribute("Value"));
            _project.MarkDirty();
        }

        public void Delete() => _e.Remove();
    }

    /// <summary>A named catalog entry: country, cost object definition or activity type.</summary>
    public class Named : Country, CostObjectDefinition, ActivityType, Keyed
    {
        public Named(string name, string other = null) { Name = name; CurrencySymbol = other; InternalName = other ?? name; }
        public string Name { get; }
        public string Id => Name;
        public string CurrencySymbol { get; }
        public string InternalName { get; }
        public object SmallIcon => null;
        public bool IsParent => false;
    }

    public class PropertyClass : Property
    {
        public object Value { get; set; }
    }

    public class PropertyBag : Properties
    {
        readonly Dictionary<string, PropertyClass> _values;
        public PropertyBag(Dictionary<string, PropertyClass> values) { _values = values; }
        public Property this[string Name] => _values.TryGetValue(Name, out PropertyClass p) ? p : (_values[Name] = new PropertyClass());
    }

    /// <summary>The value of one grid cell.</summary>
    public class ValueClass : Value
    {
        public ValueClass(object data) { Data = data; }
        public object Data { get; }
    }

    internal interface Keyed
    {
        string Id { get; }
        string Name { get; }
    }

    /// <summary>One class for every collection of the API: position, Id or name lookups over a fixed list.</summary>
    public class Items : Connections, Projects, CostObjects, Inputs, Metrics, Activities, Resources, CostObjectDefinitions, ActivityTypes,
        Countries, Escalations, GlobalEscalations, Calibrations, TemplateWizards, WizardInputs, WorksheetSets,
        TruePlannerApi_16_4.CostObjects, TruePlannerApi_16_4.Inputs
    {
        readonly IList<object> _items;
        internal XElement Owner;

        public Items(params object[] items) { _items = items; }

        public IEnumerator GetEnumerator() => _items.GetEnumerator();
        public int Count => _items.Count;
        T ById<T>(string id) => (T)_items.FirstOrDefault(i => ((Keyed)i).Id == id);
        T ByName<T>(string name) => (T)_items.FirstOrDefault(i => ((Keyed)i).Name == name);

        Connection Connections.this[int Index] => (Connection)_items[Index];
        Connection Connections.ItemByName(string Name) => ByName<Connection>(Name) ?? throw new COMException("No connection " + Name);
        Project Projects.ItemById(string Id) => ById<Project>(Id);
        CostObject CostObjects.this[int Index] => (CostObject)_items[Index];
        CostObject CostObjects.ItemById(string Id) => ById<CostObject>(Id);
        ActivityType ActivityTypes.ItemById(ActivityTypeEnum Id) => ByName<ActivityType>(Id.ToString());
        WizardInput WizardInputs.ItemByName(string Name) => ByName<WizardInput>(Name);

        GlobalEscalation GlobalEscalations.ItemByName(string Name) => ByName<GlobalEscalation>(Name);

        void WorksheetSets.New(string Name, Country Country, Escalation Escalation) =>
            Owner.Add(new XElement("WorksheetSet", new XAttribute("Name", Name), new XAttribute("Country", Country.Name), new XAttribute("Escalation", Escalation.Name)));
    }
}
