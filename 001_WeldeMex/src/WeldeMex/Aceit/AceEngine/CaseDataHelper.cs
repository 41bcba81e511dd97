using System;
using WeldeMex.Aceit.AcesFile;
using WeldeMex.Aceit.Util;

namespace WeldeMex.Aceit.AceEngine
{
	public partial class CaseDataHelper
	{
		private Session m_Session;
		private unsafe TCalcEngine* m_CalcEngine;

		// These are used to create new columns.
		private int m_NextCaseNumber;

		/// <summary>
		/// Finds the first "Case N" title that is not already in use and moves the counter past it.
		/// </summary>
		private string GetNextCaseTitle()
		{
			// First determine if the title already exists.
			if ((m_Session != null) && m_Session.Cases.Find("Case " + m_NextCaseNumber) != null)
			{
				// Loop until finding an open case number.
				do
				{
					int next = ++m_NextCaseNumber;
				} while ((m_Session.Cases.Find("Case " + m_NextCaseNumber)) != null);
			}

			// The post-increment keeps the next call from proposing the same title again.
			string title = "Case " + m_NextCaseNumber++;
			return title;
		}

		/// <summary>
		/// Gets a default entry.
		/// </summary>
		/// <param name="ExternalCode"></param>
		/// <param name="Target"></param>
		/// <param name="Override"></param>
		/// <returns></returns>
		private CaseInputs.Entry GetNewEntry(string ExternalCode, int Target, string Override)
		{
			double value = 0.0;
			CaseConfiguration.InflationType inflationType = CaseConfiguration.InflationType.Default;
			CaseConfiguration.Units units = CaseConfiguration.Units.UseSessionSetting;
			int baseYear = 0;
			bool isRelative = false;
			// Reads the number, inflation type, units and base year from the text; the defaults
			// above remain where the text gives none.
			m_Session.Formatter.UnformatNumber(Override, ref value, ref inflationType, ref units, ref baseYear, ref isRelative);
			CaseInputs.Entry entry = new CaseInputs.Entry(ExternalCode, Target, value, CaseInputs.Entry.Type.Override);
			// The original text is kept alongside the parsed value.
			entry.Text = Override;
			entry.BaseYear = baseYear;
			entry.InflationType = inflationType;
			entry.Units = units;
			return entry;
		}

		/// <summary>
		/// Constructor. Initializes the internal AceCalc object for additional case importing.
		/// </summary>
		public unsafe CaseDataHelper(Session Session)
		{
			m_Session = Session;
			// A null session is allowed and leaves the calculation engine null.
			if (Session != null)
			{
				m_CalcEngine = Session.GetCalcEngine();
			}
			else
			{
				m_CalcEngine = null;
			}

			// Initialize local members.
			m_NextCaseNumber = 1;
		}

		/// <summary>
		/// A format not listed here gives back an empty collection without raising an error.
		/// </summary>
		public CaseDataCollection ImportCases(Session.ImportFormatEnum Format, System.IO.StreamReader FileReader)
		{
			CaseDataCollection caseData = new CaseDataCollection();
			try
			{
				if (Format == Session.ImportFormatEnum.AES)
				{
					ImportAESData(FileReader, caseData);
				}
				else if (Format == Session.ImportFormatEnum.AEI)
				{
					ImportAEIData(FileReader, caseData);
				}
				else if (Format == Session.ImportFormatEnum.INPUTSXML)
				{
					ImportInputsXMLData(FileReader, caseData);
				}
			}
			catch (System.Exception ex)
			{
				// Any failure is re-thrown as a user-facing error; only the message is kept, not
				// the original exception.
				throw new UserException("Failed to import cases: " + ex.Message);
			}
			return caseData;
		}
	}
}
