/*
 * Loads every row of the SoftwareLanguages database table once, when the object is constructed,
 * and turns each row into a SoftwareLanguage object. The rows are indexed three ways: by id, by
 * DisplayName and by Name. The lookups read only these dictionaries. GetIdByName tries display
 * names first and then short names. GetById returns the stored object itself, or null for an
 * unknown id. GetSoftwareLanguageDispNames returns a freshly sorted copy of all display names.
 */
using System;
using System.Collections.Generic;
using System.Data;
using TPDotNetDll.Database;

namespace EvroRix
{
    /// <summary>
    /// Holds the fields of one SoftwareLanguage row; a new instance has zeros and empty strings
    /// until SetDictionaries fills it.
    /// </summary>
    public class SoftwareLanguage
    {
        /// <summary>
        /// Filled from the SoftwareLanguageId column; the property name is kept exactly as spelled.
        /// </summary>
        public int SoftwareLangaugeId { get; set; }
        public string Name { get; set; }
        public string EnglishName { get; set; }
        public string DisplayName { get; set; }
        public double QLevelFunction { get; set; }
        public int MaturityYear { get; set; }
        public double LanguageFunction_Design { get; set; }
        public double LanguageFunction_Code { get; set; }
        public double LanguageFunction_Test { get; set; }
        public double LanguageFunction_DataBaseCap { get; set; }
        public double LanguageFunction_MenuGen { get; set; }
        public double LanguageFunction_ScreenGen { get; set; }
        public double LanguageFunction_SQL { get; set; }
        public double LanguageFunction_ReportGen { get; set; }
        public double LanguageFunction_ClassLib { get; set; }
        public double LanguageFunction_GraphicCap { get; set; }
        public double LanguageFunction_OtherGen { get; set; }
        public double FPAdjustment_Design { get; set; }
        public double FPAdjustment_Code { get; set; }
        public double FPAdjustment_Test { get; set; }
        public double CosmicFPAdjustment_Design { get; set; }
        public double CosmicFPAdjustment_Code { get; set; }
        public double CosmicFPAdjustment_Test { get; set; }

        public SoftwareLanguage()
        {
            SoftwareLangaugeId = 0;
            Name = string.Empty;
            EnglishName = string.Empty;
            DisplayName = string.Empty;
            QLevelFunction = 0;
            MaturityYear = 0;
            LanguageFunction_Design = 0;
            LanguageFunction_Code = 0;
            LanguageFunction_Test = 0;
            LanguageFunction_DataBaseCap = 0;
            LanguageFunction_MenuGen = 0;
            LanguageFunction_ScreenGen = 0;
            LanguageFunction_SQL = 0;
            LanguageFunction_ReportGen = 0;
            LanguageFunction_ClassLib = 0;
            LanguageFunction_GraphicCap = 0;
            LanguageFunction_OtherGen = 0;
            FPAdjustment_Design = 0;
            FPAdjustment_Code = 0;
            FPAdjustment_Test = 0;
            CosmicFPAdjustment_Design = 0;
            CosmicFPAdjustment_Code = 0;
            CosmicFPAdjustment_Test = 0;
        }
    }

    public class SoftwareLanguages
    {
        /// <summary>
        /// Owns the SoftwareLanguage instances, keyed by their id.
        /// </summary>
        private Dictionary<int, SoftwareLanguage> m_softwareLanguageDict;
        /// <summary>
        /// Maps each DisplayName to its id; GetIdByName checks this map first.
        /// </summary>
        private Dictionary<string, int> m_displayNameToIdDict;
        /// <summary>
        /// Maps each Name to its id; GetIdByName checks this map only when no display name matched.
        /// </summary>
        private Dictionary<string, int> m_shortNameToIdDict;

        /// <summary>
        /// The database is read right here, so a constructed instance already holds the full table.
        /// </summary>
        public SoftwareLanguages(Connections connections)
        {
            SetDefaultValues(connections);
        }

        private void SetDefaultValues(Connections connections)
        {
            m_softwareLanguageDict = new Dictionary<int, SoftwareLanguage>();
            m_displayNameToIdDict = new Dictionary<string, int>();
            m_shortNameToIdDict = new Dictionary<string, int>();

            DataTable dataTable = new DataTable();
            string sql = "SELECT * FROM SoftwareLanguages";
            dataTable = Recordset.ReadDataTable(connections.Connection, sql);

            // Declaring SoftwareLanguageId as the primary key makes the table reject duplicate ids
            // before the dictionaries are built.
            dataTable.PrimaryKey = new[] { dataTable.Columns["SoftwareLanguageId"] };

            SetDictionaries(dataTable);
        }

        private void SetDictionaries(DataTable softwareLanguagesDatatable)
        {
            // A null table leaves the dictionaries empty, so every lookup then misses.
            if (softwareLanguagesDatatable == null)
                return;

            // Clearing first means a repeat call rebuilds the dictionaries instead of merging into
            // them.
            m_softwareLanguageDict.Clear();
            m_displayNameToIdDict.Clear();
            m_shortNameToIdDict.Clear();

            foreach (DataRow row in softwareLanguagesDatatable.Rows)
            {
                SoftwareLanguage softwareLanguage = new SoftwareLanguage();

                softwareLanguage.SoftwareLangaugeId = Convert.ToInt32(row["SoftwareLanguageId"]);
                softwareLanguage.Name = row["Name"].ToString();
                softwareLanguage.EnglishName = row["EnglishName"].ToString();
                softwareLanguage.DisplayName = row["DisplayName"].ToString();
                softwareLanguage.QLevelFunction = Convert.ToDouble(row["QLevelFunction"]);
                softwareLanguage.MaturityYear = Convert.ToInt32(row["MaturityYear"]);
                softwareLanguage.LanguageFunction_Design = Convert.ToDouble(row["LanguageFunction_Design"]);
                softwareLanguage.LanguageFunction_Code = Convert.ToDouble(row["LanguageFunction_Code"]);
                softwareLanguage.LanguageFunction_Test = Convert.ToDouble(row["LanguageFunction_Test"]);
                softwareLanguage.LanguageFunction_DataBaseCap = Convert.ToDouble(row["LanguageFunction_DataBaseCap"]);
                softwareLanguage.LanguageFunction_MenuGen = Convert.ToDouble(row["LanguageFunction_MenuGen"]);
                softwareLanguage.LanguageFunction_ScreenGen = Convert.ToDouble(row["LanguageFunction_ScreenGen"]);
                softwareLanguage.LanguageFunction_SQL = Convert.ToDouble(row["LanguageFunction_SQL"]);
                softwareLanguage.LanguageFunction_ReportGen = Convert.ToDouble(row["LanguageFunction_ReportGen"]);
                softwareLanguage.LanguageFunction_ClassLib = Convert.ToDouble(row["LanguageFunction_ClassLib"]);
                softwareLanguage.LanguageFunction_GraphicCap = Convert.ToDouble(row["LanguageFunction_GraphicCap"]);
                softwareLanguage.LanguageFunction_OtherGen = Convert.ToDouble(row["LanguageFunction_OtherGen"]);
                softwareLanguage.FPAdjustment_Design = Convert.ToDouble(row["FPAdjustment_Design"]);
                softwareLanguage.FPAdjustment_Code = Convert.ToDouble(row["FPAdjustment_Code"]);
                softwareLanguage.FPAdjustment_Test = Convert.ToDouble(row["FPAdjustment_Test"]);
                softwareLanguage.CosmicFPAdjustment_Design = Convert.ToDouble(row["CosmicFPAdjustment_Design"]);
                softwareLanguage.CosmicFPAdjustment_Code = Convert.ToDouble(row["CosmicFPAdjustment_Code"]);
                softwareLanguage.CosmicFPAdjustment_Test = Convert.ToDouble(row["CosmicFPAdjustment_Test"]);

                // The row with id 0 is always labelled Undefined, whatever names it has in the
                // table, so GetIdByName("Undefined") returns 0.
                if (softwareLanguage.SoftwareLangaugeId == 0)
                {
                    softwareLanguage.Name = "Undefined";
                    softwareLanguage.EnglishName = "Undefined";
                    softwareLanguage.DisplayName = "Undefined";
                }

                // Dictionary.Add throws on a repeated key, so two rows with the same DisplayName
                // or the same Name stop loading at the second one.
                m_softwareLanguageDict.Add(softwareLanguage.SoftwareLangaugeId, softwareLanguage);
                m_displayNameToIdDict.Add(softwareLanguage.DisplayName, softwareLanguage.SoftwareLangaugeId);
                m_shortNameToIdDict.Add(softwareLanguage.Name, softwareLanguage.SoftwareLangaugeId);
            }
        }

        /// <summary>
        /// Display names take priority. If "Basic" is the display name of id 5 and the short name
        /// of id 7, the result is 5. A name that matches neither map returns the invalid-language
        /// id.
        /// </summary>
        public int GetIdByName(string name)
        {
            if (m_displayNameToIdDict.ContainsKey(name))
                return m_displayNameToIdDict[name];

            if (m_shortNameToIdDict.ContainsKey(name))
                return m_shortNameToIdDict[name];

            return GlobalDefinitions.INVALID_SOFTWARELANGUAGE_ID;
        }

        /// <summary>
        /// Builds a new list on each call, so callers may change it freely. Sort uses the default
        /// string comparer, which follows the current culture.
        /// </summary>
        public List<string> GetSoftwareLanguageDispNames()
        {
            List<string> strList = new List<string>();

            foreach (KeyValuePair<int, SoftwareLanguage> kvp in m_softwareLanguageDict)
            {
                strList.Add(kvp.Value.DisplayName);
            }

            strList.Sort();

            return strList;
        }

        /// <summary>
        /// Returns the shared stored instance, so changes made by a caller are seen by every later
        /// lookup.
        /// </summary>
        public SoftwareLanguage GetById(int softwareLanguageId)
        {
            if (m_softwareLanguageDict.ContainsKey(softwareLanguageId))
                return m_softwareLanguageDict[softwareLanguageId];

            return null;
        }
    }
}
