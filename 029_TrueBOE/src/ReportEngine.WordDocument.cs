using System;
using System.Collections.Generic;
using System.Data;
using TrueBOE.Model;
using Word = Microsoft.Office.Interop.Word;

namespace TrueBOE
{
    /// <summary>
    /// The Word writing steps that the report sections call: text lines, tables, page breaks, the
    /// document summary, the table of contents and the narratives. Everything is added at the end
    /// of the document.
    /// </summary>
    public partial class ReportEngine
    {
        private Word.Range GetEndOfDocumentRange(Word.Document document)
        {
            return document.Bookmarks.get_Item(ref endDoc).Range;
        }

        /// <summary>
        /// Adds the text as one paragraph in the given style; each "\n" in the text starts a new
        /// paragraph.
        /// </summary>
        private void InsertLine(Word.Document document, string text, TextConfiguration textConfiguration)
        {
            Word.Range range = GetEndOfDocumentRange(document);
            object style = textConfiguration.HeadingStyle;
            range.set_Style(ref style);
            range.InsertAfter(text);
            range.Font.Size = textConfiguration.FontSize;
            range.Font.Bold = textConfiguration.Bold;
            range.ParagraphFormat.Alignment = textConfiguration.Alignment;
            range.InsertParagraphAfter();
        }

        private void InsertPageBreak(Word.Document document)
        {
            GetEndOfDocumentRange(document).InsertBreak(Word.WdBreakType.wdPageBreak);
        }

        /// <summary>
        /// Writes the data table as a Word table: the column names are the header row (the first
        /// column when transposed), numbers take the column's format and byte arrays become
        /// pictures.
        /// </summary>
        private void WriteTable(Word.Document document, DataTable dataTable, TableConfiguration tableConfiguration)
        {
            if (dataTable == null || dataTable.Columns.Count == 0)
            {
                return;
            }
            bool transpose = tableConfiguration.Transpose;
            int rowCount = transpose ? dataTable.Columns.Count : dataTable.Rows.Count + 1;
            int colCount = transpose ? dataTable.Rows.Count + 1 : dataTable.Columns.Count;
            HashSet<Tuple<int, int>> newLineHashSet = new HashSet<Tuple<int, int>>();
            HashSet<Tuple<int, int>> tabHashSet = new HashSet<Tuple<int, int>>();
            Dictionary<Tuple<int, int>, System.Drawing.Image> coordinatesToImageDict = new Dictionary<Tuple<int, int>, System.Drawing.Image>();

            Word.Table table = document.Tables.Add(GetEndOfDocumentRange(document), rowCount, colCount);
            for (int col = 0; col < dataTable.Columns.Count; col++)
            {
                DataColumn column = dataTable.Columns[col];
                SetCellText(table, transpose, 0, col, AdjustStringValue(column.ColumnName, transpose ? col : 0, transpose ? 0 : col, newLineHashSet, tabHashSet));
                for (int row = 0; row < dataTable.Rows.Count; row++)
                {
                    object value = dataTable.Rows[row][col];
                    int tableRow = transpose ? col : row + 1;
                    int tableCol = transpose ? row + 1 : col;
                    string text = string.Empty;
                    if (value is byte[])
                    {
                        coordinatesToImageDict[new Tuple<int, int>(tableRow, tableCol)] = ByteArrayToImage((byte[])value);
                    }
                    else if (value is double)
                    {
                        text = GetValueWithFormat(column.ColumnName, value, tableConfiguration);
                    }
                    else if (value != null && value != DBNull.Value)
                    {
                        text = AdjustStringValue(value.ToString(), tableRow, tableCol, newLineHashSet, tabHashSet);
                    }
                    SetCellText(table, transpose, row + 1, col, text);
                }
            }

            SetTableFormatAndStyle(table, tableConfiguration.FormatAndStyle, coordinatesToImageDict);
            UpdateTableValues(table, newLineHashSet, tabHashSet, tableConfiguration);
            FillImage(document, table, tableConfiguration, coordinatesToImageDict);

            // The cell's value becomes the bookmark that the links of other tables point at.
            if (tableConfiguration.CellValueAsBookmark != null)
            {
                Word.Range cell = table.Cell(tableConfiguration.CellValueAsBookmark.Item1 + 1, tableConfiguration.CellValueAsBookmark.Item2 + 1).Range;
                string bookmarkName = GetValidBookmarkName(GetStripCellText(NameDefinition.LinkPrefix + cell.Text));
                object bookmarkRange = cell;
                document.Bookmarks.Add(bookmarkName, ref bookmarkRange);
            }
        }

        // (row, col) are the data table's position, the header being row 0.
        private void SetCellText(Word.Table table, bool transpose, int row, int col, string text)
        {
            table.Cell(transpose ? col + 1 : row + 1, transpose ? row + 1 : col + 1).Range.Text = text;
        }

        /// <summary>
        /// The title and the summary table of the document: system, mapping and date.
        /// </summary>
        private void WriteDocumentSummary(Word.Document document)
        {
            InsertLine(document, NameDefinition.BOEReport + ": " + _reportDataSource.SystemCostObjectName, Global.TitleStyle);

            DataTable summaryTable = new DataTable();
            summaryTable.Columns.Add(NameDefinition.CostObject, typeof(string));
            summaryTable.Columns.Add(NameDefinition.MappingItem, typeof(string));
            summaryTable.Columns.Add(NameDefinition.Date, typeof(string));
            summaryTable.Rows.Add(_reportDataSource.SystemCostObjectName,
                _reportConfiguration.UserConfiguration.HasMapping() ? _reportConfiguration.UserConfiguration.SelectMappingName : NameDefinition.None,
                DateTime.Now.ToShortDateString());

            TableConfiguration summaryTableConfiguration = new TableConfiguration();
            summaryTableConfiguration.Transpose = true;
            summaryTableConfiguration.FormatAndStyle = TableConfiguration.GetDocumentSummaryFormatAndStyle();
            WriteTable(document, summaryTable, summaryTableConfiguration);
        }

        /// <summary>
        /// The table of contents of heading levels 1 to 3; PostDocumentFormatAdjust updates it.
        /// </summary>
        private void AddTableOfContents(Word.Document document)
        {
            object useHeadingStyles = true;
            object upperHeadingLevel = 1;
            object lowerHeadingLevel = 3;
            document.TablesOfContents.Add(GetEndOfDocumentRange(document), useHeadingStyles, upperHeadingLevel, lowerHeadingLevel);
        }

        /// <summary>
        /// Appends the narrative, given as RTF, as plain paragraphs.
        /// </summary>
        private void AppendNarrative(Word.Document document, string rtf)
        {
            using (System.Windows.Forms.RichTextBox richTextBox = new System.Windows.Forms.RichTextBox())
            {
                richTextBox.Rtf = rtf;
                InsertLine(document, richTextBox.Text + "\n", Global.NormalStyle);
            }
        }
    }
}
