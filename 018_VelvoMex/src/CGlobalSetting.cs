/*
 * Reads chart settings out of an XmlReader into plain objects, one class per XML section. Each
 * FromXML advances the shared reader and remembers the name of the most recent start element. It
 * assigns the next text node by that name and returns once it meets its own closing tag, so the
 * caller's reader continues right after that section. The axes hand the reader to CScale on a
 * Scale element, and CTrendline hands it to CTrendlinePoints. CTrendlinePoints and CDataPoints
 * build one child object per point element, and that child reads only its element's attributes.
 * Unknown element names are passed over without error.
 */
using System.Xml;

namespace VelvoMex
{
	#region CGlobalSetting
	/// <summary>
	/// Holds the gradient values; all three stay at zero when their elements are absent.
	/// </summary>
	public class CGlobalSetting
	{
		public double m_gradientDegree;
		public long m_gradientStyle;
		public long m_gradientVariant;

        public CGlobalSetting()
        {
			m_gradientDegree = 0.0;
			m_gradientStyle = 0;
			m_gradientVariant = 0;
        }

		/// <summary>
		/// Expects the reader at or just inside the GlobalSetting element, and reads until
		/// &lt;/GlobalSetting&gt;, or to the end of input if that tag never comes. Values come from
		/// Text nodes only, so whitespace between elements, which is a separate node type, never
		/// overwrites a field.
		/// </summary>
		public void FromXML(XmlReader reader)
		{
			string sElementName = "";
			while (reader.Read())
			{
				if (reader.NodeType == XmlNodeType.Element)
				{
					// The name is kept after its end tag as well, so it applies to whichever text
					// node comes next until another element opens.
					sElementName = reader.Name;
					continue;
				}
				if (reader.NodeType == XmlNodeType.Text)
				{ 
					switch (sElementName)
					{
						case "GradientDegree":
						    m_gradientDegree = Globals.ConvertToDouble(reader.Value);
							break;
						case "GradientStyle":
						    m_gradientStyle = Globals.ConvertToLong(reader.Value);
							break;
						case "GradientVariant":
						    m_gradientVariant = Globals.ConvertToLong(reader.Value);
							break;
						default:
							break;
					}
					continue;
				}
				// Only the matching end tag stops the loop; end tags of child elements fall
				// through and reading goes on.
				if (reader.NodeType == XmlNodeType.EndElement && reader.Name == "GlobalSetting")
					break;
			}
		}
	}
	#endregion CGlobalSetting

	#region CTitle
	/// <summary>
	/// Title text and style. FontSize defaults to 8 when no FontSize element appears, and Bold is
	/// kept as raw text, not parsed.
	/// </summary>
	public class CTitle
	{
		public string m_name;
		public long m_fontSize;
		public string m_bold;

		public CTitle()
		{
			m_name = "";
			m_fontSize = 8;
			m_bold = "";
		}

		/// <summary>
		/// Same loop as CGlobalSetting.FromXML, ending at &lt;/Title&gt;; names with no case here
		/// are ignored.
		/// </summary>
		public void FromXML(XmlReader reader)
		{
			string sElementName = "";
			while (reader.Read())
			{
				if (reader.NodeType == XmlNodeType.Element)
				{
					sElementName = reader.Name;
					continue;
				}
				if (reader.NodeType == XmlNodeType.Text)
				{
					switch (sElementName)
					{
						case "Name":
							m_name = reader.Value;
							break;
						case "FontSize":
							m_fontSize = Globals.ConvertToLong(reader.Value);
							break;
						case "Bold":
						{
							m_bold = reader.Value;
							break;
						}
					}
					continue;
				}
				if (reader.NodeType == XmlNodeType.EndElement && reader.Name == "Title")
					break;
			}
		}
	}
	#endregion CTitle

    #region CScale
    /// <summary>
    /// Axis range. Maximum and Minimum start as NaN so a reader can tell an absent value from a
    /// real 0; the Auto flags remain raw strings.
    /// </summary>
    public class CScale
	{
		public string m_autoMaximum;
		public string m_autoMinimum;
		public double m_maximum;
		public double m_minimum;

		public CScale()
		{
			m_autoMaximum = "";
			m_autoMinimum = "";
			m_maximum = double.NaN;
			m_minimum = double.NaN;
		}

		/// <summary>
		/// Called by the axis readers with the reader on the Scale start element. It returns on
		/// &lt;/Scale&gt;, leaving the reader on that end tag for the caller's next Read.
		/// </summary>
		public void FromXML(XmlReader reader)
		{
			string sElementName = "";
			while (reader.Read())
			{
				if (reader.NodeType == XmlNodeType.Element)
				{
					sElementName = reader.Name;
					continue;
				}
				if (reader.NodeType == XmlNodeType.Text)
				{ 
					switch (sElementName)
					{
						case "AutoMaximum":
							m_autoMaximum = reader.Value;
							break;
						case "AutoMinimum":
							m_autoMinimum = reader.Value;
							break;
						case "Maximum":
                            m_maximum = Globals.ConvertToDouble(reader.Value);
							break;
						case "Minimum":
							m_minimum = Globals.ConvertToDouble(reader.Value);
							break;
						default:
							break;
					}
					continue;
				}
				if (reader.NodeType == XmlNodeType.EndElement && reader.Name == "Scale")
					break;
			}
		}
	}
	#endregion CScale

	#region CMajorGridLines
	/// <summary>
	/// Has no XML reader of its own. The axis readers set only m_enabled, from HasMajorGridLines,
	/// so m_isAuto and m_interval keep their defaults of true and NaN here.
	/// </summary>
	public class CMajorGridLines
	{
		public bool m_enabled;
		public bool m_isAuto;
		public double m_interval;

		public CMajorGridLines()
        {
			m_enabled = true;
			m_isAuto = true;
			m_interval = double.NaN;
        }
	}
	#endregion CMajorGridLines

	#region CAxisX
	/// <summary>
	/// X axis description. Its scale and gridline objects are created in the constructor so they
	/// are never null, and Decimals stays a string that defaults to "0".
	/// </summary>
	public class CAxisX
	{
		public string m_title;
		public string m_type;
		public string m_groupingType;
		public string m_dataType;
		public string m_decimals;
		public string m_categoryType;
		public CScale m_scale;
		public CMajorGridLines m_majorGridlines;

		public CAxisX()
		{
			m_title = "";
			m_type = "";
			m_groupingType = "";
			m_dataType = "";
			m_decimals = "0";
			m_categoryType = "";
			m_scale = new CScale();
			m_majorGridlines = new CMajorGridLines();
		}

		/// <summary>
		/// Reads until &lt;/AxisX&gt;. Convert.ToBoolean for HasMajorGridLines throws
		/// FormatException unless the text is True or False in any letter case, and that exception
		/// ends the whole read.
		/// </summary>
		public void FromXML(XmlReader reader)
		{
			string sElementName = "";
			while (reader.Read())
			{
				// The axis reader handles only the axis's own elements. Text inside other nested
				// elements is matched by name against the cases below.
				if (reader.NodeType == XmlNodeType.Element)
				{
					sElementName = reader.Name;
					// The nested read consumes everything up to </Scale>, so Maximum and Minimum
					// texts never reach the switch below. sElementName stays "Scale" afterwards,
					// which matches no case.
					if (reader.Name == "Scale")
						m_scale.FromXML(reader);
					continue;
				}
				else if (reader.NodeType == XmlNodeType.Text)
				{ 
					switch (sElementName)
					{
						case "Title":
							m_title = reader.Value;
							break;
						case "Type":
							m_type = reader.Value;
							break;
						case "GroupingType":
							m_groupingType = reader.Value;
							break;
						case "HasMajorGridLines":
							m_majorGridlines.m_enabled = System.Convert.ToBoolean(reader.Value);
							break;
						case "DataType":
							m_dataType = reader.Value;
							break;
						case "Decimals":
							m_decimals = reader.Value;
							break;
						case "CategoryType":
							m_categoryType = reader.Value;
							break;
						default:
							break;
					}
					continue;
				}
				if (reader.NodeType == XmlNodeType.EndElement && reader.Name == "AxisX")
					break;
			}
		}
	}
	#endregion CAxisX

	#region CAxisY
	/// <summary>
	/// Same as CAxisX without CategoryType; its reader stops at &lt;/AxisY&gt;.
	/// </summary>
	public class CAxisY
	{
		public string m_title;
		public string m_type;
		public string m_groupingType;
		public string m_dataType;
		public string m_decimals;
		public CScale m_scale;
		public CMajorGridLines m_majorGridlines;

		public CAxisY()
        {
			m_title = "";
			m_type = "";
			m_groupingType = "";
			m_dataType = "";
			m_decimals = "0";
			m_scale = new CScale();
			m_majorGridlines = new CMajorGridLines();
		}

		public void FromXML(XmlReader reader)
		{
			string sElementName = "";
			while (reader.Read())
			{
				if (reader.NodeType == XmlNodeType.Element)
				{
					sElementName = reader.Name;
					// As in CAxisX, m_scale reads the whole Scale subtree before this loop
					// resumes.
					if (reader.Name == "Scale")
						m_scale.FromXML(reader);
					continue;
				}
				else if (reader.NodeType == XmlNodeType.Text)
				{ 
					switch (sElementName)
					{
						case "Title":
							m_title = reader.Value;
							break;
						case "Type":
							m_type = reader.Value;
							break;
						case "GroupingType":
							m_groupingType = reader.Value;
							break;
						case "HasMajorGridLines":
							m_majorGridlines.m_enabled = System.Convert.ToBoolean(reader.Value);
							break;
						case "DataType":
							m_dataType = reader.Value;
							break;
						case "Decimals":
							m_decimals = reader.Value;
							break;
						default:
							break;
					}
					continue;
				}
				if (reader.NodeType == XmlNodeType.EndElement && reader.Name == "AxisY")
					break;
			}
		}
	}
	#endregion CAxisY

	#region CMarker
	/// <summary>
	/// Marker size defaults to 7 and style to empty. FromXML fills them from Size and Style and
	/// stops at &lt;/Marker&gt;.
	/// </summary>
	public class CMarker
	{
		public int m_size;
		public string m_style;

		public CMarker()
		{
			m_size = 7;
			m_style = "";
		}

		public void FromXML(XmlReader reader)
		{
			string sElementName = "";
			while (reader.Read())
			{
				if (reader.NodeType == XmlNodeType.Element)
				{
					sElementName = reader.Name;
					continue;
				}
				if (reader.NodeType == XmlNodeType.Text)
				{ 
					switch (sElementName)
					{
						case "Size":
							m_size = Globals.ConvertToInt(reader.Value);
							break;
						case "Style":
							m_style= reader.Value;
							break;
						default:
							break;
					}
					continue;
				}
				if (reader.NodeType == XmlNodeType.EndElement && reader.Name == "Marker")
					break;
			}
		}
	}
	#endregion CMarker

	#region CTrendline
	/// <summary>
	/// Trendline settings. Enabled and Decimals are kept as raw strings, while ShowEquation and
	/// ShowR2 are parsed to bools; both lists and the points object exist from construction.
	/// </summary>
	public class CTrendline
	{
		public string m_enabled;
		public System.Collections.Generic.List<string> m_types;
		public string m_decimals;
		public bool m_showEquation;
		public bool m_showR2;
		public CTrendlinePoints m_trendlinePoints;
		public System.Collections.Generic.List<double>  m_evroRixPoints;

		public CTrendline()
        {
			m_enabled = "";
			m_types = new System.Collections.Generic.List<string>();
			m_decimals = "";
			m_showEquation = false;
			m_showR2 = false;
			m_trendlinePoints = new CTrendlinePoints();
			m_evroRixPoints = new System.Collections.Generic.List<double>();
		}

		/// <summary>
		/// Reads until the closing tag named TrendLines, a different name from the TrendLinePoints
		/// child it delegates to.
		/// </summary>
		public void FromXML(XmlReader reader)
		{
			string sElementName = "";
			while (reader.Read())
			{
				if (reader.NodeType == XmlNodeType.Element)
				{
					sElementName = reader.Name;
					// CTrendlinePoints takes over the reader for the whole TrendLinePoints subtree
					// and returns on its end tag.
					if (reader.Name == "TrendLinePoints")
						m_trendlinePoints.FromXML(reader);
					continue;
				}
				if (reader.NodeType == XmlNodeType.Text)
				{
					switch (sElementName)
					{
						case "Enabled":
							m_enabled = reader.Value;
							break;
						case "Type":
							// Each Type element adds one entry. Repeats are dropped and first-seen
							// order is kept, so Linear, Linear, Power gives [Linear, Power].
							string s = reader.Value;
							// This continue resumes the outer while loop, the same outcome as the
							// break-then-continue path.
							if (m_types.Contains(s))
								continue;
							m_types.Add(s);
							break;
						case "Decimals":
							m_decimals = reader.Value;
							break;
						case "ShowEquation":
							// Boolean.TryParse accepts True or False in any case; anything else,
							// such as "1" or "yes", leaves the flag false.
							if (System.Boolean.TryParse(reader.Value, out m_showEquation) == false)
								m_showEquation = false;
							break;
						case "ShowR2":
							if (System.Boolean.TryParse(reader.Value, out m_showR2) == false)
								m_showR2 = false;
							break;
						case "EvroRixPoints":
							// Clearing first means only the last EvroRixPoints element
							// counts. Its values are separated by ';', so "1.5;2;3" gives three
							// points.
							m_evroRixPoints.Clear();
							// Every ';'-separated piece goes to Globals.ConvertToDouble, empty
							// ones included, so "1;;2" makes three calls.
							foreach(string sValue in System.Linq.Enumerable.ToList<string>(reader.Value.Split(new char[] {';'})))
                            {
								m_evroRixPoints.Add(Globals.ConvertToDouble(sValue));
							}
							break;
						default:
							break;
					}
					continue;
				}
				if (reader.NodeType == XmlNodeType.EndElement && reader.Name == "TrendLines")
					break;
			}
		}
	}
	#endregion CTrendline

	#region CTrendlinePoint
	/// <summary>
	/// One named marker on a trendline. Name and Value are set only through FromXML, while the
	/// marker and border properties have setters so callers can override the styles chosen from the
	/// name.
	/// </summary>
	public class CTrendlinePoint
    {
		private string _name;
		private double _value;
		private System.Windows.Forms.DataVisualization.Charting.MarkerStyle _markerStyle;
		private int _markerSize;
		private int _borderWidth;
		private System.Windows.Forms.DataVisualization.Charting.ChartDashStyle _borderDashStyle;

		public CTrendlinePoint()
        {
			_name = "";
			_value = double.NaN;
			_markerStyle = System.Windows.Forms.DataVisualization.Charting.MarkerStyle.Circle;
			_markerSize = 9;
			_borderWidth = 3;
			_borderDashStyle = System.Windows.Forms.DataVisualization.Charting.ChartDashStyle.Solid;
		}

		public string Name { get { return _name; } }
		public double Value { get { return _value; } }
        public System.Windows.Forms.DataVisualization.Charting.MarkerStyle MarkerStyle
		{
			get { return _markerStyle; }
			set { _markerStyle = value; }
		}
		public int MarkerSize
		{
			get { return _markerSize; }
			set { _markerSize = value; }
		}
		public int BorderWidth
		{
			get { return _borderWidth; }
			set { _borderWidth = value; }
		}
		public System.Windows.Forms.DataVisualization.Charting.ChartDashStyle BorderDashStyle
		{
			get { return _borderDashStyle; }
			set { _borderDashStyle = value; }
		}

		/// <summary>
		/// Reads only the attributes of the element the reader is on and does not move past it. The
		/// reader is left on the last attribute, and CTrendlinePoints.FromXML resumes from there.
		/// An empty attribute is skipped, so an empty Value stays NaN.
		/// </summary>
		public void FromXML(XmlReader reader)
        {
			while (reader.MoveToNextAttribute())
			{
				if (reader.NodeType == XmlNodeType.Attribute)
				{
					switch (reader.Name)
					{
						case "Name":
							if (string.IsNullOrEmpty(reader.Value))
								continue;
							_name = reader.Value;
							// Known names pick a style preset. Max gives a dashed square and Min a
							// dashed ten-point star, while Optimistic, Pessimistic and Current get
							// a circle, triangle and five-point star with the solid border kept.
							// Any other name keeps the constructor's circle and solid border.
							if (_name == "Max")
							{
								_markerStyle = System.Windows.Forms.DataVisualization.Charting.MarkerStyle.Square;
								_borderDashStyle = System.Windows.Forms.DataVisualization.Charting.ChartDashStyle.Dash;
							}
							else if (_name == "Min")
							{
								_markerStyle = System.Windows.Forms.DataVisualization.Charting.MarkerStyle.Star10;
								_borderDashStyle = System.Windows.Forms.DataVisualization.Charting.ChartDashStyle.Dash;
							}
							else if (_name == "Optimistic")
								_markerStyle = System.Windows.Forms.DataVisualization.Charting.MarkerStyle.Circle;
							else if (_name == "Pessimistic")
								_markerStyle = System.Windows.Forms.DataVisualization.Charting.MarkerStyle.Triangle;
							else if (_name == "Current")
								_markerStyle = System.Windows.Forms.DataVisualization.Charting.MarkerStyle.Star5;
							break;
						case "Value":
							if (string.IsNullOrEmpty(reader.Value))
								continue;
							_value = Globals.ConvertToDouble(reader.Value);
							break;
					}
				}
			}
		}
    }
	#endregion CTrendlinePoint

	#region CTrendlinePoints
	/// <summary>
	/// Trendline points plus the Enabled flag, which is read from the TrendLinePoints element's own
	/// attribute.
	/// </summary>
	public class CTrendlinePoints
	{
		private System.Collections.Generic.List<CTrendlinePoint> m_vTrendlinePoint;
		private bool m_enabled;

		#region Properties
		///<summary>
		/// Gets the TrendlinePoints
		/// </summary>
		public System.Collections.Generic.List<CTrendlinePoint> TrendlinePoints { get { return m_vTrendlinePoint; } }
		///<summary>
		/// Gets / Sets the Enabled flag value
		/// </summary>
		public bool Enabled { get { return m_enabled; } set { m_enabled = value; } }
		#endregion Properties

		#region Constructor
		/// <summary>
		/// Create an CTrendlinePoints object
		/// </summary>
		public CTrendlinePoints()
		{
			m_vTrendlinePoint = new System.Collections.Generic.List<CTrendlinePoint>();
			m_enabled = false;
		}

		/// <summary>
		/// Clears earlier points, so each call replaces the list. The loop condition first walks
		/// the current element's attributes and then falls back to Read. This picks up Enabled on
		/// the TrendLinePoints element, and after each child's FromXML leaves the reader on an
		/// attribute, it moves on to the next node.
		/// </summary>
		public void FromXML(XmlReader reader)
		{
			m_vTrendlinePoint.Clear();
			while (reader.MoveToNextAttribute() || reader.Read())
			{
				if (reader.NodeType == XmlNodeType.Element)
				{
					if (reader.Name == "TrendLinePoint")
					{
						CTrendlinePoint tlp = new CTrendlinePoint();
						tlp.FromXML(reader);
						m_vTrendlinePoint.Add(tlp);
					}
				}
				else if (reader.NodeType == XmlNodeType.Attribute)
				{
					// Globals.CompareString decides whether the attribute matches "true"; the flag
					// stays false when the attribute is absent.
					if (reader.Name == "Enabled")
						m_enabled = Globals.CompareString(reader.Value, "true");
				}
				else if (reader.NodeType == XmlNodeType.EndElement && reader.Name == "TrendLinePoints")
					break;
			}
		}
		#endregion Constructor
	}
	#endregion CTrendlinePoints

	#region CDataPoint
	/// <summary>
	/// A chart point. X, Y and Z are stored boxed as double, or stay null when the attribute is
	/// missing or empty, so callers must check for null before unboxing.
	/// </summary>
	public class CDataPoint
	{
		public object m_xValue;
		public object m_yValue;
		public object m_zValue;
		public string m_axisXLabel;

		public CDataPoint()
		{
			m_xValue = null;
			m_yValue = null;
			m_zValue = null;
			m_axisXLabel = "";
		}

		/// <summary>
		/// Reads the current element's attributes only and leaves the reader on the last one;
		/// AxisXLabel is copied even when empty.
		/// </summary>
		public void FromXML(XmlReader reader, string axisXDataType, string xDecimals, string axisYDataType, string yDecimals, string axisZDataType)
		{
			while (reader.MoveToNextAttribute())
			{
				if (reader.NodeType == XmlNodeType.Attribute)
				{
					switch (reader.Name)
					{
						case "XValue":
							if (string.IsNullOrEmpty(reader.Value))
								continue;
							m_xValue = Globals.ConvertToDouble(reader.Value);
							break;
						case "YValue":
							if (string.IsNullOrEmpty(reader.Value))
								continue;
							m_yValue = Globals.ConvertToDouble(reader.Value);
							break;
						case "ZValue":
							if (string.IsNullOrEmpty(reader.Value))
								continue;
							m_zValue = Globals.ConvertToDouble(reader.Value);
							break;
						case "AxisXLabel":
							m_axisXLabel= reader.Value;
							break;
						default:
							break;
					}
				}
			}
		}
	}
	#endregion CDataPoint

	#region CDataPoints
	/// <summary>
	/// Points in document order, appended by FromXML.
	/// </summary>
	public class CDataPoints
	{
		public System.Collections.Generic.List<CDataPoint> m_vDataPoint;
		#region Constructor
		/// <summary>
		/// Create an CDataPoints object
		/// </summary>
		public CDataPoints()
		{
			m_vDataPoint = new System.Collections.Generic.List<CDataPoint>();
		}

		/// <summary>
		/// Unlike CTrendlinePoints.FromXML, this does not clear the list, so a second call appends
		/// to the points already read. It stops at &lt;/DataPoints&gt; and passes the axis types
		/// and decimals on to each point.
		/// </summary>
		public void FromXML(XmlReader reader, string axisXDataType, string xDecimals, string axisYDataType, string yDecimals, string axisZDataType)
		{
			while (reader.Read())
			{
				if (reader.NodeType == XmlNodeType.Element)
				{
					// Each DataPoint element becomes one CDataPoint. Its attributes are read in
					// place, and the next Read moves past the element.
					if (reader.Name == "DataPoint")
					{
						CDataPoint dp = new CDataPoint();
						dp.FromXML(reader, axisXDataType, xDecimals, axisYDataType, yDecimals, axisZDataType);
						m_vDataPoint.Add(dp);
					}
				}
				else if (reader.NodeType == XmlNodeType.EndElement && reader.Name == "DataPoints")
					break;
			}
		}
		#endregion Constructor
	}
	#endregion CDataPoints
}
