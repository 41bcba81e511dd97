using System;
using System.Collections.Generic;
using System.IO;
using WeldeMex.Aceit.AcesFile;
using WeldeMex.Aceit.Util;

namespace WeldeMex.Aceit.AceEngine
{
	public partial class AceRowClipboardHelper
	{
		/// <summary>
		/// The name the clipboard data is registered under, which differs from the version header
		/// written inside the data.
		/// </summary>
		public static string ClipboardFormat
		{
			get
			{
				return "ACE Row 1.0";
			}
		}

		private Session m_Session;

		private enum ClipboardLineType
			: int
		{
			Header,
			Fixed,
			Definition,
			RtfDefinition,
			Years,
			Cases,
			NextRow,
			EndOfClipboard,
			Dynamic,
			Title,
			Format,
			Category,
			DynamicInput
		}

		/// <summary>
		/// 		Keeps track of what type of line comes next. Setting this provides 
		///    context for text that comes before it. 
		/// </summary>
		private ClipboardLineType m_ClipboardLineType;
		/// <summary>
		/// Holds the line type that was active before the last change, so text can be read in the
		/// context of the section it follows.
		/// </summary>
		private ClipboardLineType m_PreviousClipboardLineType;

		/// <summary>
		/// 		Keep track of whether or not to include font information.
		/// </summary>
		private bool m_IncludeFont;

		/// <summary>
		/// 		Keep track of whether or not to use relative cost years.
		/// </summary>
		private bool m_UseRelativeYears;

		/// <summary>
		/// 	Keep track variables
		/// </summary>
		private Dictionary<int, VariableProperties> m_Variables;

		/// <summary>
		/// 	Keep track of the section Ids that were selected in the Ace Project Explorer that
		///     we want to be copying.
		/// </summary>
		private HashSet<string> m_SectionIds;

		/// <summary>
		/// 	Should summary sections be copied.
		/// </summary>
		private bool m_IncludeSummarySections;

		#region Constants

		/// <summary>
		/// the current version of the ACE Row Clipboard format
		/// </summary>
		private static string CurrentAceRowVersion
		{
			// The version header written into new clipboard data.
			get { return "ACEROW 1.9"; }
		}
		
       /// <summary>
		/// this is the version to maintain compatibility with ACE ver 8 SP1
		/// </summary>
		private static string Ace8SP1Version
		{
			// The older header, kept so data can still be read and written in the earlier format.
			get { return "ACEROW 1.8"; }
		}

		#endregion

		#region Section Constants

        /// <summary>
		/// The flag to indicate Title start
		/// </summary>
		private static string TitleSection
		{
			get { return "<Title>"; }
		}

		/// <summary>
		/// The flag to indicate Format start
		/// </summary>
		private static string FormatSection
		{
			get { return "<Format>"; }
		}

		/// <summary>
		/// The flag to indicate fixed cells start
		/// </summary>
		private static string FixedSection
		{
			get { return "<Fixed>"; }
		}

		/// <summary>
		/// The flag to indicate years start
		/// </summary>
		private static string YearsSection
		{
			get { return "<Years>"; }
		}

		/// <summary>
		/// The flag to indicate cases start
		/// </summary>
		private static string CasesSection
		{
			get { return "<Cases>"; }
		}

		/// <summary>
		/// The flag to indicate dynamic start
		/// </summary>
		private static string DynamicSection
		{
			get { return "<Dynamic>"; }
		}

		/// <summary>
		/// The flag to indicate category start
		/// </summary>
		private static string CategorySection
		{
			get { return "<Category>"; }
		}

		/// <summary>
		/// The flag to indicate dynamic inputs start
		/// </summary>
		private static string DynamicInputsSection
		{
			get { return "<DynamicInputs>"; }
		}
		
		#endregion

		#region Row Copying

		//------------------------------ Putting Rows on Clipboard ------------------------------------//

		private bool PutRowOnClipboard(Row Row, System.IO.StreamWriter ClipboardWriter, Dictionary<string, string> DefinitionKeywordMap)
		{
			// Each row is written as six sections in a fixed order: Fixed, Years, Cases, Dynamic,
			// Category, DynamicInputs. A reader depends on this order.
			ClipboardWriter.WriteLine("<Fixed>");
			// On the first failure the method stops, so the row is left with only part of its
			// sections.
			if (!PutFixedCells(Row, ClipboardWriter, DefinitionKeywordMap))
			{
				return false;
			}

			ClipboardWriter.WriteLine("<Years>");
			if (!PutYears(Row, ClipboardWriter, DefinitionKeywordMap))
			{
				return false;
			}

			ClipboardWriter.WriteLine("<Cases>");
			if (!PutCases(Row, ClipboardWriter, DefinitionKeywordMap))
			{
				return false;
			}

			ClipboardWriter.WriteLine("<Dynamic>");
			if (!PutDynamic(Row, ClipboardWriter, DefinitionKeywordMap))
			{
				return false;
			}

			ClipboardWriter.WriteLine("<Category>");
			if (!PutCategory(Row, ClipboardWriter, DefinitionKeywordMap))
			{
				return false;
			}

			ClipboardWriter.WriteLine("<DynamicInputs>");
			if (!PutDynamicInputs(Row, ClipboardWriter, DefinitionKeywordMap))
			{
				return false;
			}

			return true;
		}

		/// <summary>
		/// Moves the current type into the previous slot before setting the new one, so only one
		/// step of history is kept.
		/// </summary>
		private void SetClipboardLineType(ClipboardLineType LineType)
		{
			m_PreviousClipboardLineType = m_ClipboardLineType;
			m_ClipboardLineType = LineType;
		}

		private unsafe void SetRowFont(TItem* Item, int ColumnID, int FontID, bool IsSameSession)
		{
			// Font ids only make sense within the session they came from, so fonts are applied
			// only for pastes into the same session, when fonts are included, and only for column
			// 1.
			if (IsSameSession && Item != null && m_IncludeFont)
			{
				if (ColumnID == 1)
				{
					Module1.SetItemFont(Item, FontID);
				}
			}
			// Keeps this object alive across the native call that uses the item pointer.
			GC.KeepAlive((object)this);
		}

		private void SetRowFont(RowValues Row, int ColumnID, int FontID, bool IsSameSession)
		{
			if (IsSameSession && m_IncludeFont)
			{
				if (ColumnID == 1)
				{
					Row.RowFontID = FontID;
				}
			}
		}

		/// <summary>
		/// Collects a row's values while it is parsed; each Is...Set flag tells a real value apart
		/// from the default.
		/// </summary>
		private class RowValues
		{
			private int m_RowIndex = 0;
			private Dictionary<int, string> m_RowAttributes = new Dictionary<int, string>();
			private Dictionary<int, KeyValuePair<string, bool>> m_DocumentAttributes = new Dictionary<int, KeyValuePair<string, bool>>();
			private string m_WbsDescription = string.Empty;
			private bool m_IsWbsDescriptionSet = false;
			private string m_Code = string.Empty;
			private int m_RowFontID = 0;
			private bool m_IsRowFontIDSet = false;
			private int m_Indent = 0;
			private bool m_IsIndentSet = false;

			/// <summary>
			/// Constructor
			/// </summary>
			/// <param name="RowIndex"></param>
			/// <param name="Indent"></param>
			public RowValues(int RowIndex, int Indent)
			{
				m_RowIndex = RowIndex;
				m_Indent = Indent;
			}

			/// <summary>
			/// Row index
			/// </summary>
			public int Index
			{ get { return m_RowIndex; } }

			/// <summary>
			/// Row code
			/// </summary>
			public string Code
			{ get { return m_Code; } set { m_Code = value; } }

			/// <summary>
			/// Row WBS description
			/// </summary>
			public string WbsDescription
			{ get { return m_WbsDescription; } set { m_WbsDescription = value; m_IsWbsDescriptionSet = true; } }

			/// <summary>
			/// True if the WBS description is set
			/// </summary>
			public bool IsWbsDescriptionSet
			{ get { return m_IsWbsDescriptionSet; } }

			/// <summary>
			/// Row Font IO
			/// </summary>
			public int RowFontID
			{ get { return m_RowFontID; } set { m_RowFontID = value; m_IsRowFontIDSet = true; } }

			/// <summary>
			/// True if the row font Id is set
			/// </summary>
			public bool IsRowFontIDSet
			{ get { return m_IsRowFontIDSet; } }

			/// <summary>
			/// Row Indent
			/// </summary>
			public int Indent
			{ get { return m_Indent; } set { m_Indent = value; m_IsIndentSet = true; } }

			/// <summary>
			/// True if the indent is set
			/// </summary>
			public bool IsIndentSet
			{ get { return m_IsIndentSet; } }

			/// <summary>
			/// Gets an attribute
			/// </summary>
			/// <param name="ColID"></param>
			/// <returns></returns>
			public string GetAttribute(int ColID)
			{
				// A missing column gives an empty string, never an exception.
				if (m_RowAttributes.ContainsKey(ColID))
				{
					return m_RowAttributes[ColID];
				}
				return string.Empty;
			}

			/// <summary>
			/// Returns the row attributes
			/// </summary>
			/// <returns></returns>
			public Dictionary<int, string> GetAllAttributes()
			{
				return m_RowAttributes;
			}

			/// <summary>
			/// Returns the document dictionary
			/// </summary>
			/// <returns></returns>
			public Dictionary<int, KeyValuePair<string, bool>> GetAllDocuments()
			{
				return m_DocumentAttributes;
			}

			/// <summary>
			/// Sets the value of an attribute
			/// </summary>
			/// <param name="ColID"></param>
			/// <param name="Content"></param>
			public void SetAttribute(int ColID, string Content)
			{
				if (m_RowAttributes.ContainsKey(ColID) == false)
				{
					m_RowAttributes.Add(ColID, Content);
				}
				else
				{
					m_RowAttributes[ColID] = Content;
				}

				// Writing the id column also updates Code, so the two always stay the same.
				if (ColID == (int)TColumnIDs.c_ID)
				{
					m_Code = Content;
				}
			}

			/// <summary>
			/// Sets a document 
			/// </summary>
			/// <param name="ColID"></param>
			/// <param name="DocumentName"></param>
			/// <param name="IsAttached"></param>
			public void SetDocumentName(int ColID, string DocumentName, bool IsAttached)
			{
				// Adds a new document or replaces an existing one, so the last call for a column
				// wins.
				if (m_DocumentAttributes.ContainsKey(ColID) == false)
				{
					KeyValuePair<string, bool> documentDetails = new KeyValuePair<string, bool>(DocumentName, IsAttached);
					m_DocumentAttributes.Add(ColID, documentDetails);
				}
				else
				{
					KeyValuePair<string, bool> documentDetails = new KeyValuePair<string, bool>(DocumentName, IsAttached);
					m_DocumentAttributes[ColID] = documentDetails;
				}
			}
		}

		/// <summary>
		/// Tracks whether a variable was created by the paste and the unique id it is matched on.
		/// </summary>
		private class VariableProperties
		{
			public Boolean IsNewVariable;
			public string UniqueID;
			public VariableProperties(bool newVariable, string uniqueID)
			{
				IsNewVariable = newVariable;
				UniqueID = uniqueID;
			}
			public bool MatchUniqueId(string Id)
			{
				// An empty stored id never matches anything; the comparison is exact and
				// case-sensitive.
				if (!string.IsNullOrEmpty(UniqueID) && string.Compare(Id, UniqueID) == 0)
				{
					return true;
				}
				return false;
			}
		}

		public void SetIncludeSummarySections(bool Value)
		{
			m_IncludeSummarySections = Value;
		}

		public void SetSectionIds(HashSet<string> SectionIds)
		{
			m_SectionIds = SectionIds;
		}

		#endregion

		/// <summary>
		/// Both line types start at Fixed, because that is the first section written for each row.
		/// </summary>
		public AceRowClipboardHelper(Session Session)
		{
			m_Session = Session;
			m_ClipboardLineType = ClipboardLineType.Fixed;
			m_PreviousClipboardLineType = ClipboardLineType.Fixed;
		}

		#region Copying

		/// <summary>
		/// The values start at 1, so a zero value matches no mode.
		/// </summary>
		private enum ClipboardInsertMode
			: int
		{
			Overstrike = 1,
			Insert = 2,
			Default = 3
		}

		#endregion
	}
}
