/*
 * Keeps a set of chosen calculators, each identified by a four-part path joined with "~!~"
 * (family, cost object, input, calculator), and mirrors it into a form that shows the available
 * and selected trees. ConvfigureVM must run first: it sets the shared dictionary and the brain and
 * builds the tree of every available calculator. SetSelTemporalForm then pushes both trees into
 * the form. Tree clicks record one pending path, and the Add and Remove buttons apply it to
 * SelectedCalculators and redraw the selected tree. OK stores the selection in preferences, builds
 * and fills calculator sheets, then closes with IsCancled false; Cancel closes and leaves it true.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using TruePlanningXLBrain;
using TruePlanningXLDomain;
using System.Text.RegularExpressions;


namespace TruePlanningXLVM.ViewModels
{
    public class CalculatorSelectedViewModel
    {
        /// <summary>
        /// Keys double as the Order value and come from the largest key plus one, so removals leave
        /// gaps: with keys 0, 1, 2, removing 1 and adding again gives key 3.
        /// </summary>
        public SortedDictionary<int, CalculatorSelection> SelectedCalculators { get; private set; }
        /// <summary>
        /// Stays null until SetSelTemporalForm runs; the button handlers call it without checking.
        /// </summary>
        private ISelCalculator myForm;
        private IBrain myBrain;
        /// <summary>
        /// Tree of every available calculator, built once by BuildCatDefTree from the brain's flat
        /// definition list.
        /// </summary>
        private List<CatalogDef> catDefs;
        /// <summary>
        /// Pending add and pending removal: each setter clears the other, so at most one of these
        /// two fields is non-empty at a time.
        /// </summary>
        private string lastToBeSelectedCalculator;
        private string lastRemovedSelectedCalculator;
        private string curTPVersion;
        /// <summary>
        /// Starts true and becomes false only after OKClicked gets through sheet creation and
        /// preference saving without an exception.
        /// </summary>
        public bool IsCancled { get; private set; }

        public CalculatorSelectedViewModel(string inTPVersion)
        {
            myForm = null;
            myBrain = null;
            catDefs = null;
            lastToBeSelectedCalculator = string.Empty;
            lastRemovedSelectedCalculator = string.Empty;
            curTPVersion = inTPVersion;
            SelectedCalculators = null;
            this.IsCancled = true;
        }
        /// <summary>
        /// Records the available-tree node that the next Add will apply, and drops any pending
        /// removal.
        /// </summary>
        public void SelectedToBeTreeNode(string fullPath)
        {
            lastToBeSelectedCalculator = fullPath;
            lastRemovedSelectedCalculator = string.Empty;

        }
        /// <summary>
        /// Records the selected-tree node that the next Remove will apply, and drops any pending
        /// add.
        /// </summary>
        public void CalculatorSelectedForRemoval(string fullPath)
        {
            lastToBeSelectedCalculator = string.Empty;
            lastRemovedSelectedCalculator = fullPath;
        }
        public void AddButtonPressed()
        {
            CalculatorSelected();
        }
        public void RemoveButtonPressed()
        {
            RemoveSelectedCalculator();
        }
        /// <summary>
        /// Empties the caller's dictionary itself and then blanks the selected tree; the available
        /// tree is untouched.
        /// </summary>
        public void ClearButtonPressed()
        {
            SelectedCalculators.Clear();
            ClearSelections();
        }
        /// <summary>
        /// If CreateSheets or the preference calls throw, the finally block still resets the
        /// operation to None, but IsCancled stays true and the dialog is not closed. When no
        /// project is open, CreateSheets returns early, yet this method still saves the selection
        /// and closes.
        /// </summary>
        public void OKClicked()
        {
            try
            {
                CreateSheets();
                myBrain.SetCurrentOperation(CurrentOperation.ProjectLoad);
                Preferences prefs = myBrain.GetPreferences();
                prefs.UpdateSelectedCalculators(SelectedCalculators);
                myBrain.UpdatePreferences(prefs);
                myBrain.SavePreferenceData();
            }
            finally
            {
                myBrain.SetCurrentOperation(CurrentOperation.None);
            }
            this.IsCancled = false;
            myForm.CloseDialog();
        }
        public void CancleClicked()
        {
            myForm.CloseDialog();
        }

        /// <summary>
        /// With no open project it only shows a message and returns, so no sheets are made.
        /// Otherwise it saves the selection to preferences before creating and filling the
        /// calculator sheets, all under the ProjectLoad operation.
        /// </summary>
        private void CreateSheets()
        {
            // ensure we have a project open
            if (!myBrain.IsProjectOpen())
            {
                myBrain.SendMsg("Please have a TruePlanning project open when creating temporal sheets");
                return;
            }
            try
            {
                myBrain.SetCurrentOperation(CurrentOperation.ProjectLoad);
                Preferences prefs = myBrain.GetPreferences();
                prefs.UpdateSelectedCalculators(SelectedCalculators);
                myBrain.UpdatePreferences(prefs);
                myBrain.SavePreferenceData();
                myBrain.CreateCalculatorSheets();
                myBrain.FillInCalculatorSheets();
            }
            finally
            {
                myBrain.SetCurrentOperation(CurrentOperation.None);
            }
        }
        /// <summary>
        /// Keeps the caller's dictionary object, so later Add, Remove and Clear change the instance
        /// the caller holds. This must run before SetSelTemporalForm, which reads catDefs and
        /// SelectedCalculators.
        /// </summary>
        public void ConvfigureVM(SortedDictionary<int, CalculatorSelection> selectedCalcs, IBrain inBrain)
        {
            SelectedCalculators = selectedCalcs;
            myBrain = inBrain;
            List<string> calcDefs = myBrain.GetCalculatorDefinitionData(false);
            BuildCatDefTree(calcDefs);
        }
        /// <summary>
        /// Shows the full calculator tree on one side and, on the other, the stored selection
        /// regrouped into the same hierarchy.
        /// </summary>
        public void SetSelTemporalForm(ISelCalculator inTemporalsForm)
        {
            myForm = inTemporalsForm;
            myForm.SetToBeSelectedTree(catDefs);
            List<CatalogDef> selectedDefs = GetStoredSelectedCalculatorData();
            myForm.SetSelectedTree(selectedDefs);
        }

        public object[,] GetTreeData(string path)
        {
            return myForm.GetTreeData(path);
        }
        /// <summary>
        /// Returns one column with a row per selection, in ascending key order (the
        /// SortedDictionary order). For keys 0 and 3, row 0 holds key 0's path and row 1 holds key
        /// 3's.
        /// </summary>
        public object[,] GetSelectedCalculators()
        {
            int theCount = SelectedCalculators.Count;
            int cols = 1;
            object[,] data = new object[theCount, cols];
            int row = 0;
            foreach (var key in SelectedCalculators)
            {
                data[row, 0] = key.Value.FullPath;
                row++;
            }

            return data;
        }
        /// <summary>
        /// Regroups the flat selected paths into family, cost object and input nodes, matching each
        /// level by name so that shared prefixes merge. Each input lists each calculator once.
        /// Paths that do not split into exactly four parts are skipped. For example "A~!~B~!~C~!~D"
        /// and "A~!~B~!~C~!~E" give one input C holding D and E.
        /// </summary>
        private List<CatalogDef> GetStoredSelectedCalculatorData()
        {
            List<CatalogDef> retVal = new List<CatalogDef>();
            foreach (var item in SelectedCalculators)
            {
                string fullPath = item.Value.FullPath;
                // The separator contains no regex metacharacters, so this splits on the literal
                // text.
                string[] bits = Regex.Split(fullPath, "~!~");
                if (bits.Length == 4)
                {
                    CatalogDef currentFamily = null;
                    IEnumerable<CatalogDef> cats = retVal.Where(z => z.Name == bits[0]);
                    if (cats.Count() == 0)
                    {
                        currentFamily = new CatalogDef() { Name = bits[0] };
                        retVal.Add(currentFamily);
                    }
                    else
                    {
                        currentFamily = cats.First();
                    }
                    CostObjectDef currentCostObject = null;
                    IEnumerable<CostObjectDef> costObjs = currentFamily.myCOs.Where(z => z.Name == bits[1]);
                    if (costObjs.Count() == 0)
                    {
                        currentCostObject = new CostObjectDef() { Name = bits[1] };
                        currentFamily.myCOs.Add(currentCostObject);
                    }
                    else
                    {
                        currentCostObject = costObjs.First();
                    }

                    InputDef currentInput = null;
                    IEnumerable<InputDef> inputs = currentCostObject.myInputs.Where(z => z.Name == bits[2]);
                    if (inputs.Count() == 0)
                    {
                        currentInput = new InputDef() { Name = bits[2] };
                        currentCostObject.myInputs.Add(currentInput);
                    }
                    else
                    {
                        currentInput = inputs.First();
                    }
                    if(!currentInput.Calculators.Contains(bits[3]))
                    {
                        currentInput.Calculators.Add(bits[3]);
                    }
                }
            }
            // Families, cost objects and inputs are sorted by name; calculators within an input
            // keep the order they were selected in.
            retVal = retVal.OrderBy(z => z.Name).ToList();
            foreach (CatalogDef cd in retVal)
            {
                cd.myCOs = cd.myCOs.OrderBy(z => z.Name).ToList();
                foreach (CostObjectDef co in cd.myCOs)
                {
                    co.myInputs = co.myInputs.OrderBy(z => z.Name).ToList();
                }
            }
            return retVal;
        }
        /// <summary>
        /// Does nothing when no node is pending, when the path has fewer than four parts, or when
        /// the same FullPath is already selected. In those cases the pending path is kept.
        /// </summary>
        private void CalculatorSelected()
        {
            // ensure we have something to add to the list
            if (String.IsNullOrEmpty(lastToBeSelectedCalculator))
            {
                return;
            }
            string[] bits = Regex.Split(lastToBeSelectedCalculator, "~!~");
            if (bits.Length < 4)
            {
                return;
            }
            if (SelectedCalculators.Values.Where(z => z.FullPath == lastToBeSelectedCalculator).Count() > 0)
            {
                return;
            }
            // An empty set starts at key 0; keys {0, 2} give 3.
            int theKey = 0;
            if (SelectedCalculators.Count() > 0)
            {
                theKey = SelectedCalculators.Keys.Max() + 1;
            }
            SelectedCalculators.Add(theKey, new CalculatorSelection() { Name = bits[3], FullPath = lastToBeSelectedCalculator, Order = theKey, Type = "Calculator" });
            List<CatalogDef> catDefs = GetStoredSelectedCalculatorData();
            myForm.SetSelectedTree(catDefs);
            // Clears the pending path so that pressing Add again does nothing until another node
            // is chosen.
            lastToBeSelectedCalculator = string.Empty;
        }
        /// <summary>
        /// Finds the entry whose FullPath matches the pending removal. The pending path is not
        /// cleared, so a second Remove finds nothing left to remove.
        /// </summary>
        private void RemoveSelectedCalculator()
        {
            // ensure that we have something to remove
            if (string.IsNullOrEmpty(lastRemovedSelectedCalculator))
            {
                return;
            }
            int theKeyToRemove = -1;
            foreach (var selectedCalc in SelectedCalculators)
            {
                if (selectedCalc.Value.FullPath == lastRemovedSelectedCalculator)
                {
                    theKeyToRemove = selectedCalc.Key;
                }
            }
            // there is something to remove so remove
            if(theKeyToRemove >= 0)
            {
                SelectedCalculators.Remove(theKeyToRemove);
                List<CatalogDef> catDefs = GetStoredSelectedCalculatorData();
                myForm.SetSelectedTree(catDefs);
            }

        }

        /// <summary>
        /// Only redraws the selected tree as empty; the caller empties the dictionary.
        /// </summary>
        private void ClearSelections()
        {
      
            List<CatalogDef> stuffToSet = new List<CatalogDef>();
            myForm.SetSelectedTree(stuffToSet);
        }
        /// <summary>
        /// Uses the same name-matching merge as GetStoredSelectedCalculatorData, but over all
        /// definitions and without sorting, so nodes keep the brain's list order. Entries that do
        /// not have exactly four parts are dropped.
        /// </summary>
        private void BuildCatDefTree(List<string> data)
        {
            catDefs = new List<CatalogDef>();
            foreach (string input in data)
            {
                string familyName;
                string coName;
                string inputName;
                string[] bits = Regex.Split(input, "~!~");
                if (bits.Length == 4)
                {
                    familyName = bits[0];
                    coName = bits[1];
                    inputName = bits[2];
                    string calcName = bits[3];
                    // look for family in catDefTreeData
                    CatalogDef currentFamily = null;
                    IEnumerable<CatalogDef> cats = catDefs.Where(z => z.Name == familyName);
                    if (cats.Count() == 0)
                    {
                        currentFamily = new CatalogDef() { Name = familyName };
                        catDefs.Add(currentFamily);
                    }
                    else
                    {
                        currentFamily = cats.First();
                    }
                    CostObjectDef currentCostObject = null;
                    IEnumerable<CostObjectDef> costObjs = currentFamily.myCOs.Where(z => z.Name == coName);
                    if (costObjs.Count() == 0)
                    {
                        currentCostObject = new CostObjectDef() { Name= coName };
                        currentFamily.myCOs.Add(currentCostObject);
                    }
                    else
                    {
                        currentCostObject = costObjs.First();
                    }
                    InputDef currentInput = null;
                    IEnumerable<InputDef> inputs = currentCostObject.myInputs.Where(z => z.Name == inputName);
                    if (inputs.Count() == 0)
                    {
                        currentInput = new InputDef() { Name = inputName };
                        currentCostObject.myInputs.Add(currentInput);
                    }
                    else
                    {
                        currentInput = inputs.First();
                    }
                    if (!currentInput.Calculators.Contains(calcName))
                    {
                        currentInput.Calculators.Add(calcName);
                    }
                }
            }

        }
    }
}
