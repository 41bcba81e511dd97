/*
 * Holds one template's descriptive metadata plus two cost-object trees, and moves it between
 * formats: an XML element written by ToXML and read back by FromXML, a JSON form of the tree, and
 * a tree built from project XML. Inside the XML, the tree travels as a JSON string under
 * ProjectCOTree, so GetCoTreeJson and FillCOTreeFromJson are the two ends of that path. Only the
 * text fields, Version and Size round-trip through XML; Image, LocalPath, the flags, Type and
 * LastUsedTime do not. Clear resets every field to a known default; the constructor runs it, and
 * so does each FromXML call before reading.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Globalization;
using System.IO;
using System.IO.Compression;
using System.Linq;
using System.Windows.Forms;
using System.Xml;
using static TPDotNetDll.Templates.TemplateGlobals;
using Newtonsoft.Json;
using Newtonsoft.Json.Linq;

namespace TPDotNetDll.Templates
{
    public class Template
    {
        public string Name { get; set; }
        public string Value { get; set; }
        public int Version { get; set; }
        public string AppVersion { get; set; }
        public string Title { get; set; }
        public string Subject { get; set; }
        public string Author { get; set; }
        public string Manager { get; set; }
        public string Company { get; set; }
        public string Category { get; set; }
        public string Description { get; set; }
        public string Keywords { get; set; }
        public System.Drawing.Image Image { get; set; }
        public double Size { get; set; }
        public bool IsDownloaded { get; set; }
        public bool IsPinned { get; set; }
        public string LocalPath { get; set; }
        public TEMPLATE_TYPE Type { get; set; }
        public DateTime LastUsedTime { get; set; }
        public COTreeItems CoTreeItems { get; set; }
        public COTreeItems CoTreeItemsSelected { get; set; }

        /// <summary>
        /// Both trees must exist before Clear runs, because Clear empties their lists.
        /// </summary>
        public Template()
        {
            CoTreeItems = new COTreeItems();
            CoTreeItemsSelected = new COTreeItems();
            Clear();
        }

        private void Clear()
        {
            Name = "";
            Value = "";
            Version = 0;
            AppVersion = "";
            Title = "";
            Subject = "";
            Author = "";
            Manager = "";
            Company = "";
            Category = "";
            Description = "";
            Keywords = "";
            Image = null;
            Size = 0;
            IsDownloaded = false;
            IsPinned = false;
            LocalPath = "";
            Type = TEMPLATE_TYPE.BLANK;
            LastUsedTime = DateTime.MinValue;
            CoTreeItems.costObjects.Clear();
            CoTreeItemsSelected.costObjects.Clear();
        }

        /// <summary>
        /// Writes one Template element; a null writer writes nothing. Numbers use the invariant
        /// culture, so FromXML parses them the same way on any machine. An empty tree is written as
        /// an empty ProjectCOTree element.
        /// </summary>
        public void ToXML(XmlWriter writer)
        {
            if (writer == null) return;
            writer.WriteStartElement("Template");
            writer.WriteElementString("Name", Name);
            writer.WriteElementString("Version", Version.ToString(CultureInfo.InvariantCulture));
            writer.WriteElementString("AppVersion", AppVersion);
            writer.WriteElementString("Title", Title);
            writer.WriteElementString("Subject", Subject);
            writer.WriteElementString("Author", Author);
            writer.WriteElementString("Manager", Manager);
            writer.WriteElementString("Company", Company);
            writer.WriteElementString("Category", Category);
            writer.WriteElementString("Description", Description);
            writer.WriteElementString("Keywords", Keywords);
            writer.WriteElementString("Size", Size.ToString(CultureInfo.InvariantCulture));
            writer.WriteElementString("ProjectCOTree", GetCoTreeJson());
            writer.WriteEndElement();
        }

        /// <summary>
        /// Expects the reader on or just before a Template element and consumes nodes up to its end
        /// tag, so the caller's reader resumes after it. Each text node goes to the field named by
        /// the most recent start element. An element with no text keeps the default from Clear, and
        /// unknown element names are skipped.
        /// </summary>
        public void FromXML(XmlReader reader)
        {
            if (reader == null) return;
            Clear();
            string lastName = "";
            while (reader.Read())
            {
                if (reader.NodeType == XmlNodeType.Element)
                {
                    lastName = reader.Name;
                }
                else if (reader.NodeType == XmlNodeType.Text)
                {
                    if (lastName == "Name")
                    {
                        Name = reader.Value;
                        // Value is rebuilt from the name, e.g. Name 'Budget' gives 'Budget'
                        // followed by TemplateExtension.
                        Value = Name + TemplateExtension;
                        continue;
                    }
                    if (lastName == "Version")
                    {
                        // Convert.ToInt32 throws on non-numeric text, and that exception
                        // propagates out of FromXML.
                        Version = Convert.ToInt32(reader.Value, CultureInfo.InvariantCulture);
                        continue;
                    }
                    if (lastName == "AppVersion")
                    {
                        AppVersion = reader.Value;
                        continue;
                    }
                    if (lastName == "Title")
                    {
                        Title = reader.Value;
                        continue;
                    }
                    if (lastName == "Subject")
                    {
                        Subject = reader.Value;
                        continue;
                    }
                    if (lastName == "Author")
                    {
                        Author = reader.Value;
                        continue;
                    }
                    if (lastName == "Manager")
                    {
                        Manager = reader.Value;
                        continue;
                    }
                    if (lastName == "Company")
                    {
                        Company = reader.Value;
                        continue;
                    }
                    if (lastName == "Category")
                    {
                        Category = reader.Value;
                        continue;
                    }
                    if (lastName == "Description")
                    {
                        Description = reader.Value;
                        continue;
                    }
                    if (lastName == "Keywords")
                    {
                        Keywords = reader.Value;
                        continue;
                    }
                    if (lastName == "Size")
                    {
                        Size = Convert.ToDouble(reader.Value, CultureInfo.InvariantCulture);
                        continue;
                    }
                    if (lastName == "ProjectCOTree")
                    {
                        string json = reader.Value.ToString();
                        // An empty tree string leaves both tree lists empty, as Clear left them.
                        if (string.IsNullOrEmpty(json)) continue;
                        FillCOTreeFromJson(json);
                        continue;
                    }
                    else continue;
                }
                else if (reader.NodeType == XmlNodeType.EndElement && reader.Name == "Template")
                {
                    break;
                }
            }
        }

        /// <summary>
        /// Returns true when any text field or the serialized tree contains a control character
        /// such as a tab or newline. Null or empty fields count as having none.
        /// </summary>
        public bool HasInvalidCharactors()
        {
            if (ItemHasInvalidCharactors(Name) ||
                ItemHasInvalidCharactors(Title) ||
                ItemHasInvalidCharactors(Subject) ||
                ItemHasInvalidCharactors(Author) ||
                ItemHasInvalidCharactors(Manager) ||
                ItemHasInvalidCharactors(Company) ||
                ItemHasInvalidCharactors(Category) ||
                ItemHasInvalidCharactors(Description) ||
                ItemHasInvalidCharactors(Keywords) ||
                ItemHasInvalidCharactors(GetCoTreeJson()))
            {
                return true;
            }

            return false;
        }

        public void FillCOTreeFromJsonStream(StreamReader reader)
        {
            string json = reader.ReadToEnd();
            FillCOTreeFromJson(json);
        }

        /// <summary>
        /// Replaces the whole tree list with the array under the top-level costObjects key and
        /// leaves the selected tree untouched. Invalid JSON makes JObject.Parse throw.
        /// </summary>
        public void FillCOTreeFromJson(string json)
        {
            JObject obj = JObject.Parse(json);
            CoTreeItems.costObjects = JsonConvert.DeserializeObject<List<COTreeItem>>(obj["costObjects"].ToString());
        }

        /// <summary>
        /// Returns an empty string rather than a JSON object when nothing is selected, so callers
        /// can test the result for emptiness directly.
        /// </summary>
        public string GetSelectedCoTreeJson()
        {
            string json = "";
            if (CoTreeItemsSelected.costObjects.Count > 0)
            {
                json = JsonConvert.SerializeObject(CoTreeItemsSelected);
            }
            return json;
        }

        /// <summary>
        /// ToXML and HasInvalidCharactors both receive this empty string when the tree has no
        /// items.
        /// </summary>
        public string GetCoTreeJson()
        {
            string json = "";
            if (CoTreeItems.costObjects.Count > 0)
            {
                json = JsonConvert.SerializeObject(CoTreeItems);
            }
            return json;
        }

        /// <summary>
        /// Trims the name and turns en dashes and box-drawing horizontal lines into plain hyphens,
        /// e.g. ' Cost – Q1 ' becomes 'Cost - Q1'. Null passes through as null.
        /// </summary>
        public static string CleanUpNameString(string nameIn)
        {
            if (nameIn == null) return null;
            return nameIn.Trim().Replace('–', '-').Replace('─', '-');
        }

        /// <summary>
        /// Builds the tree from project XML, appending to any items already in the list. A
        /// synthetic 'System' root comes first with order 1, and each CostObject element then
        /// starts a new item whose order counts up from 2. An item is added once both its first
        /// DefinitionName and its first Name have been read. Its descPath is the names of its
        /// ancestors joined by backslashes, followed by its own name.
        /// </summary>
        public void FillCOTreeFromXMLStream(StreamReader reader)
        {
            // Mimic System folder
            int counter = 1;
            COTreeItem rootItem = new COTreeItem
            {
                name = "System",
                level = 0,
                order = counter++,
                defName = "System Folder",
            };
            CoTreeItems.costObjects.Add(rootItem);

            using (XmlReader xmlReader = XmlReader.Create(reader))
            {
                COTreeItem item = rootItem;
                List<string> nameList = new List<string> { };
                bool hasDefName = false;
                bool hasName = false;
                bool isComplete = false;
                bool isProject = false;
                bool hasRootName = false;
                while (xmlReader.Read())
                {
                    // Elements read inside the Project element before the first CostObject belong
                    // to the root. This flag keeps their Name and DefinitionName from being taken
                    // as an item's.
                    if (xmlReader.NodeType == XmlNodeType.Element && xmlReader.Name == "Project")
                    {
                        xmlReader.Read();
                        isProject = true;
                    }
                    // A project CustomName renames the root item and becomes the first entry of
                    // the ancestor path.
                    if (xmlReader.NodeType == XmlNodeType.Element && xmlReader.Name == "CustomName" && isProject)
                    {
                        xmlReader.Read();
                        if (xmlReader.NodeType == XmlNodeType.Text)
                        {
                            string name = xmlReader.Value;
                            item.name = CleanUpNameString(name);
                            item.descPath = item.name;
                            nameList.Add(item.name);
                            hasRootName = true;
                        }
                    }
                    if (xmlReader.NodeType == XmlNodeType.Element && xmlReader.Name == "CostObject")
                    {
                        item = new COTreeItem();
                        // Depth maps to level by (Depth − 1) / 2 with integer division, so depth 3
                        // gives level 1 and depth 5 gives level 2.
                        item.level = (xmlReader.Depth - 1) / 2;
                        item.order = counter++;
                        hasDefName = false;
                        hasName = false;
                        isComplete = false;
                        isProject = false;
                    }

                    // Only the first DefinitionName and the first Name inside each cost object are
                    // kept. Later ones, e.g. from nested elements, are ignored until the next
                    // CostObject resets the flags.
                    if ((xmlReader.NodeType == XmlNodeType.Element) && xmlReader.Name == "DefinitionName" && !hasDefName && !(isProject))
                    {
                        xmlReader.Read();
                        if (xmlReader.NodeType == XmlNodeType.Text)
                        {
                            item.defName = xmlReader.Value;
                            hasDefName = true;
                        }
                    }
                    if ((xmlReader.NodeType == XmlNodeType.Element) && xmlReader.Name == "Name" && !hasName && !(isProject))
                    {
                        xmlReader.Read();
                        if (xmlReader.NodeType == XmlNodeType.Text)
                        {
                            string name = xmlReader.Value;
                            item.name = CleanUpNameString(name);
                            hasName = true;
                        }
                    }
                    if (hasDefName && hasName && !isComplete)
                    {
                        // nameList holds the ancestor names and is cut back to this item's level
                        // before the path is built. With a root name, keep equals the level;
                        // without one it is level − 1, never below 0. Example: with list
                        // ['P','A'], a new level-1 item 'B' keeps ['P'] and gets the path P\B,
                        // after which the list becomes ['P','B'].
                        int keep = Math.Max(0, hasRootName ? item.level : item.level - 1);
                        if (keep < nameList.Count)
                        {
                            nameList.RemoveRange(keep, nameList.Count - keep);
                        }
                        string descPath = "";
                        foreach (string s in nameList)
                        {
                            descPath += s + "\\";
                        }
                        item.descPath = descPath + item.name;
                        nameList.Add(item.name);
                        CoTreeItems.costObjects.Add(item);
                        // Marks the item as added, so later elements inside the same cost object
                        // cannot add it twice.
                        isComplete = true;
                    }
                }
                xmlReader.Close();
            }
        }

        /// <summary>
        /// checks for invalid charactors
        /// </summary>
        /// <param name="sourceString"></param>
        /// <returns>true if string contains invalid charactors</returns>
        private bool ItemHasInvalidCharactors(string sourceString)
        {
            if (string.IsNullOrEmpty(sourceString)) return false;
            bool containsControlCharacter = sourceString.Any(char.IsControl);
            if (containsControlCharacter) return true;

            return false;
        }
    }
}
