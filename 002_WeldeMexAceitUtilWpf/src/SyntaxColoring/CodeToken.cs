/*
 * Describes one lexed span by inclusive Start and End offsets, both -1 until set, plus an inner
 * span that falls back to the outer bounds until assigned.
 */
using System;
namespace WeldeMex.Aceit.Util.Wpf.SyntaxColoring
{
    public class CodeToken
    {
        public int Start { get; set; } = -1;
        public int End { get; set; } = -1;
        public CodeToken() { }
        public CodeToken(int start, int end)
        {
            Start = start;
            End = end;
        }
        public CodeTokenType TokenType { get; set; }
        public String InnerText { get; set; }
        private Int32? _InnerStart = null;
        /// <summary>
        /// Returns Start until a value is assigned; after that the stored value wins even if Start
        /// later changes.
        /// </summary>
        public int InnerStart 
        { 
            get
            {
                return _InnerStart.HasValue ? _InnerStart.Value : Start;
            }
            set
            {
                _InnerStart = value;
            }
        }
        private Int32? _InnerEnd = null;
        public int InnerEnd
        {
            get
            {
                return _InnerEnd.HasValue ? _InnerEnd.Value : End;
            }
            set
            {
                _InnerEnd = value;
            }
        }

        /// <summary>
        /// Counts inclusively, so Start 3 and End 5 give 3; an unset or reversed span gives 0.
        /// </summary>
        public int Length
        {
            get
            {
                if (Start >= 0 && Start <= End) 
                    return End - Start + 1; 
                return 0;
            }
        }
        /// <summary>
        /// Same inclusive rule applied to the inner bounds.
        /// </summary>
        public int InnerLength
        {
            get
            {
                if (InnerStart >= 0 && InnerStart <= InnerEnd) 
                    return InnerEnd - InnerStart + 1; 
                return 0;
            }
        }

        public Int32 NestingDepth { get; set; }
        public Boolean HasSpotlight { get; set; }
        public Object TokenParameter { get; set; }
    }
}
