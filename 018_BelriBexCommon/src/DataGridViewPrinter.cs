using System;
using System.Windows.Forms;
using System.Drawing;
using System.Drawing.Printing;
using System.Collections.Generic;
using BelriBex.Common.Logging;

namespace BelriBex.Common
{
    /// <summary>
    /// This library contains a class to print a DataGridView object :
    ///      1)  Allow choosing if the report will be centered on the paper or not.
    ///      2)  Automatically calculate rows height and columns width from the text size and the available paper width/height.
    ///      3)  Allow printing over multiple pages if all the columns do not fit in a single page.
    ///      4)  Allow printing multiple pages, if the grid contains more rows that will fit in a single page.
    ///      5)  Allow printing alternate background color on rows (like the DataGridView).
    ///      6)  Automatically detect grid alignment (center, near, far) or header & rows.
    ///      7)  Allow setting alignment of any column, wich will overwrite the default behavior of the DataGridView.
    ///      8)  Allow displaying a title with different style and page numbering.
    /// </summary>
    public class DataGridViewPrinter
    {
        private DataGridView dgv;
        private PrintDocument printer;
        private bool center;
        private bool useTitle;
        private string titleText;
        private Font font;
        private Color titleColor;
        private bool paging;
        private bool calculated;                    // print areas already calculated

        /// <summary>
        /// Static, so these are shared by every instance and reset by each constructor; only one
        /// print job should be in progress at a time.
        /// </summary>
        private static int currentRow;                // keep track of the row in the grid being sent to print
        private static int pageNumber;                // page number being printed

        private int pageWidth;                      // paper width
        private int pageHeight;                     // paper height

        private int leftMargin;                     // page left margin
        private int topMargin;                      // page top margin
        private int rightMargin;                    // page right margin
        private int bottomMargin;                   // page bottom margin

        private float currentY;                     // keep track of the height of the page currently printed

        const float spacingAfterHeader = 20f;       // spacing after the header
        const float horizontalCellPadding = 5f;     // increase cell width to this left/right

        private float rowHeaderHeight;              // column header height
        private List<float> rowHeight;              // calculated rows height
        private List<float> columnWidth;            // calculated columns width

        private float dgvWidth;                     // grid datasource full width
        private float rowHeaderColumnWidth;         // width of the column containing row Headers

        /// <summary>
        /// Each entry is {first, end} with end exclusive, and lstColumnPointsWidth holds that
        /// band's width at the same index. columnPoint selects the band being printed.
        /// </summary>
        private List<int[]> lstColumnWidth;         // indexes call columns fitting on a page
        private List<float> lstColumnPointsWidth;   // width of columns fitting on a page
        private int columnPoint;                    // keep track of the number of columns that fit a page

        public DataGridViewPrinter(DataGridView dataGridView, PrintDocument printDocument, bool centerOnPage, bool withTitle, string title, Font titleFont, Color ColorForTitle, bool withPaging)
        {
            this.dgv = dataGridView;
            this.printer = printDocument;
            this.center = centerOnPage;
            this.useTitle = withTitle;
            this.titleText = title;
            this.font = titleFont;
            this.titleColor = ColorForTitle;
            this.paging = withPaging;

            this.rowHeight = new List<float>();             // to be calculated later after we know how many colums can fit on a page
            this.columnWidth = new List<float>();           // same
            this.lstColumnWidth = new List<int[]>();        // indexes call columns fitting on a page
            this.lstColumnPointsWidth = new List<float>();  // width of columns fitting on a page

            currentRow = 0;                               // printing the first row
            pageNumber = 0;                               // printing the first page

            // PaperSize is always given in portrait, so width and height are swapped for
            // landscape. Sizes and margins are in hundredths of an inch.
            if (!this.printer.DefaultPageSettings.Landscape)
            {
                this.pageWidth = this.printer.DefaultPageSettings.PaperSize.Width;
                this.pageHeight = this.printer.DefaultPageSettings.PaperSize.Height;
            }
            else
            {
                this.pageHeight = this.printer.DefaultPageSettings.PaperSize.Width;
                this.pageWidth = this.printer.DefaultPageSettings.PaperSize.Height;
            }

            this.leftMargin = this.printer.DefaultPageSettings.Margins.Left;
            this.topMargin = this.printer.DefaultPageSettings.Margins.Top;
            this.rightMargin = this.printer.DefaultPageSettings.Margins.Right;
            this.bottomMargin = this.printer.DefaultPageSettings.Margins.Bottom;
        }

        /// <summary>
        /// Measures every row and column once per job. All later drawing reads these lists, so they
        /// must be filled before the first DrawHeader.
        /// </summary>
        private void Calculate(Graphics g)
        {
            try
            {
                // pageNumber only increases when paging is on, so the calculated flag is what
                // stops a recalculation on later pages when paging is off.
                if (pageNumber == 0 && !this.calculated) // only when the first page is about to be printed
                {
                    this.calculated = true;

                    Font tempFont;
                    SizeF tempSize = new SizeF();
                    float tempWidth;

                    // 1) Calculate the width of the row header column
                    for (int i = 0; i < dgv.Rows.Count; i++)
                    {
                        DataGridViewRow dgvRow = dgv.Rows[i];
                        tempFont = dgvRow.HeaderCell.Style.Font;

                        // If the given cell is using DataGridView's DefaultCellStyle property then TempFont will return NULL
                        // So Explicitly set it to the DataGridView's DefaultCellStyle font.
                        if (tempFont == null)
                        {
                            tempFont = dgv.DefaultCellStyle.Font;
                        }
                        // The row header column is as wide as its widest header text; the
                        // padding is added after the loop.
                        tempSize = g.MeasureString(dgvRow.HeaderCell.EditedFormattedValue.ToString(), tempFont);
                        if (tempSize.Width > rowHeaderColumnWidth)
                        {
                            rowHeaderColumnWidth = tempSize.Width;
                        }
                    }
                    // The text is drawn inset by the padding on both sides, so the padding is added
                    // as for the columns below.
                    if (rowHeaderColumnWidth > 0)
                    {
                        rowHeaderColumnWidth += horizontalCellPadding * 2;
                    }
                    // dgvWidth starts at zero, so the full grid width is row headers plus visible
                    // columns.
                    dgvWidth += rowHeaderColumnWidth;

                    // 2) Calculate width of each column
                    for (int j = 0; j < dgv.Columns.Count; j++)
                    {
                        // Save height of column header
                        tempFont = dgv.ColumnHeadersDefaultCellStyle.Font;
                        // If the given cell is using DataGridView's DefaultCellStyle property then TempFont will return NULL
                        // So Explicitly set it to the DataGridView's DefaultCellStyle font.
                        if (tempFont == null)
                        {
                            tempFont = dgv.DefaultCellStyle.Font;
                        }

                        if (dgv.Columns[j].HeaderText.Length == 0)
                        {
                            tempSize.Height = 0;
                        }
                        else
                        {
                            tempSize = g.MeasureString(dgv.Columns[j].HeaderText, tempFont);
                        }
                        // The header height used for drawing is the tallest column header's.
                        this.rowHeaderHeight = Math.Max(this.rowHeaderHeight, tempSize.Height);//default height for the column header

                        tempWidth = tempSize.Width;         // save the width of column header

                        // Save height of rows and max of column header/rows width
                        // When calculating the height of rows, don't take in count multiline.
                        for (int i = 0; i < dgv.Rows.Count; i++)
                        {
                            tempFont = dgv.Rows[i].DefaultCellStyle.Font;
                            // If the given cell is using DataGridView's DefaultCellStyle property then TempFont will return NULL
                            // So Explicitly set it to the DataGridView's DefaultCellStyle font.
                            if (tempFont == null)
                            {
                                tempFont = dgv.DefaultCellStyle.Font;
                            }

                            // calculate height of each rows by using a default value, 
                            // and not the text content which may contains tabulation, 
                            // and therefore inappropriate values
                            tempSize = g.MeasureString("Anything", tempFont);     
                            // One height is added per row for every column, so the list ends up
                            // holding Rows.Count * Columns.Count entries. DrawRows reads
                            // rowHeight[currentRow], which only reaches the entries from the first
                            // column's pass. Heights depend on the font alone.
                            this.rowHeight.Add(tempSize.Height);


                            // beware, Value may be null
                            tempSize = g.MeasureString(dgv.Rows[i].Cells[j].EditedFormattedValue.ToString(), tempFont);
                            if (tempSize.Width > tempWidth)
                            {
                                tempWidth = tempSize.Width;
                            }
                        }
                        // Adds padding on both sides, e.g. 80 wide text gives a 90 wide column.
                        // Drawing later insets the text by the same amount.
                        tempWidth += horizontalCellPadding * 2;

                        // Save width of column
                        if (dgv.Columns[j].Visible)
                        {
                            // Hidden columns still get a width entry so that columnWidth stays
                            // indexed by column index, but they add nothing to the grid width.
                            dgvWidth += tempWidth;
                        }
                        this.columnWidth.Add(tempWidth);
                    }

                    // 3) Calculate number of columns that can fit on a page, and create an int[] to save each first and last column index of that particular page
                    int firstIndex = 0;
                    // firstIndex is the first visible column and lastIndex is one past the last
                    // visible one. With no visible columns they stay 0 and Columns.Count.
                    for (int k = 0; k < dgv.Columns.Count; k++)
                    {
                        if (dgv.Columns[k].Visible)
                        {
                            firstIndex = k;
                            break;
                        }
                    }
                    int lastIndex = dgv.Columns.Count;
                    for (int k = dgv.Columns.Count - 1; k >= 0; k--)
                    {
                        if (dgv.Columns[k].Visible)
                        {
                            lastIndex = k + 1;
                            break;
                        }
                    }
                    float allColumnWidth = this.dgvWidth;
                    // MeasureString on a printer Graphics with the default Display unit returns
                    // hundredths of an inch, so it compares directly with the page settings.
                    float availablePaperWidth = (float)(this.pageWidth - this.leftMargin - this.rightMargin);   // width used on paper
                    // When the grid fits, a single band from the first to the last visible column
                    // is stored below.
                    if (this.dgvWidth > availablePaperWidth)    // if the grid needs more that one page to be printed horizontally...
                    {
                        allColumnWidth = this.rowHeaderColumnWidth;  // ...initialize that variable
                        for (int k = 0; k < dgv.Columns.Count; k++)
                        {
                            if (dgv.Columns[k].Visible)
                            {
                                allColumnWidth += columnWidth[k];        // add the column width to that variable...
                                // Example: with 700 available, a 50 row header and columns of 200,
                                // 300 and 250, the running total goes 250, 550, then 800. The
                                // first band is {0, 2} at 550, and the next band starts at 300.
                                if (allColumnWidth > availablePaperWidth)// ...unless it becomes bigger than what the paper can hold...
                                {
                                    allColumnWidth -= columnWidth[k];    // ... If yes, substract that column's width from that variable...
                                    this.lstColumnWidth.Add(new int[2] { firstIndex, lastIndex });             //... and save current page's first and last column index...
                                    this.lstColumnPointsWidth.Add(allColumnWidth);                 //... and save the columns that fit in this current page
                                    firstIndex = k;                     //... and start this counter over for next page
                                    allColumnWidth = this.rowHeaderColumnWidth + columnWidth[k];         //... and initialize that variable with the row header and the width of the first column then continue
                                }
                            }
                            // The end index moves past every column, hidden or not, so a band can
                            // contain hidden columns that drawing skips.
                            lastIndex = k + 1;
                        }
                    }
                    // outer table save
                    this.lstColumnWidth.Add(new int[2] { firstIndex, lastIndex });
                    this.lstColumnPointsWidth.Add(allColumnWidth);

                    columnPoint = 0;        // re-initialize the counter for other uses
                }
            }
            catch (Exception ex)
            {
                throw new DashboardException("Error Calculating Total Print areas.", ex);
            }
        }

        /// <summary>
        /// Runs at the top of every page. It draws the page number, the title, and the column
        /// headers of the current band only.
        /// </summary>
        private void DrawHeader(Graphics g)
        {
            try
            {
                // Each page starts drawing at the top margin. Everything below is stacked by
                // advancing currentY.
                currentY = this.topMargin;

                // Draw Paging (page X / Y)
                if (paging)
                {
                    // Pages are numbered in printing order across all bands, e.g. 3 row pages
                    // times 2 bands prints pages 1 to 6.
                    pageNumber++;
                    string textToDraw = "Page " + pageNumber.ToString();
                    StringFormat strFmt = new StringFormat();
                    strFmt.Trimming = StringTrimming.Word;
                    strFmt.FormatFlags = StringFormatFlags.NoWrap | StringFormatFlags.LineLimit | StringFormatFlags.NoClip;

                    strFmt.Alignment = StringAlignment.Far;              // right alignment
                    Font fontForPaging = new Font("Tahoma", 8, FontStyle.Regular, GraphicsUnit.Point);
                    // The rectangle spans the printable width, so Far alignment puts the number
                    // against the right margin.
                    RectangleF rectPaging = new RectangleF(this.leftMargin, currentY, this.pageWidth - this.rightMargin - this.leftMargin, g.MeasureString(textToDraw, fontForPaging).Height);

                    g.DrawString(textToDraw, fontForPaging, new SolidBrush(Color.Black), rectPaging, strFmt);
                    currentY += g.MeasureString(textToDraw, fontForPaging).Height;
                }

                // Draw user title
                if (useTitle)
                {
                    StringFormat strFmt = new StringFormat();
                    strFmt.Trimming = StringTrimming.Word;
                    strFmt.FormatFlags = StringFormatFlags.NoWrap | StringFormatFlags.LineLimit | StringFormatFlags.NoClip;

                    if (center)
                    {
                        strFmt.Alignment = StringAlignment.Center;      // center aligns text horizontally
                    }
                    else
                    {
                        strFmt.Alignment = StringAlignment.Near;        // left aligns text
                    }

                    RectangleF rectTitle = new RectangleF(this.leftMargin, currentY, pageWidth - this.rightMargin - this.leftMargin, g.MeasureString(titleText, this.font).Height);
                    g.DrawString(titleText, this.font, new SolidBrush(titleColor), rectTitle, strFmt);
                    // The extra spacing is added only when a title is drawn.
                    currentY += g.MeasureString(titleText, this.font).Height + spacingAfterHeader;
                }

                // Draw columns
                float currentX = this.leftMargin;               // we are left aligning our grid
                if (center)                                     // however, in an aesthetic point of vue, we may want to center it
                {
                    // Centering the grid width
                    currentX += (this.pageWidth - this.rightMargin - this.leftMargin - this.lstColumnPointsWidth[columnPoint]) / 2.0f;
                }

                Color cTemp = dgv.ColumnHeadersDefaultCellStyle.ForeColor;
                if (cTemp.IsEmpty)
                {
                    cTemp = dgv.DefaultCellStyle.ForeColor;
                }
                SolidBrush sbBrush = new SolidBrush(cTemp);

                cTemp = dgv.ColumnHeadersDefaultCellStyle.BackColor;
                if (cTemp.IsEmpty)
                {
                    cTemp = dgv.DefaultCellStyle.BackColor;
                }
                SolidBrush sbBackgroundColor = new SolidBrush(cTemp);

                Pen newPen = new Pen(dgv.GridColor, 1);         // cell border

                Font font = dgv.ColumnHeadersDefaultCellStyle.Font;
                // If the cell is using DataGridView's DefaultCellStyle property then font will return NULL
                if (font == null)
                {
                    font = dgv.DefaultCellStyle.Font;
                }

                // One background fill covers the whole band at the header height. The cells are
                // drawn over it.
                RectangleF rectDraw = new RectangleF(currentX, currentY, this.lstColumnPointsWidth[columnPoint], this.rowHeaderHeight);

                // Fill the cell's background color
                g.FillRectangle(sbBackgroundColor, rectDraw);

                // Draw cells text
                StringFormat strFormat = new StringFormat();
                strFormat.Trimming = StringTrimming.Word;
                strFormat.FormatFlags = StringFormatFlags.NoWrap | StringFormatFlags.LineLimit | StringFormatFlags.NoClip;

                // Draw the border of the row header column
                if (dgv.RowHeadersBorderStyle != DataGridViewHeaderBorderStyle.None)
                {
                    g.DrawRectangle(newPen, currentX, currentY, this.rowHeaderColumnWidth, this.rowHeaderHeight);
                }
                currentX += this.rowHeaderColumnWidth;

                int columnIndex = (int)lstColumnWidth[columnPoint].GetValue(0);
                // The band end is exclusive. Hidden columns inside the band are skipped without
                // moving currentX.
                while (columnIndex < (int)lstColumnWidth[columnPoint].GetValue(1))
                {
                    if (!dgv.Columns[columnIndex].Visible)
                    {
                        columnIndex++;
                        continue;
                    }

                    float width = columnWidth[columnIndex];

                    // Using header's alignment or, if not defined there, the default DataGridView.ColumnHeadersDefaultCellStyle
                    if (dgv.ColumnHeadersDefaultCellStyle.Alignment.ToString().Contains("Right"))
                    {
                        strFormat.Alignment = StringAlignment.Far;
                    }
                    else if (dgv.ColumnHeadersDefaultCellStyle.Alignment.ToString().Contains("Center"))
                    {
                        strFormat.Alignment = StringAlignment.Center;
                    }
                    else
                    {
                        strFormat.Alignment = StringAlignment.Near;
                    }

                    rectDraw = new RectangleF(currentX, currentY, width, this.rowHeaderHeight);
                    // Draw cells text (Column Headers) - A little smaller than its original size
                    RectangleF newRectDraw = new RectangleF(currentX + (float)horizontalCellPadding, currentY, width - (float)(horizontalCellPadding * 2), this.rowHeaderHeight);

                    g.DrawString(dgv.Columns[columnIndex].HeaderText, font, sbBrush, newRectDraw, strFormat);

                    if (dgv.RowHeadersBorderStyle != DataGridViewHeaderBorderStyle.None)
                    {
                        g.DrawRectangle(newPen, currentX, currentY, width, this.rowHeaderHeight);
                    }
                    currentX += width;
                    columnIndex++;
                }

                currentY += this.rowHeaderHeight;
            }
            catch (Exception ex)
            {
                throw new DashboardException("Error drawing totals Headers.", ex);
            }

        }

        /// <summary>
        /// Draws rows from currentRow until the page is full or the band ends. Returns true while
        /// another page is needed, either for more rows or for the next band.
        /// </summary>
        private bool DrawRows(Graphics g)
        {
            try
            {
                Pen newPen = new Pen(dgv.GridColor, 1);

                Font rowsFont;
                Color cTemp;
                SolidBrush sbForeColor, sbBackgroundColorForOdd, sbBackgroundColorForEven;
                StringFormat strFormat;

                // Draw Rows data
                strFormat = new StringFormat();
                strFormat.Trimming = StringTrimming.Word; // <- Important to be able to print the text into multiple page
                strFormat.FormatFlags = StringFormatFlags.NoWrap | StringFormatFlags.LineLimit; // <-Important to be able to print starting from partial text
                while (currentRow < dgv.Rows.Count)
                {
                    // Hidden rows are passed over without using height, and the next page resumes
                    // past them.
                    if (!dgv.Rows[currentRow].Visible)
                    {
                        currentRow++;
                        continue;
                    }

                    float currentWidth = this.leftMargin;               // we are left aligning our grid
                    if (center)
                    {
                        // Centering the grid width
                        currentWidth += (this.pageWidth - this.rightMargin - this.leftMargin - this.lstColumnPointsWidth[columnPoint]) / 2.0f;
                    }

                    // Draw cells of header column
                    DataGridViewCell rowHeader = this.dgv.Rows[currentRow].HeaderCell;
                    DataGridViewCellStyle cellStyle = rowHeader.Style;

                    // Set row header text font
                    rowsFont = cellStyle.Font;
                    if (rowsFont == null)
                    {
                        rowsFont = this.dgv.DefaultCellStyle.Font;
                    }

                    // Set row headers cell's text color
                    cTemp = cellStyle.ForeColor;
                    if (cTemp.IsEmpty)
                    {
                        cTemp = this.dgv.DefaultCellStyle.ForeColor;
                    }
                    sbForeColor = new SolidBrush(cTemp);

                    // Set row headers cell's background color
                    cTemp = cellStyle.BackColor;
                    if (cTemp.IsEmpty)
                    {
                        cTemp = this.dgv.DefaultCellStyle.BackColor;
                    }
                    sbBackgroundColorForOdd = new SolidBrush(cTemp);
                    sbBackgroundColorForEven = sbBackgroundColorForOdd;

                    // Chose text alignment
                    if (cellStyle.Alignment.ToString().Contains("Right"))
                    {
                        strFormat.Alignment = StringAlignment.Far;
                    }
                    else if (cellStyle.Alignment.ToString().Contains("Center"))
                    {
                        strFormat.Alignment = StringAlignment.Center;
                    }
                    else
                    {
                        strFormat.Alignment = StringAlignment.Near;
                    }
                    RectangleF rectDraw;
                    RectangleF newRectDraw;

                    rectDraw = new RectangleF(currentWidth, currentY, this.rowHeaderColumnWidth, this.rowHeight[currentRow]);

                    // Draw cells text (Row Headers) - A little smaller than its original size
                    newRectDraw = new RectangleF(currentWidth + horizontalCellPadding, currentY, this.rowHeaderColumnWidth - (horizontalCellPadding * 2), this.rowHeight[currentRow]);

                    g.DrawString(rowHeader.EditedFormattedValue.ToString(), rowsFont, sbForeColor, newRectDraw, strFormat);

                    if (dgv.CellBorderStyle != DataGridViewCellBorderStyle.None)
                    {
                        g.DrawRectangle(newPen, currentWidth, currentY, this.rowHeaderColumnWidth, this.rowHeight[currentRow]);
                    }
                    currentWidth += (float)rowHeaderColumnWidth;

                    // Draw cells of columns
                    // Set row text font
                    rowsFont = dgv.Rows[currentRow].DefaultCellStyle.Font;
                    // If the cell is using DataGridView's DefaultCellStyle property then font will return NULL
                    if (rowsFont == null)
                    {
                        rowsFont = dgv.DefaultCellStyle.Font;
                    }

                    // Set rows cell's text color
                    cTemp = dgv.Rows[currentRow].DefaultCellStyle.ForeColor;
                    if (cTemp.IsEmpty)
                    {
                        cTemp = dgv.DefaultCellStyle.ForeColor;
                    }
                    sbForeColor = new SolidBrush(cTemp);

                    // Set rows cell's background color
                    cTemp = dgv.Rows[currentRow].DefaultCellStyle.BackColor;
                    // Alternating colours apply only to rows without their own BackColor. Parity
                    // comes from the row's grid index, so hidden rows still count.
                    if (cTemp.IsEmpty)
                    {
                        sbBackgroundColorForEven = new SolidBrush(dgv.DefaultCellStyle.BackColor);
                        sbBackgroundColorForOdd = new SolidBrush(dgv.AlternatingRowsDefaultCellStyle.BackColor);
                    }
                    else
                    {
                        sbBackgroundColorForEven = new SolidBrush(cTemp);
                        sbBackgroundColorForOdd = new SolidBrush(cTemp);
                    }

                    // Fill the cell's background color
                    // Then draw the cell again with background colour after the header so it will look better on the printout. 
                    // Need a work around as we cannt change one aspect of the row header independantly of the rest of the row.
                    rectDraw = new RectangleF(currentWidth, currentY, this.lstColumnPointsWidth[columnPoint], this.rowHeight[currentRow]);
                    if (currentRow % 2 == 0)
                        g.FillRectangle(sbBackgroundColorForEven, rectDraw);
                    else
                        g.FillRectangle(sbBackgroundColorForOdd, rectDraw);

                    int columnIndex = (int)lstColumnWidth[columnPoint].GetValue(0);
                    while (columnIndex < (int)lstColumnWidth[columnPoint].GetValue(1))
                    {
                        if (!dgv.Columns[columnIndex].Visible)
                        {
                            columnIndex++;
                            continue;
                        }
                        // Chose text alignment
                        DataGridViewContentAlignment alignment = dgv.Columns[columnIndex].DefaultCellStyle.Alignment;
                        // NotSet falls back to the style of the column's cell template.
                        if (alignment == DataGridViewContentAlignment.NotSet)//get column default definition
                        {
                            alignment = dgv.Columns[columnIndex].CellTemplate.Style.Alignment;
                        }
                        if (alignment.ToString().Contains("Right"))
                        {
                            strFormat.Alignment = StringAlignment.Far;
                        }
                        else if (alignment.ToString().Contains("Center"))
                        {
                            strFormat.Alignment = StringAlignment.Center;
                        }
                        else
                        {
                            strFormat.Alignment = StringAlignment.Near;
                        }

                        float width = columnWidth[columnIndex];

                        rectDraw = new RectangleF(currentWidth, currentY, width, this.rowHeight[currentRow]);

                        // Draw cells text (Rows) - A little smaller than its original size
                        newRectDraw = new RectangleF(currentWidth + horizontalCellPadding, currentY, width - (horizontalCellPadding * 2), this.rowHeight[currentRow]);

                        g.DrawString(dgv.Rows[currentRow].Cells[columnIndex].EditedFormattedValue.ToString(), rowsFont, sbForeColor, newRectDraw, strFormat);

                        if (dgv.CellBorderStyle != DataGridViewCellBorderStyle.None)
                        {
                            g.DrawRectangle(newPen, currentWidth, currentY, width, this.rowHeight[currentRow]);
                        }
                        currentWidth += width;
                        columnIndex++;
                    }

                    this.currentY += this.rowHeight[currentRow];

                    // Test if the page is full
                    if ((int)this.currentY > (this.pageHeight - this.topMargin - this.bottomMargin))
                    {
                        currentRow++;
                        return true;
                    }

                    currentRow++;
                }

                // All rows of this band are done. The next band restarts from the first row on a
                // new page, even when this page still has room.
                currentRow = 0;         // start again from the first row for the next set of columns
                columnPoint++;

                // After the last band columnPoint goes back to 0 and false ends the job.
                // pageNumber is only reset by the constructor.
                if (columnPoint == this.lstColumnWidth.Count)           // test if the last column, on the last row
                {
                    columnPoint = 0;
                    return false;
                }
                else
                {
                    return true;
                }
            }
            catch (Exception ex)
            {
                throw new DashboardException("Error drawing totals rows.", ex);
            }
        }


        /// <returns>Returns true if next page has to be printed</returns>
        public bool DrawDataGridView(Graphics graphic)
        {
            try
            {
                Calculate(graphic);
                DrawHeader(graphic);                   // here take in charge also when more than one column (lstColumnWidth)
                return DrawRows(graphic);
            }
            catch (Exception myE)
            {
                BelriBexLogging.WriteErrorLogFile("Error drawing total, " + myE.Message);
                MessageBox.Show("Error printing totals. Please see error log for more information.", Resource.Error, MessageBoxButtons.OK, MessageBoxIcon.Error);
            }
            return false;
        }
    }
}
