/*
 * Builds a scatter-plot matrix inside a TableLayoutPanel from a DataTable, leaving out the table's
 * first column. With n further columns the grid is n by n: each diagonal cell is a read-only text
 * box holding a column name, and every other cell is a point chart of column c+1 (x) against
 * column r+1 (y). Assigning ChartSourceDataTable rebuilds the grid through MakeChartGrid, which
 * calls Clear and refills the maps from axis name to grid index. Clicks pass through
 * HighlightChart, which uses those maps to color the chosen cell; double-clicks also write the
 * chosen variables into the workspace's DependencyFinderOptions, and each handler then raises its
 * event.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using System.Windows.Forms.DataVisualization.Charting;
using System.Windows.Forms;
using Serilog;

namespace EvroRix
{
	public class ChartGrid
	{
		#region variables
		/// <summary>
		/// Maps a column name to the grid column whose charts use it on the x axis; filled while
		/// MakeChartGrid builds the charts and emptied by Clear.
		/// </summary>
		private Hashtable m_columnMap = new Hashtable();
		/// <summary>
		/// Maps a column name to the grid row whose charts use it on the y axis, kept the same way
		/// as the column map.
		/// </summary>
		private Hashtable m_rowMap = new Hashtable();
		private Hashtable m_RankingTableMap = new Hashtable();
		/// <summary>
		/// Axis names of the highlighted cell; empty strings until the first HighlightChart call,
		/// so there is no earlier cell to restore then.
		/// </summary>
		private string m_chartX = "";
		private string m_chartY = "";

		private DataTable m_chartSourceDataTable;
		private TableLayoutPanel m_tablePanel = new TableLayoutPanel();
		private ToolTip m_tip = new ToolTip();
		/// <summary>
		/// Saved by HighlightChart before painting a cell, so the next call can put that color
		/// back.
		/// </summary>
		private System.Drawing.Color m_controlColor;				// stores the color of the chart's panel
		#endregion

		#region events
		public delegate void ChartClickedEventHandler(object sender, MyEventArgs e);
		public delegate void ChartDoubleClickedEventHandler(object sender, EventArgs e);
		public delegate void DependentVariableTextBoxDoubleClickedEventHandler(object sender, EventArgs e);
		public event ChartClickedEventHandler OnChartClicked;
		public event ChartDoubleClickedEventHandler OnChartDoubleClicked;
		public event DependentVariableTextBoxDoubleClickedEventHandler OnDependentVariableTextBoxDoubleClicked;
		#endregion

		#region methods
		public TableLayoutPanel TablePanel
		{
			get { return m_tablePanel; }
		}

		public Hashtable ColumnMap
		{
			get { return m_columnMap; }
		}

		public Hashtable RowMap
		{
			get { return m_rowMap; }
		}

		public ChartGrid() 
		{	
			SetDefaultValues();

			m_tablePanel.Validated += new EventHandler(m_tablePanel_Validated);
		}

		public DataTable ChartSourceDataTable
		{
			get { return m_chartSourceDataTable; }
			set 
			{
				// The grid is rebuilt at once, and MakeChartGrid reads the table's Columns, so the
				// value must be a table rather than null.
				m_chartSourceDataTable = value;
				MakeChartGrid();
			}
		}

		/// <summary>
		/// Return control colors to there original settings if they try to click on a new chart
		/// and resets the chart coordinates to the new selections.
		/// </summary>
		/// <param name="xAxisName">new x axis variable</param>
		/// <param name="yAxisName">new y axis variable</param>
		public void HighlightChart(string xAxisName, string yAxisName)
		{
			Control control = null;
			// The previous cell is restored only when both saved names are still keys of the maps.
			if (m_columnMap.ContainsKey(m_chartX) && m_rowMap.ContainsKey(m_chartY))
			{
				control = m_tablePanel.GetControlFromPosition((int)m_columnMap[m_chartX], (int)m_rowMap[m_chartY]);
				control.BackColor = m_controlColor;
			}
			m_chartX = xAxisName;
			m_chartY = yAxisName;

			// Both new names must be keys of the maps. For columns PID, A, B, C the grid is 3 by
			// 3, column A maps to 0 and B to 1, so ("A", "B") finds the chart at column 0, row 1.
			control = m_tablePanel.GetControlFromPosition((int)m_columnMap[m_chartX], (int)m_rowMap[m_chartY]);
			m_controlColor = control.BackColor;
			control.BackColor = System.Drawing.Color.Tomato;
		}

		private void ChartGridDoubleClick(object obj, EventArgs e)
		{
			Chart c = (Chart)obj;

			string seriesName = c.Name;
			// MakeChartGrid named the axes after the columns they plot, so these names identify
			// the chart's variables.
			string xAxisName = c.ChartAreas[0].AxisX.Name;
			string yAxisName = c.ChartAreas[0].AxisY.Name;
			HighlightChart(xAxisName, yAxisName);

			// The y variable becomes the dependent variable and the x variable the independent
			// one.
			ApplicationSpace.Workspace.DependencyFinderOptions.DependentVariable = c.ChartAreas[0].AxisY.Name;
			ApplicationSpace.Workspace.DependencyFinderOptions.IndependentVariable = c.ChartAreas[0].AxisX.Name;

			if (OnChartDoubleClicked != null)
				OnChartDoubleClicked(this, EventArgs.Empty);
		}

		private void ChartGridClick(object obj, EventArgs e)
		{
			Chart c = (Chart)obj;
			MyDataStruct myData = new MyDataStruct();

			myData.XAxisName = c.ChartAreas[0].AxisX.Name;
			myData.YAxisName = c.ChartAreas[0].AxisY.Name;
			// The same axis names go both to HighlightChart and, through MyEventArgs, to
			// OnChartClicked listeners.
			HighlightChart(myData.XAxisName, myData.YAxisName);
			MyEventArgs args = new MyEventArgs(myData);

			if (OnChartClicked != null)
				OnChartClicked(this, args);
		}

		public void SetDefaultValues()
		{
			// Resets the panel's look and layout, empties the grid and the highlight, and replaces
			// the tooltip; the constructor calls this first.
			m_tablePanel.BackColor = System.Drawing.Color.Beige;
			m_tablePanel.Location = new System.Drawing.Point(3, 3);
			m_tablePanel.Name = "tablePanel";
			m_tablePanel.TabIndex = 0;
			m_tablePanel.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom)
				| System.Windows.Forms.AnchorStyles.Left)
				| System.Windows.Forms.AnchorStyles.Right));
			m_tablePanel.RowCount = 0;
			m_tablePanel.ColumnCount = 0;

			m_chartSourceDataTable = null;
			m_chartX = "";
			m_chartY = "";
			Clear();
			m_tip = new ToolTip();
		}

		/// <summary>
		/// These events occur when you mouse hover over the graph entries so that you can see the
		/// entire variable name.
		/// </summary>
		private void chartTextBoxOnMouseOver(object sender, EventArgs e)
		{
			string text = ((Control)sender).Text;
			// Shows the box's full text, which may be cut off in a small cell, for 5000 ms.
			m_tip.Show(text, (IWin32Window)((Control)sender), 5000);
		}
		private void chartTextBoxOnMouseEnter(object sender, EventArgs e)
		{
			((RichTextBox)sender).Cursor = Cursors.Arrow;
		}
		private void chartTextBoxOnMouseLeave(object sender, EventArgs e)
		{
			((RichTextBox)sender).Cursor = Cursors.Default;
		}

		/// <summary>
		/// Set the new charting coordinates when the user double-clicks the textbox and bring up the
		/// Dependency Finder
		/// </summary>
		private void box_MouseDoubleClick(object sender, EventArgs e)
		{
			// The text is the column name the box displays.
			string text = ((Control)sender).Text;
			List<string> independentVariableList = new List<string>();

			// Every other column goes into the independent list, the table's first column
			// included.
			foreach (DataColumn col in m_chartSourceDataTable.Columns)
			{
				if (col.ColumnName != text)
					independentVariableList.Add(col.ColumnName);
			}

			// A column name maps to the same index in both maps, so (text, text) lands on the
			// diagonal and highlights this text box itself.
			HighlightChart(text, text);
			ApplicationSpace.Workspace.DependencyFinderOptions.DependentVariable = text;
			ApplicationSpace.Workspace.DependencyFinderOptions.IndependentVariableList = independentVariableList;

			if (OnDependentVariableTextBoxDoubleClicked != null)
				OnDependentVariableTextBoxDoubleClicked(this, EventArgs.Empty);
		}

		public void Clear()
		{
			m_columnMap.Clear();
			m_rowMap.Clear();
			// The controls are copied out first because Controls.Clear only removes them; each is
			// then disposed.
			Control[] oldControls = m_tablePanel.Controls.Cast<Control>().ToArray();
			m_tablePanel.Controls.Clear();
			foreach (Control oldControl in oldControls)
				oldControl.Dispose();
			m_tablePanel.ColumnStyles.Clear();
			m_tablePanel.RowStyles.Clear();
			m_tablePanel.Visible = false;
		}

		public void MakeChartGrid()
		{
			Clear();

			// If column count = 2, then it is just the PID column plus one other column
			if (m_chartSourceDataTable.Columns.Count < 3)
			{
				// Fewer than three columns leave at most one data column and no pair to plot, so
				// the panel stays hidden.
				m_tablePanel.Visible = false;
				return;
			}
			else
				m_tablePanel.Visible = true;


			// define the number of columns for the table
			int columnsCount = m_tablePanel.ColumnCount = m_chartSourceDataTable.Columns.Count - 1;
			for (int c = 0; c < columnsCount; c++)
			{
				// Integer division: with 3 columns each gets 33 percent.
				m_tablePanel.ColumnStyles.Add(new ColumnStyle(SizeType.Percent, 100 / m_tablePanel.ColumnCount));
			}
			m_tablePanel.RowCount = m_chartSourceDataTable.Columns.Count - 1;
			for (int r = 0; r < m_tablePanel.RowCount; r++)
			{
				m_tablePanel.RowStyles.Add(new RowStyle(SizeType.Percent, 100 / m_tablePanel.RowCount));
			}

			// Add the panels to the table
			if (m_tablePanel.ColumnCount != 1)
			{
				for (int c = 0; c < m_tablePanel.ColumnCount; c++)
				{
					for (int r = 0; r < m_tablePanel.RowCount; r++)
					{
						// The diagonal pairs a variable with itself, so it shows the name instead
						// of a chart.
						if (c == r)
						{
							RichTextBox richTextBox = new RichTextBox();
							richTextBox.WordWrap = true;
							// Grid index c stands for table column c+1, the offset that skips the
							// first column.
							richTextBox.Text = m_chartSourceDataTable.Columns[c + 1].ColumnName;
							richTextBox.Enabled = true;
							richTextBox.ReadOnly = true;
							richTextBox.SelectionAlignment = HorizontalAlignment.Center;
							richTextBox.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom)
								| System.Windows.Forms.AnchorStyles.Left)
								| System.Windows.Forms.AnchorStyles.Right));
							richTextBox.MouseHover += new EventHandler(chartTextBoxOnMouseOver);
							richTextBox.MouseEnter += new EventHandler(chartTextBoxOnMouseEnter);
							richTextBox.MouseLeave += new EventHandler(chartTextBoxOnMouseLeave);
							richTextBox.MouseDoubleClick += new MouseEventHandler(box_MouseDoubleClick);

							m_tablePanel.Controls.Add(richTextBox, c, r);
						}
						else
						{
							Chart newChart = new Chart();
							newChart.DoubleClick += new EventHandler(ChartGridDoubleClick);
							newChart.Click += new EventHandler(ChartGridClick);
							ChartArea chartArea = new ChartArea("ChartArea");
							// The axis names are what the click handlers read back and look up in
							// the maps.
							chartArea.AxisX.Name = m_chartSourceDataTable.Columns[c + 1].ColumnName;
							chartArea.AxisX.LabelStyle.Enabled = false;
							chartArea.AxisX.MajorGrid.LineWidth = 0;
							chartArea.AxisY.Name = m_chartSourceDataTable.Columns[r + 1].ColumnName;
							chartArea.AxisY.LabelStyle.Enabled = false;
							chartArea.AxisY.MajorGrid.LineWidth = 0;
							chartArea.BackColor = System.Drawing.Color.Transparent;
							newChart.ChartAreas.Add(chartArea);

							newChart.Location = new System.Drawing.Point(3, 3);
							newChart.Name = "newChart";
							newChart.BackColor = System.Drawing.Color.AliceBlue;
							newChart.BackGradientStyle = System.Windows.Forms.DataVisualization.Charting.GradientStyle.TopBottom;
							newChart.BorderDashStyle = ChartDashStyle.Solid;
							newChart.BorderColor = System.Drawing.Color.Black;

							Series series = new Series();
							series.ChartType = SeriesChartType.Point;
							series.ChartArea = "ChartArea";
							series.MarkerSize = 2;

							List<double> xValues = new List<double>();
							List<double> yValues = new List<double>();
							foreach (DataRow dr in m_chartSourceDataTable.Rows)
							{
								// A row is plotted only if both cells give non-empty text, which
								// skips DBNull; other values must convert to double.
								if (dr[c + 1].ToString().Length > 0 && dr[r + 1].ToString().Length > 0)
								{
									xValues.Add(System.Convert.ToDouble(dr[c + 1]));
									yValues.Add(System.Convert.ToDouble(dr[r + 1]));
								}
							}
							string s = chartArea.AxisX.Name;
							// Every chart in grid column c has the same x name, so only the first
							// chart adds the key.
							if (!m_columnMap.ContainsKey(s))
								m_columnMap.Add(s, c);
							s = chartArea.AxisY.Name;
							if (!m_rowMap.ContainsKey(s))
								m_rowMap.Add(s, r);

							/*****
							* I know this seems weird, but bear with me.  If you have a variable which
							* has all zeros and nulls for data, the chart will not render correctly.
							* However, if you add data that is not 0 (I chose (1, Y-axis.first-element))
							* the chart will render correctly in X-axis.  I am assuming that the zeros
							* mess up the graph. So to make this work for me, I make the first element
							* Transparent (See code), so it appears that nothing is changed, but the chart
							* renders correctly.
							*****/
							series.Points.DataBindXY(xValues, yValues);

							// The test is on the sum, so it holds for an all-zero x column. The
							// added point (1, first y) is transparent, and the axis is pinned to
							// −1..1; yValues[0] exists because both lists grow together.
							if (xValues.Count > 0 && xValues.Sum() == 0)
							{
								DataPoint xDataPointEqualToZero = new DataPoint(1, yValues[0]);
								xDataPointEqualToZero.Color = System.Drawing.Color.Transparent;
								series.Points.Add(xDataPointEqualToZero);
								chartArea.AxisX.Minimum = -1;
								chartArea.AxisX.Maximum = 1;
							}

							// For a y sum of zero only the axis range is pinned; no extra point is
							// added.
							if (yValues.Count > 0 && yValues.Sum() == 0)
							{
								chartArea.AxisY.Minimum = -1;
								chartArea.AxisY.Maximum = 1;
							}

							// Add the series
							newChart.Series.Add(series);

							newChart.TabIndex = 0;
							newChart.Text = "newChart";
							newChart.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom)
								| System.Windows.Forms.AnchorStyles.Left)
								| System.Windows.Forms.AnchorStyles.Right));

							// The chart is placed at the cell whose row and column indexes the
							// maps recorded.
							m_tablePanel.Controls.Add(newChart, c, r);
						}
					}
				}
			}
		}

		private void m_tablePanel_Validated(object sender, EventArgs e)
		{
			// Puts the cursor back to the default once the panel has been validated.
			System.Windows.Forms.Cursor.Current = Cursors.Default;
		}
		#endregion
	}
}
