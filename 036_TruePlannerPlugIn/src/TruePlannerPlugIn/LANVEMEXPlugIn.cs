/*
 * Bridges a host's component plug-in interface to a TruePlanning project. run turns the configured
 * variables into a run-sequence XML request, opens the project named in settings, runs one
 * iteration, closes the project and writes each returned value back to the host. fromString and
 * toString move the configuration between the host's setup string and settings, and show opens the
 * settings form owned by the host window. host is dereferenced by show, run, fromString and
 * toString, so it must be set before any of them is called.
 */
using ComponentPlugIn;
using PlugInMetaData;
using Melnoro.PlugIn;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Runtime.InteropServices;
using System.Windows.Forms;
using Melnoro.PlugIn.Forms;



namespace TruePlannerPlugIn
{
    [Guid("A0B4EE7D-B7C6-4092-BEF8-5BD25CA8C83D")]
    [ProgId("TruePlannerPlugIn16SR4.Application")]
    public partial class LANVEMEXPlugIn : IComponentPlugIn
    {
        /// <summary>
        /// Static, so run calls are serialized across every instance in the process, not just
        /// within one.
        /// </summary>
        private static object _locker = new Object();

        public IPHXHost host;
        /// <summary>
        /// Holds the variable list, login and project record that run reads; fromString refills it.
        /// </summary>
        public LANVEMEXPlugInSettings settings = new LANVEMEXPlugInSettings();

        private LANVEMEXPlugInForm _form;
        private LANVEMEXWindowsHook _hook;

        /// <summary>
        /// Wraps a raw host window handle as an IWin32Window so WinForms can make the host window
        /// the owner of the settings form.
        /// </summary>
        public class LANVEMEXOwnerWnd : IWin32Window
        {
            private IntPtr _hWnd;

            public LANVEMEXOwnerWnd(IntPtr hWnd)
            {
                _hWnd = hWnd;
            }

            public IntPtr Handle
            {
                get
                {
                    return this._hWnd;
                }
            }
        }

        public LANVEMEXPlugIn() { }
        ~LANVEMEXPlugIn()
        {
            if (_hook != null)
            {
                _hook.Dispose();
            }
        }

        [DllImport("user32.dll")]
        private static extern IntPtr SetParent(IntPtr hWndChild, IntPtr hWndNewParent);

        public void onEnd() { }

        public void run()
        {
            lock (_locker)
            {
                try
                {
                    // Builds one run with one element per variable: an input with userData Cost
                    // and current value 12.5 becomes <input name="Cost" value="12.5" />, and an
                    // output gets an empty value.
                    string input = "";
                    input += "<run-sequence iterations=\"1\">\n";
                    input += "   <run>\n";

                    foreach (Melnoro.PlugIn.LANVEMEXVarInfo v in settings.LANVEMEXVarInfoList)
                    {
                        // Variables whose names start with the attribute prefix are left out of
                        // the request.
                        if (!v.varName.StartsWith(Globals.ATTRIBUTE_PREFIX))
                        {
                            if (v.isInput)
                            {
                                input += "      <input name=\"" + Globals.EscapeXMLSpecialCharacters(v.userData) + "\" value=\"" + Globals.EscapeXMLSpecialCharacters(GetXML(v)) + "\" />\n";
                            }
                            else 
                            {
                                // Outputs with empty userData are not requested, since userData is
                                // what matches a returned element back to its variable.
                                if (v.userData != String.Empty)
                                {
                                    input += "      <output name=\"" + Globals.EscapeXMLSpecialCharacters(v.userData) + "\" value=\"\" />\n";
                                }
                            }
                        }
                    }
                    input += "   </run>\n";
                    input += "</run-sequence>\n";

                    // A new TruePlanner per run, so no project stays open between runs. When no
                    // project is opened, because login or record is null or no server project
                    // matches, Project stays null and the run stops here.
                    TruePlanner tp = new TruePlanner();
                    tp.OpenProject(settings.Login, settings.ProjectRecord);
                    if (tp.Project == null)
                    {
                        throw new Exception("Project not found");
                    }
                    try
                    {
                        input = tp.Project.RunIteration(input);
                    }
                    catch (Exception ex)
                    {
                        throw ex;
                    }
                    finally {
                        // The project is closed whether or not RunIteration throws.
                        tp.Project.Close();
                    }

                    // The response replaces input; the root's first child is read as the run
                    // element, and each of its child elements carries name, value and optionally
                    // error.
                    var doc = new System.Xml.XmlDocument();
                    doc.LoadXml(input);

                    foreach (System.Xml.XmlElement elem in doc.DocumentElement.ChildNodes[0].ChildNodes)
                    {
                        string userData = elem.GetAttribute("name");
                        // Find returns the first match, so several variables sharing one userData
                        // all resolve to the first of them.
                        var v = settings.LANVEMEXVarInfoList.Find(x => x.userData == userData);
                        if (v == null)
                        {
                            throw new Exception("can't find " + userData);
                        }
                        if (elem.GetAttribute("error") != "")
                        {
                            string message = elem.GetAttribute("error");
                            string name = v.name;
                            // Shortens the reported name to the text after .Inputs. (8 characters)
                            // or .Outputs. (9 characters), so Model.Part.Inputs.Mass becomes Mass;
                            // a name with neither keeps its full text.
                            int nIndex = v.name.IndexOf(".Inputs.");
                            if (nIndex >= 0)
                            {
                                name = v.name.Substring(nIndex + 8);
                            }
                            else
                            {
                                nIndex = v.name.IndexOf(".Outputs.");
                                if (nIndex >= 0)
                                {
                                    name = v.name.Substring(nIndex + 9);
                                }
                            }

                            throw new Exception(message + ": " + name);
                        }

                        var outputData = elem.GetAttribute("value");

                        // Values that parse as a double under the current culture reach the host
                        // as numbers, others as strings; a missing value attribute gives an empty
                        // string, which is passed on as text.
                        double outputNumericData = 0;
                        if (Double.TryParse(outputData, out outputNumericData))
                        {
                            host.setValue(v, outputNumericData);
                        }
                        else
                        {
                            host.setValue(v, outputData);
                        }
                    }
                }
                catch (Exception ex)
                {
                    // Every failure above surfaces as this one exception carrying the original
                    // message.
                    throw new Exception("Cannot execute TruePlanner project.\nTruePlanner Reason: " + ex.Message);
                }
            }
        }

        /// <summary>
        /// Returns the variable's host value as XML-escaped text: setting InnerText and reading
        /// InnerXml turns a&lt;b into a&amp;lt;b. A null variable or null value gives an empty
        /// string.
        /// </summary>
        private string GetXML(LANVEMEXVarInfo lanvemexVarInfo)
        {
            if (lanvemexVarInfo == null)
            {
                return "";
            }

            var doc = new System.Xml.XmlDocument();
            var elem = doc.CreateElement("temp");

            object value = Globals.GetValue(host, lanvemexVarInfo.name);
            if (value != null)
            {
                elem.InnerText = value.ToString();
            }

            return elem.InnerXml;
        }


        public bool show()
        {
            // Reuses the form unless it was never created or has been disposed, so repeated calls
            // do not open extra windows.
            if (_form == null || _form.IsDisposed)
                _form = new LANVEMEXPlugInForm(this);

            _form.Show(new LANVEMEXOwnerWnd(host.hWnd));

            return false;
        }

        public void fromString(string setupString)
        {
            // Parses twice: the first pass fills the variable list, which the host receives and
            // registers through updateVars, and only then does the host-aware pass run.
            settings.fromString(setupString);
            host.vars = settings.LANVEMEXVarInfoList;
            host.updateVars();
            settings.fromString(setupString, host);
        }

        public string toString()
        {
            return settings.toString(host);
        }

        /// <summary>
        /// Copies Include flags from the settings table to the project's grid: rows are compared by
        /// index, each differing cell becomes a (row, column, value) triple, and the triples go to
        /// SetGrid as an n-by-3 array. It returns early when the data set lacks exactly two tables,
        /// the named table is missing, or nothing differs.
        /// </summary>
        private void SetCOProperties(TruePlanner tp)
        {
            var ocGridOptions = tp.Application.NewGridOptions("CProjectElementDataItemEngine");
            ocGridOptions.SetFeatureValue("ProjectToken", tp.Project.Id.ToString());
            var ocDsGrid = tp.TPApiSupport.GetDataSet(tp.Application, ocGridOptions);
            if (ocDsGrid.Tables.Count != 2)
            {
                return;
            }

            var dt = Globals.GetDataTableByName(ocDsGrid, Globals.COPropertiesTableName);
            if (dt == null)
            {
                return;
            }

            int nColInclude = dt.Columns.IndexOf(Globals.DataItemViewColumns.Include);
            List<Tuple<int, int, string>> changes = new List<Tuple<int, int, string>>();

            for (int i = 0; i < settings.CoProperties.CoPropertiesTable.Rows.Count; i++)
            {
                string s1 = dt.Rows[i][Globals.DataItemViewColumns.Include].ToString();
                string s2 = settings.CoProperties.CoPropertiesTable.Rows[i][Globals.DataItemViewColumns.Include].ToString();
                if (s1 != s2)
                {
                    Tuple<int, int, string> item = new Tuple<int, int, string>(i, nColInclude, s2);
                    changes.Add(item);
                }
            }
            if (changes.Count == 0)
            {
                return;
            }
            var tpApiArray = new object[changes.Count, 3];
            for (int i = 0; i < changes.Count; i++)
            {
                var item = changes[i];
                tpApiArray.SetValue(item.Item1, i, 0);
                tpApiArray.SetValue(item.Item2, i, 1);
                tpApiArray.SetValue(item.Item3, i, 2);
            }

            tp.TPApiSupport.SetGrid(ocDsGrid.Tables.IndexOf(dt), ocGridOptions, tpApiArray);
        }
    }
}
