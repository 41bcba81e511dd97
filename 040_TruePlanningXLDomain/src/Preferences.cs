/*
 * Holds the spreadsheet preferences (feature flags, calibration settings and ordered selections of
 * input metrics and calculators) and converts them to and from an XML string. GetPreferencesAsXml
 * writes each flag as an IncludeFeature element holding a Name and a YES/NO Include value, then
 * one calibration group, then one element per entry of each selection dictionary. LoadFromXml
 * parses such a string back, sends each named flag through SetIncludeValue, and rebuilds the
 * dictionaries, separating temporal inputs from other selected input metrics by their Type text.
 * The selection dictionaries are public fields keyed by order, so callers and the Update methods
 * can replace or change them between a load and a save.
 */
using System.Collections.Generic;
using System.Linq;
using System.Text.RegularExpressions;
using System.Xml.Linq;
using System;

namespace TruePlanningXLDomain
{
	/// <summary>
	/// Summary description for Preferences.
	/// </summary>
	public class Preferences
	{
		// instance name for preferences
		public const string IncAllInputsStr = "IncAllInputs";
		/// <summary>
		/// Each of these constants is written as the Name of an IncludeFeature element and is also
		/// a case label in SetIncludeValue. Changing one changes the saved format, and strings
		/// saved under the old name then fall into the default case and are ignored on load.
		/// </summary>
		public const string PreserveFormulasStr = "PreserveFormulas";
		public const string FormatForEvroRixStr = "FormatForEvroRix";
		public const string OnlyUpdateOutputsOnCalculateStr = "OnlyUpdateOutputsOnCalculate";
		public const string OnlyUpdateOutputsOnOpenStr = "OnlyUpdateOutputsOnOpen";
		public const string ProjectPropertiesStr = "ProjectProperties";
		public const string WorksheetSetsStr = "WorksheetSets";
		public const string EscalationsStr = "Escalations";
		public const string ScheduleDataStr = "ScheduleData";
		public const string RiskResultsStr = "RiskResults";
		public const string PivotTableDataStr = "PivotTableData";
		public const string AttributesStr = "Attributes";
		public const string ActivitiesStr = "Activities";
		public const string ResourcesStr = "Resources";
		public const string ActResFindingsImportMultiplierStr = "ActResFindingsImportMultiplier";
		public const string NotesStr = "Notes";
		public const string LastTPVersionStr = "LastTPVersion";
		public const string GenNameRangesOnOpenStr = "GenerateNamedRangesOnOpen";
		public const string SortInputsAlphaStr = "SortInputsAlpha";
		public const string AutoCalcStr = "AutoCalc";
		public const string DoubleCalibStr = "DoubleCalib";
		public const string UnitWithMetricHeaderStr = "UnitWithMetricHeader";
		public const string UnitWithMetricValueStr = "UnitWithMetricValue";
		public const string AutoFormatColumnsStr = "AutoFormatColumns";
		public const string CalibrationApplyCalibrationsStr = "CalibrationApplyCalibrations";

		/// <summary>
		/// Starts with empty selection dictionaries and every flag false except AutoFormatColumns,
		/// which is true. Calibration starts with tolerance 0.01 and 100 tries. GenNameRangesOnOpen
		/// is not assigned, so it is false by default, and the three CalibrationCO_* strings stay
		/// null until set or loaded.
		/// </summary>
		public Preferences()
		{
			this.selectedImpMet = new SortedDictionary<int, InputMetricSelection>();
			this.pastImpMet = new SortedDictionary<int, InputMetricSelection>();
			this.selTemporalInputs = new SortedDictionary<int, InputMetricSelection>();
			this.selCalculators = new SortedDictionary<int, CalculatorSelection>();
			this.IncludeAllInputs = false;
			this.PreserveFormulas = false;
			this.FormatEvroRix = false;
			this.OnlyUpdateOutputsOnCalculate = false;
			this.OnlyUpdateOutputsOnOpen = false;
			this.AutoFormatColumns = true;
			this.ProjectProperties = false;
			this.WorksheetSets = false;
			this.Escalations = false;
			this.ScheduleData = false;
			this.RiskResults = false;
			this.PivotTableData = false;
			this.Attributes = false;
			this.Activities = false;
			this.Resources = false;
			this.ActResFindingsImportMultiplier = false;
			this.Notes = false;
			this.SortInputsAlpha = false;
			this.AutoCalc = false;
			this.DoubleCalib = false;
			this.UnitWithMetricHeader = false;
			this.UnitWithMetricValue = false;
			this.LastTPVersion = string.Empty;
			this.CalibrationInput_A = string.Empty;
			this.CalibrationInput_B = string.Empty;
			this.CalibrationMetric = string.Empty;
			this.CalibrationTolerance = 0.01;
			this.CalibrationMaxTries = 100;
			this.CalibrationApplyCalibrations = false;
		}

		// strings used for exporting/importing

		public string Tag_IF_Name = "Name";
		/// <summary>
		/// These element names are shared by the writer and the reader. They are instance fields,
		/// so changing one on an instance changes both what that instance writes and what it can
		/// read back.
		/// </summary>
		public string Tag_IF_Include = "Include";
		public string Tag_Preference = "TruePlanningExcelPreferences";
		public string Tag_IncludeFeature = "IncludeFeature";
		public string Tag_SelectedInputMetric = "SelectedInputMetric";
		public string Tag_PastInputMetric = "PastInputMetric";
		public string Tag_SIM_Name = "Name";
		public string Tag_SIM_Order = "Order";
		public string Tag_SIM_Type = "Type";
		public string Tag_SIM_FullPath = "FullPath";
		public string Tag_SelectedCalculators = "SelectedCalculators";
		public string Tag_SC_Name = "Name";
		public string Tag_SC_Order = "Order";
		public string Tag_SC_Type = "Type";
		public string Tag_SC_FullPath = "FullPath";
		/// <summary>
		/// On load a flag value is uppercased and compared with Tag_Value_Yes. "yes" or "Yes" gives
		/// true, and any other text gives false, including "NO", an empty string or a typo.
		/// </summary>
		public string Tag_Value_Yes = "YES";
		public string Tag_Value_No = "NO";

		/// <summary>
		/// Non-temporal selected input metrics, keyed by display order. The key, not the Order
		/// property of the value, is what gets written as Order in the XML.
		/// </summary>
		public SortedDictionary<int, InputMetricSelection> selectedImpMet;
		/// <summary>
		/// Input metrics written under their own PastInputMetric tag and reloaded into this
		/// dictionary only. AnyInputMetricsSeledted does not look at them.
		/// </summary>
		public SortedDictionary<int, InputMetricSelection> pastImpMet;

		/// <summary>
		/// Temporal inputs are written with the same SelectedInputMetric tag as selectedImpMet. On
		/// load the two are told apart only by a Type of exactly "Temporal".
		/// </summary>
		public SortedDictionary<int, InputMetricSelection> selTemporalInputs;
		/// <summary>
		/// Calculator selections keyed by order. UpdateSelectedCalculators replaces this reference
		/// with the caller's dictionary instead of copying it.
		/// </summary>
		public SortedDictionary<int, CalculatorSelection> selCalculators;

		// always include the TP Product Version
		public string LastTPVersion { get; set; }
		public bool IncludeAllInputs { get; set; }
		public bool PreserveFormulas { get; set; }
		public bool FormatEvroRix { get; set; }
		public bool OnlyUpdateOutputsOnCalculate { get; set; }

		public bool OnlyUpdateOutputsOnOpen { get; set; }

		/// <summary>
		/// Not assigned in the constructor, so it starts false. It is still saved and loaded like
		/// the other flags.
		/// </summary>
		public bool GenNameRangesOnOpen { get; set; }
		public bool SortInputsAlpha { get; set; }
		public bool AutoCalc { get; set; }
		public bool DoubleCalib { get; set; }
		public bool UnitWithMetricHeader { get; set; }
		public bool UnitWithMetricValue { get; set; }
		public bool AutoFormatColumns { get; set; }
		public bool ProjectProperties { get; set; }
		public bool WorksheetSets { get; set; }
		public bool Escalations { get; set; }
		public bool ScheduleData { get; set; }
		public bool RiskResults { get; set; }
		public bool PivotTableData { get; set; }
		public bool Attributes { get; set; }
		public bool Activities { get; set; }
		public bool Resources { get; set; }
		public bool ActResFindingsImportMultiplier { get; set; }
		public bool Notes { get; set; }
		/// <summary>
		/// These three start as null. Null content produces an empty XML element, so after a save
		/// and load they come back as empty strings rather than null.
		/// </summary>
		public string CalibrationCO_A { get; set; }
		public string CalibrationCO_B { get; set; }
		public string CalibrationCO_Metric { get; set; }
		public string CalibrationInput_A { get; set; }
		public string CalibrationInput_B { get; set; }
		public string CalibrationMetric { get; set; }
		/// <summary>
		/// Tolerance and max tries are written with ToString and read with TryParse, both in the
		/// current culture. A value that fails to parse loads as 0, not the constructor defaults of
		/// 0.01 and 100.
		/// </summary>
		public double CalibrationTolerance { get; set; }
		public int CalibrationMaxTries { get; set; }
		public bool CalibrationApplyCalibrations { get; set; }

		// strings used for exporting/importing
		public string Tag_CalibrationGroup = "CailbrationData";
		/// <summary>
		/// The group element name must match exactly on load. Changing Tag_CalibrationGroup leaves
		/// the calibration values in strings saved earlier unread.
		/// </summary>
		public string Tag_CalInputA = "Calibration_Input_A";
		public string Tag_CalInputB = "Calibration_Input_B";
		public string Tag_CalMetric = "Calibration_Metric";
		public string Tag_CalTolerance = "Calibration_Tolerance";
		public string Tag_CalMaxTries = "Calibration_MaxTries";
		public string Tag_CalCOA = "Calibration_CO_A";
		public string Tag_CalCOB = "Calibration_CO_B";
		public string Tag_CalCOMetric = "Calibration_CO_Metric";

		// This makes an XML document represenation of the Preferences
		public string GetPreferencesAsXml()
		{
			// Each flag becomes the text YES or NO. SetIncludeValue reverses the conversion by
			// comparing against the same Tag_Value_Yes.
			string IncV = this.IncludeAllInputs ? this.Tag_Value_Yes : this.Tag_Value_No;
			string PFV = this.PreserveFormulas ? this.Tag_Value_Yes : this.Tag_Value_No;
			string FFTF = this.FormatEvroRix ? this.Tag_Value_Yes : this.Tag_Value_No;
			string OUOC = this.OnlyUpdateOutputsOnCalculate ? this.Tag_Value_Yes : this.Tag_Value_No;
			string OUOO = this.OnlyUpdateOutputsOnOpen ? this.Tag_Value_Yes : this.Tag_Value_No;

			string PROP = this.ProjectProperties ? this.Tag_Value_Yes : this.Tag_Value_No;
			string WS = this.WorksheetSets ? this.Tag_Value_Yes : this.Tag_Value_No;
			string ESC = this.Escalations ? this.Tag_Value_Yes : this.Tag_Value_No;
			string SD = this.ScheduleData ? this.Tag_Value_Yes : this.Tag_Value_No;
			string RR = this.RiskResults ? this.Tag_Value_Yes : this.Tag_Value_No;
			string PIVOT = this.PivotTableData ? this.Tag_Value_Yes : this.Tag_Value_No;
			string ATTRIBS = this.Attributes ? this.Tag_Value_Yes : this.Tag_Value_No;
			string ACTIVS = this.Activities ? this.Tag_Value_Yes : this.Tag_Value_No;
			string RESOURC = this.Resources ? this.Tag_Value_Yes : this.Tag_Value_No;
			string ACTMULT = this.ActResFindingsImportMultiplier ? this.Tag_Value_Yes : this.Tag_Value_No;
			string NOTES = this.Notes ? this.Tag_Value_Yes : this.Tag_Value_No;
			string GENNR = this.GenNameRangesOnOpen ? this.Tag_Value_Yes : this.Tag_Value_No;
			string SORT = this.SortInputsAlpha ? this.Tag_Value_Yes : this.Tag_Value_No;
			string AUTO = this.AutoCalc ? this.Tag_Value_Yes : this.Tag_Value_No;
			string DOUB = this.DoubleCalib ? this.Tag_Value_Yes : this.Tag_Value_No;
			string CALAPP = this.CalibrationApplyCalibrations ? this.Tag_Value_Yes : this.Tag_Value_No;
			
			string UWMH = this.UnitWithMetricHeader ? this.Tag_Value_Yes : this.Tag_Value_No;
			string UWMV = this.UnitWithMetricValue ? this.Tag_Value_Yes : this.Tag_Value_No;
			string AUTOCOL = this.AutoFormatColumns ? this.Tag_Value_Yes : this.Tag_Value_No;

			// first build the full document
			XDocument Object = new XDocument(
				new XDeclaration("1.0", "UTF-8", "yes"),
				new XElement(this.Tag_Preference,
					// the version of TruePlanning the file was last saved from
					new XElement(this.Tag_IncludeFeature, new XElement(this.Tag_IF_Name, LastTPVersionStr), new XElement(this.Tag_IF_Include, this.LastTPVersion)),
					new XElement(this.Tag_IncludeFeature, new XElement(this.Tag_IF_Name, IncAllInputsStr), new XElement(this.Tag_IF_Include, IncV)),
					new XElement(this.Tag_IncludeFeature, new XElement(this.Tag_IF_Name, PreserveFormulasStr), new XElement(this.Tag_IF_Include, PFV)),
					new XElement(this.Tag_IncludeFeature, new XElement(this.Tag_IF_Name, FormatForEvroRixStr), new XElement(this.Tag_IF_Include, FFTF)),
					new XElement(this.Tag_IncludeFeature, new XElement(this.Tag_IF_Name, OnlyUpdateOutputsOnCalculateStr), new XElement(this.Tag_IF_Include, OUOC)),
					new XElement(this.Tag_IncludeFeature, new XElement(this.Tag_IF_Name, OnlyUpdateOutputsOnOpenStr), new XElement(this.Tag_IF_Include, OUOO)),
					new XElement(this.Tag_IncludeFeature, new XElement(this.Tag_IF_Name, ProjectPropertiesStr), new XElement(this.Tag_IF_Include, PROP)),
					new XElement(this.Tag_IncludeFeature, new XElement(this.Tag_IF_Name, WorksheetSetsStr), new XElement(this.Tag_IF_Include, WS)),
					new XElement(this.Tag_IncludeFeature, new XElement(this.Tag_IF_Name, EscalationsStr), new XElement(this.Tag_IF_Include, ESC)),
					new XElement(this.Tag_IncludeFeature, new XElement(this.Tag_IF_Name, ScheduleDataStr), new XElement(this.Tag_IF_Include, SD)),
					new XElement(this.Tag_IncludeFeature, new XElement(this.Tag_IF_Name, RiskResultsStr), new XElement(this.Tag_IF_Include, RR)),
					new XElement(this.Tag_IncludeFeature, new XElement(this.Tag_IF_Name, PivotTableDataStr), new XElement(this.Tag_IF_Include, PIVOT)),
					new XElement(this.Tag_IncludeFeature, new XElement(this.Tag_IF_Name, AttributesStr), new XElement(this.Tag_IF_Include, ATTRIBS)),
					new XElement(this.Tag_IncludeFeature, new XElement(this.Tag_IF_Name, ActivitiesStr), new XElement(this.Tag_IF_Include, ACTIVS)),
					new XElement(this.Tag_IncludeFeature, new XElement(this.Tag_IF_Name, ResourcesStr), new XElement(this.Tag_IF_Include, RESOURC)),
					new XElement(this.Tag_IncludeFeature, new XElement(this.Tag_IF_Name, ActResFindingsImportMultiplierStr), new XElement(this.Tag_IF_Include, ACTMULT)),
					new XElement(this.Tag_IncludeFeature, new XElement(this.Tag_IF_Name, NotesStr), new XElement(this.Tag_IF_Include, NOTES)),
					new XElement(this.Tag_IncludeFeature, new XElement(this.Tag_IF_Name, GenNameRangesOnOpenStr), new XElement(this.Tag_IF_Include, GENNR)),
					new XElement(this.Tag_IncludeFeature, new XElement(this.Tag_IF_Name, SortInputsAlphaStr), new XElement(this.Tag_IF_Include, SORT)),
					new XElement(this.Tag_IncludeFeature, new XElement(this.Tag_IF_Name, AutoCalcStr), new XElement(this.Tag_IF_Include, AUTO)),
					new XElement(this.Tag_IncludeFeature, new XElement(this.Tag_IF_Name, DoubleCalibStr), new XElement(this.Tag_IF_Include, DOUB)),
					new XElement(this.Tag_IncludeFeature, new XElement(this.Tag_IF_Name, UnitWithMetricHeaderStr), new XElement(this.Tag_IF_Include, UWMH)),
					new XElement(this.Tag_IncludeFeature, new XElement(this.Tag_IF_Name, UnitWithMetricValueStr), new XElement(this.Tag_IF_Include, UWMV)),
					new XElement(this.Tag_IncludeFeature, new XElement(this.Tag_IF_Name, AutoFormatColumnsStr), new XElement(this.Tag_IF_Include, AUTOCOL)),
					new XElement(this.Tag_IncludeFeature, new XElement(this.Tag_IF_Name, CalibrationApplyCalibrationsStr), new XElement(this.Tag_IF_Include, CALAPP)),
					new XElement(this.Tag_CalibrationGroup,
						new XElement(this.Tag_CalCOA, this.CalibrationCO_A),
						new XElement(this.Tag_CalInputA, this.CalibrationInput_A),
						new XElement(this.Tag_CalCOB, this.CalibrationCO_B),
						new XElement(this.Tag_CalInputB, this.CalibrationInput_B),
						new XElement(this.Tag_CalCOMetric, this.CalibrationCO_Metric),
						new XElement(this.Tag_CalMetric, this.CalibrationMetric),
						new XElement(this.Tag_CalTolerance, this.CalibrationTolerance.ToString()),
						new XElement(this.Tag_CalMaxTries, this.CalibrationMaxTries.ToString()))
					)
				);

			// The root is found again so the variable-length selection elements can be appended
			// after the fixed feature list and calibration group. The exception covers the case
			// where the root element cannot be found by Tag_Preference.
			XElement MyRoot = null;
			IEnumerable<XElement> xes = Object.Elements(this.Tag_Preference);
			if (xes.Count() == 0) { throw new System.Exception("bad XML formation in Preferences class while trying to export XML"); }
			MyRoot = xes.First();
			// The dictionaries are public and UpdateSelectedCalculators can store whatever it is
			// given, so each collection is null-checked. A null one simply writes no elements.
			if (this.selectedImpMet != null)
			{
				foreach (KeyValuePair<int, InputMetricSelection> imp in this.selectedImpMet)
				{
					// The entries follow the ascending key order of the SortedDictionary. For
					// example, keys 2 and 0 are written as Order 0 and then Order 2.
					XElement add = new XElement(this.Tag_SelectedInputMetric,
						new XElement(this.Tag_SIM_Name, imp.Value.Name),
						new XElement(this.Tag_SIM_Order, imp.Key),
						new XElement(this.Tag_SIM_Type, imp.Value.Type),
						new XElement(this.Tag_SIM_FullPath, imp.Value.FullPath));
					MyRoot.Add(add);
				}
			}

			if (this.pastImpMet != null)
			{
				foreach (KeyValuePair<int, InputMetricSelection> imp in this.pastImpMet)
				{
					XElement add = new XElement(this.Tag_PastInputMetric,
						new XElement(this.Tag_SIM_Name, imp.Value.Name),
						new XElement(this.Tag_SIM_Order, imp.Key),
						new XElement(this.Tag_SIM_Type, imp.Value.Type),
						new XElement(this.Tag_SIM_FullPath, imp.Value.FullPath));
					MyRoot.Add(add);
				}
			}

			// Temporal inputs reuse Tag_SelectedInputMetric. Their Type, "Temporal" when set by
			// UpdateSelectedTemporalInputs, is what routes them back to selTemporalInputs on load.
			if (this.selTemporalInputs != null)
			{
				foreach (KeyValuePair<int, InputMetricSelection> imp in this.selTemporalInputs)
				{
					XElement add = new XElement(this.Tag_SelectedInputMetric,
						new XElement(this.Tag_SIM_Name, imp.Value.Name),
						new XElement(this.Tag_SIM_Order, imp.Key),
						new XElement(this.Tag_SIM_Type, imp.Value.Type),
						new XElement(this.Tag_SIM_FullPath, imp.Value.FullPath));
					MyRoot.Add(add);
				}
			}

			if (this.selCalculators != null)
			{
				foreach (KeyValuePair<int, CalculatorSelection> calc in this.selCalculators)
				{
					XElement add = new XElement(this.Tag_SelectedCalculators,
						new XElement(this.Tag_SC_Name, calc.Value.Name),
						new XElement(this.Tag_SC_Order, calc.Key),
						new XElement(this.Tag_SC_Type, calc.Value.Type),
						new XElement(this.Tag_SC_FullPath, calc.Value.FullPath));
					MyRoot.Add(add);
				}
			}
			// XDocument.ToString returns the indented XML without the declaration line.
			// XDocument.Parse in LoadFromXml reads it either way.
			return Object.ToString();
		}

		/// <summary>
		/// Parse throws on malformed XML. Descendants finds matching elements at any depth. If a
		/// matched element lacks one of its child elements, reading .Value on the missing child
		/// throws NullReferenceException. Flags absent from the XML keep their current values, but
		/// the selection dictionaries are always replaced.
		/// </summary>
		public void LoadFromXml(string xml)
		{
			XDocument doc = XDocument.Parse(xml);

			// load the name/value pairs
			var name_values = from item in doc.Descendants(this.Tag_IncludeFeature)
							  select new { Name = item.Element(this.Tag_IF_Name), Value = item.Element(this.Tag_IF_Include) };
			// Names that SetIncludeValue does not recognise are skipped, so extra or unknown
			// features in the XML are harmless.
			foreach (var x in name_values)
			{
				string nm = x.Name.Value;
				string val = x.Value.Value;
				this.SetIncludeValue(nm, val);
			}

			// do the calibrations
			var calibs = from item in doc.Descendants(this.Tag_CalibrationGroup)
						 select new { iA = item.Element(this.Tag_CalInputA), iB = item.Element(this.Tag_CalInputB),
							 m = item.Element(this.Tag_CalMetric), t = item.Element(this.Tag_CalTolerance), mt = item.Element(this.Tag_CalMaxTries),
							 iACO = item.Element(this.Tag_CalCOA), iBCO = item.Element(this.Tag_CalCOB), iMCO = item.Element(this.Tag_CalCOMetric) };
			// Calibration fields change only if a calibration group exists. If several groups
			// exist, each one overwrites the fields in turn and the last one wins.
			foreach (var c in calibs)
			{
				this.CalibrationCO_A = c.iACO.Value;
				this.CalibrationCO_B = c.iBCO.Value;
				this.CalibrationCO_Metric = c.iMCO.Value;
				this.CalibrationInput_A = c.iA.Value;
				this.CalibrationInput_B = c.iB.Value;
				this.CalibrationMetric = c.m.Value;
				double dval = 0;
				// A missing or non-numeric tolerance becomes 0 here. The fallback does not keep
				// the previous value.
				if (!double.TryParse(c.t.Value, out dval)) { dval = 0; }
				this.CalibrationTolerance = dval;
				int ival = 0;
				if (!int.TryParse(c.mt.Value, out ival)) { ival = 0; }
				this.CalibrationMaxTries = ival;
			}

			// These LINQ queries are deferred. They run when the loops below enumerate them, after
			// the dictionaries have been recreated.
			var inpMets = from item in doc.Descendants(this.Tag_SelectedInputMetric)
						  select new
						  {
							  Name = item.Element(this.Tag_SIM_Name),
							  Order = item.Element(this.Tag_SIM_Order),
							  Type = item.Element(this.Tag_SIM_Type),
							  fPath = item.Element(this.Tag_SIM_FullPath)
						  };
			var pastInpMets = from item in doc.Descendants(this.Tag_PastInputMetric)
							  select new
							  {
								  Name = item.Element(this.Tag_SIM_Name),
								  Order = item.Element(this.Tag_SIM_Order),
								  Type = item.Element(this.Tag_SIM_Type),
								  fPath = item.Element(this.Tag_SIM_FullPath)
							  };

			// Fresh dictionaries are created even when the XML has no entries, so earlier
			// selections are dropped. Code still holding the old dictionary objects will not see
			// the loaded data.
			this.selectedImpMet = new SortedDictionary<int, InputMetricSelection>();
			this.pastImpMet = new SortedDictionary<int, InputMetricSelection>();
			this.selTemporalInputs = new SortedDictionary<int, InputMetricSelection>();
			// go through each one
			foreach (var im in inpMets)
			{
				int order = 0;
				// Entries whose Order is not an integer are skipped entirely. For example, Order
				// "3" becomes key 3, and Order "x" leaves the entry out.
				if (int.TryParse(im.Order.Value, out order) == true)
				{
					string nam = im.Name.Value;
					string typ = im.Type.Value;
					string fp = im.fPath.Value;
					// The comparison is case-sensitive. "temporal" would go into selectedImpMet
					// instead.
					if (typ == "Temporal")
					{
						// add if temporal
						if (this.selTemporalInputs.ContainsKey(order) == false)
						{
							InputMetricSelection imet = new InputMetricSelection { Name = nam, Type = typ, Order = order, FullPath = fp };
							this.selTemporalInputs.Add(order, imet);
						}
					}
					else
					{
						// add if not temporal
						if (this.selectedImpMet.ContainsKey(order) == false)
						{
							InputMetricSelection imet = new InputMetricSelection { Name = nam, Type = typ, Order = order, FullPath = fp };
							this.selectedImpMet.Add(order, imet);
						}
					}
				}
			}

			foreach (var im in pastInpMets)
			{
				int order = 0;
				if (int.TryParse(im.Order.Value, out order) == true)
				{
					string nam = im.Name.Value;
					string typ = im.Type.Value;
					string fp = im.fPath.Value;
					if (this.pastImpMet.ContainsKey(order) == false)
					{
						InputMetricSelection imet = new InputMetricSelection { Name = nam, Type = typ, Order = order, FullPath = fp };
						this.pastImpMet.Add(order, imet);
					}
				}
			}

			var calcs = from item in doc.Descendants(this.Tag_SelectedCalculators)
						select new
						{
							Name = item.Element(this.Tag_SC_Name),
							Order = item.Element(this.Tag_SC_Order),
							Type = item.Element(this.Tag_SC_Type),
							fPath = item.Element(this.Tag_SC_FullPath)
						};
			this.selCalculators = new SortedDictionary<int, CalculatorSelection>();
			foreach (var i in calcs)
			{
				// The TryParse result is not checked, so an unparsable Order becomes key 0. Unlike
				// the input loops, Add throws ArgumentException when a second calculator has the
				// same order.
				int.TryParse(i.Order.Value, out int order);
				string nam = i.Name.Value;
				string typ = i.Type.Value;
				string fp = i.fPath.Value;
				CalculatorSelection calc = new CalculatorSelection { Name = nam, Type = typ, Order = order, FullPath = fp };
				this.selCalculators.Add(order, calc);
			}
		}

		/// <summary>
		/// Returns true when either the temporal or the non-temporal selection holds at least one
		/// entry. Past input metrics and calculators do not count.
		/// </summary>
		public bool AnyInputMetricsSeledted()
		{
			bool rval = false;
			if ((this.selTemporalInputs != null) && (this.selTemporalInputs.Count() > 0)) { rval = true; }
			if ((this.selectedImpMet != null) && (this.selectedImpMet.Count() > 0)) { rval = true; }
			return rval;
		}

		/// <summary>
		/// Rebuilds the temporal selection from encoded paths. Each path split on "~!~" must yield
		/// exactly three parts, and the third part becomes the Name. Order counts only the accepted
		/// paths. For example, ["a~!~b~!~c", "bad", "d~!~e~!~f"] gives key 0 named c and key 1
		/// named f. The whole path is kept as FullPath.
		/// </summary>
		public void UpdateSelectedTemporalInputs(List<string> inTemps)
		{
			this.selTemporalInputs.Clear();
			int order = 0;
			foreach (string tmpPath in inTemps)
			{
				string[] parsed = Regex.Split(tmpPath, "~!~");
				if (parsed.Length == 3)
				{
					// Get the input/metrics names
					InputMetricSelection input = null;
					// Type is set to "Temporal" so the entry returns to selTemporalInputs after a
					// save and load.
					input = new InputMetricSelection { Name = parsed[2], Order = order, Type = "Temporal", FullPath = tmpPath };
					this.selTemporalInputs.Add(order, input);
					order++;
				}
			}
		}

		/// <summary>
		/// Paths come back in ascending order key, matching the order given to
		/// UpdateSelectedTemporalInputs when that built the dictionary.
		/// </summary>
		public List<string> GetSelectedTemporalInputFullPaths()
		{
			List<string> retVal = new List<string>();
			foreach (KeyValuePair<int, InputMetricSelection> itm in this.selTemporalInputs)
			{
				retVal.Add(itm.Value.FullPath);
			}
			return retVal;
		}

		/// <summary>
		/// The caller's dictionary is stored as is. Later changes the caller makes to it are
		/// visible here, and a null argument makes GetSelectedCalculatorFullPaths throw when it
		/// enumerates.
		/// </summary>
		public void UpdateSelectedCalculators(SortedDictionary<int, CalculatorSelection> data)
		{
			this.selCalculators = data;
		}

		/// <summary>
		/// Returns FullPath values in ascending order key. An empty dictionary gives an empty list.
		/// </summary>
		public List<string> GetSelectedCalculatorFullPaths()
		{
			List<string> retVal = new List<string>();
			foreach (KeyValuePair<int, CalculatorSelection> itm in this.selCalculators)
			{
				retVal.Add(itm.Value.FullPath);
			}
			return retVal;
		}

		// give the name of the include value as a string and it will set it
		private void SetIncludeValue(string name, string val)
		{
			// Name matching is exact and case-sensitive against the constants, and unmatched names
			// fall to the default and change nothing. LastTPVersion is stored verbatim, while
			// every other case becomes a bool.
			switch (name)
			{
				case LastTPVersionStr:
					this.LastTPVersion = val;
					break;
				case IncAllInputsStr:
					// For example, "Yes" uppercases to "YES" and sets true, while "Y" or "TRUE"
					// set false.
					this.IncludeAllInputs = val.ToUpper() == this.Tag_Value_Yes ? true : false;
					break;
				case PreserveFormulasStr:
					this.PreserveFormulas = val.ToUpper() == this.Tag_Value_Yes ? true : false;
					break;
				case FormatForEvroRixStr:
					this.FormatEvroRix = val.ToUpper() == this.Tag_Value_Yes ? true : false;
					break;
				case OnlyUpdateOutputsOnCalculateStr:
					this.OnlyUpdateOutputsOnCalculate = val.ToUpper() == this.Tag_Value_Yes ? true : false;
					break;
				case OnlyUpdateOutputsOnOpenStr:
					this.OnlyUpdateOutputsOnOpen = val.ToUpper() == this.Tag_Value_Yes ? true : false;
					break;
				case ProjectPropertiesStr:
					this.ProjectProperties = val.ToUpper() == this.Tag_Value_Yes ? true : false;
					break;
				case WorksheetSetsStr:
					this.WorksheetSets = val.ToUpper() == this.Tag_Value_Yes ? true : false;
					break;
				case EscalationsStr:
					this.Escalations = val.ToUpper() == this.Tag_Value_Yes ? true : false;
					break;
				case ScheduleDataStr:
					this.ScheduleData = val.ToUpper() == this.Tag_Value_Yes ? true : false;
					break;
				case RiskResultsStr:
					this.RiskResults = val.ToUpper() == this.Tag_Value_Yes ? true : false;
					break;
				case PivotTableDataStr:
					this.PivotTableData = val.ToUpper() == this.Tag_Value_Yes ? true : false;
					break;
				case AttributesStr:
					this.Attributes = val.ToUpper() == this.Tag_Value_Yes ? true : false;
					break;
				case ActivitiesStr:
					this.Activities = val.ToUpper() == this.Tag_Value_Yes ? true : false;
					break;
				case ResourcesStr:
					this.Resources = val.ToUpper() == this.Tag_Value_Yes ? true : false;
					break;
				case ActResFindingsImportMultiplierStr:
					this.ActResFindingsImportMultiplier = val.ToUpper() == this.Tag_Value_Yes ? true : false;
					break;
				case NotesStr:
					this.Notes = val.ToUpper() == this.Tag_Value_Yes ? true : false;
					break;
				case GenNameRangesOnOpenStr:
					this.GenNameRangesOnOpen = val.ToUpper() == this.Tag_Value_Yes ? true : false;
					break;
				case SortInputsAlphaStr:
					this.SortInputsAlpha = val.ToUpper() == this.Tag_Value_Yes ? true : false;
					break;
				case AutoCalcStr:
					this.AutoCalc = val.ToUpper() == this.Tag_Value_Yes ? true : false;
					break;
				case DoubleCalibStr:
					this.DoubleCalib = val.ToUpper() == this.Tag_Value_Yes ? true : false;
					break;
				case UnitWithMetricHeaderStr:
					this.UnitWithMetricHeader = val.ToUpper() == this.Tag_Value_Yes ? true : false;
					break;
				case UnitWithMetricValueStr:
					this.UnitWithMetricValue = val.ToUpper() == this.Tag_Value_Yes ? true : false;
					break;
				case AutoFormatColumnsStr:
					this.AutoFormatColumns = val.ToUpper() == this.Tag_Value_Yes ? true : false;
					break;
				case CalibrationApplyCalibrationsStr:
					this.CalibrationApplyCalibrations = val.ToUpper() == this.Tag_Value_Yes ? true : false;
					break;
				default:
					break;
			}
		}
	}
}
