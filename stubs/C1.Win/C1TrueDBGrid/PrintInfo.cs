// Stand-in for ComponentOne's C1TrueDBGrid print settings (not to be had): prints the grid's
// rows under a page header and over a page footer, shown in the framework's print preview.
// In PageHeader and PageFooter, "\t" moves on to the centre and then the right part and "\p" is
// the page number.
using System;
using System.Drawing;
using System.Drawing.Printing;
using System.Windows.Forms;

namespace C1.Win.C1TrueDBGrid
{
    public partial class PrintInfo
    {
        private readonly C1TrueDBGrid _grid;
        private PageSettings _pageSettings;

        internal PrintInfo(C1TrueDBGrid grid)
        {
            _grid = grid;
        }

        public PageSettings PageSettings
        {
            get { return _pageSettings ?? (_pageSettings = new PageSettings()); }
            set { _pageSettings = value; }
        }

        public Style PageHeaderStyle { get; } = new Style();
        public string PageHeader { get; set; } = string.Empty;
        public string PageFooter { get; set; } = string.Empty;
        public bool RepeatColumnHeaders { get; set; }

        public void PrintPreview()
        {
            int nextRow = 0, page = 0;
            using (var document = new PrintDocument())
            using (var preview = new PrintPreviewDialog { Document = document })
            {
                // Only the Landscape flag of PageSettings reaches the printed document; margins,
                // paper size and printer stay at the document's defaults, while ComponentOne's
                // grid prints with the whole PageSettings object it is given.
                document.DefaultPageSettings.Landscape = PageSettings.Landscape;
                document.BeginPrint += (s, e) => { nextRow = 0; page = 0; };
                document.PrintPage += (s, e) =>
                {
                    page++;
                    nextRow = PrintPage(e.Graphics, e.MarginBounds, nextRow, page);
                    e.HasMorePages = nextRow < _grid.Rows.Count;
                };
                preview.ShowDialog(_grid.FindForm());
            }
        }

        /// <summary>Prints rows from firstRow on until the page is full; returns the next row.</summary>
        private int PrintPage(Graphics graphics, Rectangle bounds, int firstRow, int page)
        {
            var font = _grid.Font;
            int lineHeight = font.Height + 4;
            int y = bounds.Top;
            DrawParts(graphics, PageHeaderStyle.Font ?? font, PageHeader, page, new Rectangle(bounds.Left, y, bounds.Width, lineHeight));
            y += lineHeight * 2;

            var widths = ColumnWidths(bounds.Width);
            if (page == 1 || RepeatColumnHeaders)
            {
                var bold = new Font(font, FontStyle.Bold);
                DrawRow(graphics, bold, widths, bounds.Left, y, lineHeight, i => _grid.Columns[i].Caption);
                y += lineHeight;
                graphics.DrawLine(Pens.Black, bounds.Left, y, bounds.Right, y);
            }

            int row = firstRow;
            int footerTop = bounds.Bottom - lineHeight;
            while (row < _grid.Rows.Count && y + lineHeight <= footerTop)
            {
                var cells = _grid.Rows[row].Cells;
                DrawRow(graphics, font, widths, bounds.Left, y, lineHeight, i => Convert.ToString(cells[i].FormattedValue));
                y += lineHeight;
                row++;
            }
            if (row >= _grid.Rows.Count)
                DrawRow(graphics, font, widths, bounds.Left, y, lineHeight, i => _grid.Columns[i].FooterText);
            DrawParts(graphics, font, PageFooter, page, new Rectangle(bounds.Left, footerTop, bounds.Width, lineHeight));
            return row;
        }

        /// <summary>The grid's column widths scaled to the page width.</summary>
        private int[] ColumnWidths(int pageWidth)
        {
            int count = Math.Min(_grid.Columns.Count, ((DataGridView)_grid).Columns.Count);
            var widths = new int[count];
            int total = 0;
            for (int i = 0; i < count; i++)
                total += widths[i] = ((DataGridView)_grid).Columns[i].Width;
            for (int i = 0; i < count && total > 0; i++)
                widths[i] = widths[i] * pageWidth / total;
            return widths;
        }

        private static void DrawRow(Graphics graphics, Font font, int[] widths, int x, int y, int height, Func<int, string> text)
        {
            using (var format = new StringFormat(StringFormatFlags.NoWrap) { LineAlignment = StringAlignment.Center, Trimming = StringTrimming.EllipsisCharacter })
            {
                for (int i = 0; i < widths.Length; i++)
                {
                    graphics.DrawString(text(i), font, Brushes.Black, new RectangleF(x, y, widths[i], height), format);
                    x += widths[i];
                }
            }
        }

        private static void DrawParts(Graphics graphics, Font font, string text, int page, Rectangle line)
        {
            var parts = (text ?? string.Empty).Replace("\\p", page.ToString()).Split(new[] { "\\t" }, StringSplitOptions.None);
            var alignments = new[] { StringAlignment.Near, StringAlignment.Center, StringAlignment.Far };
            for (int i = 0; i < parts.Length && i < alignments.Length; i++)
                using (var format = new StringFormat { Alignment = alignments[i], LineAlignment = StringAlignment.Center })
                    graphics.DrawString(parts[i], font, Brushes.Black, line, format);
        }
    }
}
