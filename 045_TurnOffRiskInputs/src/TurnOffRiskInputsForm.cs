/*
 * Clears the apply-risk flag on every risk input of the current project's cost objects, over a
 * scope picked by radio button. OK asks for confirmation, checks that a project and a selected
 * cost object exist, collects the cost objects for the scope, clears their flags and closes the
 * form. Closing by any route reports the add-in closed through Application with AddInId, so both
 * properties must be set before the form is shown.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;
using TruePlannerApi_16_4;

namespace TurnOffRiskInputs
{
    public partial class TurnOffRiskInputsForm : Form
    {
        public IApplication Application { get; set; }
        public string AddInId { get; set; }

        public TurnOffRiskInputsForm()
        {
            InitializeComponent();
        }

        /// <summary>
        /// Scans the flat list for the entry whose Path matches topCO, then takes each following
        /// entry until one has Level no deeper than topCO. For example, levels 1,2,3,2 with topCO
        /// the first 2 give the 2 and 3. It returns an empty list if no Path matches.
        /// </summary>
        List<CostObject> GetDescendantsAndItself(Project project, CostObject topCO)
        {
            List<CostObject> costObjects = new List<CostObject>();
            bool isInside = false;
            foreach (CostObject co in project.CostObjects)
            {
                if (co.Path == topCO.Path)
                {
                    costObjects.Add(co);
                    isInside = true;
                }
                else if (isInside == true)
                {
                    if (co.Level <= topCO.Level)
                        break;
                    else
                        costObjects.Add(co);
                }
            }
            return costObjects;
        }

        private void buttonOK_Click(object sender, EventArgs e)
        {
            try
            {
                DialogResult dialogResult = MessageBox.Show("WARNING: This will change all uncertainty inputs of your selection to unchecked!", "Reset Apply Uncertainty", MessageBoxButtons.OKCancel);
                if (dialogResult == DialogResult.Cancel)
                {
                    return;
                }
                // Get the current project and selected cost object
                if (Application.CurrentProject == null || Application.CurrentProject.SelectedCostObject == null)
                {
                    throw new Exception("Can not find the project or costobject.");
                }

                // The null check above runs for every scope, so even the Project option fails when
                // no cost object is selected.
                if (radioButtonProject.Checked)
                {
                    foreach (CostObject co in Application.CurrentProject.CostObjects)
                        TurnOffRiskInputs(co);
                }
                else if (radioButtonCostObjects.Checked)
                {
                    List<CostObject> selectedCostObjects = GetDescendantsAndItself(Application.CurrentProject, Application.CurrentProject.SelectedCostObject);
                    foreach (CostObject co in selectedCostObjects)
                        TurnOffRiskInputs(co);
                }
                else if (radioButtonCostObject.Checked)
                {
                    CostObject selectedCO = Application.CurrentProject.SelectedCostObject;
                    TurnOffRiskInputs(selectedCO);
                }
                else
                {
                    // With no option checked, nothing changes and the dialog stays open.
                    return;
                }
                Close();

            }
            catch (Exception ex)
            {
                // The form stays open after an error.
                MessageBox.Show(ex.Message);
            }
        }

        private void buttonCancel_Click(object sender, EventArgs e)
        {
            Close();
        }

        private void TurnOffRiskInputsForm_FormClosing(object sender, FormClosingEventArgs e)
        {
            // Runs for OK, Cancel and the window's close button alike.
            Application.OnAddInClose(AddInId);
        }

        /// <summary>
        /// Only inputs whose definition marks them as risk inputs are changed, and a null cost
        /// object is ignored.
        /// </summary>
        private void TurnOffRiskInputs(CostObject co)
        {
            if (co == null)
                return;

            foreach (Input input in co.Inputs)
            {
                if (input.Definition.IsRiskInput)
                {
                    input.ApplyRisk = false;
                }
            }
        }
    }
}
