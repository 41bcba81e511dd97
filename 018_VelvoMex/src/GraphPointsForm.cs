/*
 * Shows the engine's trendline equation and R², computes y for an x the user types, and plots the
 * resulting (x, y) points on the chart. The buttons unlock in order: a parsable x enables Solve, a
 * non-empty computed y enables Graph Point, and adding a point enables Clear Points. Points build
 * up in one collection that is handed in full to the engine on each add. Cancel removes the
 * plotted points before closing.
 */
using System;
using System.Windows.Forms;
using System.Windows.Forms.DataVisualization.Charting;

namespace VelvoMex
{
   public partial class GraphPointsForm : Form
   {
      private RenderingEngine _engine;

      private Chart _chart;

      /// <summary>
      /// Holds every point added while the dialog is open; the whole list, not just the newest
      /// point, goes to AddGraphPoints each time.
      /// </summary>
      private CTrendlineGraphPoints _graphPoints;

      private double? _xValue;
      private double? _yValue;
      public GraphPointsForm( Chart chart, RenderingEngine engine )
      {
         InitializeComponent();

         _chart = chart;
         _engine = engine;

         _graphPoints = new CTrendlineGraphPoints();
         // Without a trendline the type keeps its default, and SetControlValues returns early,
         // leaving the designer texts in place.
         if (_engine.TrendLine != null)
         {
            _graphPoints.m_trendlineType = _engine.TrendLine.TrendLineType;
         }

         _xValue = null;
         _yValue = null;

         SetControlValues();
      }

      private void SetControlValues()
      {
         if (_engine.TrendLine == null)
         {
            return;
         }

         Text = Globals.GetDisplayName(35159, "Trendline Eqaution");
         labelY.Text = Globals.GetDisplayName(25682, "y = ");
         labelR2.Text = Globals.GetDisplayName(25683, "R^2 = ");
         labelDefineX.Text = Globals.GetDisplayName(25685, "Define x = ");
         labelCalculatedY.Text = Globals.GetDisplayName(25686, "y = ");
         buttonSolve.Text = Globals.GetDisplayName(25687, "Solve");
         buttonGraphPoint.Text = Globals.GetDisplayName(25689, "Graph Points");
         buttonClearPoints.Text = Globals.GetDisplayName(25690, "Clear Points");
         buttonCancel.Text = Globals.GetDisplayName(25980, "Cancel");

         // labelY already shows the prefix, so "y = 2x + 1" is shown as "2x + 1".
         this.textBoxY.Text = _engine.TrendLine.EquationForm.Replace("y = ", "");
         this.textBoxR2.Text = Globals.FormatDouble(_engine.TrendLine.R2, _engine.TrendLine.DecimalPlaces);
      }

      private void buttonSolve_Click(object sender, EventArgs e)
      {
         _yValue = Solve();
         
         // Solve returns null when the trendline throws; clearing the text also disables Graph
         // Point through textBoxCalculatedY_TextChanged.
         if (_yValue == null)
         {
            this.textBoxCalculatedY.Text = "";
            return;
         }

         this.textBoxCalculatedY.Text = _yValue.ToString();
      }

      private void buttonGraphPoint_Click(object sender, EventArgs e)
      {
         CTrendlineGraphPoint graphPoint = new CTrendlineGraphPoint();

         // Both values must be set, since the point needs an x and a y.
         if (_xValue == null || _yValue == null)
         {
            return;
         }
            
         graphPoint.m_xValue = (double)_xValue;
         graphPoint.m_yValue = (double)_yValue;
         _graphPoints.m_graphPointList.Add(graphPoint);

         _engine.AddGraphPoints(_chart, _graphPoints);
         this.buttonClearPoints.Enabled = true;
      }

      private void buttonClearPoints_Click(object sender, EventArgs e)
      {
         ClearGraphPoints();
      }
      

      private void buttonCancel_Click(object sender, EventArgs e)
      {
         ClearGraphPoints();

         this.Close();
      }
      

      /// <summary>
      /// Every edit clears the computed y below, which disables Graph Point, so a y solved for an
      /// earlier x can't be plotted with a new x.
      /// </summary>
      private void textBoxDefineX_TextChanged(object sender, EventArgs e)
      {
         if (string.IsNullOrEmpty(this.textBoxDefineX.Text) || string.IsNullOrWhiteSpace(textBoxDefineX.Text))
         {
            this.buttonSolve.Enabled = false;
         }

         // With x = "2.5", _xValue becomes 2.5 and Solve is enabled; text that doesn't parse
         // leaves Solve disabled.
         if (Double.TryParse(this.textBoxDefineX.Text, out double result))
         {
            this._xValue = result;
            this.buttonSolve.Enabled = true;
         }
         else
         {
            this.buttonSolve.Enabled = false;
         }

         this.textBoxCalculatedY.Text = "";
      }

      private void textBoxCalculatedY_TextChanged(object sender, EventArgs e)
      {
         if (string.IsNullOrEmpty(this.textBoxCalculatedY.Text))
         {
            this.buttonGraphPoint.Enabled = false;
         }
         else
         {
            this.buttonGraphPoint.Enabled = true;
         }
      }
      
      private void ClearGraphPoints()
      {
         _graphPoints.m_graphPointList.Clear();

         _engine.RemoveGraphPoints(_chart);
         this.buttonClearPoints.Enabled = false;
      }

      private double? Solve()
      {
         double? yCalc = null;

         // This conversion sits outside the try and relies on Solve being enabled only after the
         // text parsed in textBoxDefineX_TextChanged.
         double xValue = Convert.ToDouble(this.textBoxDefineX.Text);

         try
         {
            yCalc = _engine.TrendLine.SolveForYValue(xValue);
         }
         catch
         {
            yCalc = null;
         }

         return yCalc;
      }

      private void GraphPointsForm_FormClosing(object sender, FormClosingEventArgs e)
      {
         // Runs however the form closes, whether by Cancel or the title bar, and passes the form's
         // location to Globals.
         Globals.SetDialogStartPosition(this.Location);
      }
   }
}
