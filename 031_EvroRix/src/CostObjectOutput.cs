/*
 * Holds the outputs of a cost object, each with its calculated value, and moves them to and from
 * XML. CalculatedValue stores a total as text plus optional per-period values and renders them as
 * one display string. CostObjectOutput reads and writes an output's attributes, normalizes the
 * country and units of currency outputs, and passes its CalculatedValue node to CalculatedValue.
 * CostObjectOutputs builds outputs from CostObjectOutput nodes, keeps the visible ones keyed by
 * short name, and writes them back in insertion order. The display and XML logic follow the input
 * classes, without a temporal scale or calculators.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Collections.Specialized;
using System.Linq;
using System.Xml;
using System.Globalization;

namespace EvroRix
{
    public class CalculatedValue
    {
        private string m_algorithm = "";
        /// <summary>
        /// Kept as text because its meaning depends on the output's data type: a date, free text, a
        /// selection key or a number.
        /// </summary>
        private string m_total = "";
        private DateTime m_firstPeriod = DateTime.MinValue;
        private List<double> m_temporalDataValues = new List<double>();

        /// <summary>
        /// Clears the existing list in place rather than replacing it.
        /// </summary>
        public void SetDefaultValues()
        {
            m_algorithm = "";
            m_total = "";
            m_firstPeriod = DateTime.MinValue;
            m_temporalDataValues.Clear();
        }

        public string Algorithm { get { return m_algorithm; } set { m_algorithm = value; } }
        public string Total { get { return m_total; } set { m_total = value; } }
        public DateTime FirstPeriod { get { return m_firstPeriod; } set { m_firstPeriod = value; } }
        public List<Double> TemporalDataValues { get { return m_temporalDataValues; } set { m_temporalDataValues = value; } }

        /// <summary>
        /// Without per-period values, the total is shown according to the output's data type; with
        /// them, the result is the algorithm, the total and each period value joined by semicolons.
        /// Example: algorithm "A", total "1,000" and values 400 and 600 give "A;1000;400;600",
        /// because NumberStyles.Any with the invariant culture accepts the comma as a group
        /// separator.
        /// </summary>
        public string GenerateCalculatedTotalWithTemporalDataString(CostObject co, CostObjectOutput coOutput)
        {
            string valueString = "";

            if (m_temporalDataValues.Count == 0)
            {
                // Data types are compared ignoring case, so "date" and "DATE" take this branch
                // too.
                if (string.Compare(coOutput.DataType, "Date", true) == 0)
                {
                    return GlobalDefinitions.ConvertDateString(m_total, CultureInfo.CurrentCulture);
                }
                else if (string.Compare(coOutput.DataType, "Text", true) == 0)
                {
                    return m_total;
                }
                else if (string.Compare(coOutput.DataType, "SelectionItem", true) == 0)
                {
                    // Selection values are looked up through the definition named by the cost
                    // object, then through the output definition with this short name; a missing
                    // definition, output definition or item returns the raw total instead of a
                    // display name.
                    CostObjectDefinition def = ApplicationSpace.Workspace.CostObjectDefinitions.GetCostObjectDefinitionByShortName(co.DefinitionName);
                    if (def == null)
                        return m_total;
                    CostObjectOutputDefinition input = ApplicationSpace.Workspace.CostObjectOutputDefinitions.GetCostObjectOutputDefinition(def.CostObjectDefinitionId, coOutput.ShortName);
                    if (input == null)
                        return m_total;
                    string selectionListId = input.SelectionListId;
                    // An output definition without its own list id uses its definition id as the
                    // list id.
                    if (string.IsNullOrWhiteSpace(selectionListId))
                    {
                        selectionListId = input.CostObjectOutputDefinitionId;
                    }
                    DataItemSelection selection = ApplicationSpace.Workspace.DataItemSelections.GetDataItemSelection(selectionListId, m_total);
                    if (selection == null)
                        return m_total;
                    return selection.DisplayName;
                }
                else
                {
                    double inputTotal;
                    // Other data types are normalized to round-trip invariant text, so "2.50"
                    // becomes "2.5"; text that is not a number comes back unchanged.
                    if (Double.TryParse(m_total, NumberStyles.Any, CultureInfo.InvariantCulture, out inputTotal))
                    {
                        return inputTotal.ToString("R", CultureInfo.InvariantCulture);
                    }
                    return m_total;
                }
            }
            else
            {
                // There is no temporal scale here, so the string always begins with the algorithm,
                // even when the algorithm is "Custom".
                valueString = m_algorithm;
                List<string> dataValuesString = new List<string>();
                foreach (Double value in m_temporalDataValues)
                {
                    dataValuesString.Add(value.ToString("R", CultureInfo.InvariantCulture));
                }
                double valueAsDouble = 0;
                // The total is parsed with the invariant culture here. If it fails, only the
                // algorithm name is returned.
                if (Double.TryParse(m_total, NumberStyles.Any, CultureInfo.InvariantCulture, out valueAsDouble))
                {
                    valueString += ";" + valueAsDouble.ToString("R", CultureInfo.InvariantCulture) + ";";
                    valueString += string.Join(";", dataValuesString.ToArray());
                }
            }
            return valueString;
        }

        /// <summary>
        /// A null node leaves the current values untouched; otherwise everything is reset first and
        /// then overwritten from the node.
        /// </summary>
        public void FromXML(XmlNode calculatedValueNode)
        {
            if (calculatedValueNode == null)
                return;

            SetDefaultValues();

            m_algorithm = GlobalDefinitions.GetNodeTextValueFromPath(calculatedValueNode, "Algorithm");
            m_total = GlobalDefinitions.GetNodeTextValueFromPath(calculatedValueNode, "Total");
            m_firstPeriod = GlobalDefinitions.GetNodeDateValueFromPath(calculatedValueNode, "FirstPeriod");

            // The list read from the node replaces the one cleared by SetDefaultValues.
            m_temporalDataValues = GlobalDefinitions.GetTemporalDataValues(calculatedValueNode);
        }

        public void ToXML(XmlWriter writer)
        {
            if (writer == null)
                return;

            // The element name matches what CostObjectOutput.FromXML selects.
            writer.WriteStartElement("CalculatedValue");

            GlobalDefinitions.WriteXMLElementValue(writer, "Algorithm", m_algorithm);
            GlobalDefinitions.WriteXMLElementValue(writer, "Total", m_total);
            GlobalDefinitions.WriteXMLElementValue(writer, "FirstPeriod", m_firstPeriod);

            GlobalDefinitions.WriteTemporalDataValues(writer, m_temporalDataValues);

            writer.WriteEndElement();
        }
    }

    public class CostObjectOutput
    {
        private string m_name = "";
        private string m_shortName = "";
        private string m_dataType = "";
        private string m_units = "";
        /// <summary>
        /// DateTime.MinValue marks an unset output year; CostObjectOutputs.FromXML replaces it with
        /// the current time for currency outputs.
        /// </summary>
        private DateTime m_outputYear = DateTime.MinValue;
        private string m_country = "";
        private bool m_visibleFlag = false;
        private CalculatedValue m_calculatedValue = new CalculatedValue();

        public string Name { get { return m_name; } set { m_name = value; } }
        public string ShortName { get { return m_shortName; } set { m_shortName = value; } }
        public string DataType { get { return m_dataType; } set { m_dataType = value; } }
        public string Units { get { return m_units; } set { m_units = value; } }
        public DateTime OutputYear { get { return m_outputYear; } set { m_outputYear = value; } }
        public string Country { get { return m_country; } set { m_country = value; } }
        public bool VisibleFlag { get { return m_visibleFlag; } set { m_visibleFlag = value; } }
        public CalculatedValue CalculatedValue { get { return m_calculatedValue; } set { m_calculatedValue = value; } }
        
        public void FromXML(XmlNode outputNode)
        {
            if (outputNode == null)
                return;

            // A separator keeps every default, including VisibleFlag false, so
            // CostObjectOutputs.FromXML drops it, and its calculated value is never read.
            if (GlobalDefinitions.GetNodeBooleanValueFromPath(outputNode, "IsSeparator"))
            {
                return;
            }

            m_name = GlobalDefinitions.GetNodeTextValueFromPath(outputNode, "Name");
            m_shortName = GlobalDefinitions.GetNodeTextValueFromPath(outputNode, "ShortName");
            m_dataType = GlobalDefinitions.GetNodeTextValueFromPath(outputNode, "DataType");
            m_units = GlobalDefinitions.GetNodeTextValueFromPath(outputNode, "Units");
            m_outputYear = GlobalDefinitions.GetNodeDateValueFromPath(outputNode, "OutputYear");
            m_country = GlobalDefinitions.GetNodeTextValueFromPath(outputNode, "Country");
            m_visibleFlag = GlobalDefinitions.GetNodeBooleanValueFromPath(outputNode, "VisibleFlag");

			if (ApplicationSpace.Workspace.DataTypes.IsCurrency(m_dataType))
			{
				// Empty or non-numeric country text is treated as an unknown country id.
				int countryId;
				// Parsing uses the invariant culture and integer style, so " 12" parses and a
				// matching country keeps id 12, while "1,2" or "" lead to the project's default
				// country.
				Country c = int.TryParse(m_country, NumberStyles.Integer, CultureInfo.InvariantCulture, out countryId) ? ApplicationSpace.Workspace.Countries.GetCountry(countryId) : null;
				if (c == null)
				{
					c = ApplicationSpace.Workspace.Countries.GetCountry(ApplicationSpace.Workspace.Project.DefaultCountryCode);
				}
				// The id is stored in invariant form, so the saved country is a plain numeric id
				// of a country that GetCountry returned; the units are then adjusted with that
				// country's code.
				m_country = c.CountryId.ToString(CultureInfo.InvariantCulture);
				m_units = ApplicationSpace.Workspace.GetAdjustCurrencyUnit(m_units, c.CountryCode);
			}

			// A missing CalculatedValue node leaves the calculated value at its defaults, because
			// CalculatedValue.FromXML returns on null.
			XmlNode calcValueNode = outputNode.SelectSingleNode("CalculatedValue");
            m_calculatedValue.FromXML(calcValueNode);
        }

        public void ToXML(XmlWriter writer)
        {
            if (writer == null)
                return;

            // The element name matches what CostObjectOutputs.FromXML selects; no IsSeparator
            // element is written.
            writer.WriteStartElement("CostObjectOutput");

			GlobalDefinitions.WriteXMLElementValue(writer, "Name", m_name);
            GlobalDefinitions.WriteXMLElementValue(writer, "ShortName", m_shortName);
			GlobalDefinitions.WriteXMLElementValue(writer, "DataType", m_dataType);
			GlobalDefinitions.WriteXMLElementValue(writer, "Units", m_units);
			GlobalDefinitions.WriteXMLElementValue(writer, "OutputYear", m_outputYear);
			GlobalDefinitions.WriteXMLElementValue(writer, "Country", m_country);
			GlobalDefinitions.WriteXMLElementValue(writer, "VisibleFlag", m_visibleFlag);

            m_calculatedValue.ToXML(writer);

            writer.WriteEndElement();
        }
    }

    /// <summary>
    /// Keys are short names and values are CostObjectOutput objects, kept in insertion order for
    /// ToXML.
    /// </summary>
    public class CostObjectOutputs : OrderedDictionary
    {
        /// <summary>
        /// Appends to the current contents. A repeated short name among visible outputs makes
        /// OrderedDictionary.Add throw an ArgumentException and stops reading.
        /// </summary>
        public void FromXML(XmlNode outputsNode)
        {
            if (outputsNode == null)
                return;

            XmlNodeList outputNodes = outputsNode.SelectNodes("CostObjectOutput");
            foreach (XmlNode outputNode in outputNodes)
            {
                CostObjectOutput coOutput = new CostObjectOutput();
                coOutput.FromXML(outputNode);
                if (coOutput.VisibleFlag)
                {
                    // Only currency outputs without a year get one, set to the time of loading.
                    if (coOutput.OutputYear == DateTime.MinValue && ApplicationSpace.Workspace.DataTypes.IsCurrency(coOutput.DataType))
                    {
                        coOutput.OutputYear = System.DateTime.Now;
                    }
                    // The short name falls back to the name; an output with neither has no key and
                    // is skipped.
                    if (coOutput.ShortName == "" && coOutput.Name != "")
                    {
                        coOutput.ShortName = coOutput.Name;
                    }
                    if (coOutput.ShortName != "")
                    {
                        this.Add(coOutput.ShortName, coOutput);
                    }
                }
            }
        }
        
        public void ToXML(XmlWriter writer)
        {
            if (writer == null)
                return;

            writer.WriteStartElement("CostObjectOutputs");

            IDictionaryEnumerator outputEnum = GetEnumerator();
            while (outputEnum.MoveNext())
            {
                CostObjectOutput output = (CostObjectOutput)outputEnum.Value;
                output.ToXML(writer);
            }

            writer.WriteEndElement();
        }

        /// <summary>
        /// Removes by short name, or by name when the short name is empty; an absent key leaves the
        /// collection unchanged.
        /// </summary>
        public void Delete(CostObjectOutput output)
        {
            if (output.ShortName != "")
            {
                Remove(output.ShortName);
            }
            else
            {
                Remove(output.Name);
            }
        }
    }

}
