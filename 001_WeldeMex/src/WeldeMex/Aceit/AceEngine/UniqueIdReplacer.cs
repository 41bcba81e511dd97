/*
 * Renames a unique ID wherever an estimate refers to it. The references are estimate cells holding
 * ID tokens, milestone profiles whose milestone ID or spent-value expressions use it, and rows
 * whose unique ID column names it. Each public method first runs a compile step for oldID and then
 * reads the shared reference lists, so those lists always reflect the latest call.
 * GetReferenceCount, GetLockedReferenceCount and CheckIfCanReplace only read them, while Replace
 * rewrites the text and records touched rows in ModifiedRows. ModifiedRows stays null until
 * Replace has run.
 */
using System;
using System.Collections.Generic;
using System.Runtime.CompilerServices;

namespace WeldeMex.Aceit.AceEngine
{
    public partial class UniqueIDReplacer
    {
        /// <summary>
        /// Produces a disposable token for a profile key. Replace takes one before editing each
        /// profile and disposes it afterwards, so the token brackets the edits to that profile.
        /// </summary>
        public delegate IDisposable MilestoneActionTokenDelegate(string profileName);

        /// <summary>
        /// One estimate cell that refers to the ID: where it is, its current text, and how many
        /// tokens of the ID it contains.
        /// </summary>
        private class CellReference
        {
            private int m_RowIndex;
            private int m_ColumnID;
            private string m_CellContent;
            private int m_TokenCount;
            public CellReference(int rowIndex, int columnID, string cellContent, int tokenCount)
            {
                m_RowIndex = rowIndex;
                m_ColumnID = columnID;
                m_CellContent = cellContent;
                m_TokenCount = tokenCount;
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

            public string CellContent
            {
                get
                {
                    return m_CellContent;
                }
                set
                {
                    m_CellContent = value;
                }
            }

            public int TokenCount
            {
                get
                {
                    return m_TokenCount;
                }
                set
                {
                    m_TokenCount = value;
                }
            }
        }

        /// <summary>
        /// One milestone profile that refers to the ID. It records whether the profile's milestone
        /// ID is the ID, plus each milestone whose SpentValue mentions it along with that
        /// milestone's token count. The spent list may be null.
        /// </summary>
        private class MilestoneProfileReference
        {
            private MilestoneProfile m_Profile;
            private bool m_HasMilestoneIDReference;
            private List<Tuple<AceMilestone, int>> m_SpentPercentReferences;

            public MilestoneProfileReference(MilestoneProfile profile, bool hasMilestoneIDReference, List<Tuple<AceMilestone, int>> spentPercentReferencesToID)
            {
                m_Profile = profile;
                m_HasMilestoneIDReference = hasMilestoneIDReference;
                m_SpentPercentReferences = spentPercentReferencesToID;
            }

            public MilestoneProfile Profile
            {
                get
                {
                    return m_Profile;
                }
                set
                {
                    m_Profile = value;
                }
            }

            public bool HasMilestoneIDReference
            {
                get
                {
                    return m_HasMilestoneIDReference;
                }
                set
                {
                    m_HasMilestoneIDReference = value;
                }
            }

            public List<Tuple<AceMilestone, int>> SpentPercentReferences
            {
                get
                {
                    return m_SpentPercentReferences;
                }
                set
                {
                    m_SpentPercentReferences = value;
                }
            }
        }

        private Session m_Session;
        private string m_OldID;
        private string m_NewID;
        /// <summary>
        /// Rows whose unique ID column names the ID; Replace rewrites these last.
        /// </summary>
        private List<int> m_UniqueIdRowNumbers;
        private List<CellReference> m_CellReferences;
        private List<MilestoneProfileReference> m_MilestoneProfileReferences;
        private int m_LockedReferenceCount;
        /// <summary>
        /// Replaced with a new set on each Replace. Being a set, a row touched through several
        /// cells appears once.
        /// </summary>
        private HashSet<int> m_ModifiedRows;

        /// <summary>
        /// The getter has a side effect: it recompiles the unique-ID-column rows for oldID before
        /// returning the list.
        /// </summary>
        [IndexerName("UniqueIdRowNumbers")]
        public List<int> this[string oldID]
        {
            get
            {
                CompileReferencesInUniqueIDColumn(oldID);
                return m_UniqueIdRowNumbers;
            }
        }

        public HashSet<int> ModifiedRows
        {
            get
            {
                return m_ModifiedRows;
            }
        }

        public UniqueIDReplacer(Session session)
        {
            m_Session = session;
        }

        /// <summary>
        /// Returns 0 for null or empty oldID without compiling. Otherwise the count adds all cell
        /// token counts, 1 for each profile whose milestone ID matches, and all spent-value token
        /// counts. Example: cells with 2 and 1 tokens plus a profile with an ID match and a 3-token
        /// spent value give 7.
        /// </summary>
        public int GetReferenceCount(string oldID)
        {
            if (string.IsNullOrEmpty(oldID))
            {
                return 0;
            }
            CompileReferencesToID(oldID);
            int referenceCount = 0;
            foreach (CellReference cellReference in m_CellReferences)
            {
                referenceCount += cellReference.TokenCount;
            }
            foreach (MilestoneProfileReference milestoneReference in m_MilestoneProfileReferences)
            {
                if (milestoneReference.HasMilestoneIDReference)
                {
                    referenceCount += 1;
                }
                if (milestoneReference.SpentPercentReferences != null)
                {
                    foreach (Tuple<AceMilestone, int> milestoneWithReference in milestoneReference.SpentPercentReferences)
                    {
                        referenceCount += milestoneWithReference.Item2;
                    }
                }
            }
            return referenceCount;
        }

        public int GetLockedReferenceCount(string oldID)
        {
            if (string.IsNullOrEmpty(oldID))
            {
                return 0;
            }
            CompileReferencesToID(oldID);
            return m_LockedReferenceCount;
        }

        /// <summary>
        /// Returns true when the content equals the ID ignoring case, or is the ID followed by "("
        /// and ends with ")": "abc" and "ABC(2)" both match "Abc". Reaching the index check means
        /// the content is longer than the ID, so that index is in range.
        /// </summary>
        private bool IsUniqueIDMatch(string uniqueID, string cellContent)
        {
            if (string.Equals(uniqueID, cellContent, StringComparison.OrdinalIgnoreCase))
            {
                return true;
            }
            if (!(string.IsNullOrEmpty(cellContent) || !cellContent.StartsWith(uniqueID, StringComparison.OrdinalIgnoreCase) || cellContent[uniqueID.Length] != '(' || cellContent[cellContent.Length - 1] != ')'))
            {
                return true;
            }
            return false;
        }

        /// <summary>
        /// endIndex is inclusive. The token counts as maximal when the characters just outside
        /// startIndex..endIndex are not identifier characters, and the string's ends count as
        /// boundaries.
        /// </summary>
        private bool IsMaximalToken(string str, int startIndex, int endIndex)
        {
            if (startIndex > 0 && Module1.IsIdentifierChar((sbyte)str[startIndex - 1]))
            {
                return false;
            }
            if (endIndex < str.Length - 1 && Module1.IsIdentifierChar((sbyte)str[endIndex + 1]))
            {
                return false;
            }
            return true;
        }

        /// <summary>
        /// Predicts the longest text after replacement as its length plus tokens × (new length −
        /// old length), over cells and spent values. It returns how many characters that text would
        /// exceed 500 by, or 0 if it fits. Example: 495 characters with 2 tokens, "A1" to "ABCD1",
        /// gives 501 and returns 1. It also sets m_NewID.
        /// </summary>
        public int CheckIfCanReplace(string oldID, string newID)
        {
            CompileReferencesToID(oldID);
            m_NewID = newID;
            int maxLength = 0;
            foreach (CellReference cellsWithReference in m_CellReferences)
            {
                int lengthDifference = m_NewID.Length - m_OldID.Length;
                int length = cellsWithReference.CellContent.Length + (cellsWithReference.TokenCount * lengthDifference);
                maxLength = maxLength > length ? maxLength : length;
            }
            foreach (MilestoneProfileReference milestoneReference in m_MilestoneProfileReferences)
            {
                if (milestoneReference.SpentPercentReferences != null)
                {
                    int tokenCount;
                    foreach (Tuple<AceMilestone, int> milestoneWithReference in milestoneReference.SpentPercentReferences)
                    {
                        string str = milestoneWithReference.Item1.SpentValue;
                        tokenCount = milestoneWithReference.Item2;
                        int lengthDifference = (m_NewID.Length - m_OldID.Length) * tokenCount;
                        int length = str.Length + lengthDifference;
                        maxLength = maxLength > length ? maxLength : length;
                    }
                }
            }
            return maxLength <= 500 ? 0 : maxLength - 500;
        }

        /// <summary>
        /// Rewrites text through ReplaceText in three passes: cells, then milestone profiles, then
        /// unique-ID-column rows. It returns the number of tokens replaced.
        /// </summary>
        public int Replace(string oldID, string newID, int rowNumberToSkipInUniqueIdColumn = 0, MilestoneActionTokenDelegate getMilestoneActionToken = null)
        {
            CompileReferencesToID(oldID);
            m_NewID = newID;
            m_ModifiedRows = new HashSet<int>();
            int tokenReplacementCount = 0;
            foreach (CellReference cellsWithReference in m_CellReferences)
            {
                // A cell's tokens count, and its row is recorded, only when SetAttribute reports
                // success.
                if (m_Session.Estimate[cellsWithReference.RowIndex].SetAttribute(cellsWithReference.ColumnID, ReplaceText(cellsWithReference.CellContent)))
                {
                    tokenReplacementCount += cellsWithReference.TokenCount;
                    m_ModifiedRows.Add(cellsWithReference.RowIndex);
                }
            }
            foreach (MilestoneProfileReference milestoneReference in m_MilestoneProfileReferences)
            {
                IDisposable milestoneActionToken = null;
                MilestoneProfile profile = milestoneReference.Profile;
                if (getMilestoneActionToken != null)
                {
                    milestoneActionToken = getMilestoneActionToken(profile.Key);
                }
                if (milestoneReference.HasMilestoneIDReference)
                {
                    profile.ReplaceMilestoneID(m_OldID, m_NewID);
                    // A profile's milestone ID counts as one token. Spent-value tokens below are
                    // counted whenever the reference exists.
                    tokenReplacementCount += 1;
                }
                if (milestoneReference.SpentPercentReferences != null)
                {
                    foreach (Tuple<AceMilestone, int> milestoneWithReference in milestoneReference.SpentPercentReferences)
                    {
                        AceMilestone milestone = milestoneWithReference.Item1;
                        milestone.SpentValue = ReplaceText(milestone.SpentValue);
                        tokenReplacementCount += milestoneWithReference.Item2;
                    }
                }
                if (milestoneActionToken != null)
                    milestoneActionToken.Dispose();
            }
            foreach (int rowIndex in m_UniqueIdRowNumbers)
            {
                // These rows are added to ModifiedRows but not to the returned count, and the row
                // given by rowNumberToSkipInUniqueIdColumn is left unchanged.
                if (rowIndex != rowNumberToSkipInUniqueIdColumn)
                {
                    Row row = m_Session.Estimate[rowIndex];
                    if (row.SetAttribute(22, ReplaceText(row.GetAttribute(22))))
                        m_ModifiedRows.Add(rowIndex);
                }
            }
            return tokenReplacementCount;
        }
    }
}
