using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Xml;
using System.Xml.Linq;

namespace TrueViewerDomain
{
    /// <summary>
    /// A project or template file as the index holds it, and the reader of its PBS.
    /// </summary>
    public class TPProject
    {
        public long Id { get; set; }
        public string Name { get; set; }
        public string Path { get; set; }
        public string Extension { get; set; }
        public string Version { get; set; }
        public string LastMod { get; set; }
        public List<string> tags { get; private set; } = new List<string>();

        private static readonly DateTime unixEpoch = new DateTime(1970, 1, 1, 0, 0, 0, DateTimeKind.Utc);

        /// <summary>
        /// Reads the cost objects of a .tpprj/.tpprt file (the cost tool's project XML: a Project
        /// root with CostObject elements in PBS order, each with Name, Definition, Level and Note) and
        /// fills this project's name, folder, extension, version and date. Returns null when the file
        /// is not such a project.
        /// </summary>
        public PbsElementList GetPbsFromTpprj(string fileName)
        {
            XElement root;
            try
            {
                root = XDocument.Load(fileName).Root;
            }
            catch (XmlException)
            {
                return null;
            }
            if (root.Name != Constants.ProjectTag)
            {
                return null;
            }

            Name = System.IO.Path.GetFileNameWithoutExtension(fileName);
            Path = System.IO.Path.GetDirectoryName(System.IO.Path.GetFullPath(fileName));
            Extension = System.IO.Path.GetExtension(fileName);
            Version = (string)root.Attribute(Constants.ProductVersionAttributeName) ?? "";
            LastMod = ((long)(File.GetLastWriteTimeUtc(fileName) - unixEpoch).TotalSeconds).ToString();

            PbsElementList list = new PbsElementList();
            foreach (XElement co in root.Elements("CostObject"))
            {
                PbsElement ele = new PbsElement();
                ele.Name = (string)co.Attribute("Name");
                ele.DefinitionName = (string)co.Attribute("Definition") ?? "";
                ele.Note = (string)co.Attribute("Note") ?? "";
                ele.Version = Version;
                ele.Order = list.eleList.Count;
                ele.Indent = ((int?)co.Attribute("Level") ?? 1) - 1;
                if (ele.DefinitionName != "")
                {
                    ele.tags.Add(ele.DefinitionName.ToUpper());
                }
                list.eleList.Add(ele);
            }
            return list;
        }
    }

    /// <summary>
    /// One cost object found by a full-text search, with the project that holds it.
    /// </summary>
    public class SearchResults
    {
        public int COId { get; set; }
        public string COName { get; set; }
        public int Order { get; set; }
        public int ProjectId { get; set; }
        public string ProjectName { get; set; }
        public string ProjectPath { get; set; }
        public string ProjectVersion { get; set; }
        public string ProjectExtension { get; set; }
    }
}
