// Part of the Word stand-in: writes a document's paragraphs, tables, pictures, bookmarks, links, table of
// contents and page-number footer as a .docx file through DocumentFormat.OpenXml.
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using DocumentFormat.OpenXml;
using DocumentFormat.OpenXml.Packaging;
using W = DocumentFormat.OpenXml.Wordprocessing;
using A = DocumentFormat.OpenXml.Drawing;
using DW = DocumentFormat.OpenXml.Drawing.Wordprocessing;
using PIC = DocumentFormat.OpenXml.Drawing.Pictures;

namespace Microsoft.Office.Interop.Word
{
    internal static class Docx
    {
        public static void Save(Document document, string path)
        {
            using (var package = WordprocessingDocument.Create(path, WordprocessingDocumentType.Document))
            {
                var main = package.AddMainDocumentPart();
                var writer = new Writer(document, main);
                var body = new W.Body();
                foreach (var block in document.Body)
                {
                    if (block is Para) body.Append(writer.Paragraph((Para)block));
                    else body.Append(writer.Table((Table)block));
                }
                var section = new W.SectionProperties(
                    new W.PageSize { Width = Twips(document.PageSetup.PageWidth), Height = Twips(document.PageSetup.PageHeight) },
                    new W.PageMargin
                    {
                        Left = Twips(document.PageSetup.LeftMargin), Right = Twips(document.PageSetup.RightMargin),
                        Top = (int)Twips(document.PageSetup.TopMargin), Bottom = (int)Twips(document.PageSetup.BottomMargin)
                    });
                if (document.Footer.Runs.Count > 0)
                {
                    var footerPart = main.AddNewPart<FooterPart>();
                    footerPart.Footer = new W.Footer(writer.Paragraph(document.Footer));
                    section.InsertAt(new W.FooterReference { Type = W.HeaderFooterValues.Default, Id = main.GetIdOfPart(footerPart) }, 0);
                }
                body.Append(section);
                main.Document = new W.Document(body);
                writer.WriteStyles();
                // Fields (table of contents, page numbers) are brought up to date by Word when it opens the file.
                main.AddNewPart<DocumentSettingsPart>().Settings = new W.Settings(new W.UpdateFieldsOnOpen { Val = true });
                main.Document.Save();
            }
        }

        internal static uint Twips(float points) { return (uint)Math.Round(points * 20); }

        private class Writer
        {
            private readonly Document _document;
            private readonly MainDocumentPart _main;
            private readonly HashSet<string> _bookmarks;
            private readonly HashSet<string> _paragraphStyles = new HashSet<string>();
            private readonly HashSet<string> _tableStyles = new HashSet<string>();
            private uint _bookmarkId, _pictureId;

            public Writer(Document document, MainDocumentPart main)
            {
                _document = document;
                _main = main;
                _bookmarks = new HashSet<string>(document.AllParagraphs().SelectMany(p => p.Bookmarks).Concat(document.Footer.Bookmarks));
            }

            private static string StyleId(string name) { return new string(name.Where(char.IsLetterOrDigit).ToArray()); }

            public W.Paragraph Paragraph(Para para)
            {
                var paragraph = new W.Paragraph();
                var properties = new W.ParagraphProperties();
                if (!string.IsNullOrEmpty(para.Style) && para.Style != "Normal")
                {
                    _paragraphStyles.Add(para.Style);
                    properties.Append(new W.ParagraphStyleId { Val = StyleId(para.Style) });
                }
                if (para.PageBreakBefore)
                    properties.Append(new W.PageBreakBefore());
                var lineSpacing = para.LineSpacing ?? _document.DefaultLineSpacing;
                var spaceAfter = para.SpaceAfter ?? _document.DefaultSpaceAfter;
                if (lineSpacing.HasValue || spaceAfter.HasValue)
                {
                    var spacing = new W.SpacingBetweenLines();
                    if (spaceAfter.HasValue) spacing.After = Twips(spaceAfter.Value).ToString();
                    if (lineSpacing.HasValue)
                    {
                        spacing.Line = (lineSpacing == WdLineSpacing.wdLineSpaceDouble ? 480 : lineSpacing == WdLineSpacing.wdLineSpace1pt5 ? 360 : 240).ToString();
                        spacing.LineRule = W.LineSpacingRuleValues.Auto;
                    }
                    properties.Append(spacing);
                }
                if (para.Alignment.HasValue)
                {
                    var value = para.Alignment == WdParagraphAlignment.wdAlignParagraphCenter ? W.JustificationValues.Center
                        : para.Alignment == WdParagraphAlignment.wdAlignParagraphRight ? W.JustificationValues.Right
                        : para.Alignment == WdParagraphAlignment.wdAlignParagraphJustify ? W.JustificationValues.Both : W.JustificationValues.Left;
                    properties.Append(new W.Justification { Val = value });
                }
                paragraph.Append(properties);
                foreach (string name in para.Bookmarks)
                {
                    paragraph.Append(new W.BookmarkStart { Name = name, Id = (++_bookmarkId).ToString() });
                    paragraph.Append(new W.BookmarkEnd { Id = _bookmarkId.ToString() });
                }
                if (para.Toc)
                {
                    paragraph.Append(new W.SimpleField(new W.Run(new W.Text("Table of contents"))) { Instruction = @"TOC \o ""1-3"" \h \z \u", Dirty = true });
                    return paragraph;
                }
                foreach (var run in para.Runs)
                {
                    if (run.Field.HasValue)
                    {
                        string code = run.Field == WdFieldType.wdFieldNumPages ? "NUMPAGES" : "PAGE";
                        paragraph.Append(new W.SimpleField(new W.Run(RunProperties(para), new W.Text("1"))) { Instruction = code, Dirty = true });
                    }
                    else if (run.Image != null)
                        paragraph.Append(new W.Run(Picture(run)));
                    else if (run.Link != null)
                    {
                        var link = new W.Hyperlink(TextRun(para, run.Text));
                        if (_bookmarks.Contains(run.Link))
                            link.Anchor = run.Link;
                        else
                            link.Id = _main.AddHyperlinkRelationship(new Uri(run.Link, UriKind.RelativeOrAbsolute), true).Id;
                        paragraph.Append(link);
                    }
                    else
                        paragraph.Append(TextRun(para, run.Text));
                }
                return paragraph;
            }

            private static W.RunProperties RunProperties(Para para)
            {
                var properties = new W.RunProperties();
                if (para.FontName != null) properties.Append(new W.RunFonts { Ascii = para.FontName, HighAnsi = para.FontName });
                if (para.Bold.HasValue) properties.Append(new W.Bold { Val = para.Bold.Value });
                if (para.Size.HasValue) properties.Append(new W.FontSize { Val = ((int)Math.Round(para.Size.Value * 2)).ToString() });
                return properties;
            }

            // Line breaks inside a run (a cell's extra lines) become <w:br/>.
            private static W.Run TextRun(Para para, string text)
            {
                var run = new W.Run(RunProperties(para));
                string[] lines = text.Split('\n');
                for (int i = 0; i < lines.Length; i++)
                {
                    if (i > 0) run.Append(new W.Break());
                    run.Append(new W.Text(lines[i]) { Space = SpaceProcessingModeValues.Preserve });
                }
                return run;
            }

            private W.Drawing Picture(Run run)
            {
                var type = run.ImageType == "png" ? ImagePartType.Png : run.ImageType == "gif" ? ImagePartType.Gif : run.ImageType == "bmp" ? ImagePartType.Bmp : ImagePartType.Jpeg;
                var part = _main.AddImagePart(type);
                using (var stream = new MemoryStream(run.Image))
                    part.FeedData(stream);
                string id = _main.GetIdOfPart(part);
                uint number = ++_pictureId;
                long cx = (long)(run.Shape.Width * 12700), cy = (long)(run.Shape.Height * 12700);   // points to EMU
                var picture = new PIC.Picture(
                    new PIC.NonVisualPictureProperties(new PIC.NonVisualDrawingProperties { Id = number, Name = "Picture " + number }, new PIC.NonVisualPictureDrawingProperties()),
                    new PIC.BlipFill(new A.Blip { Embed = id }, new A.Stretch(new A.FillRectangle())),
                    new PIC.ShapeProperties(new A.Transform2D(new A.Offset { X = 0, Y = 0 }, new A.Extents { Cx = cx, Cy = cy }), new A.PresetGeometry { Preset = A.ShapeTypeValues.Rectangle }));
                return new W.Drawing(new DW.Inline(
                    new DW.Extent { Cx = cx, Cy = cy },
                    new DW.DocProperties { Id = number, Name = "Picture " + number },
                    new A.Graphic(new A.GraphicData(picture) { Uri = "http://schemas.openxmlformats.org/drawingml/2006/picture" })));
            }

            public W.Table Table(Table table)
            {
                var result = new W.Table();
                var properties = new W.TableProperties();
                if (!string.IsNullOrEmpty(table.StyleName))
                {
                    _tableStyles.Add(table.StyleName);
                    properties.Append(new W.TableStyle { Val = StyleId(table.StyleName) });
                }
                properties.Append(table.Fit == WdAutoFitBehavior.wdAutoFitWindow ? new W.TableWidth { Type = W.TableWidthUnitValues.Pct, Width = "5000" } : new W.TableWidth { Type = W.TableWidthUnitValues.Auto, Width = "0" });
                if (table.Borders.Enable)
                {
                    Func<WdLineStyle, WdLineWidth, W.BorderValues> style = (s, w) => s == WdLineStyle.wdLineStyleNone ? W.BorderValues.None : W.BorderValues.Single;
                    var outside = style(table.Borders.OutsideLineStyle, table.Borders.OutsideLineWidth);
                    var inside = style(table.Borders.InsideLineStyle, table.Borders.InsideLineWidth);
                    uint outsideSize = (uint)table.Borders.OutsideLineWidth, insideSize = (uint)table.Borders.InsideLineWidth;
                    properties.Append(new W.TableBorders(
                        new W.TopBorder { Val = outside, Size = outsideSize }, new W.LeftBorder { Val = outside, Size = outsideSize },
                        new W.BottomBorder { Val = outside, Size = outsideSize }, new W.RightBorder { Val = outside, Size = outsideSize },
                        new W.InsideHorizontalBorder { Val = inside, Size = insideSize }, new W.InsideVerticalBorder { Val = inside, Size = insideSize }));
                }
                properties.Append(new W.TableLook
                {
                    FirstRow = table.ApplyStyleHeadingRows, LastRow = table.ApplyStyleLastRow, FirstColumn = table.ApplyStyleFirstColumn,
                    LastColumn = table.ApplyStyleLastColumn, NoHorizontalBand = !table.ApplyStyleRowBands, NoVerticalBand = !table.ApplyStyleColumnBands
                });
                result.Append(properties);
                var grid = new W.TableGrid();
                for (int c = 0; c < table.Widths.Length; c++)
                    grid.Append(new W.GridColumn { Width = Twips(table.Columns[c + 1].Width).ToString() });
                result.Append(grid);
                for (int r = 0; r < table.Cells.GetLength(0); r++)
                {
                    var row = new W.TableRow();
                    var rowProperties = new W.TableRowProperties();
                    if (table.HeadingRows[r]) rowProperties.Append(new W.TableHeader());
                    if (!table.AllowPageBreaks) rowProperties.Append(new W.CantSplit());
                    row.Append(rowProperties);
                    for (int c = 0; c < table.Widths.Length; c++)
                    {
                        var cell = table.Cells[r, c];
                        var cellProperties = new W.TableCellProperties();
                        if (table.Widths[c].HasValue)
                            cellProperties.Append(new W.TableCellWidth { Type = W.TableWidthUnitValues.Dxa, Width = Twips(table.Widths[c].Value).ToString() });
                        if (cell.Shading.HasValue && cell.Shading != WdColor.wdColorAutomatic)
                        {
                            int bgr = (int)cell.Shading.Value;
                            string rgb = string.Format("{0:X2}{1:X2}{2:X2}", bgr & 0xFF, (bgr >> 8) & 0xFF, (bgr >> 16) & 0xFF);
                            cellProperties.Append(new W.Shading { Val = W.ShadingPatternValues.Clear, Fill = rgb, Color = "auto" });
                        }
                        row.Append(new W.TableCell(cellProperties, Paragraph(cell.Para)));
                    }
                    result.Append(row);
                }
                return result;
            }

            // Normal and the heading styles; any other style name used becomes a plain style of that name.
            public void WriteStyles()
            {
                var styles = new W.Styles();
                styles.Append(new W.Style(new W.StyleName { Val = "Normal" }, new W.PrimaryStyle(),
                    new W.StyleRunProperties(new W.FontSize { Val = "22" }))
                { Type = W.StyleValues.Paragraph, StyleId = "Normal", Default = true });
                foreach (string name in _paragraphStyles)
                {
                    var style = new W.Style(new W.StyleName { Val = name }, new W.BasedOn { Val = "Normal" }, new W.PrimaryStyle()) { Type = W.StyleValues.Paragraph, StyleId = StyleId(name) };
                    int level;
                    if (name.StartsWith("Heading ") && int.TryParse(name.Substring(8), out level))
                    {
                        style.Append(new W.StyleParagraphProperties(new W.KeepNext(), new W.OutlineLevel { Val = level - 1 }));
                        style.Append(new W.StyleRunProperties(new W.Bold(), new W.FontSize { Val = (36 - 4 * Math.Min(level, 4)).ToString() }));
                    }
                    styles.Append(style);
                }
                foreach (string name in _tableStyles)
                    styles.Append(new W.Style(new W.StyleName { Val = name }) { Type = W.StyleValues.Table, StyleId = StyleId(name) });
                _main.AddNewPart<StyleDefinitionsPart>().Styles = styles;
            }
        }
    }
}
