using System;
using System.Collections;
using System.IO;
using System.Text;

namespace C1.Win.C1FlexGrid
{
	/// <summary>
	/// Saving and loading grids as delimited text: one line per row, the cells separated by commas
	/// (TextComma) or tabs (TextTab); a cell holding the separator, a quote or a line break is
	/// quoted, its quotes doubled. Cells are written as their values' text. With fixedCells the
	/// whole grid is written and read, else only the scrollable cells (the headers stay).
	/// </summary>
	internal class GridSaveLoad
	{
		static char Separator(FileFormatEnum format)
		{
			switch (format)
			{
				case FileFormatEnum.TextComma: return ',';
				case FileFormatEnum.TextTab: return '\t';
			}
			throw new ArgumentException("Unknown file format: " + format, "format");
		}

		internal static void SaveGrid(C1FlexGridBase grid, string fileName, FileFormatEnum format, bool fixedCells, Encoding encoding)
		{
			char sep = Separator(format);
			int r0 = fixedCells ? 0 : grid.Rows.Fixed, c0 = fixedCells ? 0 : grid.Cols.Fixed;
			using (StreamWriter w = new StreamWriter(fileName, false, encoding))
			{
				for (int r = r0; r < grid.Rows.Count; r++)
				{
					StringBuilder line = new StringBuilder();
					for (int c = c0; c < grid.Cols.Count; c++)
					{
						if (c > c0) line.Append(sep);
						object v = grid.GetData(r, c);
						string s = v == null ? "" : v.ToString();
						if (s.IndexOf(sep) >= 0 || s.IndexOf('"') >= 0 || s.IndexOf('\n') >= 0 || s.IndexOf('\r') >= 0)
							s = "\"" + s.Replace("\"", "\"\"") + "\"";
						line.Append(s);
					}
					w.Write(line.ToString());
					w.Write("\r\n");
				}
			}
		}

		/// <summary>
		/// Reads a file written by SaveGrid (or any delimited text): the grid takes as many rows and
		/// columns as the file holds, and each cell its text, converted to the column's type.
		/// </summary>
		internal static void LoadGrid(C1FlexGridBase grid, string fileName, FileFormatEnum format, bool fixedCells, Encoding encoding)
		{
			char sep = Separator(format);
			string text;
			using (StreamReader rd = new StreamReader(fileName, encoding, true))
				text = rd.ReadToEnd();
			ArrayList rows = Parse(text, sep);
			int cols = 0;
			foreach (ArrayList row in rows)
				cols = Math.Max(cols, row.Count);
			int r0 = fixedCells ? 0 : grid.Rows.Fixed, c0 = fixedCells ? 0 : grid.Cols.Fixed;
			if (grid.Rows.Count > r0 && grid.Cols.Count > c0)
				grid._grid.Clear(ClearFlags.Content, new CellRange(grid._grid, r0, c0, grid.Rows.Count - 1, grid.Cols.Count - 1));
			grid.Rows.Count = r0 + rows.Count;
			grid.Cols.Count = c0 + cols;
			for (int i = 0; i < rows.Count; i++)
			{
				ArrayList row = (ArrayList)rows[i];
				for (int j = 0; j < row.Count; j++)
					grid.SetData(r0 + i, c0 + j, ((string)row[j]).Length == 0 ? null : row[j], true);
			}
		}

		// the lines of delimited text as lists of fields; quoted fields may hold separators,
		// doubled quotes and line breaks
		static ArrayList Parse(string text, char sep)
		{
			ArrayList rows = new ArrayList();
			ArrayList fields = new ArrayList();
			StringBuilder f = new StringBuilder();
			bool quoted = false, any = false;
			for (int i = 0; i < text.Length; i++)
			{
				char ch = text[i];
				if (quoted)
				{
					if (ch != '"') f.Append(ch);
					else if (i + 1 < text.Length && text[i + 1] == '"') { f.Append('"'); i++; }
					else quoted = false;
					continue;
				}
				if (ch == '"' && f.Length == 0) { quoted = any = true; continue; }
				if (ch == sep) { fields.Add(f.ToString()); f.Length = 0; any = true; continue; }
				if (ch == '\r' || ch == '\n')
				{
					if (ch == '\r' && i + 1 < text.Length && text[i + 1] == '\n') i++;
					fields.Add(f.ToString());
					rows.Add(fields);
					fields = new ArrayList();
					f.Length = 0;
					any = false;
					continue;
				}
				f.Append(ch);
				any = true;
			}
			if (any || f.Length > 0)
			{
				fields.Add(f.ToString());
				rows.Add(fields);
			}
			return rows;
		}
	}
}
