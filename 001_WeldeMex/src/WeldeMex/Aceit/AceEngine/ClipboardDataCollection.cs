/*
 * Holds data gathered for a paste: per-kind lists of monthly, yearly, decimal, category and
 * definition points, plus custom columns, milestone profiles, Cdfs, data tables, risk rows and
 * case information. The Add methods append to these lists, and AddMonthlyData also widens a
 * tracked monthly year range. The Has properties report what was collected, and HasYearsBefore and
 * HasYearsAfter compare the collected years with the model's year range. AddMonthlyData,
 * HasYearsBefore and HasYearsAfter read m_Model.Properties, so m_Model must be assigned before any
 * of them runs. The info types offer an Overwrite/Add/Discard choice for each item, with Add
 * preselected.
 */
using System;
using System.Collections.Generic;
using System.Runtime.ConstrainedExecution;
using System.Runtime.InteropServices;
using static SheetEvents;

namespace WeldeMex.Aceit.AceEngine
{
	public partial class ClipboardDataCollection : IDisposable
	{
		/// <summary>
		/// The choices offered for each milestone profile, Cdf or data table entry; each info
		/// type's Actions list holds the choices it allows.
		/// </summary>
		public enum ClipboardActionEnum
		{
			Overwrite,
			Add,
			Discard
		}

		/// <summary>
		/// ColumnID is a month index, which AddMonthlyData turns into a year using the model's
		/// start month.
		/// </summary>
		public class MonthlyDataPoint
		{
			public int RowID;

			public int ColumnID;

			public string Title;

			public string Content;

			public int FontID;
		}

		public class YearlyDataPoint
		{
			public int RowID;

			public int ColumnID;

			public string Content;

			public int FontID;
		}

		public class DecDataPoint
		{
			public int RowID;

			public string UniqueID;

			public string Content;

			public int FontID;
		}

		public class CategoryDataPoint
		{
			public int RowID;

			public string Title;

			public string ShortTitle;

			public string Content;

			public int FontID;
		}

		/// <summary>
		/// Add starts as true, so every new custom column is included until the flag is cleared.
		/// </summary>
		public class CustomColumnInfo
		{
			private string m_Title;

			private string m_UniqueID;

			private string m_ShortTitle;

			private string m_DetailedDescription;

			private Column.CellBehavior m_ContentType;

			private bool m_Add;

			public string Title
			{
				get
				{
					return m_Title;
				}
				set
				{
					m_Title = value;
				}
			}

			public string UniqueID => m_UniqueID;

			public string ShortTitle => m_ShortTitle;

			public string DetailedDescription
			{
				get
				{
					return m_DetailedDescription;
				}
				set
				{
					m_DetailedDescription = value;
				}
			}

			public Column.CellBehavior ContentType
			{
				get
				{
					return m_ContentType;
				}
				set
				{
					m_ContentType = value;
				}
			}

			public bool Add
			{
				// MarshalAs U1 makes this bool marshal as a single byte; the same attribute
				// appears on every bool accessor and parameter in this type.
				[return: MarshalAs(UnmanagedType.U1)]
				get
				{
					return m_Add;
				}
				[param: MarshalAs(UnmanagedType.U1)]
				set
				{
					m_Add = value;
				}
			}

			public CustomColumnInfo(string Title, string UniqueID, string ShortTitle, string Description, Column.CellBehavior ContentType)
			{
				m_Title = Title;
				m_UniqueID = UniqueID;
				m_ShortTitle = ShortTitle;
				m_DetailedDescription = Description;
				m_ContentType = ContentType;
				m_Add = true;
			}
		}

		/// <summary>
		/// CaseExists is fixed at construction and has no setter, while Include starts as true and
		/// can be changed.
		/// </summary>
		public class CaseInfo
		{
			private string m_Name;

			private bool m_CaseExists;

			private bool m_Include;

			public string Name
			{
				get
				{
					return m_Name;
				}
				set
				{
					m_Name = value;
				}
			}

			public bool CaseExists
			{
				[return: MarshalAs(UnmanagedType.U1)]
				get
				{
					return m_CaseExists;
				}
			}

			public bool Include
			{
				[return: MarshalAs(UnmanagedType.U1)]
				get
				{
					return m_Include;
				}
				[param: MarshalAs(UnmanagedType.U1)]
				set
				{
					m_Include = value;
				}
			}

			public CaseInfo(string Name, [MarshalAs(UnmanagedType.U1)] bool CaseExists)
			{
				m_Name = Name;
				m_CaseExists = CaseExists;
				m_Include = true;
			}
		}

		public partial class CasesInfo
		{
			/// <summary>
			/// Filled by the constructor with a copy of the caller's case manager, placed in a
			/// 112-byte block allocated there; null if that allocation returned null.
			/// </summary>
			public unsafe TCaseManager* CaseList;

			public List<CaseInfo> CaseInfoList;

			public int CaseFirstYear;

			public int CaseLastYear;

			public unsafe CasesInfo(TCaseManager* Cases, List<CaseInfo> InfoList)
			{
				// The block is allocated before the copy so that it can be released in the finally
				// if the copy throws.
				TCaseManager* manager = (TCaseManager*)Module1.@new(112ul);
				bool constructed = false;
				try
				{
					CaseList = (manager != null) ? Module1.CopyCaseManager(manager, Cases) : null;
					constructed = true;
				}
				finally
				{
					// constructed stays false only when CopyCaseManager throws, so the block is
					// freed on that path and the exception keeps propagating.
					if (!constructed)
					{
						Module1.delete(manager, 112ul);
					}
				}
				CaseInfoList = InfoList;
				// Called last, after CaseList and CaseInfoList are both assigned.
				RefreshCaseYearRange();
				GC.KeepAlive(this);
			}
		}

		/// <summary>
		/// Key is fixed at construction, while NewKey and Action can be changed afterwards.
		/// </summary>
		public class MilestoneProfileInfo
		{
			private string m_OriginalKey;

			private string m_NewKey;

			private List<ClipboardActionEnum> m_Actions;

			private ClipboardActionEnum m_Action;

			public string Key => m_OriginalKey;

			public string NewKey
			{
				get
				{
					return m_NewKey;
				}
				set
				{
					m_NewKey = value;
				}
			}

			public ClipboardActionEnum Action
			{
				get
				{
					return m_Action;
				}
				set
				{
					m_Action = value;
				}
			}

			public List<ClipboardActionEnum> Actions => m_Actions;

			public MilestoneProfileInfo(string Key, string NewKey)
			{
				m_OriginalKey = Key;
				m_NewKey = NewKey;
				m_Actions = new List<ClipboardActionEnum>();
				// Overwrite is offered only when the two keys differ; e.g. Key "A" with NewKey "A"
				// gives Actions [Add, Discard], while "A" with "B" gives [Overwrite, Add,
				// Discard].
				if (Key != NewKey)
				{
					m_Actions.Add(ClipboardActionEnum.Overwrite);
				}
				m_Actions.Add(ClipboardActionEnum.Add);
				m_Actions.Add(ClipboardActionEnum.Discard);
				// Add is preselected whether or not Overwrite was offered.
				m_Action = ClipboardActionEnum.Add;
			}
		}

		/// <summary>
		/// Works like MilestoneProfileInfo, except that NewKey has no setter here.
		/// </summary>
		public class CdfInfo
		{
			private string m_OriginalKey;

			private string m_NewKey;

			private List<ClipboardActionEnum> m_Actions;

			private ClipboardActionEnum m_Action;

			public string Key => m_OriginalKey;

			public string NewKey => m_NewKey;

			public ClipboardActionEnum Action
			{
				get
				{
					return m_Action;
				}
				set
				{
					m_Action = value;
				}
			}

			public List<ClipboardActionEnum> Actions => m_Actions;

			public CdfInfo(string Key, string NewKey)
			{
				m_OriginalKey = Key;
				m_NewKey = NewKey;
				m_Actions = new List<ClipboardActionEnum>();
				if (Key != NewKey)
				{
					m_Actions.Add(ClipboardActionEnum.Overwrite);
				}
				m_Actions.Add(ClipboardActionEnum.Add);
				m_Actions.Add(ClipboardActionEnum.Discard);
				m_Action = ClipboardActionEnum.Add;
			}
		}

		public class DataTableInfo
		{
			private string m_OriginalKey;

			private string m_NewKey;

			private string m_OriginalName;

			private string m_NewName;

			private List<ClipboardActionEnum> m_Actions;

			private ClipboardActionEnum m_Action;

			public string Name => m_OriginalName;

			public string NewName
			{
				get
				{
					return m_NewName;
				}
				set
				{
					m_NewName = value;
				}
			}

			public string Key => m_OriginalKey;

			public string NewKey
			{
				get
				{
					return m_NewKey;
				}
				set
				{
					m_NewKey = value;
				}
			}

			public ClipboardActionEnum Action
			{
				get
				{
					return m_Action;
				}
				set
				{
					m_Action = value;
				}
			}

			public List<ClipboardActionEnum> Actions => m_Actions;

			public DataTableInfo(string Name, string NewName, string Key, string NewKey)
			{
				m_OriginalName = Name;
				m_NewName = NewName;
				m_OriginalKey = Key;
				m_NewKey = NewKey;
				m_Actions = new List<ClipboardActionEnum>();
				// Overwrite is offered when either the key or the name differs; a table whose key
				// and name both match gets only Add and Discard.
				if (Key != NewKey || Name != NewName)
				{
					m_Actions.Add(ClipboardActionEnum.Overwrite);
				}
				m_Actions.Add(ClipboardActionEnum.Add);
				m_Actions.Add(ClipboardActionEnum.Discard);
				m_Action = ClipboardActionEnum.Add;
			}
		}

		/// <summary>
		/// Unlike the other data points, ColumnID here is a string, and IsPasted is a
		/// caller-maintained flag.
		/// </summary>
		public class DefinitionDataPoint
		{
			public int RowID;

			public string ColumnID;

			public string Keyword;

			public bool IsPasted;
		}

		private List<MonthlyDataPoint> m_MonthlyData;

		private List<DecDataPoint> m_DecData;

		private List<CategoryDataPoint> m_CategoryData;

		private List<YearlyDataPoint> m_YearlyData;

		private List<DefinitionDataPoint> m_DefinitionData;

		private List<CustomColumnInfo> m_CustomColumns;

		private List<MilestoneProfileInfo> m_MilestoneProfiles;

		private List<CdfInfo> m_Cdfs;

		private List<DataTableInfo> m_DataTables;

		private List<int> m_RiskRows;

		private CasesInfo m_CasesInfo;

		/// <summary>
		/// Range of the years touched by monthly data; only AddMonthlyData updates it.
		/// </summary>
		private int m_MonthlyFirstYear;

		private int m_MonthlyLastYear;

		private bool m_PasteMonthlyValues;

		/// <summary>
		/// Year bounds compared with the model's range by HasYearsBefore and HasYearsAfter; a value
		/// of zero or less counts as unset.
		/// </summary>
		private int m_FirstYear;

		private int m_LastYear;

		private bool m_ModifySessionYearRange;

		private bool m_IsSameSession;

		private bool m_FoundSpacing;

		private int m_IndentSpacing;

		private unsafe TCaseManager* m_CaseInformation;

		private unsafe TRiskSpecList* m_SpecList;

		private unsafe TMSProfileList* m_ProfileList;

		private unsafe TMatrixList* m_MatrixList;

		private Model m_Model;

		private Session m_Session;

		private int m_RowsInserted;

		private int m_PriorSessionRowCount;

		private int m_InsertPosition;

		public bool IsSameSession
		{
			[return: MarshalAs(UnmanagedType.U1)]
			get
			{
				return m_IsSameSession;
			}
			[param: MarshalAs(UnmanagedType.U1)]
			set
			{
				m_IsSameSession = value;
			}
		}

		public bool HasExtraData
		{
			[return: MarshalAs(UnmanagedType.U1)]
			get
			{
				// Yearly data counts only when it reaches outside the model's years. Definition
				// data, custom columns and risk rows are not part of this check.
				return m_MonthlyData.Count > 0 || m_DecData.Count > 0 || m_CategoryData.Count > 0 || m_CasesInfo != null || ((HasYearsBefore || HasYearsAfter) && HasYearlyData) || HasCdfData || HasMilestoneProfileData || HasDataTableData;
			}
		}

		public bool HasYearlyData
		{
			[return: MarshalAs(UnmanagedType.U1)]
			get
			{
				return m_YearlyData.Count > 0;
			}
		}

		public bool HasMonthlyData
		{
			[return: MarshalAs(UnmanagedType.U1)]
			get
			{
				return m_MonthlyData.Count > 0;
			}
		}

		public bool HasDecData
		{
			[return: MarshalAs(UnmanagedType.U1)]
			get
			{
				return m_DecData.Count > 0;
			}
		}

		public bool HasCategoryData
		{
			[return: MarshalAs(UnmanagedType.U1)]
			get
			{
				return m_CategoryData.Count > 0;
			}
		}

		public int FirstMonthlyYear
		{
			get
			{
				// Years outside 1940–2150 give 0, so callers get 0 when no valid monthly year has
				// been recorded.
				if (m_MonthlyFirstYear >= 1940 && m_MonthlyFirstYear <= 2150)
				{
					GC.KeepAlive(this);
					return m_MonthlyFirstYear;
				}
				GC.KeepAlive(this);
				return 0;
			}
		}

		public int LastMonthlyYear
		{
			get
			{
				if (m_MonthlyLastYear >= 1940 && m_MonthlyLastYear <= 2150)
				{
					GC.KeepAlive(this);
					return m_MonthlyLastYear;
				}
				GC.KeepAlive(this);
				return 0;
			}
		}

		public bool HasYearsBefore
		{
			[return: MarshalAs(UnmanagedType.U1)]
			get
			{
				// True when either the collected first year or the cases' first year is positive
				// and earlier than the model's FirstYear; e.g. model first year 2020 with
				// m_FirstYear 2018 gives true, and m_FirstYear 0 with no cases gives false.
				if ((m_FirstYear <= 0 || m_FirstYear >= m_Model.Properties.FirstYear) && (m_CasesInfo == null || m_CasesInfo.CaseFirstYear <= 0 || m_CasesInfo.CaseFirstYear >= m_Model.Properties.FirstYear))
				{
					return false;
				}
				return true;
			}
		}

		public bool HasYearsAfter
		{
			[return: MarshalAs(UnmanagedType.U1)]
			get
			{
				// The mirror of HasYearsBefore: true when a positive last year, from the collected
				// data or from the cases, lies after the model's LastYear.
				if ((m_LastYear <= 0 || m_LastYear <= m_Model.Properties.LastYear) && (m_CasesInfo == null || m_CasesInfo.CaseLastYear <= 0 || m_CasesInfo.CaseLastYear <= m_Model.Properties.LastYear))
				{
					return false;
				}
				return true;
			}
		}

		public bool FoundSpacing
		{
			[return: MarshalAs(UnmanagedType.U1)]
			get
			{
				return m_FoundSpacing;
			}
			[param: MarshalAs(UnmanagedType.U1)]
			set
			{
				m_FoundSpacing = value;
			}
		}

		public int IndentSpacing
		{
			get
			{
				return m_IndentSpacing;
			}
			set
			{
				m_IndentSpacing = value;
			}
		}

		public int FirstYear
		{
			get
			{
				return m_FirstYear;
			}
			set
			{
				m_FirstYear = value;
			}
		}

		public int LastYear
		{
			get
			{
				return m_LastYear;
			}
			set
			{
				m_LastYear = value;
			}
		}

		public CasesInfo CasesInformation
		{
			get
			{
				return m_CasesInfo;
			}
			set
			{
				m_CasesInfo = value;
			}
		}

		public List<CustomColumnInfo> CustomColumnInformation => m_CustomColumns;

		public List<CategoryDataPoint> CategoryData => m_CategoryData;

		public List<DecDataPoint> DecData => m_DecData;

		public List<int> RiskRows => m_RiskRows;

		public List<YearlyDataPoint> YearlyData => m_YearlyData;

		public List<MonthlyDataPoint> MonthlyData => m_MonthlyData;

		public List<MilestoneProfileInfo> MilestoneProfileInformation => m_MilestoneProfiles;

		public List<CdfInfo> CdfInformation => m_Cdfs;

		public List<DataTableInfo> DataTableInformation => m_DataTables;

		public List<DefinitionDataPoint> DefinitionData => m_DefinitionData;

		/// <summary>
		/// RowsInserted, PriorSessionRowCount and InsertPosition are plain stored values; nothing
		/// in this class reads or derives them.
		/// </summary>
		public int RowsInserted
		{
			get
			{
				return m_RowsInserted;
			}
			set
			{
				m_RowsInserted = value;
			}
		}

		public int PriorSessionRowCount
		{
			get
			{
				return m_PriorSessionRowCount;
			}
			set
			{
				m_PriorSessionRowCount = value;
			}
		}

		public int InsertPosition
		{
			get
			{
				return m_InsertPosition;
			}
			set
			{
				m_InsertPosition = value;
			}
		}

		public bool PasteMonthlyValues
		{
			[return: MarshalAs(UnmanagedType.U1)]
			get
			{
				return m_PasteMonthlyValues;
			}
			[param: MarshalAs(UnmanagedType.U1)]
			set
			{
				m_PasteMonthlyValues = value;
			}
		}

		public bool ModifySessionYearRange
		{
			[return: MarshalAs(UnmanagedType.U1)]
			get
			{
				return m_ModifySessionYearRange;
			}
			[param: MarshalAs(UnmanagedType.U1)]
			set
			{
				m_ModifySessionYearRange = value;
			}
		}

		public void AddMonthlyData(MonthlyDataPoint Data)
		{
			// The column index is converted to a year with the model's StartMonth, so m_Model must
			// already be set.
			int year = Module1.MonthToYear(Data.ColumnID, m_Model.Properties.StartMonth);
			// The range is widened only for years within 1940–2150; a point whose year falls
			// outside is still stored but leaves the range unchanged.
			if (year >= 1940 && year <= 2150)
			{
				// e.g. a recorded range of 2020–2024 and a point in 2026 move the last year to
				// 2026; a point in 2022 changes nothing.
				if (year > m_MonthlyLastYear)
				{
					m_MonthlyLastYear = year;
				}
				if (year < m_MonthlyFirstYear)
				{
					m_MonthlyFirstYear = year;
				}
			}
			m_MonthlyData.Add(Data);
			// Keeps this instance reachable until the list update has completed.
			GC.KeepAlive(this);
		}

		public void AddYearlyData(YearlyDataPoint Data)
		{
			m_YearlyData.Add(Data);
		}

		public void AddDecData(DecDataPoint Data)
		{
			m_DecData.Add(Data);
		}

		public void AddDefinitionData(DefinitionDataPoint Data)
		{
			m_DefinitionData.Add(Data);
		}

		public void AddCustomColumn(CustomColumnInfo ColumnInfo)
		{
			m_CustomColumns.Add(ColumnInfo);
		}

		/// <summary>
		/// Only the explicit-dispose path does any work; with disposing false nothing is released.
		/// </summary>
		protected virtual void Dispose([MarshalAs(UnmanagedType.U1)] bool disposing)
		{
			if (disposing)
			{
				old();
			}
		}

		public void Dispose()
		{
			Dispose(disposing: true);
			// The resources were handled by Dispose(true), so the finalizer is suppressed for this
			// instance.
			GC.SuppressFinalize(this);
		}
	}
}
