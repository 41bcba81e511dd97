// Stand-in for the native ACE engine (not in the tree; a whole cost engine is not rebuilt here).
// It keeps an estimate's rows, columns and cells in memory, reads and saves them through 009's
// AcesFile ("estimate.xml" in the session files), and keeps risk specifications (parameters by kind,
// CDF table), a row's risk draws and their statistics. The native blocks the wrappers hold
// (TItemManager*, TItem*, TModelProperties*, RawRecordAi*) are 8-byte slots holding a GCHandle to the
// managed object behind them.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using System.Runtime.InteropServices;
using System.Xml.Linq;
using WeldeMex.Aceit.AcesFile;
using AcesFile = WeldeMex.Aceit.AcesFile.AcesFile;

[assembly: System.Runtime.CompilerServices.InternalsVisibleTo("AceEngine.Tests")]

internal static unsafe class EngineHandle
{
    /// <summary>A new 8-byte native slot holding a handle to Target.</summary>
    public static void* Alloc(object Target)
    {
        void* slot = Marshal.AllocHGlobal(8).ToPointer();
        *(IntPtr*)slot = GCHandle.ToIntPtr(GCHandle.Alloc(Target));
        return slot;
    }

    public static T Get<T>(void* Slot) where T : class
    {
        return Slot == null ? null : GCHandle.FromIntPtr(*(IntPtr*)Slot).Target as T;
    }

    /// <summary>The native module's start: the XML tags of the classes that write themselves.</summary>
    [System.Runtime.CompilerServices.ModuleInitializer]
    internal static void Start()
    {
        WeldeMex.Aceit.AceEngine.FutureCompatibilityInformation.ClassXMLTag = (sbyte*)Marshal.StringToHGlobalAnsi("FutureCompatibilityInformation");
        WeldeMex.Aceit.AceEngine.FutureCompatibilityItem.ClassXMLTag = (sbyte*)Marshal.StringToHGlobalAnsi("FutureCompatibilityItem");
        WeldeMex.Aceit.AceEngine.FutureCompatibilityConsequence.ClassXMLTag = (sbyte*)Marshal.StringToHGlobalAnsi("FutureCompatibilityConsequence");
    }
}

namespace System.Runtime.CompilerServices
{
    [AttributeUsage(AttributeTargets.Method)]
    internal sealed class ModuleInitializerAttribute : Attribute { }
}

/// <summary>One row: its cells by column ID and the states (hidden, locked) it is in.</summary>
internal sealed unsafe class EngineRow
{
    public readonly Dictionary<int, string> Cells = new Dictionary<int, string>();
    public readonly HashSet<WeldeMex.Aceit.AceEngine.Row.StateType> States = new HashSet<WeldeMex.Aceit.AceEngine.Row.StateType>();
    private TItem* m_Slot;

    public TItem* Slot
    {
        get
        {
            if (m_Slot == null)
                m_Slot = (TItem*)EngineHandle.Alloc(this);
            return m_Slot;
        }
    }

    public string Get(int ColumnID)
    {
        return Cells.TryGetValue(ColumnID, out string value) ? value : string.Empty;
    }
}

/// <summary>One column of the estimate.</summary>
internal sealed class EngineColumn
{
    public int ID;
    public string Title;
    public string UniqueID;
    public WeldeMex.Aceit.AceEngine.Column.Content Content;
}

/// <summary>The estimate: rows (one-based for the wrappers), columns, the year range and the currency symbol.</summary>
internal sealed unsafe class EngineEstimate
{
    public const string FileName = "estimate.xml";
    public readonly List<EngineRow> Rows = new List<EngineRow>();
    public readonly List<EngineColumn> Columns = new List<EngineColumn>();
    public int FirstYear = DateTime.Today.Year;
    public int LastYear = DateTime.Today.Year;
    public string Currency = "$";
    public void* Slot;

    public EngineEstimate()
    {
        Slot = EngineHandle.Alloc(this);
        foreach (var column in new[] {
            Tuple.Create((int)WeldeMex.Aceit.AceEngine.Row.AttributeID.ID, "ID"),
            Tuple.Create((int)WeldeMex.Aceit.AceEngine.Row.AttributeID.Name, "Name"),
            Tuple.Create((int)WeldeMex.Aceit.AceEngine.Row.AttributeID.TrueIndent, "Indent"),
            Tuple.Create((int)WeldeMex.Aceit.AceEngine.Row.AttributeID.UniqueID, "Unique ID"),
            Tuple.Create(23, "Phasing Method"), Tuple.Create(24, "Equation / Throughput"),
            Tuple.Create(25, "Fiscal Year"), Tuple.Create(26, "Units") })
            Columns.Add(new EngineColumn { ID = column.Item1, Title = column.Item2, UniqueID = column.Item2 });
    }

    public EngineColumn FindColumn(string Title)
    {
        return Columns.FirstOrDefault(c => string.Equals(c.Title, Title, StringComparison.OrdinalIgnoreCase));
    }

    public EngineColumn AddColumn(string Title, string UniqueID, WeldeMex.Aceit.AceEngine.Column.Content Content)
    {
        if (FindColumn(Title) != null)
            return null;
        var column = new EngineColumn { ID = Columns.Max(c => c.ID) + 1, Title = Title, UniqueID = UniqueID, Content = Content };
        Columns.Add(column);
        return column;
    }

    public void Load(AcesFile File)
    {
        string xml = File.GetFileContent(FileName);
        if (string.IsNullOrEmpty(xml))
            return;
        XElement root = XElement.Parse(xml);
        FirstYear = (int)root.Attribute("FirstYear");
        LastYear = (int)root.Attribute("LastYear");
        Currency = (string)root.Attribute("Currency") ?? Currency;
        Columns.Clear();
        foreach (XElement c in root.Elements("Column"))
            Columns.Add(new EngineColumn { ID = (int)c.Attribute("ID"), Title = (string)c.Attribute("Title"), UniqueID = (string)c.Attribute("UniqueID"),
                Content = (WeldeMex.Aceit.AceEngine.Column.Content)Enum.Parse(typeof(WeldeMex.Aceit.AceEngine.Column.Content), (string)c.Attribute("Content")) });
        Rows.Clear();
        foreach (XElement r in root.Elements("Row"))
        {
            var row = new EngineRow();
            foreach (XElement cell in r.Elements("Cell"))
                row.Cells[(int)cell.Attribute("Column")] = cell.Value;
            foreach (string state in ((string)r.Attribute("States") ?? string.Empty).Split(new[] { ',' }, StringSplitOptions.RemoveEmptyEntries))
                row.States.Add((WeldeMex.Aceit.AceEngine.Row.StateType)Enum.Parse(typeof(WeldeMex.Aceit.AceEngine.Row.StateType), state));
            Rows.Add(row);
        }
    }

    public bool Save(AcesFile File)
    {
        var root = new XElement("Estimate", new XAttribute("FirstYear", FirstYear), new XAttribute("LastYear", LastYear), new XAttribute("Currency", Currency),
            Columns.Select(c => new XElement("Column", new XAttribute("ID", c.ID), new XAttribute("Title", c.Title),
                new XAttribute("UniqueID", c.UniqueID ?? string.Empty), new XAttribute("Content", c.Content))),
            Rows.Select(r => new XElement("Row", r.States.Count == 0 ? null : new XAttribute("States", string.Join(",", r.States)), r.Cells.Where(c => !string.IsNullOrEmpty(c.Value))
                .Select(c => new XElement("Cell", new XAttribute("Column", c.Key), c.Value)))));
        return File.WriteFileContent(FileName, root.ToString(), FileCategoryEnum.SessionFiles);
    }

    public bool Insert(int Position, int Count)
    {
        if (Position < 1 || Position > Rows.Count + 1 || Count < 1)
            return false;
        Rows.InsertRange(Position - 1, Enumerable.Range(0, Count).Select(i => new EngineRow()));
        return true;
    }

    /// <summary>Count rows from First; null when they are not all there.</summary>
    public List<EngineRow> Block(int First, int Count)
    {
        return First < 1 || Count < 1 || First + Count - 1 > Rows.Count ? null : Rows.GetRange(First - 1, Count);
    }

    public bool Remove(int First, int Count)
    {
        if (First < 1 || Count < 1 || First + Count - 1 > Rows.Count)
            return false;
        Rows.RemoveRange(First - 1, Count);
        return true;
    }

    /// <summary>Moves Count rows from First to stand before the row now at InsertionPoint.</summary>
    public bool Move(int First, int Count, int InsertionPoint)
    {
        if (First < 1 || Count < 1 || First + Count - 1 > Rows.Count || InsertionPoint < 1 || InsertionPoint > Rows.Count + 1)
            return false;
        if (InsertionPoint >= First && InsertionPoint <= First + Count)
            return true;
        List<EngineRow> block = Rows.GetRange(First - 1, Count);
        Rows.RemoveRange(First - 1, Count);
        Rows.InsertRange(InsertionPoint > First ? InsertionPoint - 1 - Count : InsertionPoint - 1, block);
        return true;
    }
}

internal unsafe partial class Module1
{
    /// <summary>The characters besides letters and digits that names may hold.</summary>
    internal static sbyte* IdentifierPunctuation = (sbyte*)Marshal.StringToHGlobalAnsi("_").ToPointer();

    internal static int isalnum(byte Character)
    {
        return Character < 128 && char.IsLetterOrDigit((char)Character) ? 1 : 0;
    }

    internal static sbyte* strchr(sbyte* Text, sbyte Character)
    {
        for (; *Text != 0; Text++)
            if (*Text == Character)
                return Text;
        return null;
    }

    /// <summary>Rayleigh's curve is the Weibull curve of shape 2.</summary>
    internal static double RayleighWeibullShape = 2.0;

    /// <summary>
    /// The share spent by Fraction (0 to 1) of the span on a Weibull curve of this shape, scaled
    /// so that FinishPercentSpent percent is spent at the end of the span.
    /// </summary>
    internal static double GetWeibullCumulativePercent(double Shape, double FinishPercentSpent, double Fraction)
    {
        return 1.0 - Math.Pow(1.0 - FinishPercentSpent / 100.0, Math.Pow(Math.Max(Fraction, 0.0), Shape));
    }

    /// <summary>The regularized incomplete beta function I_x(A, B), x held to 0..1.</summary>
    internal static double CumulativeBeta(double A, double B, double X)
    {
        return MathNet.Numerics.SpecialFunctions.BetaRegularized(A, B, Math.Min(Math.Max(X, 0.0), 1.0));
    }

    internal static int ItemCountLocal(TItemManager* Items) { return EngineHandle.Get<EngineEstimate>(Items).Rows.Count; }
    internal static int LastItemNumberLocal(TItemManager* Items) { return ItemCountLocal(Items); }

    internal static TItem* ItemLocal(TItemManager* Items, int Position)
    {
        List<EngineRow> rows = EngineHandle.Get<EngineEstimate>(Items).Rows;
        return Position >= 1 && Position <= rows.Count ? rows[Position - 1].Slot : null;
    }

    internal static bool RemoveAtLocal(TItemManager* Items, int First, int Count) { return EngineHandle.Get<EngineEstimate>(Items).Remove(First, Count); }
    internal static int TModelProperties_GetFirstYear(TModelProperties* Properties) { return EngineHandle.Get<EngineEstimate>(Properties).FirstYear; }
    internal static int TModelProperties_GetLastYear(TModelProperties* Properties) { return EngineHandle.Get<EngineEstimate>(Properties).LastYear; }
    internal static void TModelProperties_SetFirstYear(TModelProperties* Properties, int Year) { EngineHandle.Get<EngineEstimate>(Properties).FirstYear = Year; }
    internal static void TModelProperties_SetLastYear(TModelProperties* Properties, int Year) { EngineHandle.Get<EngineEstimate>(Properties).LastYear = Year; }

    /// <summary>Moves the indent cell of Count rows by DeltaIndent, never below 0; false when the rows are not all there.</summary>
    internal static bool IndentAtLocal(TItemManager* Items, int First, int Count, int DeltaIndent)
    {
        List<EngineRow> block = EngineHandle.Get<EngineEstimate>(Items).Block(First, Count);
        if (block == null)
            return false;
        foreach (EngineRow row in block)
        {
            int.TryParse(row.Get((int)WeldeMex.Aceit.AceEngine.Row.AttributeID.TrueIndent), out int indent);
            row.Cells[(int)WeldeMex.Aceit.AceEngine.Row.AttributeID.TrueIndent] = Math.Max(indent + DeltaIndent, 0).ToString();
        }
        return true;
    }

    internal static bool ToggleRowStateLocal(TItemManager* Items, int First, int Count, object State)
    {
        return SetRowStates(Items, First, Count, State, null);
    }

    internal static bool SetRowStateLocal(TItemManager* Items, int First, int Count, object State, bool IsInState)
    {
        return SetRowStates(Items, First, Count, State, IsInState);
    }

    /// <summary>Puts Count rows in or out of a state (Row.StateType's number), or toggles each when IsInState is null.</summary>
    private static bool SetRowStates(TItemManager* Items, int First, int Count, object State, bool? IsInState)
    {
        List<EngineRow> block = EngineHandle.Get<EngineEstimate>(Items).Block(First, Count);
        if (block == null)
            return false;
        var state = (WeldeMex.Aceit.AceEngine.Row.StateType)Convert.ToInt32(State);
        foreach (EngineRow row in block)
        {
            if (IsInState ?? !row.States.Contains(state))
                row.States.Add(state);
            else
                row.States.Remove(state);
        }
        return true;
    }

    /// <summary>The rows are kept flat, each with its indent cell: there is no tree of root items to build.</summary>
    internal static void RootItemBuild(TItemManager* Items) { }

    /// <summary>An estimate the stand-in opened needs no upgrade, so no row moved.</summary>
    internal static int UpgradedRowIndex(TItemManager* Items, int OldRowIndex) { return OldRowIndex; }

    internal static bool AreUpgradeRowsMoved(TItemManager* Items) { return false; }

    /// <summary>Risk specifications and risk results are kept apart from the rows here, so no row is a risk row.</summary>
    internal static int CountOfRiskRows(TItemManager* Items) { return 0; }

    /// <summary>The fiscal year of a year column ("FY 2027"); 0 for any other column.</summary>
    internal static int LocalModelFYFromColumnID(TItemManager* Items, int ColumnID)
    {
        EngineColumn column = EngineHandle.Get<EngineEstimate>(Items).Columns.FirstOrDefault(c => c.ID == ColumnID);
        return column != null && column.Title.StartsWith("FY ") && int.TryParse(column.Title.Substring(3), out int year) ? year : 0;
    }

    /// <summary>True when the row's cell in the column is empty (IsColumnEmpty reads it so).</summary>
    internal static bool LocalItemContent(TItem* Item, int ColumnID) { return EngineHandle.Get<EngineRow>(Item).Get(ColumnID).Length == 0; }

    /// <summary>A comment row's unique ID starts with the comment prefix.</summary>
    internal static bool LocalItemIsComment(TItem* Item)
    {
        return EngineHandle.Get<EngineRow>(Item).Get((int)WeldeMex.Aceit.AceEngine.Row.AttributeID.UniqueID).StartsWith(WeldeMex.Aceit.AceEngine.Identifier.CommentPrefix);
    }

    /// <summary>Only the Equation / Throughput column (ID 24) holds equations, and the variables they name.</summary>
    internal static bool LocalModelAcceptsEquations(int ColumnID) { return ColumnID == 24; }

    internal static bool LocalModelAcceptsVariables(int ColumnID) { return ColumnID == 24; }
}

namespace WeldeMex.Aceit.AceEngine
{
    public partial class Session
    {
        private static readonly AcesLibrary s_Library = new AcesLibrary();
        private global::WeldeMex.Aceit.AcesFile.AcesFile m_File;
        private string m_FilePath;

        public WeldeMex.Aceit.Workspace.Packager Packager { get; set; }

        public WeldeMex.Aceit.Librarian.AceitLibrarian Librarian { get; set; }

        /// <summary>Opens an estimate file; a file that does not exist yet starts an empty estimate.</summary>
        public unsafe AceError.Code Open(string FilePath)
        {
            if (string.IsNullOrEmpty(FilePath))
                return AceError.Code.InvalidFilePath;
            try
            {
                m_File = s_Library.Open(FilePath, string.Empty);
            }
            catch (Exception)
            {
                return AceError.Code.CannotOpenSession;
            }
            if (m_File == null)
                return AceError.Code.CannotOpenSession;
            m_FilePath = FilePath;
            var estimate = new EngineEstimate();
            estimate.Load(m_File);
            Estimate = new Estimate(estimate);
            return AceError.Code.NoError;
        }

        public AceError.Code SaveAs(string FilePath)
        {
            if (m_File == null || string.IsNullOrEmpty(FilePath))
                return AceError.Code.InvalidFilePath;
            if (!Estimate.Engine.Save(m_File) || !m_File.SaveAs(FilePath))
                return AceError.Code.CannotSaveSession;
            return AceError.Code.NoError;
        }

        public void Close()
        {
            Close(false);
        }

        /// <summary>Closes the file; its unsaved changes are dropped.</summary>
        public void Close(bool Discard)
        {
            if (m_File != null)
                s_Library.Close(m_FilePath);
            m_File = null;
            Estimate = null;
        }

        private readonly List<IListener> m_Listeners = new List<IListener>();

        /// <summary>A listener hears what the engine reports through the Fire members, as an action done.</summary>
        public void Register(IListener Listener) { m_Listeners.Add(Listener); }

        public void Unregister(IListener Listener) { m_Listeners.Remove(Listener); }

        /// <summary>Tells every listener of all actions what happened; true lets the engine go on.</summary>
        private bool Notify(string Description)
        {
            var action = new WrapperAction(Description);
            foreach (IListener listener in m_Listeners.Where(l => l.EngineType == ActionTypeEnum.All).ToList())
                listener.OnAction(action, ActionDirectionEnum.Do);
            return true;
        }

        public bool FireEngineStatusChanged(EngineStatus Status) { return Notify("Engine status: " + Status); }
        public bool FireCAIVProgress(int Percent) { return Notify("CAIV: " + Percent + "%"); }
        public bool FireFileOpenProgress(int Percent) { return Notify("File open: " + Percent + "%"); }
        public bool FireRowProgress(int Row) { return Notify("Row " + Row); }
        public void FireCaseUpdate(int Row, int CaseID) { Notify("Case " + CaseID + " updated in row " + Row); }
        public bool FireIterationProgress(int Iteration) { return Notify("Iteration " + Iteration); }
        public bool FireCalcProgress(int Percent) { return Notify("Calculation: " + Percent + "%"); }
    }

    public partial class Estimate
    {
        internal readonly EngineEstimate Engine;

        internal unsafe Estimate(EngineEstimate Engine)
        {
            this.Engine = Engine;
            SetItems((TItemManager*)Engine.Slot);
            Properties = new ModelProperties((TModelProperties*)Engine.Slot);
            Columns = new ColumnCollection((RawRecordAi*)Engine.Slot);
        }

        public ColumnCollection Columns { get; private set; }
    }

    public partial class ModelProperties
    {
        internal unsafe ModelProperties(TModelProperties* Properties)
        {
            m_MPConfig = Properties;
        }
    }

    public partial class Column
    {
        internal readonly EngineColumn Engine;

        internal Column(EngineColumn Engine)
        {
            this.Engine = Engine;
        }

        public int ID { get { return Engine.ID; } }

        public string Title { get { return Engine.Title; } }
    }

    public partial class ColumnCollection
    {
        internal unsafe ColumnCollection(RawRecordAi* Estimate)
        {
            m_InternalRef = Estimate;
        }

        private unsafe EngineEstimate Engine { get { return EngineHandle.Get<EngineEstimate>(m_InternalRef); } }

        /// <summary>The ID of the column with this title, or 0 when there is none.</summary>
        public int GetColumnID(string Title)
        {
            EngineColumn column = Engine.FindColumn(Title);
            return column == null ? 0 : column.ID;
        }

        /// <summary>Adds a column; null when one of that title exists already.</summary>
        public Column Add(string Title, string UniqueID, Column.Content Content)
        {
            EngineColumn column = Engine.AddColumn(Title, UniqueID, Content);
            return column == null ? null : new Column(column);
        }

        public IEnumerator<Column> GetEnumerator()
        {
            return Engine.Columns.Select(c => new Column(c)).ToList().GetEnumerator();
        }

        IEnumerator<Column> IEnumerable<Column>.GetEnumerator() { return GetEnumerator(); }

        IEnumerator IEnumerable.GetEnumerator() { return GetEnumerator(); }
    }

    public partial class Row
    {
        public enum AttributeID { ID = 1, Name = 2, TrueIndent = 3, UniqueID = 22 }

        public unsafe Row(Row Source)
        {
            m_Item = Source.m_Item;
        }

        private unsafe EngineRow Engine { get { return EngineHandle.Get<EngineRow>(m_Item); } }

        public string GetAttribute(int ColumnID)
        {
            return Engine.Get(ColumnID);
        }

        /// <summary>Sets a cell; false when the text is already there.</summary>
        public bool SetAttribute(int ColumnID, string Text)
        {
            if (Engine.Get(ColumnID) == (Text ?? string.Empty))
                return false;
            Engine.Cells[ColumnID] = Text ?? string.Empty;
            return true;
        }
    }

    public partial class Model
    {
        internal unsafe void SetItems(TItemManager* Items)
        {
            m_Items = Items;
        }

        public unsafe bool InsertAt(int InsertionPoint, int NumItemsToAdd, AceAction ParentAction)
        {
            return EngineHandle.Get<EngineEstimate>(m_Items).Insert(InsertionPoint, NumItemsToAdd);
        }

        /// <summary>Inserts Count rows above (or below) InsertionPoint and returns the first.</summary>
        public Row InsertNew(int InsertionPoint, int Count, bool Above, AceAction ParentAction)
        {
            int position = Above ? InsertionPoint : InsertionPoint + 1;
            return InsertAt(position, Count, ParentAction) ? this[position] : null;
        }

        public unsafe bool MoveAt(int FirstItemPosition, int NumItems, int InsertionPoint, AceAction ParentAction)
        {
            return EngineHandle.Get<EngineEstimate>(m_Items).Move(FirstItemPosition, NumItems, InsertionPoint);
        }

        IEnumerator IEnumerable.GetEnumerator()
        {
            for (int i = 1; i <= Count; i++)
                yield return this[i];
        }

        public List<string> GetColumnContent(int ColRef, int FirstRow, int LastRow, bool SkipComments)
        {
            var content = new List<string>();
            for (int i = FirstRow; i <= LastRow; i++)
                content.Add(this[i].GetAttribute(ColRef));
            return content;
        }
    }

    public partial class FindReplacer
    {
        public List<FindResult> Find(string FindText, int FirstRow, int LastRow)
        {
            m_FindText = FindText;
            m_FindResults = new List<FindResult>();
            Estimate estimate = m_Session.Estimate;
            for (int i = FirstRow; i <= LastRow; i++)
            {
                Row row = estimate[i];
                foreach (Column column in estimate.Columns)
                {
                    string content = row.GetAttribute(column.ID);
                    int count = CountMatchesInString(content, FindText);
                    if (count > 0)
                        m_FindResults.Add(new FindResult(i, column.ID, column.Title, content, count));
                }
            }
            return m_FindResults;
        }

        /// <summary>Replaces every match found in the rows and returns where it replaced.</summary>
        public List<FindResult> Replace(string FindText, string ReplaceText, int FirstRow, int LastRow)
        {
            m_ReplaceText = ReplaceText;
            List<FindResult> results = Find(FindText, FirstRow, LastRow);
            foreach (FindResult result in results)
            {
                string content = result.Content;
                var text = new System.Text.StringBuilder();
                int index = 0;
                while (index < content.Length)
                {
                    bool match = string.Compare(content, index, FindText, 0, FindText.Length, m_MatchCase ? StringComparison.Ordinal : StringComparison.OrdinalIgnoreCase) == 0
                        && (!m_MatchWholeWord || IsWholeWordMatched(content, index, FindText));
                    text.Append(match ? ReplaceText : content[index].ToString());
                    index += match ? FindText.Length : 1;
                }
                m_Session.Estimate[result.RowIndex].SetAttribute(result.ColumnID, text.ToString());
            }
            return results;
        }
    }

    /// <summary>The engine's random numbers for distribution seeds.</summary>
    internal static class NativeMethods
    {
        private static readonly Random s_Random = new Random();

        public static int RandomSeed() { return s_Random.Next(); }

        public static double RandomUnit(int Seed) { return new Random(Seed).NextDouble(); }
    }

    public partial class RiskCDF
    {
        public unsafe RiskCDF(TRiskCDFSpec* Spec, bool IsPersonal)
        {
            m_Spec = Spec;
            m_IsPersonal = IsPersonal;
        }
    }

    public partial class RiskCDFEntry
    {
        public RiskCDFEntry(double NewConf, double NewMultiplier, double NewValue)
        {
            Confidence = NewConf;
            Multiplier = NewMultiplier;
            Value = NewValue;
        }
    }
}

/// <summary>One parameter of a risk specification: its kind, preset and text.</summary>
internal sealed unsafe class EngineRiskParameter
{
    public TRiskParameter.TKindOf Kind;
    public TRiskParameter.TPreset Preset = TRiskParameter.TPreset.pn_no_pn;
    public string Text = string.Empty;
    public sbyte* TextSlot;
    public readonly TRiskParameter* Slot;

    public EngineRiskParameter(TRiskParameter.TKindOf Kind)
    {
        this.Kind = Kind;
        Slot = (TRiskParameter*)EngineHandle.Alloc(this);
    }
}

/// <summary>A risk specification (TRiskSpecification and TRiskCDFSpec): parameters by kind, the CDF table, the point estimate.</summary>
internal sealed unsafe class EngineRiskSpec
{
    public readonly SortedDictionary<TRiskParameter.TKindOf, EngineRiskParameter> Params = new SortedDictionary<TRiskParameter.TKindOf, EngineRiskParameter>();
    public readonly List<double[]> CDF = new List<double[]>();
    public double PointEstimate = double.NaN;
    public readonly TRiskCDFSpec* Slot;

    public EngineRiskSpec()
    {
        Slot = (TRiskCDFSpec*)EngineHandle.Alloc(this);
    }

    /// <summary>A specification held in a block the wrappers allocated.</summary>
    public EngineRiskSpec(TRiskCDFSpec* Block)
    {
        *(IntPtr*)Block = GCHandle.ToIntPtr(GCHandle.Alloc(this));
        Slot = Block;
    }

    public static EngineRiskSpec Of(void* Spec) { return EngineHandle.Get<EngineRiskSpec>(Spec); }

    public EngineRiskParameter Find(TRiskParameter.TKindOf Kind)
    {
        return Params.TryGetValue(Kind, out EngineRiskParameter param) ? param : null;
    }

    public EngineRiskParameter Add(TRiskParameter.TKindOf Kind)
    {
        EngineRiskParameter param = Find(Kind);
        if (param == null)
            Params[Kind] = param = new EngineRiskParameter(Kind);
        return param;
    }

    public TRiskParameter.TPreset ReadPreset(TRiskParameter.TKindOf Kind)
    {
        EngineRiskParameter param = Find(Kind);
        return param == null ? TRiskParameter.TPreset.pn_no_pn : param.Preset;
    }
}

namespace WeldeMex.Aceit.AceEngine
{
    internal unsafe partial class Externs
    {
        public static TRiskParameter* spec_param(TRiskSpecification* Spec, TRiskParameter.TKindOf Kind)
        {
            EngineRiskParameter param = EngineRiskSpec.Of(Spec).Find(Kind);
            return param == null ? null : param.Slot;
        }

        /// <summary>Tells the engine that the specification's text changed; nothing here caches it.</summary>
        public static void spec_sending_string_changed(TRiskSpecification* Spec) { }

        /// <summary>The point estimate's position is the preset of the PE position parameter.</summary>
        public static TRiskParameter.TPreset spec_get_preset(TRiskSpecification* Spec)
        {
            return EngineRiskSpec.Of(Spec).ReadPreset((TRiskParameter.TKindOf)RiskParameter.KindOfEnum.PEPosition);
        }

        public static bool spec_search(TRiskSpecification* Spec, TRiskParameter.TKindOf Kind) { return EngineRiskSpec.Of(Spec).Params.ContainsKey(Kind); }

        public static bool spec_add_empty(TRiskSpecification* Spec, TRiskParameter.TKindOf Kind)
        {
            if (spec_search(Spec, Kind))
                return false;
            EngineRiskSpec.Of(Spec).Add(Kind);
            return true;
        }

        /// <summary>Discrete either through the reference parameter or through the IsDiscrete parameter.</summary>
        public static bool HasSpecialRiskPreset(TRiskSpecification* Spec)
        {
            EngineRiskSpec spec = EngineRiskSpec.Of(Spec);
            return spec.ReadPreset(TRiskParameter.TKindOf.reference_kind) == TRiskParameter.TPreset.pn_discrete
                || spec.ReadPreset(TRiskParameter.TKindOf.kpIsDiscrete) == TRiskParameter.TPreset.ppYesPreset;
        }

        public static bool spec_replace_preset(TRiskSpecification* Spec, TRiskParameter.TKindOf Kind, TRiskParameter.TPreset Preset, int Index)
        {
            EngineRiskSpec.Of(Spec).Add(Kind).Preset = Preset;
            return true;
        }

        public static void spec_erase_cdf(TRiskCDFSpec* Spec, int Size)
        {
            List<double[]> cdf = EngineRiskSpec.Of(Spec).CDF;
            cdf.Clear();
            for (int i = 0; i < Size; i++)
                cdf.Add(new[] { double.NaN, double.NaN, double.NaN });
        }

        /// <summary>A parameter counts once it holds a preset or text.</summary>
        public static bool spec_has_param(TRiskSpecification* Spec, TRiskParameter.TKindOf Kind)
        {
            EngineRiskParameter param = EngineRiskSpec.Of(Spec).Find(Kind);
            return param != null && (param.Preset != TRiskParameter.TPreset.pn_no_pn || param.Text.Length > 0);
        }

        public static TRiskParameter.TPreset spec_read_preset(TRiskSpecification* Spec, TRiskParameter.TKindOf Kind) { return EngineRiskSpec.Of(Spec).ReadPreset(Kind); }

        public static void spec_reset(TRiskCDFSpec* Spec)
        {
            EngineRiskSpec spec = EngineRiskSpec.Of(Spec);
            spec.Params.Clear();
            spec.CDF.Clear();
            spec.PointEstimate = double.NaN;
        }

        public static sbyte* spec_param_value(TRiskSpecification* Spec, TRiskParameter.TKindOf Kind)
        {
            EngineRiskParameter param = EngineRiskSpec.Of(Spec).Find(Kind);
            if (param == null)
                return null;
            if (param.TextSlot == null)
                param.TextSlot = (sbyte*)Marshal.StringToHGlobalAnsi(param.Text);
            return param.TextSlot;
        }

        public static bool spec_unlink(TRiskSpecification* Spec, TRiskParameter.TKindOf Kind) { return EngineRiskSpec.Of(Spec).Params.Remove(Kind); }

        public static void spec_set_cdf_input(TRiskCDFSpec* Spec, int Index, double Confidence, double Multiplier, double Value)
        {
            EngineRiskSpec.Of(Spec).CDF[Index] = new[] { Confidence, Multiplier, Value };
        }

        public static void spec_set_pe(TRiskSpecification* Spec, double Value) { EngineRiskSpec.Of(Spec).PointEstimate = Value; }
    }

    public partial class RiskSpecification
    {
        public unsafe RiskSpecification(TRiskCDFSpec* Spec)
        {
            m_Spec = Spec;
            m_PropertyChangedEventHandler = OnParamPropertyChanged;
            UpdateParams();
        }

        /// <summary>Rebuilds the parameter wrappers from the engine's parameters.</summary>
        public unsafe void UpdateParams()
        {
            m_Params.Clear();
            foreach (EngineRiskParameter param in EngineRiskSpec.Of(m_Spec).Params.Values)
            {
                var wrapper = new RiskParameter(param.Slot);
                wrapper.PropertyChanged += m_PropertyChangedEventHandler;
                m_Params.Add(wrapper);
            }
        }

        public unsafe RiskCDFEntry GetCDFEntry(int Index)
        {
            double[] entry = EngineRiskSpec.Of(m_Spec).CDF[Index];
            return new RiskCDFEntry(entry[0], entry[1], entry[2]);
        }

        public void ReleaseNative()
        {
            m_Params.Clear();
        }
    }
}

public unsafe partial struct TICEInflator
{
    public unsafe partial struct InflatorFFI
    {
        public unsafe partial struct RiskSpecificationFFI
        {
            internal static bool HasSpecialRiskPreset(TRiskSpecification* Spec) { return WeldeMex.Aceit.AceEngine.Externs.HasSpecialRiskPreset(Spec); }

            internal static void SetValueByParm(TRiskSpecification* Spec, TRiskParameter.TKindOf Kind, TRiskParameter.TPreset Preset, int Index)
            {
                WeldeMex.Aceit.AceEngine.Externs.spec_replace_preset(Spec, Kind, Preset, Index);
            }
        }

        public unsafe partial struct RiskParameterFFI
        {
            internal static TRiskParameter.TKindOf GetKind(TRiskParameter* Param) { return EngineHandle.Get<EngineRiskParameter>(Param).Kind; }

            internal static void SetKind(TRiskParameter* Param, TRiskParameter.TKindOf Kind) { EngineHandle.Get<EngineRiskParameter>(Param).Kind = Kind; }

            /// <summary>The parameter's number; NaN while it holds no text.</summary>
            internal static double GetValue(TRiskParameter* Param, double Basis)
            {
                string text = EngineHandle.Get<EngineRiskParameter>(Param).Text;
                return double.TryParse(text, out double value) ? value : double.NaN;
            }
        }
    }
}

/// <summary>A row's risk results (TRiskRow): the point estimate and the simulated draws of each phase, by iteration from 0.</summary>
internal sealed unsafe class EngineRiskRow
{
    public double PointEstimate;
    public readonly List<double[]> Draws = new List<double[]>();
    public readonly TRiskRow* Slot;

    public EngineRiskRow(double PointEstimate, params double[][] Draws)
    {
        this.PointEstimate = PointEstimate;
        this.Draws.AddRange(Draws);
        Slot = (TRiskRow*)EngineHandle.Alloc(this);
    }

    public static EngineRiskRow Of(TRiskRow* Row) { return EngineHandle.Get<EngineRiskRow>(Row); }

    public double[] Sorted(int Index) { return Draws[Index].OrderBy(d => d).ToArray(); }

    /// <summary>A value as a factor of the point estimate, a percent of it, or as it is.</summary>
    public double As(double Value, TRiskRow.TReturnType Type)
    {
        return Type == TRiskRow.TReturnType.Value ? Value : Value / PointEstimate * (Type == TRiskRow.TReturnType.Percent ? 100.0 : 1.0);
    }
}

internal unsafe partial class Module1
{
    /// <summary>A native block; the engine objects put their handle in its first 8 bytes.</summary>
    internal static TRiskCDFSpec* @new(ulong Size) { return (TRiskCDFSpec*)Marshal.AllocHGlobal((int)Size).ToPointer(); }

    internal static void DestroyRiskCDFSpec(TRiskCDFSpec* Spec) { GCHandle.FromIntPtr(*(IntPtr*)Spec).Free(); }

    internal static double GetDraw(TRiskRow* Row, int Iteration, int Index) { return EngineRiskRow.Of(Row).Draws[Index][Iteration]; }

    /// <summary>The output draws are the draws in ascending order.</summary>
    internal static double GetOutputDraw(TRiskRow* Row, int Iteration, int Index) { return EngineRiskRow.Of(Row).Sorted(Index)[Iteration]; }

    /// <summary>The place (from 1) of an iteration's draw among the ascending draws.</summary>
    internal static int GetRankOrder(TRiskRow* Row, int Iteration)
    {
        double[] draws = EngineRiskRow.Of(Row).Draws[0];
        return draws.Count(d => d < draws[Iteration]) + 1;
    }

    internal static bool IsPointDistribution(TRiskRow* Row)
    {
        double[] draws = EngineRiskRow.Of(Row).Draws[0];
        return draws.Length == 0 || draws.All(d => d == draws[0]);
    }

    /// <summary>The cost at a confidence percent, interpolated between the ascending draws.</summary>
    internal static double GetCost(TRiskRow* Row, double ConfidencePercent, TRiskRow.TReturnType Type)
    {
        EngineRiskRow row = EngineRiskRow.Of(Row);
        double[] sorted = row.Sorted(0);
        double place = Math.Min(Math.Max(ConfidencePercent, 0.0), 100.0) / 100.0 * (sorted.Length - 1);
        int below = (int)Math.Floor(place);
        double cost = below + 1 < sorted.Length ? sorted[below] + (place - below) * (sorted[below + 1] - sorted[below]) : sorted[below];
        return row.As(cost, Type);
    }

    /// <summary>The confidence at a cost: the share of draws at or below it, as a factor or percent.</summary>
    internal static double GetConfidence(TRiskRow* Row, double Cost, TRiskRow.TReturnType Type, double Tolerance)
    {
        double[] draws = EngineRiskRow.Of(Row).Draws[0];
        double share = (double)draws.Count(d => d <= Cost + Tolerance) / draws.Length;
        return Type == TRiskRow.TReturnType.Percent ? share * 100.0 : share;
    }

    internal static double GetMean(TRiskRow* Row, TRiskRow.TReturnType Type, int Index)
    {
        EngineRiskRow row = EngineRiskRow.Of(Row);
        return row.As(row.Draws[Index].Average(), Type);
    }

    internal static double GetStdDeviation(TRiskRow* Row, TRiskRow.TReturnType Type, int Index)
    {
        EngineRiskRow row = EngineRiskRow.Of(Row);
        return row.As(MathNet.Numerics.Statistics.Statistics.StandardDeviation(row.Draws[Index]), Type);
    }

    internal static double GetPointEstimate(TRiskRow* Row, int Index) { return EngineRiskRow.Of(Row).PointEstimate; }

    /// <summary>The output CDF: the cost at every fifth percent from 5 to 95, built in the given block.</summary>
    internal static TRiskCDFSpec* CreateOutputCDF(TRiskRow* Row, TRiskCDFSpec* Block)
    {
        var spec = new EngineRiskSpec(Block);
        for (int percent = 5; percent <= 95; percent += 5)
            spec.CDF.Add(new[] { percent / 100.0, GetCost(Row, percent, TRiskRow.TReturnType.Factor), GetCost(Row, percent, TRiskRow.TReturnType.Value) });
        return Block;
    }
}

namespace WeldeMex.Aceit.AceEngine
{
    public partial class RiskStatistics
    {
        /// <summary>The engine hands a row's risk results out through this.</summary>
        internal unsafe RiskStatistics(TRiskRow* Stats, int Index)
        {
            m_Stats = Stats;
            m_Index = Index;
        }
    }
}
