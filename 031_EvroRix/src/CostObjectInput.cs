/*
 * Holds the attributes of one cost object input, moves them to and from XML, and keeps a keyed,
 * ordered collection of such inputs. CostObjectInput.FromXML reads each child value and hands the
 * nested UserValue and Calculators nodes to their own FromXML. For currency data types it rewrites
 * the country to a known country id and adjusts the units to that country.
 * CostObjectInputs.FromXML builds an input for each CostObjectInput node, keeps only the visible
 * ones, fills in a missing base year and short name, and keys the inputs by short name. ToXML
 * writes them back in insertion order through each input's ToXML.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Collections.Specialized;
using System.Xml;
using System.Security.Cryptography;
using System.Windows.Forms;
using System.Globalization;

namespace EvroRix
{
    public class CostObjectInput
    {
        private string m_name = "";
        private string m_shortName = "";
        private string m_dataType = "";
        private string m_units = "";
        private bool m_inherited = false;
        private bool m_riskInput = false;
        private bool m_applyRisk = false;
        private bool m_riskAutoCalc = false;
        private bool m_calibrated = false;
        private double m_optimisticValue = 0;
        private double m_pessimisticValue = 0;
        private string m_country = "";
        /// <summary>
        /// DateTime.MinValue marks an unset base year; CostObjectInputs.FromXML replaces it with
        /// the current time for currency inputs.
        /// </summary>
        private DateTime m_economicBaseYear = DateTime.MinValue;
        private InputUserValue m_userValue = new InputUserValue();
        private bool m_visibleFlag = false;
        /// <summary>
        /// Unlike the other text fields, this starts as null rather than an empty string.
        /// </summary>
        private string m_notes = null;
        private Calculators m_calculators = new Calculators();

        public string Name { get { return m_name; } set { m_name = value; } }
        public string ShortName { get { return m_shortName; } set { m_shortName = value; } }
        public string DataType { get { return m_dataType; } set { m_dataType = value; } }
        public string Units { get { return m_units; } set { m_units = value; } }
        public bool Inherited { get { return m_inherited; } set { m_inherited = value; } }
        public bool RiskInput { get { return m_riskInput; } set { m_riskInput = value; } }
        public bool ApplyRisk { get { return m_applyRisk; } set { m_applyRisk = value; } }
        public bool RiskAutoCalc { get { return m_riskAutoCalc; } set { m_riskAutoCalc = value; } }
        public bool Calibrated { get { return m_calibrated; } set { m_calibrated = value; } }
        public double OptimisticValue { get { return m_optimisticValue; } set { m_optimisticValue = value; } }
        public double PessimisticValue { get { return m_pessimisticValue; } set { m_pessimisticValue = value; } }
        public string Country { get { return m_country; } set { m_country = value; } }
        public DateTime EconomicBaseYear { get { return m_economicBaseYear; } set { m_economicBaseYear = value; } }
        public InputUserValue UserValue { get { return m_userValue; } set { m_userValue = value; } }
        public string Notes { get { return m_notes; } set { m_notes = value; } }
        public bool VisibleFlag { get { return m_visibleFlag; } set { m_visibleFlag = value; } }
        public Calculators Calculators { get { return m_calculators; } set { m_calculators = value; } }

        public void FromXML(XmlNode inputNode)
        {
            if (inputNode == null)
                return;

            // A separator keeps every default, including VisibleFlag false, so
            // CostObjectInputs.FromXML drops it.
            if (GlobalDefinitions.GetNodeBooleanValueFromPath(inputNode, "IsSeparator"))
            {
                return;
            }

            m_name = GlobalDefinitions.GetNodeTextValueFromPath(inputNode, "Name");
            m_shortName = GlobalDefinitions.GetNodeTextValueFromPath(inputNode, "ShortName");
            m_dataType = GlobalDefinitions.GetNodeTextValueFromPath(inputNode, "DataType");
            m_units = GlobalDefinitions.GetNodeTextValueFromPath(inputNode, "Units");
            m_inherited = GlobalDefinitions.GetNodeBooleanValueFromPath(inputNode, "Inherited");
            m_riskInput = GlobalDefinitions.GetNodeBooleanValueFromPath(inputNode, "RiskInput");
            m_applyRisk = GlobalDefinitions.GetNodeBooleanValueFromPath(inputNode, "ApplyRisk");
            m_riskAutoCalc = GlobalDefinitions.GetNodeBooleanValueFromPath(inputNode, "RiskAutoCalc");
            m_optimisticValue = GlobalDefinitions.GetNodeDoubleValueFromPath(inputNode, "OptimisticValue");
            m_pessimisticValue = GlobalDefinitions.GetNodeDoubleValueFromPath(inputNode, "PessimisticValue");
            m_calibrated = GlobalDefinitions.GetNodeBooleanValueFromPath(inputNode, "Calibrated");
            m_country = GlobalDefinitions.GetNodeTextValueFromPath(inputNode, "Country");
            m_economicBaseYear = GlobalDefinitions.GetNodeDateValueFromPath(inputNode, "EconomicBaseYear");
            m_visibleFlag = GlobalDefinitions.GetNodeBooleanValueFromPath(inputNode, "VisibleFlag");

            // When the node is absent, the null passed in makes InputUserValue.FromXML return
            // without changes, so the user value keeps its defaults.
            XmlNode userValueNode = inputNode.SelectSingleNode("UserValue");
            m_userValue.FromXML(userValueNode);

            m_notes = GlobalDefinitions.GetNodeTextValueFromPath(inputNode, "Notes");

			// For currency inputs the stored country becomes the id of a workspace country,
			// falling back to the project's default country. The units are then passed through
			// GetAdjustCurrencyUnit with that country's code, so the saved units follow the chosen
			// country.
			if (ApplicationSpace.Workspace.DataTypes.IsCurrency(m_dataType))
			{
				// Empty or non-numeric text is treated the same as an unknown country id.
				Country c = null;
				int countryId;
				if (int.TryParse(m_country, out countryId))
				{
					c = ApplicationSpace.Workspace.Countries.GetCountry(countryId);
				}
				if (c == null)
				{
					c = ApplicationSpace.Workspace.Countries.GetCountry(ApplicationSpace.Workspace.Project.DefaultCountryCode);
				}
				// The id is written back in invariant form, so ToXML saves a plain numeric id: an
				// input of " 12" that matches a country is saved as "12".
				m_country = c.CountryId.ToString(CultureInfo.InvariantCulture);
				m_units = ApplicationSpace.Workspace.GetAdjustCurrencyUnit(m_units, c.CountryCode);
			}

            XmlNode calcNode = inputNode.SelectSingleNode("Calculators");
            m_calculators.FromXML(calcNode);
        }

        /// <summary>
        /// No IsSeparator element is written, so anything saved here reads back as a normal input.
        /// </summary>
        public void ToXML(XmlWriter writer)
        {
            if (writer == null)
                return;

            // The element name matches what CostObjectInputs.FromXML selects, so a saved
            // collection can be read back.
            writer.WriteStartElement("CostObjectInput");

            GlobalDefinitions.WriteXMLElementValue(writer, "Name", m_name);
            GlobalDefinitions.WriteXMLElementValue(writer, "ShortName", m_shortName);
            GlobalDefinitions.WriteXMLElementValue(writer, "DataType", m_dataType);
            GlobalDefinitions.WriteXMLElementValue(writer, "Units", m_units);
            GlobalDefinitions.WriteXMLElementValue(writer, "Inherited", m_inherited);
            GlobalDefinitions.WriteXMLElementValue(writer, "RiskInput", m_riskInput);
            GlobalDefinitions.WriteXMLElementValue(writer, "ApplyRisk", m_applyRisk);
            GlobalDefinitions.WriteXMLElementValue(writer, "RiskAutoCalc", m_riskAutoCalc);
            GlobalDefinitions.WriteXMLElementValue(writer, "OptimisticValue", m_optimisticValue);
            GlobalDefinitions.WriteXMLElementValue(writer, "PessimisticValue", m_pessimisticValue);
            GlobalDefinitions.WriteXMLElementValue(writer, "Country", m_country);
            GlobalDefinitions.WriteXMLElementValue(writer, "EconomicBaseYear", m_economicBaseYear);
            GlobalDefinitions.WriteXMLElementValue(writer, "VisibleFlag", m_visibleFlag);
            GlobalDefinitions.WriteXMLElementValue(writer, "Calibrated", m_calibrated);

            m_userValue.ToXML(writer);
            
            GlobalDefinitions.WriteXMLElementValue(writer, "Notes", m_notes);
            
            m_calculators.ToXML(writer);

            writer.WriteEndElement();
        }
    }

    /// <summary>
    /// Keys are short names and values are CostObjectInput objects; OrderedDictionary keeps
    /// insertion order, so ToXML saves inputs in the order they were read or added.
    /// </summary>
    public class CostObjectInputs : OrderedDictionary
    {
        /// <summary>
        /// Adds to whatever the collection already holds, without clearing it first. A second
        /// visible input with the same short name makes OrderedDictionary.Add throw an
        /// ArgumentException, and the remaining nodes are not read.
        /// </summary>
        public void FromXML(XmlNode inputsNode)
        {
            if (inputsNode == null)
                return;

            XmlNodeList inputNodes = inputsNode.SelectNodes("CostObjectInput");
            foreach (XmlNode inputNode in inputNodes)
            {
                CostObjectInput coInput = new CostObjectInput();
                coInput.FromXML(inputNode);
                if (coInput.VisibleFlag)
                {
                    // Only currency inputs get a default base year; the current date and time are
                    // used, so the saved value depends on when the file was loaded.
                    if (coInput.EconomicBaseYear == DateTime.MinValue && ApplicationSpace.Workspace.DataTypes.IsCurrency(coInput.DataType))
                    {
                        coInput.EconomicBaseYear = System.DateTime.Now;
                    }
                    // An input with neither a short name nor a name is skipped, since it would
                    // have no key.
                    if (coInput.ShortName == "" && coInput.Name != "")
                    {
                        coInput.ShortName = coInput.Name;
                    }
                    if (coInput.ShortName != "")
                    {
                        this.Add(coInput.ShortName, coInput);
                    }
                }
            }
        }
        
        public void ToXML(XmlWriter writer)
        {
            if (writer == null)
                return;

            writer.WriteStartElement("CostObjectInputs");

            IDictionaryEnumerator inputEnum = GetEnumerator();
            while (inputEnum.MoveNext())
            {
                // FromXML adds only CostObjectInput objects; any other value type would make this
                // cast throw InvalidCastException.
                CostObjectInput input = (CostObjectInput)inputEnum.Value;
                input.ToXML(writer);
            }

            writer.WriteEndElement();
        }

        /// <summary>
        /// Removes by the same key FromXML uses; the Name branch covers inputs with an empty short
        /// name, and removing an absent key leaves the collection unchanged.
        /// </summary>
        public void Delete(CostObjectInput input)
        {
            if (input.ShortName != "")
            {
                Remove(input.ShortName);
            }
            else
            {
                Remove(input.Name);
            }
        }
    }
}
