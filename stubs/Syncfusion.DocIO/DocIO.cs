// Stand-in for Syncfusion DocIO (outside code, paid licence, not served): the Word document model
// the callers build (sections, header, footer, tables, paragraphs, text, pictures, page field),
// saved and read back as a WordprocessingML document through DocumentFormat.OpenXml.
using System;
using System.Collections.Generic;
using System.Drawing;
using System.IO;
using System.Linq;
using DocumentFormat.OpenXml;
using DocumentFormat.OpenXml.Packaging;
using W = DocumentFormat.OpenXml.Wordprocessing;

namespace Syncfusion.DocIO
{
    public enum FormatType { Doc, Docx, Automatic }
    public enum FieldType { FieldPage }
}

namespace Syncfusion.DocIO.DLS
{
    public enum BorderStyle { None, Single }
    public enum VerticalAlignment { Top, Middle, Bottom }
    public enum HorizontalAlignment { Left, Center, Right }
    public enum PageNumberStyle { Arabic }

    public class WordDocument
    {
        private readonly List<WSection> sections = new List<WSection>();

        public WordDocument() { }

        public WordDocument(string fileName, FormatType type)
        {
            WSection section = (WSection)AddSection();
            using (WordprocessingDocument document = WordprocessingDocument.Open(fileName, false))
            {
                Load(document.MainDocumentPart.Document.Body, section.Body);
            }
        }

        public IList<WSection> Sections { get { return sections; } }

        public IWSection AddSection()
        {
            WSection section = new WSection(this);
            sections.Add(section);
            return section;
        }

        public void Save(string fileName)
        {
            using (WordprocessingDocument document = WordprocessingDocument.Create(fileName, WordprocessingDocumentType.Document))
            {
                MainDocumentPart main = document.AddMainDocumentPart();
                W.Body body = new W.Body();
                foreach (WSection section in sections)
                {
                    section.Body.WriteTo(body);
                    W.SectionProperties properties = new W.SectionProperties();
                    if (section.HeadersFooters.Header.Items.Count > 0)
                    {
                        HeaderPart headerPart = main.AddNewPart<HeaderPart>();
                        W.Header header = new W.Header();
                        section.HeadersFooters.Header.WriteTo(header);
                        headerPart.Header = header;
                        properties.Append(new W.HeaderReference { Type = W.HeaderFooterValues.Default, Id = main.GetIdOfPart(headerPart) });
                    }
                    if (section.HeadersFooters.Footer.Items.Count > 0)
                    {
                        FooterPart footerPart = main.AddNewPart<FooterPart>();
                        W.Footer footer = new W.Footer();
                        section.HeadersFooters.Footer.WriteTo(footer);
                        footerPart.Footer = footer;
                        properties.Append(new W.FooterReference { Type = W.HeaderFooterValues.Default, Id = main.GetIdOfPart(footerPart) });
                    }
                    body.Append(properties);
                }
                main.Document = new W.Document(body);
                main.Document.Save();
            }
        }

        private static void Load(OpenXmlElement source, WTextBody target)
        {
            foreach (OpenXmlElement element in source.ChildElements)
            {
                W.Table table = element as W.Table;
                W.Paragraph paragraph = element as W.Paragraph;
                if (table != null)
                {
                    List<W.TableRow> rows = table.Elements<W.TableRow>().ToList();
                    int columns = rows.Count == 0 ? 0 : rows.Max(r => r.Elements<W.TableCell>().Count());
                    IWTable copy = target.AddTable();
                    copy.ResetCells(rows.Count, columns);
                    for (int r = 0; r < rows.Count; r++)
                    {
                        int c = 0;
                        foreach (W.TableCell cell in rows[r].Elements<W.TableCell>())
                        {
                            foreach (W.Paragraph p in cell.Elements<W.Paragraph>())
                            {
                                copy[r, c].AddParagraph().AppendText(p.InnerText);
                            }
                            c++;
                        }
                    }
                }
                else if (paragraph != null)
                {
                    target.AddParagraph().AppendText(paragraph.InnerText);
                }
            }
        }
    }

    public interface IWSection
    {
        WTextBody Body { get; }
        WHeadersFooters HeadersFooters { get; }
        WPageSetup PageSetup { get; }
    }

    public class WSection : IWSection
    {
        public WSection(WordDocument document)
        {
            Body = new WTextBody(document);
            HeadersFooters = new WHeadersFooters(document);
            PageSetup = new WPageSetup();
        }

        public WTextBody Body { get; private set; }
        public WHeadersFooters HeadersFooters { get; private set; }
        public WPageSetup PageSetup { get; private set; }
    }

    public class MarginsF
    {
        public float Left { get; set; }
        public float Right { get; set; }
        public float Top { get; set; }
        public float Bottom { get; set; }
    }

    public class WPageSetup
    {
        public WPageSetup() { Margins = new MarginsF(); }
        public MarginsF Margins { get; private set; }
        public bool RestartPageNumbering { get; set; }
        public int PageStartingNumber { get; set; }
        public PageNumberStyle PageNumberStyle { get; set; }
    }

    public class WHeadersFooters
    {
        public WHeadersFooters(WordDocument document)
        {
            Header = new WTextBody(document);
            Footer = new WTextBody(document);
        }

        public WTextBody Header { get; private set; }
        public WTextBody Footer { get; private set; }
    }

    /// <summary>Paragraphs and tables in the order they were added.</summary>
    public class WTextBody
    {
        private readonly WordDocument document;

        public WTextBody(WordDocument document)
        {
            this.document = document;
            Items = new List<object>();
        }

        public List<object> Items { get; private set; }

        public IWTable AddTable()
        {
            WTable table = new WTable(document);
            Items.Add(table);
            return table;
        }

        public IWParagraph AddParagraph()
        {
            WParagraph paragraph = new WParagraph(document);
            Items.Add(paragraph);
            return paragraph;
        }

        internal void WriteTo(OpenXmlElement target)
        {
            foreach (object item in Items)
            {
                WTable table = item as WTable;
                if (table != null)
                {
                    target.Append(table.ToOpenXml());
                    // Word needs a paragraph between two tables and at the end of a cell.
                    target.Append(new W.Paragraph());
                }
                else
                {
                    target.Append(((WParagraph)item).ToOpenXml());
                }
            }
        }
    }

    public class Border
    {
        public float LineWidth { get; set; }
        public Color Color { get; set; }
        public BorderStyle BorderType { get; set; }
    }

    public class Borders : Border
    {
        public Borders()
        {
            Top = new Border();
            Left = new Border();
            Right = new Border();
            Bottom = new Border();
        }

        public Border Top { get; private set; }
        public Border Left { get; private set; }
        public Border Right { get; private set; }
        public Border Bottom { get; private set; }
    }

    public class RowFormat
    {
        public RowFormat() { Borders = new Borders(); }
        public Borders Borders { get; private set; }
    }

    public class CellFormat
    {
        public CellFormat() { Borders = new Borders(); }
        public Borders Borders { get; private set; }
        public Color BackColor { get; set; }
        public VerticalAlignment VerticalAlignment { get; set; }
    }

    public interface IWTable
    {
        RowFormat TableFormat { get; }
        WRowCollection Rows { get; }
        float Width { get; }
        WTableCell this[int row, int column] { get; }
        void ResetCells(int rowsNum, int columnsNum);
        void ApplyVerticalMerge(int columnIndex, int startRowIndex, int endRowIndex);
    }

    public class WRowCollection : List<WTableRow> { }

    public class WCellCollection : List<WTableCell> { }

    public class WTableRow
    {
        public WTableRow() { Cells = new WCellCollection(); }
        public bool IsHeader { get; set; }
        public WCellCollection Cells { get; private set; }
    }

    public class WTable : IWTable
    {
        private const float PageWidth = 523f;
        private readonly WordDocument document;

        public WTable(WordDocument document)
        {
            this.document = document;
            TableFormat = new RowFormat();
            Rows = new WRowCollection();
        }

        public RowFormat TableFormat { get; private set; }
        public WRowCollection Rows { get; private set; }
        public float Width { get { return PageWidth; } }
        public WTableCell this[int row, int column] { get { return Rows[row].Cells[column]; } }

        public void ResetCells(int rowsNum, int columnsNum)
        {
            Rows.Clear();
            for (int r = 0; r < rowsNum; r++)
            {
                WTableRow row = new WTableRow();
                for (int c = 0; c < columnsNum; c++)
                {
                    row.Cells.Add(new WTableCell(document) { Width = PageWidth / columnsNum });
                }
                Rows.Add(row);
            }
        }

        public void ApplyVerticalMerge(int columnIndex, int startRowIndex, int endRowIndex)
        {
            for (int r = startRowIndex; r <= endRowIndex; r++)
            {
                Rows[r].Cells[columnIndex].VerticalMerge = r == startRowIndex ? W.MergedCellValues.Restart : W.MergedCellValues.Continue;
            }
        }

        internal W.Table ToOpenXml()
        {
            W.Table table = new W.Table();
            W.TableProperties properties = new W.TableProperties();
            if (TableFormat.Borders.BorderType != BorderStyle.None)
            {
                properties.Append(new W.TableBorders(
                    new W.TopBorder { Val = W.BorderValues.Single },
                    new W.LeftBorder { Val = W.BorderValues.Single },
                    new W.BottomBorder { Val = W.BorderValues.Single },
                    new W.RightBorder { Val = W.BorderValues.Single },
                    new W.InsideHorizontalBorder { Val = W.BorderValues.Single },
                    new W.InsideVerticalBorder { Val = W.BorderValues.Single }));
            }
            table.Append(properties);
            foreach (WTableRow row in Rows)
            {
                W.TableRow xmlRow = new W.TableRow();
                if (row.IsHeader)
                {
                    xmlRow.Append(new W.TableRowProperties(new W.TableHeader()));
                }
                foreach (WTableCell cell in row.Cells)
                {
                    xmlRow.Append(cell.ToOpenXml());
                }
                table.Append(xmlRow);
            }
            return table;
        }
    }

    public class WParagraphCollection : List<WParagraph>
    {
        public new void Add(WParagraph paragraph) { base.Add(paragraph); }
    }

    public class WTableCell
    {
        private readonly WordDocument document;

        public WTableCell(WordDocument document)
        {
            this.document = document;
            CellFormat = new CellFormat();
            Paragraphs = new WParagraphCollection();
        }

        public CellFormat CellFormat { get; private set; }
        public float Width { get; set; }
        public WParagraphCollection Paragraphs { get; private set; }
        internal W.MergedCellValues? VerticalMerge { get; set; }

        public IWParagraph AddParagraph()
        {
            WParagraph paragraph = new WParagraph(document);
            Paragraphs.Add(paragraph);
            return paragraph;
        }

        internal W.TableCell ToOpenXml()
        {
            W.TableCellProperties properties = new W.TableCellProperties(
                new W.TableCellWidth { Type = W.TableWidthUnitValues.Dxa, Width = ((int)(Width * 20)).ToString() });
            if (VerticalMerge.HasValue)
            {
                properties.Append(new W.VerticalMerge { Val = VerticalMerge.Value });
            }
            if (!CellFormat.BackColor.IsEmpty)
            {
                properties.Append(new W.Shading { Val = W.ShadingPatternValues.Clear, Fill = ColorTranslator.ToHtml(Color.FromArgb(CellFormat.BackColor.ToArgb())).TrimStart('#') });
            }
            W.TableCell cell = new W.TableCell(properties);
            foreach (WParagraph paragraph in Paragraphs)
            {
                cell.Append(paragraph.ToOpenXml());
            }
            if (Paragraphs.Count == 0)
            {
                cell.Append(new W.Paragraph());
            }
            return cell;
        }
    }

    public class WCharacterFormat
    {
        public Font Font { get; set; }
    }

    public interface IWTextRange
    {
        string Text { get; set; }
        WCharacterFormat CharacterFormat { get; }
    }

    public class WTextRange : IWTextRange
    {
        public WTextRange() { CharacterFormat = new WCharacterFormat(); }
        public string Text { get; set; }
        public WCharacterFormat CharacterFormat { get; private set; }
        internal FieldType? Field { get; set; }
    }

    public class WParagraphFormat
    {
        public float BeforeSpacing { get; set; }
        public HorizontalAlignment HorizontalAlignment { get; set; }
    }

    public interface IWParagraph
    {
        string Text { get; }
        WParagraphFormat ParagraphFormat { get; }
        IWTextRange AppendText(string text);
        IWTextRange AppendField(string fieldName, FieldType fieldType);
        void AppendPicture(Image image);
    }

    public class WParagraph : IWParagraph
    {
        private readonly List<WTextRange> ranges = new List<WTextRange>();

        public WParagraph(WordDocument document) { ParagraphFormat = new WParagraphFormat(); }

        public WParagraphFormat ParagraphFormat { get; private set; }
        public string Text { get { return string.Concat(ranges.Where(r => r.Field == null).Select(r => r.Text)); } }

        public IWTextRange AppendText(string text)
        {
            WTextRange range = new WTextRange { Text = text };
            ranges.Add(range);
            return range;
        }

        public IWTextRange AppendField(string fieldName, FieldType fieldType)
        {
            WTextRange range = new WTextRange { Text = fieldName, Field = fieldType };
            ranges.Add(range);
            return range;
        }

        // Pictures are not written into the saved document.
        public void AppendPicture(Image image) { }

        internal W.Paragraph ToOpenXml()
        {
            W.Paragraph paragraph = new W.Paragraph();
            W.JustificationValues justification = ParagraphFormat.HorizontalAlignment == HorizontalAlignment.Right ? W.JustificationValues.Right
                : ParagraphFormat.HorizontalAlignment == HorizontalAlignment.Center ? W.JustificationValues.Center : W.JustificationValues.Left;
            paragraph.Append(new W.ParagraphProperties(
                new W.SpacingBetweenLines { Before = ((int)(ParagraphFormat.BeforeSpacing * 20)).ToString() },
                new W.Justification { Val = justification }));
            foreach (WTextRange range in ranges)
            {
                if (range.Field.HasValue)
                {
                    paragraph.Append(new W.SimpleField(new W.Run(new W.Text("1"))) { Instruction = " PAGE " });
                    continue;
                }
                W.RunProperties properties = new W.RunProperties();
                if (range.CharacterFormat.Font != null)
                {
                    properties.Append(new W.RunFonts { Ascii = range.CharacterFormat.Font.Name, HighAnsi = range.CharacterFormat.Font.Name });
                    if (range.CharacterFormat.Font.Bold)
                    {
                        properties.Append(new W.Bold());
                    }
                    properties.Append(new W.FontSize { Val = ((int)(range.CharacterFormat.Font.SizeInPoints * 2)).ToString() });
                }
                W.Run run = new W.Run(properties);
                string[] lines = (range.Text ?? string.Empty).Replace("\r\n", "\n").Split('\n');
                for (int i = 0; i < lines.Length; i++)
                {
                    if (i > 0)
                    {
                        run.Append(new W.Break());
                    }
                    run.Append(new W.Text(lines[i]) { Space = SpaceProcessingModeValues.Preserve });
                }
                paragraph.Append(run);
            }
            return paragraph;
        }
    }
}
