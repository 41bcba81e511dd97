using System;
using System.Collections.Generic;
using System.Text;

namespace WeldeMex.Aceit.AceEngine
{
    public partial class UniqueIDReplacer
    {
        /// <summary>Rows whose Unique ID cell holds oldID, alone or as "oldID(...)".</summary>
        private void CompileReferencesInUniqueIDColumn(string oldID)
        {
            m_UniqueIdRowNumbers = new List<int>();
            for (int i = 1; i <= m_Session.Estimate.Count; i++)
            {
                if (IsUniqueIDMatch(oldID, m_Session.Estimate[i].GetAttribute((int)Row.AttributeID.UniqueID)))
                    m_UniqueIdRowNumbers.Add(i);
            }
        }

        /// <summary>Every cell outside the Unique ID column that names oldID as a whole token, with its token count.</summary>
        private void CompileReferencesToID(string oldID)
        {
            m_OldID = oldID;
            m_CellReferences = new List<CellReference>();
            m_MilestoneProfileReferences = new List<MilestoneProfileReference>();
            m_LockedReferenceCount = 0;
            CompileReferencesInUniqueIDColumn(oldID);
            for (int i = 1; i <= m_Session.Estimate.Count; i++)
            {
                Row row = m_Session.Estimate[i];
                foreach (Column column in m_Session.Estimate.Columns)
                {
                    if (column.ID == (int)Row.AttributeID.UniqueID)
                        continue;
                    string content = row.GetAttribute(column.ID);
                    int tokenCount = TokenStarts(content).Count;
                    if (tokenCount > 0)
                        m_CellReferences.Add(new CellReference(i, column.ID, content, tokenCount));
                }
            }
        }

        private List<int> TokenStarts(string text)
        {
            var starts = new List<int>();
            int index = string.IsNullOrEmpty(m_OldID) ? -1 : text.IndexOf(m_OldID, StringComparison.OrdinalIgnoreCase);
            while (index >= 0)
            {
                if (IsMaximalToken(text, index, index + m_OldID.Length - 1))
                    starts.Add(index);
                index = text.IndexOf(m_OldID, index + 1, StringComparison.OrdinalIgnoreCase);
            }
            return starts;
        }

        /// <summary>The text with each whole-token oldID replaced by the new ID.</summary>
        private string ReplaceText(string text)
        {
            var result = new StringBuilder(text);
            List<int> starts = TokenStarts(text);
            for (int i = starts.Count - 1; i >= 0; i--)
                result.Remove(starts[i], m_OldID.Length).Insert(starts[i], m_NewID);
            return result.ToString();
        }
    }
}
