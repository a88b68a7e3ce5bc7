/*
 * Paints a scrolling list of ScoreItem rows, each two lines high, with the title and delegate on
 * top and the length and date below. Initialize sets the row height and the second column's start.
 * OnPaint draws every visible row into the OffScreen buffer and then copies it to the control at
 * (1,1). OnPaintBackground draws only a border, so the buffer's fill provides the background.
 */
using System.Drawing;
using System.Windows.Forms;

namespace HighScores
{
	class ListViewSP : OwnerDrawnList
	{
		private int Column1Left;		// left edge of column 1 data
		private int Column2Left;		// left edge of column 2 data
		public ListViewSP()
		{
		}
		public void Initialize()
		{
			Graphics g = CreateGraphics();
			Font fontBold = new Font(this.Font.Name, 10, FontStyle.Bold);
			// Five rows fill the visible height, so a Height of 200 gives rows of 40 pixels.
			this.ItemHeight = Height / 5;
			Column1Left = 5;
			// Column 2 starts where the bold text "Length 1000" would end, which leaves room in
			// column 1 for the length text.
			Column2Left = (int)g.MeasureString("Length 1000", fontBold).Width;
			fontBold.Dispose();
			g.Dispose();
		}
		protected override void OnPaint(PaintEventArgs e)
		{
			Graphics g = Graphics.FromImage(OffScreen);
			// Draw the background in the background color
			g.FillRectangle(new SolidBrush(BackColor), ClientRectangle);

			int y = 0;
			// Starts at the first row scrolled into view and draws DrawCount rows, moving y down
			// one row height each time.
			for (int i = VScrollBar.Value; i < VScrollBar.Value + DrawCount; i++) {
				Color Color;

				// Show current selection in a different color
				if (i == this.SelectedIndex) {
					g.FillRectangle(new SolidBrush(SystemColors.Highlight), 
						0, y, ClientSize.Width-(VScrollBar.Visible ? VScrollBar.Width : 2), ItemHeight);
					Color = this.CalcTextColor(SystemColors.Highlight);
				} else {
					Color = this.ForeColor;
				}

				// Separator between items
				g.DrawLine(new Pen(System.Drawing.Color.Gray),
					1, y+ItemHeight, ClientSize.Width-(VScrollBar.Visible ? VScrollBar.Width : 2), y+ItemHeight);

				// Extract the text and date from the item
				ScoreItem si = (ScoreItem)Items[i];
				Font fontBold = new Font(this.Font.Name, 10, FontStyle.Bold);
				Font fontRegular = new Font(this.Font.Name, 10, FontStyle.Regular);

				// Draw
				g.DrawString(si.title, fontBold, new SolidBrush(Color), Column1Left, y);
				g.DrawString(si.delegateId, fontRegular, new SolidBrush(Color), Column2Left, y);
				// The second line of a row starts halfway down the row.
				g.DrawString(si.detail, fontRegular, new SolidBrush(Color), Column1Left, y+ItemHeight/2);
				g.DrawString(si.date, fontRegular, new SolidBrush(Color), Column2Left, y+ItemHeight/2);

				fontBold.Dispose();
				fontRegular.Dispose();

				y += ItemHeight;
			}// for i

			e.Graphics.DrawImage(OffScreen, 1, 1);
			g.Dispose();
		}
		protected override void OnPaintBackground(PaintEventArgs e)
		{
			// Only the border is drawn here, because OnPaint covers the inside with the buffered
			// image.
			e.Graphics.DrawRectangle(new Pen(Color.Black), 0,0,ClientSize.Width-1, ClientSize.Height-1);
		}
	}
}
