/*
 * Picks the reader class for a saved XML file from the text of its first Version element, and can
 * rewrite an older file's header into a UTF-8 temp copy first. GetXmlHandler calls GetXmlVersion,
 * which stores its result in the static curVer field, and then maps that field to a handler. A
 * file with no Version element counts as 1.0, and an unknown version yields no handler.
 * FixBadEncodingLabel returns a temp file path, and the caller deletes that file with
 * DeleteTempXmlFile.
 */
using System;

namespace EMViewerLib.BL
{
    public static class XmlHandlerFactory
    {
        public enum HandlerType
        {
            Undefined,
            Test,
            Prod
        }

        public enum XmlVersion
        {
            v1_0,
            v1_1,
            v1_2,
            v1_3,
            v1_4,
            Undefined
        }

        /// <summary>
        /// Shared between calls. GetXmlVersion writes it and GetXmlHandler reads it right after, so
        /// each lookup overwrites the previous file's result.
        /// </summary>
        private static XmlVersion curVer;

        /// <summary>
        /// Ignores any file and always builds the 1.4 handler.
        /// </summary>
        public static IXmlHandler GetCurrentHandler(LaunchPadUtility.IStringMapper sm)
        {
            return new XmlHandlerV1_4(sm);
        }

        public static IXmlHandler GetXmlHandler(string fileName, LaunchPadUtility.IStringMapper sm)
        {
            // Must run before the switch, because it sets curVer for this file.
            GetXmlVersion(fileName);

            IXmlHandler retVal = null;

            switch (curVer)
            {
                case XmlVersion.v1_0:
                    retVal = new XmlHandlerV1_0(sm);
                    break;
                case XmlVersion.v1_1:
                    retVal = new XmlHandlerV1_1(sm);
                    break;
                case XmlVersion.v1_2:
                    retVal = new XmlHandlerV1_2(sm);
                    break;
                case XmlVersion.v1_3:
                    retVal = new XmlHandlerV1_3(sm);
                    break;
                case XmlVersion.v1_4:
                    retVal = new XmlHandlerV1_4(sm);
                    break;
                default:
                    // A Version element with unknown text sets Undefined, so callers get null
                    // here.
                    retVal = null;
                    break;
            }

            return retVal;
        }

        /// <summary>
        /// Streams the XML until the first Version element with a recognised non-1.0 value or any
        /// unrecognised value, then stops. For example, &lt;Version&gt;1.3&lt;/Version&gt; sets
        /// v1_3.
        /// </summary>
        private static void GetXmlVersion(string fileName)
        {
            bool found = false;
            using (System.Xml.XmlReader reader = System.Xml.XmlReader.Create(fileName))
            {
                while (reader.Read())
                {
                    if ((reader.NodeType == System.Xml.XmlNodeType.Element) && (reader.Name == "Version"))
                    {
                        // Moves from the Version start tag to its text node, whose Value holds the
                        // version string.
                        reader.Read();
                        switch (reader.Value)
                        {
                            case "1.0":
                                // leave for fall-through to the end of read loop
                                break;
                            case "1.1":
                                curVer = XmlVersion.v1_1;
                                found = true;
                                break;
                            case "1.2":
                                curVer = XmlVersion.v1_2;
                                found = true;
                                break;
                            case "1.3":
                                curVer = XmlVersion.v1_3;
                                found = true;
                                break;
                            case "1.4":
                                curVer = XmlVersion.v1_4;
                                found = true;
                                break;
                            default:
                                curVer = XmlVersion.Undefined;
                                found = true;
                                break;
                        }
                    }

                    if (found == true)
                        break;
                }
            }

            // Either no Version element was found or every one read "1.0"; both cases mean 1.0.
            if (found == false)
                curVer = XmlVersion.v1_0;
        }

        /// <summary>
        /// Reports true if the first line mentions utf-16 or the second line references the
        /// unversioned TPWbs.xsd schema. Either one means the file needs FixBadEncodingLabel.
        /// </summary>
        public static bool FileContainsBadEncodingLabel(string fileName)
        {
            bool retVal = false;

            System.IO.StreamReader reader = new System.IO.StreamReader(fileName);

            string line0 = reader.ReadLine();
            if (line0.Contains("utf-16"))
            {
                retVal = true;                
            }

            string line1 = reader.ReadLine();
            if (line1.Contains("TPWbs.xsd"))
            {
                retVal = true;
            }

            reader.Close();

            return retVal;
        }

        public static string FixBadEncodingLabel(string fileName)
        {
            System.IO.StreamReader stream = new System.IO.StreamReader(fileName);

            string first = stream.ReadLine();

            string tmpFile = System.IO.Path.GetTempFileName();

            // The copy is written as UTF-8, so the declaration has to name UTF-8 to match the
            // bytes.
            first = first.Replace("utf-16", "utf-8");

            System.IO.StreamWriter writer = new System.IO.StreamWriter(tmpFile, false, System.Text.Encoding.UTF8);
            writer.WriteLine(first);            

            string second = stream.ReadLine();
            string new2 = second;
            // The third line is read before the second is written, because the schema name depends
            // on the version tag on the line after it.
            string third = stream.ReadLine();
            if (second.Contains("TPWbs.xsd"))
            {
                // With no Version on the third line, the file is treated as 1.0. With
                // "<Version>1.1</Version>", the schema becomes TPWbsV1_1.xsd. Versions 1.3 and 1.4
                // keep TPWbs.xsd.
                if( ! third.Contains("Version") )   //1.0, before we included an official version tag
                {
                    new2 = second.Replace("TPWbs.xsd", "TPWbsV1_0.xsd");
                }
                else
                {
                    if( third.Contains("1.0") )
                    {
                        new2 = second.Replace("TPWbs.xsd", "TPWbsV1_0.xsd");
                    }
                    else if( third.Contains("1.1") )
                    {
                        new2 = second.Replace("TPWbs.xsd", "TPWbsV1_1.xsd");
                    }
                    else if (third.Contains("1.2"))
                    {
                        new2 = second.Replace("TPWbs.xsd", "TPWbsV1_2.xsd");
                    }
                }
            }

            writer.WriteLine(new2);

            writer.WriteLine(third);

            // Copies the remaining lines unchanged, writing each with the writer's own line
            // ending.
            while( stream.Peek() >= 0)
            {
                writer.WriteLine(stream.ReadLine());
            }

            writer.Flush();
            writer.Close();
            stream.Close();

            // The temp file outlives this method; the caller deletes it via DeleteTempXmlFile.
            return tmpFile;
        }

        public static void DeleteTempXmlFile(string fileName)
        {
            System.IO.File.Delete(fileName);
        }

    }
}
