using System;
using System.Drawing;
using System.Windows.Forms;
using C1.Win.C1FlexGrid;

// A form with a grid of typed columns: text, a price (two decimals), a quantity, a check box
// column and a date; a frozen first column, a styled row and an image in a cell.
// "GridExample out.png" saves the form's image instead of showing it.
static class Program
{
	[STAThread]
	static void Main(string[] args)
	{
		Form form = new Form();
		form.Text = "Grid example";
		form.ClientSize = new Size(560, 300);
		C1FlexGrid grid = new C1FlexGrid();
		grid.Dock = DockStyle.Fill;
		form.Controls.Add(grid);

		grid.Cols.Count = 6;
		grid.Rows.Count = 1;
		grid.Cols.Frozen = 1;
		string[] names = { "", "Product", "Price", "Qty", "InStock", "Since" };
		Type[] types = { null, typeof(string), typeof(decimal), typeof(int), typeof(bool), typeof(DateTime) };
		for (int c = 0; c < names.Length; c++)
		{
			grid.Cols[c].Name = names[c];
			grid.Cols[c].DataType = types[c];
			grid[0, c] = names[c];
		}
		grid.Cols[0].Width = 30;
		grid.Cols["Product"].Width = 140;
		grid.Cols["Price"].Format = "0.00";
		grid.Cols["Since"].Format = "yyyy-MM-dd";

		string[] products = { "Apples", "Pears", "Plums", "Cherries", "Grapes", "Lemons", "Limes", "Figs", "Dates", "Kiwis", "Melons", "Peaches" };
		for (int i = 0; i < products.Length; i++)
		{
			// text values are coerced to each column's type
			grid.AddItem(string.Format("{0}\t{1}\t{2}\t{3}\t{4}", i + 1, products[i], 0.5m + i * 0.25m, 10 * (i + 1), i % 3 != 0));
			grid[grid.Rows.Count - 1, "Since"] = new DateTime(2026, 1 + i, 1);
		}

		CellStyle warn = grid.Styles.Add("Warn");
		warn.BackColor = Color.LightYellow;
		warn.ForeColor = Color.DarkRed;
		warn.Font = new Font(grid.Font, FontStyle.Bold);
		for (int c = 1; c < grid.Cols.Count; c++)
			grid.SetCellStyle(3, c, warn);

		Bitmap dot = new Bitmap(10, 10);
		using (Graphics g = Graphics.FromImage(dot))
		{
			g.Clear(Color.Transparent);
			g.FillEllipse(Brushes.Green, 0, 0, 9, 9);
		}
		grid.SetCellImage(1, 1, dot);
		grid.Styles[CellStyleEnum.Fixed].TextAlign = TextAlignEnum.CenterCenter;

		if (args.Length > 0)
		{
			form.Show();
			Application.DoEvents();
			using (Bitmap bmp = new Bitmap(form.ClientSize.Width, form.ClientSize.Height))
			{
				grid.DrawToBitmap(bmp, new Rectangle(Point.Empty, bmp.Size));
				bmp.Save(args[0], System.Drawing.Imaging.ImageFormat.Png);
			}
			return;
		}
		Application.Run(form);
	}
}
