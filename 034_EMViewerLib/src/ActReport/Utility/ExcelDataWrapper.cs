/*
 * Holds one worksheet's data as an ordered list of string rows, along with sheet name, header,
 * currency flag, bold-row text and column counts used when the data is written out. Rows are
 * appended with AddElement and then read back by position: GetResultList gives a copy of a row,
 * and GetFixedWidthResults gives the row padded to a fixed-size array. UpdateElementString changes
 * one string in a stored row.
 */
using System;
using System.Collections.Generic;

namespace ActReport.Utility
{
    public class ExcelDataWrapper
    {
        /// <summary>
        /// Size of the array GetFixedWidthResults returns; shorter rows are padded up to this
        /// length with empty strings.
        /// </summary>
        public const int FixedWidthResultSize = 4;

        private List<List<string>> rows;

        public int ColCount { get; set; }
        public int TextColCnt { get; set; }

        public string SheetName { get; set; }
        public List<string> headerData { get; set; }

        public bool isCurrency { get; set; }

        public  string BoldRows { get; set;  }

        public ExcelDataWrapper()
        {
            // don't know how many rows there will be
            rows = new List<List<string>>();
            // Defaults are no text columns, values treated as currency, and no bold rows.
            TextColCnt = 0;
            isCurrency = true;
            BoldRows = string.Empty;
        }

        /// <summary>
        /// Stores a copy of the incoming row, so later edits to the caller's list do not change
        /// stored data; rows keep insertion order, and that order is the index the getters take.
        /// </summary>
        public void AddElement(List<string> newRow)
        {
            List<string> newOne = new List<string>();
            foreach (var token in newRow) newOne.Add(token);
            rows.Add(newOne);
        }
        public int GetElementCnt() { return rows.Count; }

        public string GetFirstElementofFirstList()
        {
            // An empty wrapper throws here instead of returning a value.
            if (rows == null || rows.Count < 1) throw new Exception("ExcelDataWrapper is empty");
            return rows[0][0];
        }

        public string GetFirstElementByIndex(int index)
        {
            if (index > rows.Count || index < 0) throw new Exception("Index in call to ExcelDataWrapper.GetFixedWidthResults out of range");
            return rows[index][0];
        }

        public List<string> GetResultList(int index)
        {
            if (index > rows.Count || index < 0) throw new Exception("Index in call to ExcelDataWrapper.GetFixedWidthResults out of range");
            // A new list is built on each call, so the caller can change it without touching the
            // stored row.
            List<string> ret = new List<string>();
            foreach (string el in rows[index])
            {
                ret.Add(el);
            }
            return ret;
        }

        public string[] GetFixedWidthResults(int index)
        {
            if (index > rows.Count || index < 0) throw new Exception("Index in call to ExcelDataWrapper.GetFixedWidthResults out of range");

            // Tokens fill the array from position 0 and the remaining slots become empty strings,
            // e.g. a row of "a","b" gives "a","b","","".
            string[] ret = new string[FixedWidthResultSize];
            int eaIndex = 0;
            foreach (string token in rows[index])
            {
                ret[eaIndex] = token;
                eaIndex += 1;
            }
            for (int i = eaIndex; i < FixedWidthResultSize; ++i)
            {
                ret[i] = string.Empty;
            }

            return ret;
        }

        public void UpdateElementString(int elementIndex, int stringIndex, string value)
        {
            // Only replaces an existing string: both indices must point inside current data, so
            // this never adds a row or lengthens one.
            if (elementIndex >= rows.Count || elementIndex < 0) throw new Exception("UpdateElement provided invalid index for the target element");
            if (stringIndex >= rows[elementIndex].Count || stringIndex < 0) throw new Exception("UpdateElement provided invalid index for the target string in target element"); 
            rows[elementIndex][stringIndex] = value;
        }
    }
}
