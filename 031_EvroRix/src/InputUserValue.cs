/*
 * Holds the value a user entered for one cost object input: a total as text, an algorithm name, a
 * temporal scale, a first period and optional per-period values. CostObjectInput reads and writes
 * it through FromXML and ToXML under a UserValue element. GenerateTotalWithTemporalDataString
 * renders it as one display string. With no period values the string is formatted by the input's
 * data type; with period values it is built from semicolon-separated parts.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Xml;
using System.Globalization;

namespace EvroRix
{
    public class InputUserValue
    {
        private string m_algorithm = "";
        /// <summary>
        /// Used only as the leading part of the display string when the algorithm is Custom.
        /// </summary>
        private string m_temporalScale = "";
        private string m_total = "";
        private DateTime m_firstPeriod = DateTime.MinValue;
        /// <summary>
        /// Values for each period; when the list is empty, the total alone is displayed.
        /// </summary>
        private List<double> m_temporalDataValues = new List<double>();

        public void SetDefaultValues()
        {
            m_algorithm = "";
            m_temporalScale = "";
            m_total = "";
            m_firstPeriod = DateTime.MinValue;
            m_temporalDataValues.Clear();
        }

        public string Algorithm { get { return m_algorithm; } set { m_algorithm = value; } }
        public string TemporalScale { get { return m_temporalScale; } set { m_temporalScale = value; } }
        public string Total { get { return m_total; } set { m_total = value; } }
        public DateTime FirstPeriod { get { return m_firstPeriod; } set { m_firstPeriod = value; } }
        public List<Double> TemporalDataValues { get { return m_temporalDataValues; } set { m_temporalDataValues = value; } }

        /// <summary>
        /// Formats the same way as CalculatedValue.GenerateCalculatedTotalWithTemporalDataString,
        /// except that selection items are looked up among input definitions and a Custom algorithm
        /// is labelled by its temporal scale.
        /// </summary>
        public string GenerateTotalWithTemporalDataString(CostObject co, CostObjectInput coInput)
        {
            string valueString = "";

            if (m_temporalDataValues.Count == 0)
            {
                if (string.Compare(coInput.DataType, "Date", true) == 0)
                {
                    return GlobalDefinitions.ConvertDateString(m_total, CultureInfo.CurrentCulture);
                }
                else if (string.Compare(coInput.DataType, "Text", true) == 0)
                {
                    return m_total;
                }
                else if (string.Compare(coInput.DataType, "SelectionItem", true) == 0)
                {
                    // A missing definition, input definition or selection item returns the raw
                    // total.
                    CostObjectDefinition def = ApplicationSpace.Workspace.CostObjectDefinitions.GetCostObjectDefinitionByShortName(co.DefinitionName);
                    if (def == null)
                        return m_total;
                    CostObjectInputDefinition input = ApplicationSpace.Workspace.CostObjectInputDefinitions.GetCostObjectInputDefinition(def.CostObjectDefinitionId, coInput.ShortName);
                    if (input == null)
                        return m_total;
                    string selectionListId = input.SelectionListId;
                    // Without its own list id, the input definition's id serves as the selection
                    // list id.
                    if (string.IsNullOrWhiteSpace(selectionListId))
                    {
                        selectionListId = input.CostObjectInputDefinitionId;
                    }
                    DataItemSelection selection = ApplicationSpace.Workspace.DataItemSelections.GetDataItemSelection(selectionListId, m_total);
                    if (selection == null)
                        return m_total;
                    return selection.DisplayName;
                }
                else
                {
                    double inputTotal;
                    // For example, "2.50" becomes "2.5" and "1e3" becomes "1000"; non-numeric text
                    // is returned unchanged.
                    if (Double.TryParse(m_total, NumberStyles.Any, CultureInfo.InvariantCulture, out inputTotal))
                    {
                        return inputTotal.ToString("R", CultureInfo.InvariantCulture);
                    }
                    return m_total;
                }
            }
            else
            {
                // The algorithm is compared ignoring case: algorithm "custom", scale "S", total
                // "90" and values 30 and 60 give "S;90;30;60", while any other algorithm name
                // leads the string instead.
                if (string.Compare(m_algorithm, "Custom", true) == 0)
                    valueString = m_temporalScale;
                else
                    valueString = m_algorithm;
                List<string> dataValuesString = new List<string>();
                foreach (Double value in m_temporalDataValues)
                {
                    dataValuesString.Add(value.ToString("R", CultureInfo.InvariantCulture));
                }
                double valueAsDouble = 0;
                // As in the branch above, the total is parsed with the invariant culture. If it
                // does not parse, only the algorithm or scale name is returned, with no total and
                // no period values.
                if (Double.TryParse(m_total, NumberStyles.Any, CultureInfo.InvariantCulture, out valueAsDouble))
                {
                    valueString += ";" + valueAsDouble.ToString("R", CultureInfo.InvariantCulture) + ";";
                    valueString += string.Join(";", dataValuesString.ToArray());
                }
            }
            return valueString;
        }

        public void FromXML(XmlNode userValueNode)
        {
            if (userValueNode == null)
                return;
            
            // The reset happens only for a non-null node, so a missing UserValue element keeps the
            // current values.
            SetDefaultValues();

            m_algorithm = GlobalDefinitions.GetNodeTextValueFromPath(userValueNode, "Algorithm");
            m_temporalScale = GlobalDefinitions.GetNodeTextValueFromPath(userValueNode, "TemporalScale");
            m_total = GlobalDefinitions.GetNodeTextValueFromPath(userValueNode, "Total");
            m_firstPeriod = GlobalDefinitions.GetNodeDateValueFromPath(userValueNode, "FirstPeriod");

            // Replaces the list cleared just above with the one read from the node.
            m_temporalDataValues = GlobalDefinitions.GetTemporalDataValues(userValueNode);
        }

        public void ToXML(XmlWriter writer)
        {
            if (writer == null)
                return;

            // The element name matches the UserValue node that CostObjectInput.FromXML selects.
            writer.WriteStartElement("UserValue");

            GlobalDefinitions.WriteXMLElementValue(writer, "Algorithm", m_algorithm);
            GlobalDefinitions.WriteXMLElementValue(writer, "TemporalScale", m_temporalScale);
            GlobalDefinitions.WriteXMLElementValue(writer, "Total", m_total);
            GlobalDefinitions.WriteXMLElementValue(writer, "FirstPeriod", m_firstPeriod);

            GlobalDefinitions.WriteTemporalDataValues(writer, m_temporalDataValues);

            writer.WriteEndElement();
        }
    }
}
