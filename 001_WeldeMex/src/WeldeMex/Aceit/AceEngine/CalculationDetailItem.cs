using System.Collections.Generic;

namespace WeldeMex.Aceit.AceEngine {
  /// <summary>
  /// One row of a calculation breakdown; yearly values are keyed by year and kept as strings, so no
  /// number formatting happens here.
  /// </summary>
  public class CalculationDetailItem
  {
    private Dictionary<int, string> m_YearlyValues;
    public enum DetailTypeEnum
    {
      Variable = 0,
      Step = 1,
      Result = 2
    }

    private CalculationDetailItem.DetailTypeEnum m_DetailType;
    private int? m_RowNumber;
    private string m_Operation;
    private string m_Description;
    private string m_Total;
    private bool m_IsOutOfDate;

    public CalculationDetailItem()
    {
      m_YearlyValues = new Dictionary<int, string>();
    }

    /// <summary>Type of detail item</summary>
    public CalculationDetailItem.DetailTypeEnum DetailType { get { return m_DetailType; } set { m_DetailType = value; } }

    /// <summary>Step/Row number if detail item is Step/Result</summary>
    public int? RowNumber { get { return m_RowNumber; } set { m_RowNumber = value; } }

    /// <summary>Operation string from spreadsheet section</summary>
    public string Operation { get { return m_Operation; } set { m_Operation = value; } }

    /// <summary>Description from spreadsheet section</summary>
    public string Description { get { return m_Description; } set { m_Description = value; } }

    /// <summary>Total columns from spreadsheet</summary>
    public string Total { get { return m_Total; } set { m_Total = value; } }

    /// <param name="year">Year to get value of</param>
    /// <returns>Yearly entry for year</returns>
    [System.Runtime.CompilerServices.IndexerName("YearlyValue")]
    public string this[int year]
    {
      get
      {
        // A year with no entry reads as an empty string, never null and never throwing, so callers
        // cannot tell a missing year from one stored as empty.
        return m_YearlyValues.ContainsKey(year) ? m_YearlyValues[year] : string.Empty;
      }
      set
      {
        // Assigning overwrites any earlier value for that year instead of throwing on a duplicate
        // key; a null value is stored as given.
        m_YearlyValues[year] = value;
      }
    }

    /// <summary>Is this calculation detail item out of date</summary>
    public bool IsOutOfDate
    {
      // Marshalled as a one-byte boolean so native callers see a single byte rather than a
      // four-byte Win32 BOOL.
      [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.U1)]
      get { return m_IsOutOfDate; }
      [param: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.U1)]
      set { m_IsOutOfDate = value; }
    }
  }
}
