/*
 * Delegates and argument classes for the grid's events. Most arguments carry the row and column
 * concerned as read-only fields, and a handler answers through public fields: Cancel to stop the
 * action, Handled to mark it done. OwnerDrawCellEventArgs also holds the grid, so a handler can
 * have the cell drawn through the grid's DrawCellBase.
 */
using System;
using System.Drawing;
using System.Windows.Forms;

namespace C1.Win.C1FlexGrid
{
	public delegate void RowColEventHandler(object sender, RowColEventArgs e);
	public delegate void DragRowColEventHandler(object sender, DragRowColEventArgs e);
	public delegate void RangeEventHandler(object sender, RangeEventArgs e);
	public delegate void SortColEventHandler(object sender, SortColEventArgs e);
	public delegate void GridChangedEventHandler(object sender, GridChangedEventArgs e);
	public delegate void BeforeMouseDownEventHandler(object sender, BeforeMouseDownEventArgs e);
	public delegate void ValidateEditEventHandler(object sender, ValidateEditEventArgs e);
	public delegate void KeyEditEventHandler(object sender, KeyEditEventArgs e);
	public delegate void KeyPressEditEventHandler(object sender, KeyPressEditEventArgs e);
	public delegate void GridErrorEventHandler(object sender, GridErrorEventArgs e);
	public delegate void OwnerDrawCellEventHandler(object sender, OwnerDrawCellEventArgs e);

	public class RowColEventArgs : EventArgs
	{
		public readonly int Row, Col;
		/// <summary>
		/// Starts false; a handler sets it to ask that the action at (Row, Col) be cancelled.
		/// </summary>
		public bool Cancel;
		public RowColEventArgs(int row, int col) { Row = row; Col = col; }
	}

	public class DragRowColEventArgs : EventArgs
	{
		public readonly int Row, Col;
		public DragRowColEventArgs(int row, int col) { Row = row; Col = col; }
	}

	public class RangeEventArgs : EventArgs
	{
		/// <summary>
		/// These are readonly struct fields, so calling Normalize() on them through the arguments
		/// works on a temporary copy and leaves the fields unchanged.
		/// </summary>
		public readonly CellRange OldRange, NewRange;
		public bool Cancel;
		public RangeEventArgs(CellRange oldRange, CellRange newRange) { OldRange = oldRange; NewRange = newRange; }
	}

	public class SortColEventArgs : EventArgs
	{
		public readonly int Col;
		/// <summary>
		/// Unlike Col, Order is writable, so a handler can change the sort order the event carries.
		/// </summary>
		public SortFlags Order;
		public bool Cancel, Handled;
		public SortColEventArgs(int col, SortFlags order) { Col = col; Order = order; }
	}

	public class GridChangedEventArgs : EventArgs
	{
		public readonly GridChangedTypeEnum GridChangedType;
		public readonly int r1, c1, r2, c2;
		public GridChangedEventArgs(GridChangedTypeEnum type, int r1, int c1, int r2, int c2)
		{
			GridChangedType = type;
			this.r1 = r1; this.c1 = c1; this.r2 = r2; this.c2 = c2;
		}
	}

	public class BeforeMouseDownEventArgs : EventArgs
	{
		public readonly MouseButtons Button;
		public readonly int Clicks, X, Y, Delta;
		public bool Cancel;
		public BeforeMouseDownEventArgs(MouseEventArgs e)
		{
			// Copies the values out of the MouseEventArgs, so these fields keep them independently
			// of the original arguments.
			Button = e.Button; Clicks = e.Clicks; X = e.X; Y = e.Y; Delta = e.Delta;
		}
	}

	public class ValidateEditEventArgs : RowColEventArgs
	{
		public readonly CheckEnum Checkbox;
		public ValidateEditEventArgs(int row, int col, CheckEnum checkbox) : base(row, col) { Checkbox = checkbox; }
	}

	public class KeyEditEventArgs : KeyEventArgs
	{
		public readonly int Row, Col;
		/// <summary>
		/// Only KeyData is passed to the base, which derives KeyCode and the modifiers from it.
		/// Handled and SuppressKeyPress of e are not carried over and start false.
		/// </summary>
		public KeyEditEventArgs(int row, int col, KeyEventArgs e) : base(e.KeyData) { Row = row; Col = col; }
	}

	public class KeyPressEditEventArgs : KeyPressEventArgs
	{
		public readonly int Row, Col;
		public KeyPressEditEventArgs(int row, int col, KeyPressEventArgs e) : base(e.KeyChar) { Row = row; Col = col; }
	}

	public class GridErrorEventArgs : EventArgs
	{
		public readonly int Row, Col;
		public readonly Exception Exception;
		/// <summary>
		/// Takes its starting value from the caller, unlike the Cancel fields, which always start
		/// false.
		/// </summary>
		public bool Handled;
		public GridErrorEventArgs(int row, int col, Exception exception, bool handled)
		{
			Row = row; Col = col; Exception = exception; Handled = handled;
		}
	}

	/// <summary>
	/// Arguments of OwnerDrawCell: the handler may draw the cell itself (Handled), or change the
	/// text, image or style and let the grid draw it.
	/// </summary>
	public class OwnerDrawCellEventArgs : EventArgs
	{
		C1FlexGridBase _grid;
		string _text;
		Image _image;
		CellStyle _style;
		/// <summary>
		/// Set by each of the Text, Image and Style setters, even when the new value equals the old
		/// one, to record that a setter ran.
		/// </summary>
		internal bool _dirty;
		public readonly Graphics Graphics;
		public readonly int Row, Col;
		public readonly Rectangle Bounds;
		public bool Handled;

		public OwnerDrawCellEventArgs(C1FlexGridBase grid, Graphics g, int row, int col, CellStyle style, Rectangle rc, string text, Image image)
		{
			_grid = grid; Graphics = g; Row = row; Col = col; _style = style; Bounds = rc; _text = text; _image = image;
		}
		public string Text { get { return _text; } set { _text = value; _dirty = true; } }
		public Image Image { get { return _image; } set { _image = value; _dirty = true; } }
		public CellStyle Style { get { return _style; } set { _style = value; _dirty = true; } }

		/// <summary>Draws the cell with the current text, image and style.</summary>
		public void DrawCell(DrawCellFlags flags)
		{
			// Draws through the grid using the style's inner _style and the current text and
			// image, which a handler may have replaced. It then sets Handled, so the cell counts
			// as drawn by the handler.
			_grid.DrawCellBase(Graphics, Row, Col, _style._style, Bounds, _text, _image, flags);
			Handled = true;
		}
		public void DrawCell()
		{
			// Same as DrawCell(DrawCellFlags.All): Background, Border and Content.
			DrawCell(DrawCellFlags.All);
		}
	}
}
