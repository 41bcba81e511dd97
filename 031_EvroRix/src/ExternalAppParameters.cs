/*
 * Holds row and column indexes, a selected-cell count, two same-row/same-column flags, axis names,
 * an options flag, finding content, filter conditions, a data source and per-trendline-type
 * visibility in one mutable object. MyEventArgs wraps such an object so an event can pass it to
 * handlers. Every property is a plain pass-through with no checks, so any value, null included, is
 * stored as given.
 */
using System;
using System.Collections.Generic;

namespace EvroRix
{
    public class MyDataStruct
    {
        /// <summary>
        /// No range is enforced on these counters, so negative or out-of-range indexes are kept
        /// unchanged.
        /// </summary>
        int m_rowIndex = 0;
        int m_columnIndex = 0;
        int m_selectedCellCount = 0;

        bool m_sameRowSelected = false;
        bool m_sameColumnSelected = false;

        /// <summary>
        /// Axis names start as empty strings rather than null, so they can be read before being
        /// set.
        /// </summary>
        string m_xAxisName = "";
        string m_yAxisName = "";
        bool m_isValidOptions = false;

        /// <summary>
        /// The reference-type fields below start null and stay null until a setter runs, so readers
        /// must check before using them.
        /// </summary>
        FindingContent m_findingContent = null;

        GlobalDefinitions.FilterConditions m_filterConditions = null;

        /// <summary>
        /// Typed as object, so callers must cast it back to whatever they stored.
        /// </summary>
        object m_datasource = null;

        /// <summary>
        /// The setter stores the caller's dictionary itself, so later edits through either
        /// reference are visible on both sides.
        /// </summary>
        Dictionary<Trendline.TrendLineType, bool> m_trendlineShowDict = null;

        public MyDataStruct()
        {
        }

        public int RowIndex
        {
            get
            {
                return m_rowIndex;
            }
            set
            {
                m_rowIndex = value;
            }
        }

        public int ColumnIndex
        {
            get
            {
                return m_columnIndex;
            }
            set
            {
                m_columnIndex = value;
            }
        }

        public string XAxisName
        {
            get
            {
                return m_xAxisName;
            }
            set
            {
                m_xAxisName = value;
            }
        }

        public string YAxisName
        {
            get
            {
                return m_yAxisName;
            }
            set
            {
                m_yAxisName = value;
            }
        }

        public int SelectedCellCount
        {
            get
            {
                return m_selectedCellCount;
            }
            set
            {
                m_selectedCellCount = value;
            }
        }

        public bool SameRowSelected
        {
            get
            {
                return m_sameRowSelected;
            }
            set
            {
                m_sameRowSelected = value;
            }
        }

        public bool SameColumnSelected
        {
            get
            {
                return m_sameColumnSelected;
            }
            set
            {
                m_sameColumnSelected = value;
            }
        }

        public bool IsValidAppOptions
        {
            get
            {
                return m_isValidOptions;
            }
            set
            {
                m_isValidOptions = value;
            }
        }

        public FindingContent FindingContent
        {
            get
            {
                return m_findingContent;
            }
            set
            {
                m_findingContent = value;
            }
        }

        public GlobalDefinitions.FilterConditions FilterConditions
        {
            get
            {
                return m_filterConditions;
            }
            set
            {
                m_filterConditions = value;
            }
        }


        public object DataSource
        {
            get
            {
                return m_datasource;
            }
            set
            {
                m_datasource = value;
            }
        }


        public Dictionary<Trendline.TrendLineType, bool> TrendlineShowDict
        {
            get
            {
                return m_trendlineShowDict;
            }
            set
            {
                m_trendlineShowDict = value;
            }
        }
    }

    public class MyEventArgs : EventArgs
    {
        MyDataStruct m_dataStruct = null;

        /// <summary>
        /// The argument is stored without a null check, so passing null makes the MyDataStruct
        /// property return null.
        /// </summary>
        public MyEventArgs(MyDataStruct ds)
        {
            m_dataStruct = ds;
        }

        /// <summary>
        /// Read-only reference, but the object it points to can still be changed through its own
        /// setters.
        /// </summary>
        public MyDataStruct MyDataStruct
        {
            get
            {
                return m_dataStruct;
            }
        }
    }
}
