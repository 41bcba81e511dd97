/*
 * Holds one find hit as plain mutable data: the row index, column ID and column title where it was
 * found, the cell content, and how many times the text occurs there. The constructor sets every
 * field, and each property reads or writes one of them.
 */
namespace WeldeMex.Aceit.AceEngine
{
    public class FindResult
    {
        private int m_RowIndex;
        private int m_ColumnID;
        private string m_ColumnTitle;
        private string m_Content;
        /// <summary>
        /// The occurrence count as passed to the constructor; nothing in this class checks it
        /// against Content.
        /// </summary>
        private int m_OccurrenceCount;

        public FindResult(int RowIndex, int ColumnID, string ColumnTitle, string Content, int OccurrenceCount)
        {
            m_RowIndex = RowIndex;
            m_ColumnID = ColumnID;
            m_ColumnTitle = ColumnTitle;
            m_Content = Content;
            m_OccurrenceCount = OccurrenceCount;
        }

        public int RowIndex
        {
            get
            {
                return m_RowIndex;
            }
            set
            {
                m_RowIndex = value;
            }
        }

        public int ColumnID
        {
            get
            {
                return m_ColumnID;
            }
            set
            {
                m_ColumnID = value;
            }
        }

        public string ColumnTitle
        {
            get
            {
                return m_ColumnTitle;
            }
            set
            {
                m_ColumnTitle = value;
            }
        }

        public string Content
        {
            get
            {
                return m_Content;
            }
            set
            {
                m_Content = value;
            }
        }

        public int OccurrenceCount
        {
            get
            {
                return m_OccurrenceCount;
            }
            set
            {
                m_OccurrenceCount = value;
            }
        }
    }
}
