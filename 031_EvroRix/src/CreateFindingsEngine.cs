using System;
using System.Collections.Generic;
using System.Data;

namespace EvroRix
{
    public class CreateFindingsEngine
    {
        #region Member variables

        /// <summary>
        /// Pending results, keyed by finding name or by a comma-joined column list, until
        /// CreateFindings adds them to the workspace.
        /// </summary>
        private Dictionary<string, List<Finding>> _findingsDict;
       
        #endregion Member variables

        #region Constructors

        public CreateFindingsEngine()
        {
            SetDefaultValues();
        }

        #endregion Constructors

        #region Methods

        public void SetDefaultValues()
        {
            if (_findingsDict == null)
            {
                _findingsDict = new Dictionary<string, List<Finding>>();
            }
            else
            {
                _findingsDict.Clear();
            }
        }
        public void GenerateFindings(DataTable dt, GlobalDefinitions.FilterConditions filterConditions, string findingName, Categories tags, int minSampleSize = 1)
        {
            if (dt == null || dt.Rows.Count == 0 || filterConditions == null) { return; }

            #region Initialization
            // Drops results still pending from an earlier call, including any waiting on an
            // overwrite answer.
            _findingsDict.Clear();

            #endregion :Initialization

            #region Build Findings

            //If there is no tag, create a finding of all numeric columns without tag
            if (tags == null || tags.Count == 0)
            {
                var finding = ApplicationSpace.Workspace.CreateFindingForAllNumericColumns(dt, filterConditions, findingName);

                if (finding != null)
                {
                    #region Add finding to cache
                    _findingsDict.Add(finding.Name, new List<Finding> { finding });
                    #endregion :Add finding to cache
                }
            }
            else // Get all different combinations of the tags
            {
                // Combinations arrive ordered by size, so every shorter prefix is built before a
                // longer combination needs it.
                var tagCombinations = GetAllCombinations(tags);

                //Create finding for each 
                foreach (var tagCombination in tagCombinations)
                {
                    var tagCombinationCount = tagCombination.Count;
                    string currentKey = string.Empty;
                    if (tagCombinationCount == 1)
                    {
                        string lastTag = tagCombination[0];
                        List<Finding> findings = ApplicationSpace.Workspace.CreateFindingsBySingleColumn(dt,filterConditions, string.Empty, lastTag, minSampleSize);
                        if (findings != null && findings.Count > 0) 
                        {
                            _findingsDict.Add(lastTag, findings);
                        }
                    }
                    else
                    {
                        // The first column alone was built when its single-column combination was
                        // handled, so only prefixes of two or more columns are built here.
                        for (int i = 1; i < tagCombinationCount; i++)
                        {
                            currentKey = string.Join(", ", tagCombination.GetRange(0, i + 1));
                            // Shared prefixes are built once: "a, b" made for combination [a, b]
                            // is reused for [a, b, c].
                            if (!_findingsDict.ContainsKey(currentKey))
                            {
                                var lastTag = tagCombination[i];
                                var prevKey = string.Join(", ", tagCombination.GetRange(0, i));
                                // A prefix that produced no findings has no key, so no longer
                                // combination built on it yields results.
                                if (_findingsDict.ContainsKey(prevKey))
                                {
                                    List<Finding> accumulatedFindings = new List<Finding>();
                                    foreach (var prevFinding in _findingsDict[prevKey])
                                    {
                                        // Each split starts from the parent finding's own table
                                        // and filters, so it only narrows the parent's rows.
                                        List<Finding> findings = ApplicationSpace.Workspace.CreateFindingsBySingleColumn(prevFinding.DataGridDataTable, prevFinding.FilterConditions, prevFinding.Name, lastTag, minSampleSize);
                                        if (findings != null && findings.Count > 0)
                                        {
                                            accumulatedFindings.AddRange(findings);
                                        }
                                    }

                                    if (accumulatedFindings.Count > 0) 
                                    {
                                        _findingsDict.Add(currentKey, accumulatedFindings);
                                    }
                                }
                            }
                        }
                    }
                }
            }

            var existingFindingNames = ApplicationSpace.Workspace.GetExistingFindingNamesHavingSameName(_findingsDict);
            // On a name clash nothing is added here; the results stay in _findingsDict for
            // CreateFindings.
            if (existingFindingNames.Count > 0)
            {
              string names =   string.Join(", ", existingFindingNames);

                ApplicationSpace.EvroRixMessageBox.MessageBoxActionEnum = GlobalDefinitions.MessageBoxActionEnum.CreateFinding;
                ApplicationSpace.EvroRixMessageBox.Show("Do you need to overwrite the existing findings (" + names + ")?",
                    "Existing Findings Found", System.Windows.Forms.MessageBoxButtons.YesNo, System.Windows.Forms.MessageBoxIcon.Question);
            }
            else
            {
                CreateFindings();
            }

            #endregion :Build Findings
        }
        public void CreateFindings() 
        {
            //Add Findings to Cache
            ApplicationSpace.Workspace.AddFindingsToCache(_findingsDict);

            // Clearing keeps a repeated call from adding the same results twice.
            _findingsDict.Clear();
        }

        #region private functions
        private List<List<string>> GetAllCombinations(Categories tags)
        {
            int len = tags.Count;
            //Get the total number of combinations (2^len - 1)
            int totalCombinations = (int)Math.Pow(2, len) - 1;
            List<List<string>> combinations = new List<List<string>>();

            //Iterate all combinations, from the smallest to the biggest
            for (int i = 1; i < totalCombinations + 1; i++)
            {
                combinations.Add(new List<string>());
                //Sub-loop to get a list of elements in one combination
                for (int j = 0; j < len; j++)
                {
                    // Bit j of i selects tags[j]: with three tags, i = 5 (binary 101) gives tags 0
                    // and 2, always in tag order.
                    if (((int)(i / Math.Pow(2, j))) % 2 != 0)
                    {
                        combinations[combinations.Count - 1].Add(tags[j].Column);
                    }
                }
            }

            Dictionary<string, int> tagIndex = new Dictionary<string, int>();
            //Sort the combinations by their size, then by the positions of their tags
            for (int i = 0; i < tags.Count; i++) 
            {
                // Add throws if two tags name the same column.
                tagIndex.Add(tags[i].Column, i);
            }

            SortedList<Tuple<int, int, int>, List<string>> sortedCombinations = new SortedList<Tuple<int, int, int>, List<string>>();
            foreach (var cmb in combinations)
            {
                int sum = 0;
                foreach (var tag in cmb)
                {
                    sum += tagIndex[tag];
                }
                // Sorted by size, then by the sum of tag positions, then by insertion count. The
                // count keeps keys unique, since SortedList.Add throws on a duplicate key. For
                // example, positions {0, 3} and {1, 2} both sum to 3.
                Tuple<int, int, int> tp = new Tuple<int, int, int>(cmb.Count, sum, sortedCombinations.Count);
                sortedCombinations.Add(tp, cmb);
            }

            List<List<string>> sortedCmbList = new List<List<string>>();
            foreach (KeyValuePair<Tuple<int, int, int>, List<string>> ky in sortedCombinations)
            {
                sortedCmbList.Add(ky.Value);
            }
            return sortedCmbList;
        }
        #endregion
    }
}
#endregion :Methods
