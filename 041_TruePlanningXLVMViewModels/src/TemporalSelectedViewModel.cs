/*
 * Keeps a list of chosen temporal inputs, each a three-part path joined with "~!~" (family, cost
 * object, input), and mirrors it into a form that shows the available and selected trees.
 * ConvfigureVM must run first to set the shared list and the brain and to load the available tree.
 * SetSelTemporalForm then pushes both trees to the form. Tree clicks record one pending path,
 * applied by Add or Remove. OK saves the list to preferences and builds and fills temporal sheets;
 * Cancel just closes.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using TruePlanningXLBrain;
using TruePlanningXLDomain;


namespace TruePlanningXLVM.ViewModels
{
    public class TemporalSelectedViewModel
    {
        /// <summary>
        /// Holds the caller's list object, so Add, Remove and Clear change the instance the caller
        /// holds; entries keep insertion order.
        /// </summary>
        public List<string> SelectedTemporals { get; private set; }
        private ISelTemporals myForm;
        private IBrain myBrain;
        private List<CatalogDef> catDefs;
        /// <summary>
        /// Pending add and pending removal: each setter clears the other, so at most one of these
        /// two fields is non-empty at a time.
        /// </summary>
        private string lastToBeSelectedInput;
        private string lastRemoveSelectedInput;
        private string curTPVersion;
        public bool IsCancled { get; private set; }

        /// <summary>
        /// The list, brain, form and tree stay null until ConvfigureVM and SetSelTemporalForm run.
        /// </summary>
        public TemporalSelectedViewModel(string inTPVersion)
        {
            lastToBeSelectedInput = string.Empty;
            lastRemoveSelectedInput = string.Empty;
            IsCancled = true;
            curTPVersion = inTPVersion;
        }
        public void SelectedToBeTreeNode(string fullPath)
        {
            lastToBeSelectedInput = fullPath;
            lastRemoveSelectedInput = string.Empty;

        }
        public void InputSelectedForRemoval(string fullPath)
        {
            lastRemoveSelectedInput = fullPath;
            lastToBeSelectedInput = string.Empty;
        }
        public void AddButtonPressed()
        {
            InputSelected();
        }
        public void RemoveButtonPressed()
        {
            RemoveSelectedInput();
        }
        /// <summary>
        /// Empties the caller's list and then blanks the selected tree; the available tree is
        /// unchanged.
        /// </summary>
        public void ClearButtonPressed()
        {
            SelectedTemporals.Clear();
            ClearSelections();
        }
        /// <summary>
        /// Sets IsCancled false and closes even when CreateSheets returned early because no project
        /// was open. An exception from CreateSheets skips both steps.
        /// </summary>
        public void OKClicked()
        {
            CreateSheets();
            IsCancled = false;
            myForm.CloseDialog();
        }
        public void CancleClicked()
        {
            myForm.CloseDialog();
        }

        /// <summary>
        /// With no open project it only shows a message. Otherwise, under the ProjectLoad
        /// operation, it saves the list to preferences, creates the temporal sheets and then fills
        /// them. The finally block puts the operation back to None even if a step throws.
        /// </summary>
        private void CreateSheets()
        {
            // ensure we have a project open
            if(!myBrain.IsProjectOpen())
            {
                myBrain.SendMsg("Please have a TruePlanning project open when creating temporal sheets");
                return;
            }
            try
            {
                myBrain.SetCurrentOperation(CurrentOperation.ProjectLoad);
                Preferences prefs = myBrain.GetPreferences();
                prefs.UpdateSelectedTemporalInputs(SelectedTemporals);
                myBrain.UpdatePreferences(prefs);
                myBrain.SavePreferenceData();
                myBrain.CreateTemporalSheets();
                myBrain.FillInTemporalSheets();
            }
            finally
            {
                myBrain.SetCurrentOperation(CurrentOperation.None);
            }
        }
        /// <summary>
        /// The available tree comes from the brain, ordered according to the SortInputsAlpha
        /// preference.
        /// </summary>
        public void ConvfigureVM(List<string> selectedTemps, IBrain inBrain)
        {
            SelectedTemporals = selectedTemps;
            myBrain = inBrain;
            catDefs = myBrain.GetCatalogTreeOfTemporals(myBrain.GetPreferences().SortInputsAlpha);
        }
        public void SetSelTemporalForm(ISelTemporals inTemporalsForm)
        {
            myForm = inTemporalsForm;
            myForm.SetToBeSelectedTree(catDefs);
            List<CatalogDef> selectedDefs = GetStoredSelectedTemporalData();
            myForm.SetSelectedTree(selectedDefs);
        }
        /// <summary>
        /// One column with a row per selected path, in list order.
        /// </summary>
        public object[,] GetSelectedTemporals()
        {
            int theCount = SelectedTemporals.Count;
            int cols = 1;
            object[,] data = new object[theCount,cols];
            int row = 0;
            foreach (string temporal in SelectedTemporals)
            {
                data[row, 0] = temporal;
                row++;
            }

            return data;
        }
        public object[,] GetTreeData(string path)
        {
            return myForm.GetTreeData(path);
        }
        /// <summary>
        /// Regroups the flat paths into family, cost object and input nodes. Paths that do not
        /// split into exactly three parts are skipped, and repeated inputs merge. For example
        /// "F~!~C~!~I2" and "F~!~C~!~I1" give family F, cost object C, inputs I1 then I2. Families
        /// come out in the SortedDictionary's key order; cost objects and inputs are sorted by name
        /// afterwards.
        /// </summary>
        private List<CatalogDef> GetStoredSelectedTemporalData()
        {
            SortedDictionary<string, CatalogDef> rstCatDefs = new SortedDictionary<string, CatalogDef>();
            foreach (string path in SelectedTemporals)
            {
                // Splits on the literal separator, keeping empty parts, so "F~!~~!~I" yields three
                // parts with an empty middle.
                string[] bits = path.Split(new string[] { "~!~" }, StringSplitOptions.None);
                if (bits.Length == 3)
                {
                    if (!rstCatDefs.ContainsKey(bits[0]))
                    {
                        rstCatDefs.Add(bits[0], new CatalogDef());
                        rstCatDefs[bits[0]].Name = bits[0];
                    }
                    CatalogDef currentFamily = rstCatDefs[bits[0]];
                    // check if CO is in the list
                    IEnumerable<CostObjectDef> theExistingCOs = currentFamily.myCOs.Where(z => z.Name == bits[1]);
                    // A new cost object is created together with its first input. An existing one
                    // only gains the input if no input with that name is there yet.
                    if (theExistingCOs.Count() == 0)
                    {
                        CostObjectDef theNewCO = new CostObjectDef();
                        theNewCO.Name = bits[1];
                        currentFamily.myCOs.Add(theNewCO);
                        InputDef theInput = new InputDef();
                        theInput.Name = bits[2];
                        theNewCO.myInputs.Add(theInput);
                    }
                    else
                    {
                        CostObjectDef theInputCO = theExistingCOs.First();
                        if (theInputCO != null)
                        {
                            if (theInputCO.myInputs.Where(z => z.Name == bits[2]).Count() == 0)
                            {
                                InputDef theNewInput = new InputDef();
                                theNewInput.Name = bits[2];
                                theInputCO.myInputs.Add(theNewInput);
                            }
                        }
                    }
                }
            }
            // alpabetize the stuff
            List<CatalogDef> theCatDefs = rstCatDefs.Values.ToList();
            foreach(CatalogDef cd in theCatDefs)
            {
                cd.myCOs = cd.myCOs.OrderBy(z => z.Name).ToList();
                foreach(CostObjectDef co in cd.myCOs)
                {
                    co.myInputs = co.myInputs.OrderBy(z => z.Name).ToList();
                }
            }
            return theCatDefs;
        }
        /// <summary>
        /// Adds the pending path unless it is already in the list, and redraws the selected tree
        /// only when something was added. The pending path is cleared either way. The part count is
        /// not checked here, so a path that is not three parts is stored but does not appear in the
        /// tree.
        /// </summary>
        private void InputSelected()
        {
            // ensure we have something to add to the list
            if(String.IsNullOrEmpty(lastToBeSelectedInput))
            {
                return;
            }
            // add it to the list
            if(!SelectedTemporals.Contains(lastToBeSelectedInput))
            {
                SelectedTemporals.Add(lastToBeSelectedInput);
                List<CatalogDef> catDefs = GetStoredSelectedTemporalData();
                myForm.SetSelectedTree(catDefs);
            }
            lastToBeSelectedInput = string.Empty;
        }
        /// <summary>
        /// Removes the pending path if it is listed and redraws the tree. The pending path is not
        /// cleared, so a second Remove finds nothing.
        /// </summary>
        private void RemoveSelectedInput()
        {
            if (string.IsNullOrEmpty(lastRemoveSelectedInput))
            {
                return;
            }
            if(SelectedTemporals.Contains(lastRemoveSelectedInput))
            {
                SelectedTemporals.Remove(lastRemoveSelectedInput);
                List<CatalogDef> catDefs = GetStoredSelectedTemporalData();
                myForm.SetSelectedTree(catDefs);
            }
        }
        /// <summary>
        /// Only redraws the selected tree as empty; the caller clears the list.
        /// </summary>
        private void ClearSelections()
        {
          
            List<CatalogDef> stuffToSet = new List<CatalogDef>();
            myForm.SetSelectedTree(stuffToSet);
        }
    }
}
