/*
 * Holds the plug-in's per-workbook state (a list of variable descriptors, login details, a project
 * record, a variable-structure flag and a cost-object property mapping) and converts it to an XML
 * string and back. toString writes one root element with connection, project and structure
 * attributes, plus a Variables child that holds one Variable element per saved descriptor,
 * including its current value read through the host. The one-argument fromString rebuilds the
 * descriptor list from that XML, renaming variables when the stored structure is hierarchical and
 * placing outputs before inputs. The two-argument fromString is a separate pass that pushes saved
 * values onto matching variables already present in the host. Copy and Clear let callers snapshot
 * or reset the state.
 */
using Melnoro.PlugIn;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using System.Xml;

namespace TruePlannerPlugIn
{
	/// <summary>
	/// This class is used to hold settings information that will be saved
	/// when a Workbook is saved by Melnoro and then restored when the
	/// the Workbook is loaded 
	/// </summary>
	public class LANVEMEXPlugInSettings
	{
		// These are the variables that will be saved
		private List<LANVEMEXVarInfo> _lanvemexVarInfoList;
		private Login _login;
		private ProjectRecord _projectRecord;
		/// <summary>
		/// fromString always resets this to FLAT; the stored value only decides whether variable
		/// names are rewritten during loading.
		/// </summary>
		private Globals.VariableStructure _variableStructure;
		//Properties Mapping
		private CoProperties _coProperties;

		// Properties to access the variables
		public List<LANVEMEXVarInfo> LANVEMEXVarInfoList
		{
			get { return _lanvemexVarInfoList; }
			set { _lanvemexVarInfoList = value; }
		}

		public Login Login
		{
			get { return _login; }
			set { _login = value; }
		}

		public ProjectRecord ProjectRecord
		{
			get { return _projectRecord; }
			set { _projectRecord = value; }
		}

		public Globals.VariableStructure VariableStructure
		{
			get { return _variableStructure; }
			set { _variableStructure = value; }
		}

		public CoProperties CoProperties
		{
			get { return _coProperties; }
			set { _coProperties = value; }
		}

		/// <summary>
		/// The Constructor
		/// </summary>
		public LANVEMEXPlugInSettings()
		{
			// Every field starts non-null, so Clear, toString and fromString can dereference them
			// without checks.
			_lanvemexVarInfoList = new List<LANVEMEXVarInfo>();
			_login = new Login();
			_projectRecord = new ProjectRecord();
			_variableStructure = Globals.VariableStructure.FLAT;
			_coProperties = new CoProperties();
		}

		/// <summary>
		/// Clear any saved information
		/// </summary>
		public void Clear()
		{
			// Empties the variable list in place and delegates to each sub-object; the variable
			// structure keeps its current value.
			_lanvemexVarInfoList.Clear();
			_projectRecord.Clear();
			_login.Clear();
			_coProperties.Clear();
		}

		/// <summary>
		/// Make a deep copy of the settings
		/// </summary>
		/// <returns></returns>
		public LANVEMEXPlugInSettings Copy()
		{
			// The list is new but holds the same LANVEMEXVarInfo references (a reference type, as
			// the null check in the two-argument fromString shows), so editing an element through
			// the copy also changes the original; the other objects go through their copy
			// constructors.
			LANVEMEXPlugInSettings copy = new LANVEMEXPlugInSettings
			{
				LANVEMEXVarInfoList = new List<LANVEMEXVarInfo>(_lanvemexVarInfoList),
				Login = new Login(_login),
				ProjectRecord = new ProjectRecord(_projectRecord),
				VariableStructure = _variableStructure,
				CoProperties = new CoProperties(_coProperties)
			};
			return copy;
		}

		// Keys for saving the settings to XML
		private const String XML_ROOT_NODE = "TruePlannerPlugIn";
		/// <summary>
		/// These names are shared by writing and reading; changing one means existing saved XML no
		/// longer matches on that key.
		/// </summary>
		private const String XML_VARS_NODE = "Variables";
		private const String XML_VAR_NODE = "Variable";
		private const String XML_SERVER_ATT = "Server";
		private const String XML_USER_ATT = "User";
		private const String XML_PASSWORD_ATT = "Password";
		private const String XML_PROJECT_ATT = "Project";
		private const String XML_OWNER_ATT = "Owner";
		private const String XML_VARIABLE_STRUCTURE_ATT = "VariableStructure";
		private const String XML_COSTOBEJCT_PROPERTIES_ATT = "CostObjectProperties";
		private const String XML_DEFAULTVALUE_ATT = "DefaultValue";
		private const String XML_DESCRIPTION_ATT = "Description";
		private const String XML_ENUM_ALIASES_ATT = "EnumAliases";
		private const String XML_ENUM_VALUES_ATT = "EnumValues";
		private const String XML_FILE_EXTENSION_ATT = "FileExtension";
		private const String XML_FORMAT_ATT = "Format";
		private const String XML_ICONKEY_ATT = "IconKey";
		private const String XML_IS_BINARY_ATT = "IsBinary";
		private const String XML_LOWERBOUND_ATT = "LowerBound";
		private const String XML_NAME_ATT = "Name";
		private const String XML_NUM_DIMENSIONS_ATT = "NumDimensions";
		private const String XML_LANVEMEX_STATE_ATT = "LANVEMEXState";
		private const String XML_LANVEMEX_TYPE_ATT = "LANVEMEXType";
		private const String XML_UNITS_ATT = "Units";
		private const String XML_UPPERBOUND_ATT = "UpperBound";
		private const String XML_USER_DATA_ATT = "UserData";
		/// <summary>
		/// Still written so that fromString can fall back to it when the LANVEMEXState attribute is
		/// absent.
		/// </summary>
		private const String XML_IS_INPUT_ATT = "IsInput";//Deprecated
		private const String XML_VARIABLEVALUE_ATT = "VariableValue";

		/// <summary>
		/// Create an XML string that may be saved
		/// </summary>
		/// <returns></returns>
		public String toString(IPHXHost host)
		{
			StringBuilder sb = new StringBuilder();
			XmlWriterSettings xWS = new XmlWriterSettings();
			xWS.Indent = true;
                        // Without a declaration the string starts directly at the root element,
                        // which fromString relies on when it takes doc.ChildNodes[0] as the root.
                        xWS.OmitXmlDeclaration = true;
                        using (XmlWriter writer = XmlWriter.Create(sb, xWS))
                        {

                                writer.WriteStartElement(XML_ROOT_NODE);
                                writer.WriteAttributeString(XML_SERVER_ATT, _login.ConnectionName);
				writer.WriteAttributeString(XML_USER_ATT, _login.UserName);
				// The password is not kept in the workbook: the connection logs in without it.
				writer.WriteAttributeString(XML_PASSWORD_ATT, "");
				writer.WriteAttributeString(XML_PROJECT_ATT, _projectRecord.ProjectName);
				writer.WriteAttributeString(XML_OWNER_ATT, _projectRecord.Owner);
				// Written as the enum name; fromString compares it case-insensitively against PBS.
				writer.WriteAttributeString(XML_VARIABLE_STRUCTURE_ATT, _variableStructure.ToString());
				writer.WriteAttributeString(XML_COSTOBEJCT_PROPERTIES_ATT, _coProperties.ToXMLString());

				writer.WriteStartElement(XML_VARS_NODE);

				foreach (LANVEMEXVarInfo lanvemexVarInfo in _lanvemexVarInfoList)
				{
					// A variable is saved if it is an input, or if it is not an input but has a
					// userData other than the empty string; all other variables are left out of
					// the XML.
					if (lanvemexVarInfo.isInput || (!lanvemexVarInfo.isInput && lanvemexVarInfo.userData != ""))
					{

						writer.WriteStartElement(XML_VAR_NODE);
						// The live value is fetched from the host by name; a null value is written
						// as an empty string, and the two-argument fromString skips empty values,
						// so those variables keep their value on restore.
						object obj = Globals.GetValue(host, lanvemexVarInfo.name);
						if (obj != null)
						{
							writer.WriteAttributeString(XML_VARIABLEVALUE_ATT, obj.ToString());
						}
						else
						{
							writer.WriteAttributeString(XML_VARIABLEVALUE_ATT, "");
						}
						writer.WriteAttributeString(XML_DEFAULTVALUE_ATT, lanvemexVarInfo.defaultValue);
						writer.WriteAttributeString(XML_DESCRIPTION_ATT, lanvemexVarInfo.description);
						writer.WriteAttributeString(XML_ENUM_VALUES_ATT, lanvemexVarInfo.enumValues);
						writer.WriteAttributeString(XML_ENUM_ALIASES_ATT, lanvemexVarInfo.enumAliases);
						writer.WriteAttributeString(XML_FILE_EXTENSION_ATT, lanvemexVarInfo.fileExtension);
						writer.WriteAttributeString(XML_FORMAT_ATT, lanvemexVarInfo.format);
						writer.WriteAttributeString(XML_ICONKEY_ATT, lanvemexVarInfo.iconKey);
						writer.WriteAttributeString(XML_IS_BINARY_ATT, lanvemexVarInfo.isBinary ? "true" : "false");
						writer.WriteAttributeString(XML_LOWERBOUND_ATT, lanvemexVarInfo.lowerBound);
						writer.WriteAttributeString(XML_NAME_ATT, lanvemexVarInfo.name);
						writer.WriteAttributeString(XML_NUM_DIMENSIONS_ATT, lanvemexVarInfo.numDimensions.ToString());
						writer.WriteAttributeString(XML_LANVEMEX_STATE_ATT, lanvemexVarInfo.stateString);
						writer.WriteAttributeString(XML_LANVEMEX_TYPE_ATT, lanvemexVarInfo.typeString);
						writer.WriteAttributeString(XML_UNITS_ATT, lanvemexVarInfo.units);
						writer.WriteAttributeString(XML_UPPERBOUND_ATT, lanvemexVarInfo.upperBound);
						writer.WriteAttributeString(XML_USER_DATA_ATT, lanvemexVarInfo.userData);
						writer.WriteAttributeString(XML_IS_INPUT_ATT, lanvemexVarInfo.isInput ? "true" : "false");
						writer.WriteEndElement();
					}
				}

				// Closes Variables first and then the root, matching the order in which they were
				// opened.
				writer.WriteEndElement();

				writer.WriteEndElement();

				writer.Flush();
			}

			// Return the XML string
			return sb.ToString();
		}

		/// <summary>
		/// A missing attribute yields "" rather than null, so callers test for absence by comparing
		/// with "".
		/// </summary>
		private string attStr(XmlNode node, string attName)
		{
			XmlAttribute attribute = node.Attributes[attName];
			if (attribute != null)
			{
				return attribute.Value;
			}
			else
			{
				return "";
			}
		}

		/// <summary>
		/// Only the exact lowercase text "true" reads as true; "True" or a missing attribute both
		/// give false.
		/// </summary>
		private bool attBool(XmlNode node, string attName)
		{
			XmlAttribute attribute = node.Attributes[attName];
			if (attribute != null)
			{
				return attribute.Value == "true";
			}
			else
			{
				return false;
			}
		}

		/// <summary>
		/// A missing attribute gives 0; non-numeric text makes Convert.ToInt32 throw.
		/// </summary>
		private int attInt(XmlNode node, string attName)
		{
			XmlAttribute attribute = node.Attributes[attName];
			if (attribute != null)
			{
				return Convert.ToInt32(attribute.Value);
			}
			else
			{
				return 0;
			}
		}

		/// <summary>
		/// Restore settings from the XML string that was generate by toString()
		/// </summary>
		/// <param name="str"></param>
		public void fromString(string str)
		{
			// Set when the stored structure is hierarchical, which switches on the name rewriting
			// further down.
			bool isHierarchicField = false;
			// Replaces the list object rather than clearing it, so a list reference obtained
			// earlier from LANVEMEXVarInfoList keeps its old contents.
			_lanvemexVarInfoList = new List<LANVEMEXVarInfo>();

			XmlDocument doc = new XmlDocument();
			// Load the XML string
			doc.LoadXml(str);

			// Recover each setting variable from the XML document
			XmlNode rootNode = doc.ChildNodes[0];
			// The root is taken as the document's first child, so a declaration or comment placed
			// before it would be read as the root.
			_login.ConnectionName = attStr(rootNode, XML_SERVER_ATT);
			_login.UserName = attStr(rootNode, XML_USER_ATT);
			_login.Password = attStr(rootNode, XML_PASSWORD_ATT);
			_projectRecord.ProjectName = attStr(rootNode, XML_PROJECT_ATT);
			_projectRecord.Owner = attStr(rootNode, XML_OWNER_ATT);
			String hierarchyKind = attStr(rootNode, XML_VARIABLE_STRUCTURE_ATT);
			// An empty value or "PBS" in any letter case counts as hierarchical; for example "pbs"
			// gives true and "FLAT" gives false.
			if ((hierarchyKind == "") || (String.Compare(hierarchyKind, Globals.VariableStructure.PBS.ToString(), true) == 0))
			{
				isHierarchicField = true;
			}

			// Regardless of what was stored, the loaded settings are flat, so a later toString
			// writes FLAT.
			_variableStructure = Globals.VariableStructure.FLAT;

			string coproperties = attStr(rootNode, XML_COSTOBEJCT_PROPERTIES_ATT);
			_coProperties.FromXMLString(coproperties);

			// Inputs and outputs are collected separately and joined at the end; variables with
			// any other state are not kept.
			var inputFields = new List<LANVEMEXVarInfo>();
			var outputFields = new List<LANVEMEXVarInfo>();

			// Numbers each distinct userData prefix 1, 2, 3 in first-seen order; prefingMax holds
			// the last number handed out.
			Dictionary<string, int> prefixMap = new Dictionary<string, int>();
			int prefingMax = 0;

			// The Variables element is taken as the root's first child.
			XmlNode varsNode = rootNode.ChildNodes[0];

			// Recover each LANVEMEXVarInfo from its XML node
			for (int i = 0; i < varsNode.ChildNodes.Count; i++)
			{
				XmlNode varNode = varsNode.ChildNodes[i];


				String name;
				name = attStr(varNode, XML_NAME_ATT);

				LANVEMEXState io;
				string lanvemexState = attStr(varNode, XML_LANVEMEX_STATE_ATT);
				// When no state attribute is present, the IsInput flag decides between INPUT and
				// OUTPUT.
				if (lanvemexState == "")
				{
					io = attBool(varNode, XML_IS_INPUT_ATT) ? LANVEMEXState.INPUT : LANVEMEXState.OUTPUT;
				}
				else
				{
					io = LANVEMEXVarInfo.parseState(lanvemexState);
				}

				LANVEMEXVarInfo info = new LANVEMEXVarInfo(name, io);

				info.defaultValue = attStr(varNode, XML_DEFAULTVALUE_ATT);
				info.description = attStr(varNode, XML_DESCRIPTION_ATT);
				info.enumAliases = attStr(varNode, XML_ENUM_ALIASES_ATT);
				info.enumValues = attStr(varNode, XML_ENUM_VALUES_ATT);
				info.fileExtension = attStr(varNode, XML_FILE_EXTENSION_ATT);
				info.format = attStr(varNode, XML_FORMAT_ATT);
				info.iconKey = attStr(varNode, XML_ICONKEY_ATT);
				info.isBinary = attBool(varNode, XML_IS_BINARY_ATT);
				info.lowerBound = attStr(varNode, XML_LOWERBOUND_ATT);
				info.numDimensions = attInt(varNode, XML_NUM_DIMENSIONS_ATT);
				LANVEMEXType varType;
				string lanvemexType = attStr(varNode, XML_LANVEMEX_TYPE_ATT);
				// A missing type attribute defaults to DOUBLE.
				if (lanvemexType == "")
				{
					varType = LANVEMEXType.DOUBLE;
				}
				else
				{
					varType = LANVEMEXVarInfo.parseType(lanvemexType);
				}
				info.type = varType;
				info.units = attStr(varNode, XML_UNITS_ATT);
				info.upperBound = attStr(varNode, XML_UPPERBOUND_ATT);
				info.userData = attStr(varNode, XML_USER_DATA_ATT);

				if (isHierarchicField)
				{
					// The prefix ends at the last ":Input:", otherwise at the last ":Output:",
					// otherwise at the last "::Estimated Cost"; e.g. userData "A:B:Input:Cost"
					// gives searchId 3 and prefix "A:B".
					int searchId = info.userData.LastIndexOf(":Input:");
					if (searchId < 0)
					{
						searchId = info.userData.LastIndexOf(":Output:");
						// Computed on every pass but used only when ":Output:" is not found.
						var searchId2 = info.userData.LastIndexOf("::Estimated Cost");
						if (searchId < 0)
						{
							searchId = searchId2;
						}
					}

					// In hierarchical mode, a variable whose userData has none of the markers is
					// dropped entirely.
					if (searchId >= 0)
					{
						var nameParts = name.Split('.');
						if (nameParts.Count() > 0)
						{
							var fieldName = nameParts[0];
							// For a name such as "Field.X.Cost", fieldName is "Field" and bareName
							// is "Cost"; a name without dots supplies both parts.
							var bareName = nameParts[nameParts.Count() - 1];
							var prefix = info.userData.Substring(0, searchId);
							var dataIndex = -1;

							// Variables that share a prefix share its index, so their renamed
							// entries carry the same suffix.
							if (prefixMap.ContainsKey(prefix))
							{
								dataIndex = prefixMap[prefix];
							}
							else
							{
								prefingMax++;
								dataIndex = prefingMax;
								prefixMap.Add(prefix, prefingMax);
							}

							if (info.state == LANVEMEXState.INPUT)
							{
								// E.g. "Field.X.Cost" whose prefix was given index 1 becomes
								// "Field.Inputs.Cost_1".
								info.name = fieldName + ".Inputs." + bareName + "_" + dataIndex.ToString();
								inputFields.Add(info);
							}
							if (info.state == LANVEMEXState.OUTPUT)
							{
								info.name = fieldName + ".Outputs." + bareName + "_" + dataIndex.ToString();
								outputFields.Add(info);
							}
							// An empty description is replaced by the prefix, so the variable
							// keeps some readable label.
							if (info.description == "")
							{
								info.description = prefix;
							}
						}
					}
				}
				else
				{
					// In flat mode names are kept as stored.
					if (info.state == LANVEMEXState.INPUT)
					{
						inputFields.Add(info);
					}
					else
						if (info.state == LANVEMEXState.OUTPUT)
						{
							outputFields.Add(info);
						}
				}
			}

			// With more than two entries, the last element moves to the front, e.g. [a, b, c]
			// becomes [c, a, b]; lists of one or two entries keep their order.
			if (outputFields.Count > 2)
			{
				LANVEMEXVarInfo last = outputFields[outputFields.Count - 1];
				outputFields.RemoveAt(outputFields.Count - 1);
				outputFields.Insert(0, last);

			}
			if (inputFields.Count > 2)
			{
				LANVEMEXVarInfo last = inputFields[inputFields.Count - 1];
				inputFields.RemoveAt(inputFields.Count - 1);
				inputFields.Insert(0, last);
			}

			// All outputs come before all inputs in the final list.
			_lanvemexVarInfoList.AddRange(outputFields);
			_lanvemexVarInfoList.AddRange(inputFields);
		}


		/// <summary>
		/// Leaves the settings fields untouched and only writes saved values into host variables
		/// that already exist.
		/// </summary>
		public void fromString(string str, IPHXHost host)
		{
			XmlDocument doc = new XmlDocument();
			// Load the XML string
			doc.LoadXml(str);

			// Recover each setting variable from the XML document
			XmlNode rootNode = doc.ChildNodes[0];
			XmlNode varsNode = rootNode.ChildNodes[0];

			for (int i = 0; i < varsNode.ChildNodes.Count; i++)
			{
				XmlNode varNode = varsNode.ChildNodes[i];
				string userData = attStr(varNode, XML_USER_DATA_ATT);
				string value = attStr(varNode, XML_VARIABLEVALUE_ATT);
				string name = attStr(varNode, XML_NAME_ATT);

				// Matches the host variable whose userData equals the saved userData; when the
				// saved userData is empty, the name must match as well, so blank-userData
				// variables pair up by name.
				LANVEMEXVarInfo lanvemexVarInfo = host.vars.FirstOrDefault(x => x.userData == userData && (userData != "" || x.name == name));
				// A missing or empty saved value is skipped, so the host keeps that variable's
				// current value.
				if (lanvemexVarInfo != null && !String.IsNullOrEmpty(value))
				{
					host.setValue(lanvemexVarInfo, value);
				}
			}
		}



	}
}
