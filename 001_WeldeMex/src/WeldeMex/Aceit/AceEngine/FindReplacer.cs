/*
 * Counts how often a search string occurs in text for a find-and-replace over the session's
 * estimate. Two switches held on the instance control the count: case matching and whole-word
 * matching. Find and Replace without a row range forward to overloads that cover rows 1 through
 * the estimate's LastRowNumber. CountMatchesInString reads the switches each time it runs, so
 * setting MatchCase or MatchWholeWord between calls changes later counts. IsWholeWordMatched does
 * the boundary test in whole-word mode.
 */
using System.Collections.Generic;

namespace WeldeMex.Aceit.AceEngine
{
    public partial class FindReplacer
    {
        /// <summary>
        /// Supplies Estimate.LastRowNumber, which is the default last row for the range-less Find
        /// and Replace.
        /// </summary>
        private Session m_Session;
        private string m_FindText;
        private string m_ReplaceText;
        private bool m_MatchCase;
        private bool m_MatchWholeWord;
        private List<FindResult> m_FindResults;

        public bool MatchCase
        {
            get
            {
                return m_MatchCase;
            }
            set
            {
                m_MatchCase = value;
            }
        }

        public bool MatchWholeWord
        {
            get
            {
                return m_MatchWholeWord;
            }
            set
            {
                m_MatchWholeWord = value;
            }
        }

        public FindReplacer(Session Session, bool MatchCase, bool MatchWholeWord)
        {
            m_Session = Session;
            m_MatchCase = MatchCase;
            m_MatchWholeWord = MatchWholeWord;
        }

        public List<FindResult> Find(string FindText)
        {
            return Find(FindText, 1, m_Session.Estimate.LastRowNumber);
        }

        public List<FindResult> Replace(string FindText, string ReplaceText)
        {
            return Replace(FindText, ReplaceText, 1, m_Session.Estimate.LastRowNumber);
        }

        /// <summary>
        /// Returns 0 for null content or for null or empty search text. Matches never overlap,
        /// because after a counted match the search resumes at its end: "aaaa" searched for "aa"
        /// counts 2, not 3.
        /// </summary>
        public int CountMatchesInString(string Content, string TextToSearch)
        {
            if (Content == null)
                return 0;
            if (string.IsNullOrEmpty(TextToSearch))
                return 0;
            int matchIndex;
            string searchContent;
            string searchText = TextToSearch;
            searchContent = Content;
            if (!this.m_MatchCase)
            {
                // Both sides are lowered so IndexOf finds matches regardless of case.
                // IsWholeWordMatched then checks positions in the lowered copy.
                searchContent = Content.ToLower();
                searchText = TextToSearch.ToLower();
            }
            int matchCount = 0;
            int searchIndex = 0;
            if (0 < searchContent.Length)
            {
                do
                {
                    matchIndex = searchContent.IndexOf(searchText, searchIndex);
                    if (matchIndex != -1)
                    {
                        if (this.m_MatchWholeWord && !this.IsWholeWordMatched(searchContent, matchIndex, searchText))
                        {
                            // A candidate that fails the whole-word test moves the search on by
                            // one character only, so a later candidate that overlaps it is still
                            // tried.
                            searchIndex = matchIndex + 1;
                        }
                        else
                        {
                            ++matchCount;
                            searchIndex = searchText.Length + matchIndex;
                        }
                    }
                    else
                        break;
                }
                while (searchIndex < searchContent.Length);
            }
            return matchCount;
        }

        /// <summary>
        /// Returns false when the match range would run past the end of Content. Otherwise it
        /// returns true only when neither the character just before nor the one just after is an
        /// identifier character; the string's ends count as boundaries.
        /// </summary>
        private bool IsWholeWordMatched(string Content, int StartIndex, string TextToSearch)
        {
            if (StartIndex >= 0 && TextToSearch.Length + StartIndex <= Content.Length)
            {
                if (StartIndex > 0 && Module1.IsIdentifierChar((sbyte)Content[StartIndex - 1]))
                {
                    return false;
                }
                if (TextToSearch.Length + StartIndex != Content.Length && Module1.IsIdentifierChar((sbyte)Content[TextToSearch.Length + StartIndex]))
                {
                    return false;
                }
                return true;
            }
            return false;
        }
    }
}
