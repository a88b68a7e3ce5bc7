using System;
using System.Collections;
using System.ComponentModel;
using System.Drawing;
using System.Globalization;
using System.IO;
using System.Reflection;
using System.Text;
using System.Xml;
using System.Xml.Serialization;

namespace C1.Win.C1ChartBase
{
	/// <summary>
	/// XML serialization of the chart's objects by their properties. An object is an element named
	/// after its type; each property is written: public ones, and non-public ones that carry a
	/// DesignerSerializationVisibility of their own. Hidden and XmlIgnore properties, values equal
	/// to their DefaultValue and those whose ShouldSerialize method says no are left out (all are
	/// written when AllValues is set). A value a converter turns into text is an XML attribute when
	/// the property is [XmlAttribute], else an element holding the text; any other object is an
	/// element holding its properties, and a list holds one element per item. Reading sets the
	/// properties back: an object already held by a property is filled in place, otherwise one is
	/// made (a non-public parameterless constructor will do) and set; a list is cleared and refilled
	/// with items of its CollectionElementType (or its indexer's type).
	/// </summary>
	public class Serializer
	{
		public Formatting Formatting = Formatting.None;
		public int Indentation = 2;
		/// <summary>Writes every value, defaults included, so that reading into a used object restores it.</summary>
		internal bool AllValues;

		/// <summary>Writes o to s; the writer is handed back for the caller to close.</summary>
		public void Serialize(Stream s, object o, XmlSerializerNamespaces ns, out XmlTextWriter w)
		{
			w = new XmlTextWriter(s, Encoding.UTF8);
			w.Formatting = Formatting;
			w.Indentation = Indentation;
			w.WriteStartDocument();
			w.WriteStartElement(o.GetType().Name);
			WriteContent(w, o);
			w.WriteEndElement();
			w.WriteEndDocument();
			w.Flush();
		}

		/// <summary>Reads a new object of type t from s.</summary>
		public object Deserialize(Stream s, Type t)
		{
			object o = Create(t);
			DeserializeInto(s, o);
			return o;
		}

		/// <summary>Reads s into the object o, whose type names the root element.</summary>
		internal void DeserializeInto(Stream s, object o)
		{
			XmlDocument doc = new XmlDocument();
			doc.Load(s);
			if (doc.DocumentElement.Name != o.GetType().Name)
				throw new InvalidOperationException("The XML holds a " + doc.DocumentElement.Name + ", not a " + o.GetType().Name);
			ReadContent(doc.DocumentElement, o, null);
		}

		#region properties and values
		static object Create(Type t) { return Activator.CreateInstance(t, true); }

		static Attribute Attr(MemberInfo m, Type a) { return Attribute.GetCustomAttribute(m, a, true); }

		/// <summary>The properties written for type t, in declaration order.</summary>
		static ArrayList Props(Type t)
		{
			ArrayList r = new ArrayList();
			Hashtable seen = new Hashtable();
			foreach (PropertyInfo p in t.GetProperties(BindingFlags.Instance | BindingFlags.Public | BindingFlags.NonPublic))
			{
				if (!p.CanRead || p.GetIndexParameters().Length > 0 || seen.ContainsKey(p.Name)) continue;
				if (p.DeclaringType == typeof(CollectionBase) || p.DeclaringType == typeof(ReadOnlyCollectionBase)) continue;
				DesignerSerializationVisibilityAttribute dsv = (DesignerSerializationVisibilityAttribute)Attr(p, typeof(DesignerSerializationVisibilityAttribute));
				if (p.GetGetMethod() == null && dsv == null) continue;
				if ((dsv != null && dsv.Visibility == DesignerSerializationVisibility.Hidden) || Attr(p, typeof(XmlIgnoreAttribute)) != null) continue;
				if (!IsSimple(p.PropertyType) && !p.CanWrite && typeof(ICollection).IsAssignableFrom(p.PropertyType) && !typeof(IList).IsAssignableFrom(p.PropertyType)) continue;
				if (IsSimple(p.PropertyType) && !p.CanWrite) continue;
				seen[p.Name] = p;
				r.Add(p);
			}
			return r;
		}

		/// <summary>Whether values of t are written as text.</summary>
		static bool IsSimple(Type t)
		{
			return t.IsPrimitive || t.IsEnum || t == typeof(string) || t == typeof(decimal) || t == typeof(DateTime)
				|| t == typeof(Type) || ((t.IsValueType || t == typeof(Font)) && TypeDescriptor.GetConverter(t).CanConvertFrom(typeof(string)));
		}

		internal static string ToText(object v)
		{
			if (v is double) return ((double)v).ToString("R", CultureInfo.InvariantCulture);
			if (v is float) return ((float)v).ToString("R", CultureInfo.InvariantCulture);
			if (v is Type) return ((Type)v).FullName;
			return TypeDescriptor.GetConverter(v).ConvertToInvariantString(v);
		}

		internal static object FromText(string s, Type t)
		{
			if (t == typeof(string)) return s;
			if (t == typeof(Type)) return Type.GetType(s, true);
			return TypeDescriptor.GetConverter(t).ConvertFromInvariantString(s);
		}

		bool ShouldWrite(object o, PropertyInfo p, object v)
		{
			if (AllValues) return true;
			DefaultValueAttribute dv = (DefaultValueAttribute)Attr(p, typeof(DefaultValueAttribute));
			if (dv != null && Equals(dv.Value, v)) return false;
			MethodInfo m = o.GetType().GetMethod("ShouldSerialize" + p.Name, BindingFlags.Instance | BindingFlags.Public | BindingFlags.NonPublic, null, Type.EmptyTypes, null);
			return m == null || (bool)m.Invoke(o, null);
		}

		/// <summary>The item type of a list property: its CollectionElementType, else its indexer's type.</summary>
		static Type ElementType(PropertyInfo p, Type listType)
		{
			CollectionElementTypeAttribute a = p == null ? null : (CollectionElementTypeAttribute)Attr(p, typeof(CollectionElementTypeAttribute));
			if (a != null) return a.ElementType;
			foreach (PropertyInfo ip in listType.GetProperties())
			{
				ParameterInfo[] ps = ip.GetIndexParameters();
				if (ps.Length == 1 && ps[0].ParameterType == typeof(int)) return ip.PropertyType;
			}
			throw new InvalidOperationException("No item type for " + listType.Name);
		}
		#endregion

		#region writing and reading
		void WriteContent(XmlWriter w, object o)
		{
			if (o is IList)
			{
				foreach (object item in (IList)o)
				{
					w.WriteStartElement(item.GetType().Name);
					WriteContent(w, item);
					w.WriteEndElement();
				}
				return;
			}
			ArrayList props = Props(o.GetType()), values = new ArrayList();
			foreach (PropertyInfo p in props)
			{
				object v = p.GetValue(o, null);
				values.Add(v != null && ShouldWrite(o, p, v) ? v : null);
			}
			for (int i = 0; i < props.Count; i++)
			{
				PropertyInfo p = (PropertyInfo)props[i];
				if (values[i] != null && IsSimple(p.PropertyType) && Attr(p, typeof(XmlAttributeAttribute)) != null)
					w.WriteAttributeString(p.Name, ToText(values[i]));
			}
			for (int i = 0; i < props.Count; i++)
			{
				PropertyInfo p = (PropertyInfo)props[i];
				object v = values[i];
				if (v == null || (IsSimple(p.PropertyType) && Attr(p, typeof(XmlAttributeAttribute)) != null)) continue;
				w.WriteStartElement(p.Name);
				if (IsSimple(p.PropertyType)) w.WriteString(ToText(v));
				else WriteContent(w, v);
				w.WriteEndElement();
			}
		}

		void ReadContent(XmlElement e, object o, PropertyInfo owner)
		{
			if (o is IList)
			{
				IList l = (IList)o;
				l.Clear();
				foreach (XmlNode n in e.ChildNodes)
				{
					if (!(n is XmlElement)) continue;
					object item = Create(ElementType(owner, o.GetType()));
					ReadContent((XmlElement)n, item, null);
					l.Add(item);
				}
				return;
			}
			foreach (PropertyInfo p in Props(o.GetType()))
			{
				XmlElement c = e[p.Name];
				if (IsSimple(p.PropertyType))
				{
					string s = Attr(p, typeof(XmlAttributeAttribute)) != null ? (e.HasAttribute(p.Name) ? e.GetAttribute(p.Name) : null) : (c == null ? null : c.InnerText);
					if (s != null) p.SetValue(o, FromText(s, p.PropertyType), null);
					continue;
				}
				if (c == null) continue;
				object cur = p.GetValue(o, null);
				if (cur == null)
				{
					if (!p.CanWrite) continue;
					cur = Create(p.PropertyType);
				}
				ReadContent(c, cur, p);
				if (p.CanWrite) p.SetValue(o, cur, null);
			}
		}
		#endregion
	}
}
