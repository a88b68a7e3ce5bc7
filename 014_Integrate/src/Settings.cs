/*
 * Gathers install settings: target folders come from the machine's common application data folder
 * and the .NET Compact Framework registry key, while file lists and toolbox names come from an XML
 * document. Every value is read once in the constructor and kept in readonly fields, and a null
 * folder tells the caller to skip that step.
 */
using System;
using System.IO;
using System.Xml;
using Microsoft.Win32;

namespace Integrate
{
	class Settings
	{
		public readonly string AddonsPath;
		public readonly string RuntimePath;
		public readonly string DesignerPath;
		/// <summary>
		/// These arrays are never null, though they may be empty.
		/// </summary>
		public readonly string[] RuntimeFiles;
		public readonly string[] DesignerFiles;
		public readonly string AddonFilename;
		public readonly string ToolboxTabName;
		public readonly string[] ToolboxItemNames;

		public Settings(Stream stream)
		{
			XmlDocument document = new XmlDocument();
			document.Load(stream);
			// The folder lookups do not use the document.
			this.AddonsPath = GetAddonsPath();
			this.RuntimePath = GetRuntimePath();
			this.DesignerPath = GetDesignerPath();
			this.RuntimeFiles = GetXmlSettings(document, "RuntimeFile");
			this.DesignerFiles = GetXmlSettings(document, "DesignerFile");
			this.AddonFilename = GetXmlSetting(document, "AddonFilename");
			this.ToolboxTabName = GetXmlSetting(document, "ToolboxTabName");
			this.ToolboxItemNames = GetXmlSettings(document, "ToolboxItemName");
		}

		/// <summary>
		/// Returns null when the common application data folder is empty, so the add-on step is
		/// skipped.
		/// </summary>
		private string GetAddonsPath()
		{
			string path = Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData);
			if ((path != null) && (path.Length > 0))
			{
				path = Path.Combine(path, @"Microsoft\VisualStudio\Devices\Addons");
			}
			else
			{
				path = null;
			}
			return path;
		}

		/// <summary>
		/// An sdkInstallRoot of C:\SDK gives C:\SDK\v1.0.5000\Windows CE\; null if the key or the
		/// value is missing.
		/// </summary>
		private string GetRuntimePath()
		{
			string path = null;
			RegistryKey key = Registry.LocalMachine.OpenSubKey(@"Software\Microsoft\.NETCompactFramework");
			if (key != null)
			{
				path = (string) key.GetValue("sdkInstallRoot");
				if (path != null)
				{
					path = Path.Combine(path, @"v1.0.5000\Windows CE\");
				}
				key.Close();
			}
			return path;
		}

		private string GetDesignerPath()
		{
			// Reads the registry again instead of reusing RuntimePath; with the example above it
			// yields C:\SDK\v1.0.5000\Windows CE\Designer.
			string path = GetRuntimePath();
			if (path != null)
			{
				path = Path.Combine(path, @"Designer");
			}
			return path;
		}

		/// <summary>
		/// Takes the first element with this name anywhere in the document; an empty element counts
		/// as absent and gives null.
		/// </summary>
		private string GetXmlSetting(XmlDocument document, string name)
		{
			XmlNode node = document.SelectSingleNode("//" + name);
			if ((node != null) && (node.InnerText != null) && (node.InnerText.Length > 0))
			{
				return node.InnerText;
			}
			return null;
		}

		/// <summary>
		/// Returns the text of every matching element in document order; empty elements stay as
		/// empty strings.
		/// </summary>
		private string[] GetXmlSettings(XmlDocument document, string name)
		{
			XmlNodeList nodes = document.SelectNodes("//" + name);
			string[] values = new string[nodes.Count];
			for (int i = 0; i < nodes.Count; ++i)
			{
				values[i] = nodes[i].InnerText;
			}
			return values;
		}
	}
}
