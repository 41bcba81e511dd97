namespace WeldeMex.Aceit.AceEngine
{
    /// <summary>
    /// Class to identify location of a parameter or spreadsheet formula in a template
    /// </summary>
	public class Reference
	{
		/// <summary>
		/// Row and column are stored as given, with no range check; they can be changed after
		/// construction.
		/// </summary>
		private int m_Row;
		private int m_Column;
		
        public Reference(int Row, int Column)
		{
			m_Row = Row;
			m_Column = Column;
		}
		
        public int Row
		{
			get
			{
				return m_Row;
			}
			
            set
			{
				m_Row = value;
			}
		}
		
		public int Column
		{
			get
			{
				return m_Column;
			}
			
            set
			{
				m_Column = value;
			}
		}
	}
}
