using System;
using System.ComponentModel;
using System.ComponentModel.Design;
using System.Reflection;
using System.Windows.Forms;

namespace C1.Win
{
	/// <summary>
	/// The licence check of the chart and grid controls. No licence is issued for this build, so
	/// every check finds none: the control records the unlicensed state and shows it.
	/// </summary>
	public static class ProviderInfo
	{
		internal const string Unlicensed = "Unlicensed";

		// Looks for a licence of the type; none is ever granted, so this answers an unlicensed LicenseInfo.
		internal static LicenseInfo FindLicense(Type type)
		{
			LicenseInfo li = new LicenseInfo();
			li.Full = false;
			li.Subtype = LicenseSubtype.Evaluation;
			li.Expired = true;
			return li;
		}

		/// <summary>Checks the licence of a control; records what it found in the control.</summary>
		public static void Validate(Type type, object instance)
		{
			LicenseInfo li = FindLicense(type);
			IC1CompactSupportInfo si = instance as IC1CompactSupportInfo;
			if (si != null)
				si.UpdateSupportInfo(li.Full ? li.Subtype.ToString() : Unlicensed);
		}

		/// <summary>The support text a control shows for the licence state it recorded.</summary>
		public static string ChangeString(string info, object instance)
		{
			if (info == null || info.Length == 0 || info == Unlicensed)
				return Unlicensed + " copy of " + ProductName(instance);
			return info;
		}

		static string ProductName(object instance)
		{
			Assembly a = instance == null ? typeof(ProviderInfo).Assembly : instance.GetType().Assembly;
			AssemblyProductAttribute p = (AssemblyProductAttribute)Attribute.GetCustomAttribute(a, typeof(AssemblyProductAttribute));
			return p != null ? p.Product : a.GetName().Name;
		}

		/// <summary>About box of the component a designer edits.</summary>
		public static void ShowAboutBox(object designer)
		{
			object comp = designer is IDesigner ? ((IDesigner)designer).Component : designer;
			string name = ProductName(comp);
			Version v = (comp == null ? typeof(ProviderInfo) : comp.GetType()).Assembly.GetName().Version;
			MessageBox.Show(name + " " + v + "\n" + ChangeString(Unlicensed, comp), "About " + name);
		}
	}
}
