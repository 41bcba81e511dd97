/*
 * Represents a cost object or folder with its inputs, outputs, attributes and, optionally,
 * activities, and maps it to and from XML. FromXML gives the object a fresh Guid on each load,
 * derives IsFolder from DefinitionName, and delegates the child nodes to their collections.
 * Activities are read and written only while
 * ApplicationSpace.ApplicationOptions.CopyActResMultipliers is set. ToXML can recurse through
 * child cost objects by looking up this object's id in the project's cost-object id tree.
 */
using System;
using System.Xml;
using System.Windows.Forms;

using SpreadsheetGear;


namespace EvroRix
{
	/// <summary>
	/// Summary description for CostObject.
	/// </summary>
	public class CostObject
	{
		#region Member Variables
		private Guid					m_id;
		private string					m_definitionName;
		private string					m_name;
		private string					m_costType;
		private bool					m_isFolder				= false;
		private string					m_worksheetSet;
		private bool					m_worksheetsetInherited = false;
		private string					m_correlation;
		private string					m_notes;

		/// <summary>
		/// These collections are created with the object, so FromXML fills existing instances.
		/// </summary>
		private CostObjectInputs		m_inputs				= new CostObjectInputs();
		private CostObjectOutputs		m_outputs				= new CostObjectOutputs();

		private CostObjectAttributes	m_attributes			= new CostObjectAttributes();

		private Activities				m_activities			= new Activities();
		#endregion

		#region Properties
		public Guid Id
		{
			get {return m_id;}
			set {m_id = value;}
		}
		public string DefinitionName
		{
			get {return m_definitionName;}
			set {m_definitionName = value;}
		}
		public string Name
		{
			get {return m_name;}
			set {m_name = value;}
		}
		public string CostType
		{
			get {return m_costType;}
			set {m_costType = value;}
		}
		public bool IsFolder
		{
			get {return m_isFolder;}
			set {m_isFolder = value;}
		}
		public string WorksheetSet
		{
			get {return m_worksheetSet;}
			set {m_worksheetSet = value;}
		}
		public bool WorksheetsetInherited
		{
			get {return m_worksheetsetInherited;}
			set {m_worksheetsetInherited = value;}
		}
		public string Correlation
		{
			get {return m_correlation;}
			set {m_correlation = value;}
		}
		public CostObjectInputs Inputs 
		{
			get {return m_inputs;}
			set {m_inputs = value;}
		}
		public CostObjectOutputs Outputs
		{
			get {return m_outputs;}
			set {m_outputs = value;}
		}
		public CostObjectAttributes Attributes
		{
			get {return m_attributes;}
			set {m_attributes = value;}
		}
		public Activities Activities
		{
			get {return m_activities;}
			set {m_activities = value;}
		}
		public string Notes
		{
			get {return m_notes;}
			set {m_notes = value;}
		}
		#endregion

		/// <summary>
		/// XML Methods
		/// </summary>
		public void FromXML(XmlNode node)
		{
			if(node == null)
				return;

			// FromXML never reads the UID element that ToXML writes, so each load, such as a
			// paste, yields an object with a new identity.
			m_id = Guid.NewGuid();
			m_definitionName = GlobalDefinitions.GetNodeTextValueFromPath (node, "DefinitionName");
			m_name =	GlobalDefinitions.GetNodeTextValueFromPath (node, "Name");
			m_costType =	GlobalDefinitions.GetNodeTextValueFromPath (node, "CostType");
			// IsFolder comes only from a case-sensitive match of DefinitionName against "Folder".
			// The IsFolder element written by ToXML is not read back.
			if (m_definitionName == "Folder")
				m_isFolder = true;
			else
				m_isFolder = false;

			m_worksheetSet = GlobalDefinitions.GetNodeTextValueFromPath (node, "WorksheetSet");
			// The element name here is WorksheetSetInherited, which matches what ToXML writes.
			m_worksheetsetInherited = GlobalDefinitions.GetNodeBooleanValueFromPath (node, "WorksheetSetInherited");
			m_correlation =	GlobalDefinitions.GetNodeTextValueFromPath (node, "Correlation");
			m_notes =		GlobalDefinitions.GetNodeTextValueFromPath (node, "Notes");

			XmlNode inputNode = node.SelectSingleNode("CostObjectInputs");
			m_inputs.FromXML(inputNode);

			XmlNode outputNode = node.SelectSingleNode("CostObjectOutputs");
			m_outputs.FromXML(outputNode);

			XmlNode attributeNode = node.SelectSingleNode("Attributes");
			m_attributes.FromXML(attributeNode);

			//only fromxml actresmultipliers if the option is set to copy multipliers
			if (ApplicationSpace.ApplicationOptions.CopyActResMultipliers)
			{
				// SelectSingleNode gives null if there is no Activities child, and that null is
				// passed to Activities.FromXML.
				XmlNode activitiesNode = node.SelectSingleNode("Activities");
				m_activities.FromXML(activitiesNode);
			}
		}

		/// <summary>
		/// To XML Methods
		/// </summary>
		public void ToXML(XmlWriter writer, bool withChildren)
		{
			if(writer == null)
				return;

			writer.WriteStartElement("CostObject");
			// The Guid written here is whatever FromXML or a setter last assigned, and it is what
			// the tree lookup below uses.
			GlobalDefinitions.WriteXMLElementValue(writer, "UID", m_id);
			GlobalDefinitions.WriteXMLElementValue(writer, "DefinitionName", m_definitionName);
			GlobalDefinitions.WriteXMLElementValue(writer, "Name", m_name);
			GlobalDefinitions.WriteXMLElementValue(writer, "CostType", m_costType);
			GlobalDefinitions.WriteXMLElementValue(writer, "IsFolder", m_isFolder);
			GlobalDefinitions.WriteXMLElementValue(writer, "WorksheetSet", m_worksheetSet);
			GlobalDefinitions.WriteXMLElementValue(writer, "WorksheetSetInherited", m_worksheetsetInherited);
			GlobalDefinitions.WriteXMLElementValue(writer, "Correlation", m_correlation);
			GlobalDefinitions.WriteXMLElementValue(writer, "Notes", m_notes);

			m_inputs.ToXML(writer);
			m_outputs.ToXML(writer);

			m_attributes.ToXML(writer);

			// The same option gates reading and writing. If it differs between save and load, the
			// activities are not carried over.
			if (ApplicationSpace.ApplicationOptions.CopyActResMultipliers)
			{
				m_activities.ToXML(writer);
			}

			if (withChildren)
			{
				// Add Children ...
				TreeNode costElementNode = ApplicationSpace.Workspace.Project.GetTreeNode(ApplicationSpace.Workspace.Project.CostObjectIdTree.Nodes[0], this.m_id.ToString());

				// The lookup finds nothing when no tree node matches this id. A node without
				// children writes no CostObjects element at all.
				if (costElementNode != null && costElementNode.Nodes.Count > 0)
				{
					writer.WriteStartElement("CostObjects");
							
					foreach (TreeNode childNode in costElementNode.Nodes)
					{
						// Each child tree node's Text must be a Guid string, because the Guid
						// constructor throws FormatException otherwise.
						Guid coGuid = new System.Guid(childNode.Text);
						// Rows.Find searches the table's primary key. Children whose id has no row
						// in the workspace data table are left out of the output.
						if (ApplicationSpace.Workspace.DataGridDataTable.Rows.Find(coGuid) != null)
						{
							// The cast assumes the project's CostObjects entry for this Guid is a
							// CostObject.
							CostObject childCO = (CostObject)ApplicationSpace.Workspace.Project.CostObjects[coGuid];
							// withChildren is passed on as true, so the whole subtree is written
							// depth-first, with each child nested inside its parent's CostObjects
							// element.
							childCO.ToXML(writer, withChildren);
						}
					}
                    // Closes the CostObjects element opened above, before the parent's own
                    // CostObject element is closed.
                    writer.WriteEndElement();				
				}
			}
			writer.WriteEndElement();
		}
	}
}
