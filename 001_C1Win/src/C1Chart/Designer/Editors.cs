using System;
using System.ComponentModel;
using System.ComponentModel.Design;
using System.Drawing.Design;
using System.Windows.Forms;
using System.Windows.Forms.Design;

namespace C1.Win.C1Chart.Designer
{
	/// <summary>The collection editor of the chart's collections; tells the subclass when the edit ends.</summary>
	public class C1CollectionEditor : CollectionEditor
	{
		public C1CollectionEditor(Type type) : base(type) { }

		/// <summary>Called with the collection after the editor closed.</summary>
		protected virtual void OnEditObjectChanged(object value) { }

		public override object EditValue(ITypeDescriptorContext context, IServiceProvider provider, object value)
		{
			object r = base.EditValue(context, provider, value);
			OnEditObjectChanged(r);
			return r;
		}
	}

	/// <summary>A collection editor that adds and removes nothing; Up and Down move the selected item.</summary>
	public abstract class C1ReadOnlyCollectionEditor : CollectionEditor
	{
		CollectionForm m_form;
		protected C1ReadOnlyCollectionEditor(Type type) : base(type) { }

		protected abstract void DoUp();
		protected abstract void DoDown();
		protected abstract string getFormCaption();

		protected override bool CanRemoveInstance(object value) { return false; }

		/// <summary>The form adds, removes and orders nothing here: Up and Down act on the collection itself.</summary>
		protected override object SetItems(object editValue, object[] value) { return editValue; }
		protected override Type[] CreateNewItemTypes() { return new Type[0]; }

		/// <summary>The item shown in the form's property grid.</summary>
		protected object GetCurrentObject()
		{
			PropertyGrid pg = m_form == null ? null : Find(m_form);
			return pg == null ? null : pg.SelectedObject;
		}

		static PropertyGrid Find(Control c)
		{
			foreach (Control k in c.Controls)
			{
				if (k is PropertyGrid) return (PropertyGrid)k;
				PropertyGrid p = Find(k);
				if (p != null) return p;
			}
			return null;
		}

		protected override CollectionForm CreateCollectionForm()
		{
			m_form = base.CreateCollectionForm();
			m_form.Text = getFormCaption();
			Button up = new Button(), down = new Button();
			up.Text = up.Name = "Up"; down.Text = down.Name = "Down";
			up.Dock = down.Dock = DockStyle.Bottom;
			up.Click += delegate { DoUp(); };
			down.Click += delegate { DoDown(); };
			m_form.Controls.Add(up);
			m_form.Controls.Add(down);
			return m_form;
		}
	}

	/// <summary>Edits an enum value through a drop-down of the texts the subclass gives.</summary>
	public abstract class BaseEnumEditor : UITypeEditor
	{
		protected abstract string stringFromObject(object o);
		protected abstract object objectFromString(string s);
		protected abstract string[] GetStrings(ITypeDescriptorContext context);

		public override UITypeEditorEditStyle GetEditStyle(ITypeDescriptorContext context) { return UITypeEditorEditStyle.DropDown; }

		public override object EditValue(ITypeDescriptorContext context, IServiceProvider provider, object value)
		{
			IWindowsFormsEditorService svc = provider == null ? null : (IWindowsFormsEditorService)provider.GetService(typeof(IWindowsFormsEditorService));
			string[] items = context == null ? null : GetStrings(context);
			if (svc == null || items == null) return value;
			ListBox lb = new ListBox();
			lb.Items.AddRange(items);
			lb.SelectedItem = stringFromObject(value);
			lb.Click += delegate { svc.CloseDropDown(); };
			svc.DropDownControl(lb);
			object r = lb.SelectedItem == null ? null : objectFromString((string)lb.SelectedItem);
			return r ?? value;
		}
	}

	/// <summary>One column of the data editor: a named array of values and its hole value.</summary>
	public class editorColumn
	{
		public delegate bool holeChecker(object value);

		public readonly string Name;
		public readonly Type ElementType;
		public readonly object Hole;
		public readonly holeChecker IsHole;
		public Array DataArray;

		public editorColumn(string name, Type type, object hole, holeChecker check)
		{
			Name = name; ElementType = type; Hole = hole; IsHole = check; DataArray = Array.CreateInstance(type, 0);
		}

		public editorColumn(string name, object array, object hole, holeChecker check)
		{
			Name = name; DataArray = (Array)array; ElementType = DataArray.GetType().GetElementType(); Hole = hole; IsHole = check;
		}
	}

	/// <summary>
	/// A table of the columns of one series; a hole shows as an empty cell, and an empty cell is a
	/// hole. OK writes the edited values back into the columns.
	/// </summary>
	public class Chart2dDataEditor : Form
	{
		readonly DataGridView m_grid = new DataGridView();
		editorColumn[] m_data;

		public Chart2dDataEditor()
		{
			Button ok = new Button(), cancel = new Button();
			ok.Text = "OK"; cancel.Text = "Cancel";
			ok.DialogResult = DialogResult.OK; cancel.DialogResult = DialogResult.Cancel;
			FlowLayoutPanel buttons = new FlowLayoutPanel();
			buttons.Dock = DockStyle.Bottom; buttons.FlowDirection = FlowDirection.RightToLeft; buttons.Height = 32;
			buttons.Controls.Add(cancel); buttons.Controls.Add(ok);
			m_grid.Dock = DockStyle.Fill;
			Controls.Add(m_grid);
			Controls.Add(buttons);
			AcceptButton = ok; CancelButton = cancel;
			ok.Click += delegate { Store(); };
		}

		/// <summary>The edited columns.</summary>
		public editorColumn[] editorColumnData
		{
			get { return m_data; }
			set
			{
				m_data = value;
				m_grid.Columns.Clear(); m_grid.Rows.Clear();
				editorColumn[] cols = value;
				if (cols == null) return;
				int rows = 0;
				foreach (editorColumn c in cols) { m_grid.Columns.Add(c.Name, c.Name); rows = Math.Max(rows, c.DataArray.Length); }
				for (int r = 0; r < rows; r++)
				{
					object[] vals = new object[cols.Length];
					for (int c = 0; c < cols.Length; c++)
					{
						object v = r < cols[c].DataArray.Length ? cols[c].DataArray.GetValue(r) : cols[c].Hole;
						vals[c] = cols[c].IsHole != null && cols[c].IsHole(v) ? null : v;
					}
					m_grid.Rows.Add(vals);
				}
			}
		}

		void Store()
		{
			editorColumn[] cols = m_data;
			if (cols == null) return;
			int rows = m_grid.Rows.Count - (m_grid.AllowUserToAddRows ? 1 : 0);
			for (int c = 0; c < cols.Length; c++)
			{
				Array a = Array.CreateInstance(cols[c].ElementType, rows);
				TypeConverter tc = TypeDescriptor.GetConverter(cols[c].ElementType);
				for (int r = 0; r < rows; r++)
				{
					object v = m_grid.Rows[r].Cells[c].Value;
					if (v == null) v = cols[c].Hole;
					else if (!cols[c].ElementType.IsInstanceOfType(v)) v = tc.ConvertFrom(v.ToString());
					a.SetValue(Convert.ChangeType(v, cols[c].ElementType), r);
				}
				cols[c].DataArray = a;
			}
		}
	}
}
