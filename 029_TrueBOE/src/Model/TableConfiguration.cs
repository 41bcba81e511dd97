/*
 * Table settings for Word documents built from Word interop enums. TableConfiguration holds flags
 * that mark what kind of table it is, an optional bookmark link position, and a FormatAndStyle
 * that the Transpose setter replaces with one of two presets. Because of this, set Transpose
 * before editing FormatAndStyle, or the edits are lost. FormatAndStyle stores most options as
 * object set to Missing.Value, the value COM interop treats as an omitted optional argument, so
 * any option a preset leaves unset stays unspecified. Borders defaults to single 0.75 pt lines
 * inside and out.
 */
using System;
using System.Reflection;

using Microsoft.Office.Interop.Word;

namespace TrueBOE.Model
{
	public class TableConfiguration
	{
		bool _transpose = false;
		public bool Transpose
		{
			get
			{
				return _transpose;

			}
			// Every assignment replaces FormatAndStyle with a new preset, even when the value does
			// not change, so customizations are lost whenever Transpose is set.
			set
			{
				_transpose = value;

				if (_transpose)
				{
					FormatAndStyle = GetDefaultTransposeFormatAndStyle();
				}
				else
				{
					FormatAndStyle = GetDefaultFormatAndStyle();
				}
			}
		}

		/// <summary>
		/// The constructor sets -1, which stands for "no column" by default.
		/// </summary>
		public int ColumnIndexForBookmarkLink { get; set; }

		/// <summary>
		/// Null by default; when set, it holds two integers that mark one cell.
		/// </summary>
		public Tuple<int, int> CellValueAsBookmark { get; set; }

		public bool IsHistoricalDataTable { get; set; }

		public bool IsCostDrivers { get; set; }

        public bool IsCERData { get; set; }

        public bool IsSensitivityData { get; set; }

		public FormatAndStyle FormatAndStyle { get; set; }

		/// <summary>
		/// Assigning Transpose here runs the setter, so a new instance already has the
		/// non-transposed default FormatAndStyle instead of a null one.
		/// </summary>
		public TableConfiguration()
		{
			Transpose = false;
			ColumnIndexForBookmarkLink = -1;
			CellValueAsBookmark = null;

			IsHistoricalDataTable = false;

			IsCostDrivers = false;

			IsCERData = false;

            IsSensitivityData = false;
        }

		/// <summary>
		/// Non-transposed preset: the heading row repeats on each page (wdHeadingFormatTrue),
		/// heading and last rows are styled, rows are banded, columns auto-fit to content and
		/// paragraphs align right. StyleName falls back to "" when TSDefaultStyleName is null.
		/// </summary>
		public static FormatAndStyle GetDefaultFormatAndStyle()
		{
			FormatAndStyle formatAndStyle = new FormatAndStyle
			{
				StyleName = NameDefinition.TSDefaultStyleName ?? "",
				HeadingFormat = WdHeadingFormat.wdHeadingFormatTrue,
				ApplyStyleHeadingRows = true,
				ApplyStyleLastRow = true,
				ApplyStyleFirstColumn = false,
				ApplyStyleLastColumn = false,
				ApplyStyleRowBands = true,
				AutoFitColumns = true,
				AutoFitBehavior = WdAutoFitBehavior.wdAutoFitContent,
				AllowAutoFit = true,
				ParagraphAlignment = WdParagraphAlignment.wdAlignParagraphRight,
				Borders = new Borders()
			};

			return formatAndStyle;
		}

		/// <summary>
		/// Transposed preset: headers run down the first column, so first-column styling replaces
		/// heading and last rows. HeadingFormat stays Missing.Value and ParagraphAlignment stays at
		/// the constructor's left alignment.
		/// </summary>
		public static FormatAndStyle GetDefaultTransposeFormatAndStyle()
		{
			FormatAndStyle formatAndStyle = new FormatAndStyle
			{
				StyleName = NameDefinition.TSDefaultStyleName ?? "",
				ApplyStyleHeadingRows = false,
				ApplyStyleLastRow = false,
				ApplyStyleFirstColumn = true,
				ApplyStyleLastColumn = false,
				ApplyStyleRowBands = true,
				AutoFitColumns = true,
				AutoFitBehavior = WdAutoFitBehavior.wdAutoFitContent,
				AllowAutoFit = true,
				Borders = new Borders()
			};

			return formatAndStyle;
		}

		/// <summary>
		/// Summary preset: column bands are turned off explicitly, auto-fit is off, and Borders
		/// keeps the constructor's null.
		/// </summary>
		public static FormatAndStyle GetDocumentSummaryFormatAndStyle()
		{
			FormatAndStyle formatAndStyle = new FormatAndStyle()
			{
				StyleName = NameDefinition.TSSummaryStyleName ?? "",
				ApplyStyleColumnBands = false,
				ApplyStyleFirstColumn = false,
				ApplyStyleHeadingRows = false,
				ApplyStyleLastColumn = false,
				ApplyStyleLastRow = false,
				ApplyStyleRowBands = true,
				AutoFitColumns = false
			};

			return formatAndStyle;
		}
	}

	public class FormatAndStyle
	{
		/// <summary>
		/// Typed as object so each option can hold either a real setting or Missing.Value.
		/// </summary>
		public object StyleName { get; set; }
		public object HeadingFormat { get; set; }
		public object ApplyStyleHeadingRows { get; set; }
		public object ApplyStyleLastRow { get; set; }
		public object ApplyStyleFirstColumn { get; set; }
		public object ApplyStyleLastColumn { get; set; }
		public object ApplyStyleRowBands { get; set; }
		public object ApplyStyleColumnBands { get; set; }
		public object AutoFitColumns { get; set; }
		public WdAutoFitBehavior AutoFitBehavior { get; set; }
		public object AllowAutoFit { get; set; }
		public object AllowPageBreaks { get; set; }
		/// <summary>
		/// Null unless a preset assigns a Borders instance.
		/// </summary>
		public Borders Borders { get; set; }


		public WdParagraphAlignment ParagraphAlignment { get; set; }

		/// <summary>
		/// Every optional setting starts as Missing.Value. Only AutoFitBehavior and
		/// ParagraphAlignment get concrete enum defaults, because their enum types cannot hold
		/// Missing.Value.
		/// </summary>
		public FormatAndStyle()
		{
			StyleName = Missing.Value;
			HeadingFormat = Missing.Value;
			ApplyStyleHeadingRows = Missing.Value;
			ApplyStyleLastRow = Missing.Value;
			ApplyStyleFirstColumn = Missing.Value;
			ApplyStyleLastColumn = Missing.Value;
			ApplyStyleRowBands = Missing.Value;
			ApplyStyleColumnBands = Missing.Value;
			AutoFitColumns = Missing.Value;
			AutoFitBehavior = WdAutoFitBehavior.wdAutoFitContent;
			AllowAutoFit = Missing.Value;
			AllowPageBreaks = Missing.Value;
			ParagraphAlignment = WdParagraphAlignment.wdAlignParagraphLeft;
            Borders = null;
		}
	}

	public class Borders
	{
		public WdLineStyle InsideLineStyle { get; set; }
		public WdLineWidth InsideLineWidth { get; set; }
		public WdLineStyle OutsideLineStyle { get; set; }
		public WdLineWidth OutsideLineWidth { get; set; }

		public Borders()
		{
			InsideLineStyle = WdLineStyle.wdLineStyleSingle;
			InsideLineWidth = WdLineWidth.wdLineWidth075pt;
			OutsideLineStyle = WdLineStyle.wdLineStyleSingle;
			OutsideLineWidth = WdLineWidth.wdLineWidth075pt;
		}
	}

}
