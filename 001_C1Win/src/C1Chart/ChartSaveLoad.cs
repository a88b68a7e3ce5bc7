/*
 * Copies a chart's styles, groups, titles, legend, area and labels to and from XML through a
 * Serializer, with string wrappers over streams. The Header, Footer, Legend and ChartArea
 * properties return the chart's own objects, so deserializing writes straight into them. Styles,
 * groups and labels are first read into the bag and then copied onto the chart by Load. NamedStyle
 * turns a style's set attributes into "Name=value;" text and back.
 */
using System;
using System.Collections;
using System.IO;
using System.Text;
using System.Xml;
using C1.Util.Styles;
using C1.Win.C1ChartBase;

namespace C1.Win.C1Chart
{
	/// <summary>
	/// What a chart saves (a *.chart2dxml file, the wizard's snapshots): the named styles, both
	/// chart groups with their data, header, footer, legend, chart area with axes, and labels.
	/// Loading fills header, footer, legend and area in place; the styles are set by name, the
	/// groups take the loaded ones (ChartGroup.fromOther) and the labels are made anew.
	/// </summary>
	internal class Chart2DPropBag
	{
		readonly C1Chart m_chart;
		ChartGroupsCollectionForSerialization m_groups;
		LabelsCollection m_labels;
		NamedStyleCollection m_styles = new NamedStyleCollection();

		internal Chart2DPropBag(C1Chart chart, bool saving)
		{
			m_chart = chart;
			if (saving)
			{
				// When saving, the bag refers to the chart's own groups and labels, while each
				// style is copied into a NamedStyle.
				m_groups = chart.ChartGroups.ChartGroupsCollection.serialGroups();
				m_labels = chart.ChartLabels.LabelsCollection;
				foreach (C1.Util.Styles.Style s in Context(chart).Styles()) m_styles.Add(new NamedStyle(s));
			}
			else
			{
				// When loading, the bag starts with empty collections for DeserializeInto to fill;
				// Load copies them onto the chart afterwards.
				m_groups = new ChartGroupsCollectionForSerialization();
				m_labels = new LabelsCollection();
			}
		}

		static StyleContext Context(C1Chart chart) { return chart.Style._style.utilStyle().GetContext(); }

		public NamedStyleCollection StyleCollection { get { return m_styles; } }
		public ChartGroupsCollectionForSerialization ChartGroupsCollection { get { return m_groups; } }
		public Title Header { get { return m_chart.Header; } }
		public Title Footer { get { return m_chart.Footer; } }
		public Legend Legend { get { return m_chart.Legend; } }
		public Area ChartArea { get { return m_chart.ChartArea; } }
		public LabelsCollection ChartLabels { get { return m_labels; } }

		#region save and load
		internal static void Save(C1Chart chart, Stream s)
		{
			Serializer ser = new Serializer();
			ser.Formatting = Formatting.Indented;
			ser.AllValues = true;
			XmlTextWriter w;
			ser.Serialize(s, new Chart2DPropBag(chart, true), null, out w);
		}

		internal static void Load(C1Chart chart, Stream s)
		{
			Chart2DPropBag bag = new Chart2DPropBag(chart, false);
			// Repaint is switched off for the whole load and restored in the finally block, even
			// if deserializing throws.
			bool repaint = chart.Repaint;
			chart.Repaint = false;
			try
			{
				new Serializer().DeserializeInto(s, bag);
				LabelsCollection live = chart.ChartLabels.LabelsCollection;
				// The current labels are disposed and cleared first, so the chart ends up with
				// only the loaded labels.
				foreach (Label l in live) l.Dispose();
				live.Clear();
				StyleContext ctx = Context(chart);
				// Styles are applied in their saved order, so a parent saved after its child is
				// not yet in ctx when the child is applied.
				foreach (NamedStyle ns in bag.m_styles) ns.Apply(ctx);
				// Only as many groups as both the bag and the chart hold are copied; any extra on
				// either side is ignored.
				for (int i = 0; i < bag.m_groups.Count && i < chart.ChartGroups.Count; i++)
					((ChartGroup)chart.ChartGroups.m_groups.m_byAxis[i]).fromOther(bag.m_groups[i]);
				live.fromOther(bag.m_labels);
			}
			finally { chart.Repaint = repaint; }
		}

		internal static string SaveToString(C1Chart chart)
		{
			using (MemoryStream ms = new MemoryStream())
			{
				Save(chart, ms);
				// GetBuffer can be longer than the data written, so Length bounds the decode;
				// TrimStart removes a leading U+FEFF if one was decoded.
				return Encoding.UTF8.GetString(ms.GetBuffer(), 0, (int)ms.Length).TrimStart((char)0xFEFF);
			}
		}

		internal static void LoadFromString(C1Chart chart, string xml)
		{
			using (MemoryStream ms = new MemoryStream(Encoding.UTF8.GetBytes(xml))) Load(chart, ms);
		}
		#endregion
	}

	/// <summary>The style attributes a named style sets itself, with the name of its parent.</summary>
	internal class NamedStyle
	{
		/// <summary>
		/// m_data starts empty, and StyleData turns null into empty, so Apply can always split it.
		/// </summary>
		string m_name, m_parent, m_data = string.Empty;

		public NamedStyle() { }

		internal NamedStyle(C1.Util.Styles.Style s)
		{
			m_name = s.GetName();
			m_parent = s.GetParent() == null ? null : s.GetParent().GetName();
			StringBuilder sb = new StringBuilder();
			// Every attribute value is checked, but only the ones the style has set itself are
			// written, e.g. "BackColor=…;Border=style|colour|thickness;".
			foreach (StyleAttributesEnum a in Enum.GetValues(typeof(StyleAttributesEnum)))
				if (s.HasAttribute(a)) sb.Append(a).Append('=').Append(ToText(s.GetAttribute(a))).Append(';');
			m_data = sb.ToString();
		}

		[System.Xml.Serialization.XmlAttribute] public string Name { get { return m_name; } set { m_name = value; } }
		[System.Xml.Serialization.XmlAttribute] public string ParentName { get { return m_parent; } set { m_parent = value; } }
		[System.Xml.Serialization.XmlAttribute] public string StyleData { get { return m_data; } set { m_data = value ?? string.Empty; } }

		/// <summary>A brush as its colour, a border as style|colour|thickness, anything else by its converter.</summary>
		static string ToText(object v)
		{
			if (v is System.Drawing.SolidBrush) return Serializer.ToText(((System.Drawing.SolidBrush)v).Color);
			BorderSpec b = v as BorderSpec;
			if (b != null) return b.Style + "|" + Serializer.ToText(b.Color) + "|" + b.Thickness;
			return Serializer.ToText(v);
		}

		static object FromText(StyleAttributesEnum a, string s)
		{
			switch (a)
			{
				case StyleAttributesEnum.BackColor:
				case StyleAttributesEnum.ForeColor:
					// A saved colour is rebuilt as a SolidBrush, which reverses the brush case of
					// ToText.
					return new System.Drawing.SolidBrush((System.Drawing.Color)Serializer.FromText(s, typeof(System.Drawing.Color)));
				case StyleAttributesEnum.Border:
					// The three parts come in the order ToText wrote them: style, colour,
					// thickness.
					string[] p = s.Split('|');
					return new BorderSpec((C1.Util.Styles.Borders.BorderStyleEnum)Enum.Parse(typeof(C1.Util.Styles.Borders.BorderStyleEnum), p[0]),
						(System.Drawing.Color)Serializer.FromText(p[1], typeof(System.Drawing.Color)), int.Parse(p[2]));
				default:
					// Any other attribute is parsed as the type of its default value in the style
					// context.
					return Serializer.FromText(s, StyleContext.Default(a).GetType());
			}
		}

		/// <summary>Gives the style of this name in ctx (added when missing) this parent and these attributes only.</summary>
		internal void Apply(StyleContext ctx)
		{
			C1.Util.Styles.Style parent = ctx.GetStyle(m_parent);
			C1.Util.Styles.Style s = ctx.GetStyle(m_name) ?? ctx.AddStyle(m_name, parent);
			// Existing attributes are cleared, so the style keeps only the saved ones.
			s.ClearQuietly();
			foreach (string item in m_data.Split(';'))
			{
				int eq = item.IndexOf('=');
				// eq <= 0 skips the empty item after the last ';' and any item without a name.
				if (eq <= 0) continue;
				StyleAttributesEnum a = (StyleAttributesEnum)Enum.Parse(typeof(StyleAttributesEnum), item.Substring(0, eq));
				s.SetAttribute(a, FromText(a, item.Substring(eq + 1)));
			}
			// The parent is set when it was found, or when none was saved; a saved parent missing
			// from ctx leaves the current parent unchanged.
			if (parent != null || m_parent == null) s.SetParent(parent, true);
		}
	}

	internal class NamedStyleCollection : CollectionBase
	{
		public NamedStyle this[int index] { get { return (NamedStyle)InnerList[index]; } }
		internal void Add(NamedStyle s) { InnerList.Add(s); }
	}
}
