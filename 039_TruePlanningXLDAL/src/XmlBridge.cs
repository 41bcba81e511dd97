/*
 * Loads preferences from an XML file into a Preferences object. A missing file yields a freshly
 * constructed Preferences. If reading or parsing throws, the file is deleted and the object is
 * still returned.
 */
using System.IO;
using TruePlanningXLDomain;
using System.Windows.Forms;

namespace TruePlanningXLDAL
{
    public class XmlBridge : IXmlBridge
    {
        public Preferences GetPreferences(string fileName)
        {
            var prefs = new Preferences();

            // An exception from reading or from LoadFromXml lands in the catch, which deletes the
            // file, so the next call finds no file and returns a fresh Preferences.
            try
            {
                var xmlData = string.Empty;
                if (File.Exists(fileName))
                {
                    using (var reader = new StreamReader(fileName))
                    {
                        xmlData = reader.ReadToEnd();
                        reader.Close();
                    }

                    prefs.LoadFromXml(xmlData);
                }
            }
            catch
            {
                //corrupted preference file most likey cause
                //delete the existing file

                File.Delete(fileName);
            }

            return prefs;
        }
    }
}
