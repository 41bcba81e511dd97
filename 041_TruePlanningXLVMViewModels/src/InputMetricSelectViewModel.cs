/*
 * Backs the input and metric selection dialog. The caller can set fullCOList and seed the two
 * selections with SetInpMetList and SetTemporalInputList before calling InitalizeForm, which
 * stores the form and draws the cost object list and both grids. Choosing a cost object fills the
 * input and metric lists from its definition. An added name containing "Temporal" goes to
 * selectTemporalInputs; any other input or metric goes to selectedInpMet. After each add or
 * remove, the matching DataTable is rebuilt and the grid is redrawn. OKClicked and CancelClicked
 * close the dialog, and only the cancel path sets Canceled.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Data;

using TruePlanningXLDomain;

namespace TruePlanningXLVM.ViewModels
{
    public class InputMetricSelectViewModel
    {
        /// <summary>
        /// This can be set from outside. If it is still null when InitalizeForm runs, it becomes an
        /// empty list, which leaves the cost object list empty.
        /// </summary>
        public List<TruePlanningXLDomain.CostObjectDef> fullCOList { get; set; }
        /// <summary>
        /// Inputs and metrics share one collection. Its sorted keys set the display order, with new
        /// entries keyed by the current count and removals renumbering from 0.
        /// </summary>
        public SortedDictionary<int, TruePlanningXLDomain.InputMetricSelection> selectedInpMet { get; private set; }
        /// <summary>
        /// Holds temporal inputs with their " - Temporal" suffix removed. It is keyed and
        /// renumbered the same way as selectedInpMet.
        /// </summary>
        public SortedDictionary<int, TruePlanningXLDomain.InputMetricSelection> selectTemporalInputs { get; private set; }
        public bool Canceled { get; private set; }

        //=================================================================
        private IinputMetricSelectionForm myform;
        private string curTPVersion;

        //=================================================================
		public InputMetricSelectViewModel(string inTPVersion)
        {
            Canceled = false;
            curTPVersion = inTPVersion;
        }
        //=================================================================
       
        public void InitalizeForm(IinputMetricSelectionForm infrm)
        {
            myform = infrm;

            // The caller sets fullCOList before the form is set up; without it the cost object
            // list starts empty.
            if (fullCOList == null)
            {
                fullCOList = new List<TruePlanningXLDomain.CostObjectDef>();
            }

            //// Fill in the CO list
            myform.SetCostObjectList(GetCOListfromInputData());

            //// Reset and redraw the Selected Elements
            myform.SetSelectedElementsDataGrid(GetSelectedInputMetricData());

            //// Reset and redraw the Temporal Inputs 
            myform.SetSelectedTemporalInputsDataGrid(GetSelectedTemporalInputData());
        }

        /// <summary>
        /// If no cost object has this name, the input and metric lists are left unchanged. Input
        /// names come in their decorated form, and InputAdded later routes on that form.
        /// </summary>
        public void SelectedCOChanged(string newCO)
        {
            //// using new CO update the input and metric controls
            IEnumerable<CostObjectDef> selectedCORecords = fullCOList.Where(z => z.Name == newCO);

            if (selectedCORecords.Count() > 0)
            {
                CostObjectDef selectedCO = selectedCORecords.First();
                if (selectedCO == null)
                {
                    return;
                }

                List<string> inputNames = selectedCO.GetInputNamesDecorated();
                
                List<string> metrName = selectedCO.GetMetricNames();
                
                myform.SetInputList(inputNames);
                myform.SetMetricList(metrName);
            }
        }

        /// <summary>
        /// Copies every entry except the one removed into a new dictionary with keys 0, 1, 2 and so
        /// on, then refills the original. For example, with keys 0, 1, 2, removing 1 leaves entries
        /// keyed 0 and 1. An index that is not present removes nothing but still renumbers.
        /// </summary>
        public void RemoveInputMetric(int index)
        {
            if (selectedInpMet == null)
            {
                selectedInpMet = new SortedDictionary<int, TruePlanningXLDomain.InputMetricSelection>();
            }

            SortedDictionary<int, TruePlanningXLDomain.InputMetricSelection> newList = 
                new SortedDictionary<int, TruePlanningXLDomain.InputMetricSelection>();

            int newGoodIndex = 0;
            foreach(var rec in selectedInpMet)
            {
                if (rec.Key != index)
                {
                    newList.Add(newGoodIndex, rec.Value);
                    newGoodIndex++;
                }
            }

            // The copy is made first because the dictionary cannot be changed while it is being
            // enumerated.
            selectedInpMet.Clear();
            foreach(var rec in newList)
            {
                selectedInpMet.Add(rec.Key, rec.Value);
            }

            myform.SetSelectedElementsDataGrid(GetSelectedInputMetricData());
        }

        public void RemoveTemporalInput(int index)
        {
            if (selectTemporalInputs == null)
            {
                selectTemporalInputs = new SortedDictionary<int, TruePlanningXLDomain.InputMetricSelection>();
            }

            SortedDictionary<int, TruePlanningXLDomain.InputMetricSelection> newList =
                new SortedDictionary<int, TruePlanningXLDomain.InputMetricSelection>();

            int newGoodIndex = 0;
            foreach (var rec in selectTemporalInputs)
            {
                if (rec.Key != index)
                {
                    newList.Add(newGoodIndex, rec.Value);
                    newGoodIndex++;
                }
            }

            selectTemporalInputs.Clear();
            foreach (var rec in newList)
            {
                selectTemporalInputs.Add(rec.Key, rec.Value);
            }

            myform.SetSelectedTemporalInputsDataGrid(GetSelectedTemporalInputData());
        }

        /// <summary>
        /// Routing checks for "Temporal" anywhere in the name. TemporalInputAddedInternal then also
        /// needs the exact " - Temporal" suffix after at least one character, and ignores the name
        /// otherwise.
        /// </summary>
        public void InputAdded(string inputName)
        {
            if (inputName.Contains("Temporal"))
            {
                TemporalInputAddedInternal(inputName);
            }
            else
            {
                InputAddedInternal(inputName);
            }
        }

        /// <summary>
        /// A metric counts as a duplicate only when both its Type and Name match, so an input with
        /// the same name does not block it. The key and Order both take the count before the add:
        /// with 3 entries, the new metric gets key 3 and Order 3. The grid is redrawn even when
        /// nothing is added.
        /// </summary>
        public void MetricAdded(string metricName)
        {
            if (selectedInpMet == null)
            {
                selectedInpMet = new SortedDictionary<int, TruePlanningXLDomain.InputMetricSelection>();
            }

            /// check if already exists
            bool isAlreadyIn = false;
            foreach(KeyValuePair<int, TruePlanningXLDomain.InputMetricSelection> it in selectedInpMet)
            {
                if (it.Value.Type == "Metric" && it.Value.Name == metricName)
                {
                    isAlreadyIn = true;
                    break;
                }
            }

            if (!isAlreadyIn)
            {
                selectedInpMet.Add(
                    selectedInpMet.Count(), 
                    new TruePlanningXLDomain.InputMetricSelection() 
                        { Name = metricName, Type = "Metric", Order = selectedInpMet.Count() });
            }
            //// update the order and type and layout
            myform.SetSelectedElementsDataGrid(GetSelectedInputMetricData());   
        }

        public void OKClicked()
        {
            myform.CloseDialog();
        }

        public void CancelClicked()
        {
            Canceled = true;
            myform.CloseDialog();
        }

        /// <summary>
        /// Copies the entries into a new dictionary, so later adds and removals here do not change
        /// the caller's dictionary. The keys are kept as given, and a null argument throws.
        /// </summary>
        public void SetInpMetList(SortedDictionary<int, InputMetricSelection> inList)
        {
            selectedInpMet = new SortedDictionary<int, InputMetricSelection>();
            foreach(KeyValuePair<int, InputMetricSelection> it in inList)
            {
                selectedInpMet.Add(it.Key, it.Value);
            }
        }

        public void SetTemporalInputList(SortedDictionary<int, InputMetricSelection> inList)
        {
            selectTemporalInputs = new SortedDictionary<int, InputMetricSelection>();
            foreach (KeyValuePair<int, InputMetricSelection> it in inList)
            {
                selectTemporalInputs.Add(it.Key, it.Value);
            }
        }

        //=================================================================
        private List<string> GetCOListfromInputData()
        {
            return fullCOList.Select(x => x.Name).ToList();
        }

        /// <summary>
        /// The Order column is recomputed from 1 in key order and ignores the stored Order, which
        /// starts at 0. When nothing is selected, the table has only its three columns.
        /// </summary>
        private DataTable GetSelectedInputMetricData()
        {
            DataTable data = new DataTable();
            data.Columns.Add("Order");
            data.Columns.Add("Type");
            data.Columns.Add("Name");
            if (selectedInpMet != null)
            {
                int order = 1;
                foreach(var sel in selectedInpMet)
                {
                    data.Rows.Add(new object[] { order, sel.Value.Type, sel.Value.Name });
                    order++;
                }
            }
            return data;
        }

        private DataTable GetSelectedTemporalInputData()
        {
            DataTable data = new DataTable();
            data.Columns.Add("Order");
            data.Columns.Add("Type");
            data.Columns.Add("Name");

            if (selectTemporalInputs != null)
            {
                int order = 1;
                foreach (var sel in selectTemporalInputs)
                {
                    data.Rows.Add(new object[] { order, sel.Value.Type, sel.Value.Name });
                    order++;
                }
            }
            return data;
        }

        private void InputAddedInternal(string inputName)
        {
            if (selectedInpMet == null)
            {
                selectedInpMet = new SortedDictionary<int, TruePlanningXLDomain.InputMetricSelection>();
            }

            /// check if already exists
            bool isAlreadyIn = false;
            foreach (KeyValuePair<int, TruePlanningXLDomain.InputMetricSelection> it in selectedInpMet)
            {
                if (it.Value.Type == "Input" && it.Value.Name == inputName)
                {
                    isAlreadyIn = true;
                    break;
                }
            }

            if (!isAlreadyIn)
            {
                selectedInpMet.Add(
                    selectedInpMet.Count(),
                    new TruePlanningXLDomain.InputMetricSelection() 
                        { Name = inputName, Type = "Input", Order = selectedInpMet.Count() });
            }
            //// update the order and type and layout
            myform.SetSelectedElementsDataGrid(GetSelectedInputMetricData());
        }

        /// <summary>
        /// Removes the suffix, so "Weight - Temporal" is stored as "Weight". A name with no suffix,
        /// or one that begins with the suffix, returns early with no change and no redraw.
        /// </summary>
        private void TemporalInputAddedInternal(string inputName)
        {
            /// remove decoration
            int delNameIndex = inputName.IndexOf(" - Temporal");
            if (delNameIndex > 0)
            {
                inputName = inputName.Remove(delNameIndex);
            }
            else
            {
                return;
            }

            if (selectTemporalInputs == null)
            {
                selectTemporalInputs = new SortedDictionary<int, TruePlanningXLDomain.InputMetricSelection>();
            }

            /// check if already exists
            bool isAlreadyIn = false;
            foreach (KeyValuePair<int, TruePlanningXLDomain.InputMetricSelection> it in selectTemporalInputs)
            {
                // The duplicate check uses the name without the suffix, so adding the same
                // temporal input twice keeps one entry.
                if (it.Value.Type == "Temporal" && it.Value.Name == inputName)
                {
                    isAlreadyIn = true;
                    break;
                }
            }

            if (!isAlreadyIn)
            {
                selectTemporalInputs.Add(
                    selectTemporalInputs.Count(),
                    new TruePlanningXLDomain.InputMetricSelection()
                    { Name = inputName, Type = "Temporal", Order = selectTemporalInputs.Count() });
            }
            //// update the order and type and layout
            myform.SetSelectedTemporalInputsDataGrid(GetSelectedTemporalInputData());
        }
        //=================================================================
    }
}
