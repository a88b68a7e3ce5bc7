using System;
using System.Drawing;
using System.Drawing.Printing;
using System.Text;
using C1.Win.C1FlexGrid.Util.Styles;

namespace C1.Win.C1FlexGrid
{
	/// <summary>
	/// The grid's styles: the built-in ones named after CellStyleEnum, and custom ones (Add),
	/// which inherit from Normal. A change to any style repaints the grid.
	/// </summary>
	public class CellStyleCollection
	{
		internal StyleContext _context = new StyleContext();
		Style[] _builtIn;

		internal CellStyleCollection(GridModel grid)
		{
			string[] names = Enum.GetNames(typeof(CellStyleEnum));
			_builtIn = new Style[names.Length];
			for (int i = 0; i < names.Length; i++)
				_builtIn[i] = _context.AddStyle(names[i]);

			Style normal = _builtIn[(int)CellStyleEnum.Normal];
			normal.SetAttribute("BackColor", new SolidBrush(SystemColors.Window));
			normal.SetAttribute("ForeColor", new SolidBrush(SystemColors.WindowText));
			normal.SetAttribute("Border", new Border(SystemColors.Control, 0, 1, 0, 1));
			for (int i = 0; i < names.Length; i++)
				if (i != (int)CellStyleEnum.Normal)
					_builtIn[i].SetParent(normal, false);

			Style s = _builtIn[(int)CellStyleEnum.Fixed];
			s.SetAttribute("BackColor", new SolidBrush(SystemColors.Control));
			s.SetAttribute("ForeColor", new SolidBrush(SystemColors.ControlText));
			s.SetAttribute("Border", new Border(SystemColors.ControlDark, 0, 1, 0, 1));
			foreach (CellStyleEnum e in new CellStyleEnum[] { CellStyleEnum.Highlight, CellStyleEnum.Search })
			{
				s = _builtIn[(int)e];
				s.SetAttribute("BackColor", new SolidBrush(SystemColors.Highlight));
				s.SetAttribute("ForeColor", new SolidBrush(SystemColors.HighlightText));
			}
			s = _builtIn[(int)CellStyleEnum.EmptyArea];
			s.SetAttribute("BackColor", new SolidBrush(SystemColors.AppWorkspace));
			s.SetAttribute("Border", new Border(SystemColors.ControlDarkDark, 0, 1, 0, 1));

			_context.Changed += delegate { grid.Notify(GridChangedTypeEnum.RepaintGrid, -1, -1, -1, -1); };
		}

		public CellStyle this[CellStyleEnum style]
		{
			get { return new CellStyle(_builtIn[(int)style]); }
		}
		public CellStyle Normal
		{
			get { return this[CellStyleEnum.Normal]; }
		}
		public CellStyle Highlight
		{
			get { return this[CellStyleEnum.Highlight]; }
		}

		/// <summary>Adds a custom style, inheriting from Normal.</summary>
		public CellStyle Add(string name)
		{
			if (!NameIsValid(name) || _context.Find(name) != null)
				throw new ArgumentException("Invalid or duplicate style names.");
			Style s = _context.AddStyle(name);
			s.SetParent(_builtIn[(int)CellStyleEnum.Normal], false);
			return new CellStyle(s);
		}

		/// <summary>
		/// A name can be used if it is not empty and holds none of the characters that delimit
		/// style strings.
		/// </summary>
		public static bool NameIsValid(string name)
		{
			return name != null && name.Trim().Length > 0 && name.IndexOfAny(new char[] { '{', '}', ':', ';', '\t' }) < 0;
		}

		/// <summary>
		/// The styles as text, "Name{elements}" for each (tab separated); includeEmpty also lists
		/// the styles that define nothing of their own.
		/// </summary>
		public string BuildString(bool includeEmpty)
		{
			StringBuilder sb = new StringBuilder();
			foreach (Style s in _context._styles)
			{
				string def = new CellStyle(s).BuildString();
				if (def.Length == 0 && !includeEmpty) continue;
				if (sb.Length > 0) sb.Append('\t');
				sb.Append(s.GetName()).Append('{').Append(def).Append('}');
			}
			return sb.ToString();
		}
	}
}
