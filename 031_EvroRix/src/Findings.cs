/*
 * Keeps an ordered collection of Finding objects, looked up by Guid or name, with helpers that
 * add, replace and remove the named FindingContent entries inside each finding, and saves and
 * loads the whole set. Lookups scan linearly and take the first match. Contents, filter conditions
 * and tables passed in are stored as copies, except in AddFindings, which adds the given objects.
 * ToExcelFiles writes one numbered workbook per finding plus a version file, FromExcelFiles reads
 * them back in numeric order, and FromXMLFile builds one single-content finding per XML Finding
 * node.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Data;
using System.IO;
using System.Linq;
using System.Xml;

using static EvroRix.ApplicationSpace;
using static EvroRix.GlobalDefinitions;

namespace EvroRix
{
    public class Findings : System.Collections.ObjectModel.Collection<Finding>
    {
        public void AddFindingContent(Finding finding,
            FindingContent findingContent,
            int fcIndex,
            FilterConditions filterConditions,
            DataTable dataGridTable)
        {
            if (findingContent == null) return;

            // An existing finding with the content's FindingId has its type set to
            // CostObjectFinding and its description refreshed before the content is merged.
            if (Contains(findingContent.FindingId))
            {
                Finding existingFinding = GetFinding(findingContent.FindingId);

                // update perspectives in case of Cost Object Finding
                existingFinding.Type = FindingType.CostObjectFinding;
                existingFinding.Description = finding.Description;

                if (existingFinding.Type == FindingType.CostObjectFinding)
                {
                    Tuple<int, FindingContent> tuple = existingFinding.GetFindingContentTuple(findingContent.Name);

                    // A content with the same name is replaced at its old position; otherwise it
                    // goes to fcIndex, or is appended when fcIndex is negative, e.g. -1.
                    if (tuple != null)
                    {
                        int index = tuple.Item1;
                        existingFinding.FindingContents.RemoveAt(index);
                        existingFinding.FindingContents.Insert(index, findingContent.Name, findingContent.Copy());
                    }
                    else
                    {
                        if (fcIndex >= 0)
                            existingFinding.FindingContents.Insert(fcIndex, findingContent.Name, findingContent.Copy());
                        else
                            existingFinding.FindingContents.Add(findingContent.Name, findingContent.Copy());
                    }
                }
                else
                {
                    existingFinding.FindingContents.Add(findingContent.Name, findingContent.Copy());
                }
            }
            else
            {
                // The stored finding gets copies of the filter conditions, table and content, so
                // later edits by the caller do not reach it.
                Finding newFinding = new Finding();
                newFinding.Id = findingContent.FindingId;
                newFinding.Type = finding.Type;
                newFinding.FilterConditions = filterConditions.Copy();
                newFinding.DataGridDataTable = dataGridTable == null ? null : dataGridTable.Copy();
                newFinding.Description = finding.Description;
                newFinding.FindingContents.Add(findingContent.Name, findingContent.Copy());
                newFinding.Name = finding.Name;
                newFinding.UpdateValidation.Copy(finding.UpdateValidation);

                // Observations is the row count of the copied table, or 0 when no table was given.
                if (newFinding.DataGridDataTable == null)
                    newFinding.Observations = 0;
                else
                    newFinding.Observations = newFinding.DataGridDataTable.Rows.Count;

                Add(newFinding);
            }
        }

        public void RemoveFinding(Finding finding)
        {
            if (finding == null) return;

            if (Contains(finding.Id))
            {
                Finding existingFinding = GetFinding(finding.Id);
                Remove(existingFinding);
            }
        }

        public int RemoveFindingContent(FindingContent findingContent, bool removeEmptyFinding)
        {
            // Returns the content's former position in its finding, or -1 when the content is
            // null, its finding is unknown or no content has that name.
            int index = -1;

            if (findingContent == null) return index;

            if (Contains(findingContent.FindingId))
            {
                Finding existingFinding = GetFinding(findingContent.FindingId);

                Tuple<int, FindingContent> tuple = existingFinding.GetFindingContentTuple(findingContent.Name);
                if (tuple == null) return index;

                index = tuple.Item1;

                existingFinding.FindingContents.RemoveAt(index);

                // The whole finding is dropped when removeEmptyFinding is set and its type is
                // InputFinding, whatever number of contents remains.
                if (existingFinding.Type == FindingType.InputFinding && removeEmptyFinding)
                    Remove(existingFinding);
            }

            return index;
        }

        public void SetFindingContent(Finding finding, FindingContent findingContent)
        {
            if (finding == null) return;

            // Description and name are updated even when findingContent is null; the content is
            // matched by its Id, replaced at the same position keyed by its Name, and not added
            // when no match exists.
            if (Contains(finding.Id))
            {
                Finding existingFinding = GetFinding(finding.Id);
                existingFinding.Description = finding.Description;
                existingFinding.Name = finding.Name;

                if (findingContent == null) return;

                var kv = existingFinding.GetFindingContentTuple(findingContent.Id);
                if (kv != null)
                {
                    existingFinding.FindingContents.RemoveAt(kv.Item1);
                    existingFinding.FindingContents.Insert(kv.Item1, findingContent.Name, findingContent.Copy());
                }
            }
        }

        public FindingContent GetFindingContent(Guid findingId, string findingContentName)
        {
            // Returns null for a null or empty name, an unknown finding id, or a finding with no
            // content of that name.
            if (string.IsNullOrEmpty(findingContentName)) return null;

            if (Contains(findingId))
            {
                Finding findingElement = GetFinding(findingId);
                if (findingElement.FindingContents.Contains(findingContentName))
                    return (FindingContent)findingElement.FindingContents[findingContentName];
                else
                    return null;
            }
            else
                return null;
        }


        /*** Function ------------------------------------------------------------------*/
        public bool Contains(Guid id)
        {
            return this.Any(item => item.Id == id);
        }

        /*** Function ------------------------------------------------------------------*/
        public Finding GetFinding(Guid id)
        {
            return this.FirstOrDefault(item => item.Id == id);
        }

        /*** Function ------------------------------------------------------------------*/
        public Finding GetFinding(string findingName)
        {
            // With duplicate names, the earliest finding in collection order is returned.
            return this.FirstOrDefault(item => item.Name == findingName);
        }

        /*** Function ------------------------------------------------------------------*/
        public bool IsFindingNameExist(string findingName)
        {
            return this.Any(item => item.Name == findingName);
        }

        /*** Function ------------------------------------------------------------------*/
        public bool AreAllFindingsValid()
        {
            // Looks only at each finding's own UpdateValidation; invalid contents inside a valid
            // finding are counted by GetNumberOfInvalidFindingsCount but not seen here.
            return !this.Any(item => item.UpdateValidation.IsValid() == false);
        }

        /*** Function ------------------------------------------------------------------*/
        public int GetNumberOfInvalidFindingsCount()
        {
            int retCount = 0;

            foreach (Finding finding in this)
            {
                if (finding.UpdateValidation.IsValid() == false)
                {
                    retCount++;
                }
                else
                {
                    // A valid finding counts once if any of its contents is invalid, and break
                    // stops at the first. Example: one invalid finding, one valid finding with two
                    // invalid contents and one fully valid finding give 2.
                    foreach (DictionaryEntry kv in finding.FindingContents)
                    {
                        if (((FindingContent)kv.Value).UpdateValidation.IsValid() == false)
                        {
                            retCount++;
                            break;
                        }
                    }
                }
            }
            return retCount;
        }

        /*** Function ------------------------------------------------------------------*/
        public void AddFindings(Findings srcFindings)
        {
            if (srcFindings == null) return;

            foreach (Finding srcFinding in srcFindings)
            {
                // On a duplicate Id the exception leaves the findings added before it in place.
                if (this.Contains(srcFinding.Id))
                    throw new Exception("Existing finding has the same Id.");

                this.Add(srcFinding);
            }
        }


        /*** Function ------------------------------------------------------------------*/
        public void ToExcelFiles(string findingsPath, bool forCalibrationRun)
        {
            int i = 1;
            foreach (Finding finding in this)
            {
                // Files are named by position from 1, e.g. the third finding becomes "3.xlsx",
                // which FromExcelFiles parses back into its order.
                string p = Path.Combine(findingsPath, i.ToString());
                string path = p + ".xlsx";

                finding.ToExcelFile(path, forCalibrationRun);

                i++;
            }

            // Write out the version.
            string versionPath = Path.Combine(findingsPath, GlobalDefinitions.GetKBControlFileName(KBFileTagEnum.Version));
            string version = ApplicationInfo.GetVersion();
            System.IO.File.WriteAllText(versionPath, version);
        }

        /*** Function ------------------------------------------------------------------*/
        public bool FromExcelFiles(string findingsPath)
        {
            // Cleared first, so a false return leaves the collection empty.
            Clear();

            if (string.IsNullOrEmpty(findingsPath)) return false;

            if (Directory.Exists(findingsPath) == false)
                return false;

            var paths = Directory.GetFiles(findingsPath).ToList();
            var fileInOrder = new SortedList();

            foreach (string path in paths)
            {
                string fileName = Path.GetFileName(path);

                // Control files written beside the workbooks are skipped so only finding files are
                // parsed.
                if (fileName == GlobalDefinitions.GetKBControlFileName(KBFileTagEnum.MainData)) continue;
                if (fileName == GlobalDefinitions.GetKBControlFileName(KBFileTagEnum.Version)) continue;
                if (fileName == GlobalDefinitions.GetKBControlFileName(KBFileTagEnum.FilterConditionsEXCEL)) continue;

                string name = Path.GetFileNameWithoutExtension(path);
                int n = -1;

                // A name that is not a plain integer may still be accepted by its part before the
                // first dot: "4.old.xlsx" gives name "4.old" and key 4, while "notes.xlsx" is
                // skipped.
                if (!int.TryParse(name, out n))
                {
                    int n1 = name.IndexOf(".");
                    if (n1 >= 0)
                    {
                        string substr = name.Substring(0, n1);
                        if (!int.TryParse(substr, out n))
                        {
                            continue;
                        }
                    }
                    else continue;
                }

                // SortedList orders by the integer key, so 10 comes after 2; two files with the
                // same number, such as "2.xlsx" and "2.b.xlsx", make Add throw.
                fileInOrder.Add(n, path);
            }

            int count = fileInOrder.Count;
            for (int i = 0; i < count; i++)
            {
                Finding finding = new Finding();
                finding.FromExcelFile(fileInOrder.GetByIndex(i).ToString());
                this.Add(finding);
            }

            // True only when at least one numbered workbook was loaded.
            if (count > 0) return true;
            return false;
        }

        /*** Function ------------------------------------------------------------------*/
        public void FromXMLFile(string kbFolderPath)
        {
            Clear();

            if (String.IsNullOrEmpty(kbFolderPath)) return;

            if (Directory.Exists(kbFolderPath) == false)
                return;

            string[] uids = Directory.GetDirectories(kbFolderPath);

            // With no subfolders the findings file is read from the folder itself; with subfolders
            // only their files are read and a findings file in the root folder is ignored.
            if (uids.Count() == 0)
            {
                string workingDir = kbFolderPath + @"\";
                string filename = workingDir + GlobalDefinitions.GetKBControlFileName(KBFileTagEnum.Findings);

                ImportXML(workingDir, filename);

                return;
            }

            // Sorting the subfolder paths makes the order of the loaded findings the same on every
            // run.
            Array.Sort(uids);
            foreach (string uidPath in uids)
            {
                string uid = uidPath + @"\";
                string filename = uid + GlobalDefinitions.GetKBControlFileName(KBFileTagEnum.Findings);
                ImportXML(uid, filename);
            }
        }

        /*** Function ------------------------------------------------------------------*/
        private void ImportXML(string findingDir, string findsFileName)
        {
            // A missing folder or findings file returns quietly with nothing added.
            if (Directory.Exists(findingDir) == false ||
                File.Exists(findsFileName) == false) return;

            XmlDocument doc = new XmlDocument();
            doc.Load(findsFileName);
            XmlNodeList finds = (doc.SelectSingleNode("/Findings")).SelectNodes("./Finding");
            foreach (XmlNode find in finds)
            {
                Finding finding = new Finding();

                string idStr = GlobalDefinitions.GetAttributeValue(find, "Id");
                // Guid.Parse throws when the attribute text is not a valid GUID, ending the import
                // partway.
                finding.Id = Guid.Parse(idStr);

                // Each XML Finding node becomes one finding holding a single content; FindingId is
                // set after FromXML, and the finding takes its name from the content.
                FindingContent content = new FindingContent(finding.Id);
                content.FromXML(find, findingDir, finding);
                content.FindingId = finding.Id;

                finding.Name = content.Name;
                finding.FindingContents.Add(content.Name, content);

                this.Add(finding);
            }
        }
    }
}
