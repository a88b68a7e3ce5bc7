/*
 * Serves platform and project entries to a late-bound COM caller. Init must run first: it applies
 * a fixed XSL stylesheet to a fixed XML file and keeps the result in platformConfig. Each platform
 * and project getter then re-selects /PLATFORMS/PLATFORM and indexes into that list, so indexes
 * are zero-based positions in document order and are not range-checked. The class also implements
 * IObjectSafety, reporting itself safe for untrusted callers on IDispatch and for untrusted data
 * on three persistence interfaces.
 */
using System;
using System.Xml;
using System.Xml.XPath;
using System.Xml.Xsl;
using System.IO;
using System.Globalization;
using System.Text;
using System.Runtime.InteropServices;
using OpenNETCF.Runtime.InteropServices;

namespace OpenNETCF.VisualStudio.Automation
{
	/// <summary>
	/// The dispatch IDs 0 to 9 fix which member each late-bound call reaches, and BStr returns hand
	/// strings back as COM BSTRs.
	/// </summary>
	[InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
	[Guid("D4AF4DBB-A1BB-4b9c-BB2C-46CA20CBDF59")]
	public interface ISDFProjWiz 
	{
		[DispId(0)]
		void Init();

		[DispId(1)]
		[return:MarshalAs(UnmanagedType.BStr)] string GetLocPath(string bstrRoot, string bstrFile);

		[DispId(2)]
		int GetPlatforms();

		[DispId(3)]
		[return:MarshalAs(UnmanagedType.BStr)] string GetPlatform(int platIdx);

		[DispId(4)]
		int GetProjects(int platformIdx);

		[DispId(5)]
		[return:MarshalAs(UnmanagedType.BStr)] string GetProject(int platformIdx, int projIdx);

		[DispId(6)]
		int GetDefaultPlatform();

		[DispId(7)]
		int GetDefaultProject(int platformIdx);

		[DispId(8)]
		[return:MarshalAs(UnmanagedType.BStr)] string GetPlatformDir(int platformIdx);

		[DispId(9)]
		[return:MarshalAs(UnmanagedType.BStr)] string GetProjectDir(int platformIdx, int projectIdx);
	}

    [Guid("A6AF5E1D-8945-4996-9E3D-F9A53EC677C9")]
    [ComSourceInterfaces(typeof(ISDFProjWiz))]
    [ClassInterface(ClassInterfaceType.AutoDual)]
    public class SDFProjWizClass : ISDFProjWiz, IObjectSafety 
    {
        private const int S_OK = 0;

        // IID Constants
        private const string IID_IDispatch = "00020400-0000-0000-c000-000000000046";
        /// <summary>
        /// These constants are matched against Guid.ToString(), which gives lowercase hyphenated
        /// digits without braces, so they must stay in that form to match.
        /// </summary>
        private const string IID_IPersistStorage = "0000010a-0000-0000-c000-000000000046";
        private const string IID_IPersistStream = "00000109-0000-0000-c000-000000000046";
        private const string IID_IPersistPropertyBag = "37d84f60-42cb-11ce-8135-00aa004bb851";

        /// <summary>
        /// Both files sit under the all-users application data folder and are read only in Init, so
        /// a missing file surfaces there as a COMException.
        /// </summary>
        internal static readonly string PROJ_XML_PATH = Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) + @"\Microsoft\VisualStudio\devices\7.1\OpenNETCF_SDF_1_2.xml";
        internal static readonly string PROJ_XSL_PATH = Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) + @"\Microsoft\VisualStudio\devices\7.1\OpenNETCF_SDF_1_2.xsl";
        
        /// <summary>
        /// This is null until Init runs, and the platform and project getters dereference it, so
        /// calling them earlier throws NullReferenceException.
        /// </summary>
        private XmlDocument platformConfig;

        public void Init()
        {
			XPathDocument doc = null;
			XslTransform xt = null;
			Stream templateStream = null;
			XmlTextWriter writer = null;
			
			try
			{
				doc = new XPathDocument(PROJ_XML_PATH);
				xt = new XslTransform();
				templateStream = new MemoryStream();
				// The transform output is buffered in memory as ASCII and later read back as a
				// string, so it can be loaded into a DOM for indexed XPath queries.
				writer = new XmlTextWriter(templateStream, Encoding.ASCII);
				writer.Formatting = Formatting.Indented;
				writer.Indentation = 2;	// not sure why but use 2 to match VS templates
				xt.Load(PROJ_XSL_PATH);
				xt.Transform(doc, null, writer, null);

				// The buffer is rewound because writing left the position at its end, and reading
				// from there would return nothing.
				templateStream.Seek(0, SeekOrigin.Begin);
				
				platformConfig = new XmlDocument();
				platformConfig.LoadXml(new StreamReader(templateStream).ReadToEnd());
			}
			catch(Exception ex)
			{
				// Any failure, whether a missing file, a bad stylesheet or malformed output,
				// reaches the COM caller as a COMException that carries only the original message.
				throw new COMException(ex.Message);
			}
			finally
			{
				// Both the stream and the writer are closed whether or not the transform
				// succeeded.
				if (templateStream != null)
					templateStream.Close();
				if (writer != null)
					writer.Close();
			}
		}
		
		/// <summary>
		/// Builds root\LCID\file from the current UI culture's numeric locale ID. For example, root
		/// C:\Wiz, file a.htm and an English (United States) UI give C:\Wiz\1033\a.htm. Separators
		/// are not trimmed, so a root that ends in a backslash gives a doubled one.
		/// </summary>
		public string GetLocPath(string bstrRoot, string bstrFile)
		{
			StringBuilder path = new StringBuilder();

			path.Append(bstrRoot);
			path.Append(@"\");
			path.Append(System.Globalization.CultureInfo.CurrentUICulture.LCID.ToString());
			path.Append(@"\");
			path.Append(bstrFile);

			return path.ToString();
			
		}

        public int GetPlatforms()
        {
            XmlNodeList xmlPlatforms = platformConfig.SelectNodes("/PLATFORMS/PLATFORM");

            int iRet = xmlPlatforms.Count;

            return iRet;
        }

        public string GetPlatform(int i)
        {
            XmlNodeList xmlPlatforms = platformConfig.SelectNodes("/PLATFORMS/PLATFORM");

            // Item returns null for an index out of range, so a bad index or a missing Name
            // attribute throws NullReferenceException.
            string bstrRet = xmlPlatforms.Item(i).Attributes["Name"].InnerText;
            
            return bstrRet;
        }

        public int GetProjects(int platformIdx)
        {
            XmlNodeList xmlPlatforms = platformConfig.SelectNodes("/PLATFORMS/PLATFORM");
            XmlNode xmlPlatform = xmlPlatforms.Item(platformIdx);
            // The relative path counts only the PROJECT elements under this platform's own
            // PROJECTS element.
            XmlNodeList xmlProjects = xmlPlatform.SelectNodes("PROJECTS/PROJECT");

            int iRet = xmlProjects.Count;

            return iRet;
        }

        public string GetProject(int platformIdx, int projIdx)
        {
            XmlNodeList xmlPlatforms = platformConfig.SelectNodes("/PLATFORMS/PLATFORM");
            XmlNode xmlPlatform = xmlPlatforms.Item(platformIdx);
            XmlNodeList xmlProjects = xmlPlatform.SelectNodes("PROJECTS/PROJECT");

            string bstrRet = xmlProjects.Item(projIdx).Attributes["Name"].InnerText;

            return bstrRet;
        }

        public int GetDefaultPlatform()
        {
            XmlNodeList xmlPlatforms = platformConfig.SelectNodes("/PLATFORMS/PLATFORM");

            // Returns the position of the first platform whose Default attribute is "true" in any
            // letter case. For example, the values false, TRUE give 1. If nothing matches, the
            // result equals the platform count, one past the last valid index, and a platform with
            // no Default attribute before the match throws.
            int iRet = 0;
            foreach (XmlNode xmlPlatform in xmlPlatforms)
            {
                if (xmlPlatform.Attributes["Default"].Value.ToLower() == "true")
                {
                    break;
                }
                iRet++;
            }

            return iRet;
        }

        public int GetDefaultProject(int platformIdx)
        {
            XmlNodeList xmlPlatforms = platformConfig.SelectNodes("/PLATFORMS/PLATFORM");
            XmlNodeList xmlProjects = xmlPlatforms.Item(platformIdx).SelectNodes("PROJECTS/PROJECT");

            // The same search as GetDefaultPlatform, run over the projects of the chosen platform,
            // including the count result when no project matches.
            int iRet = 0;
            foreach (XmlNode xmlProject in xmlProjects)
            {
                if (xmlProject.Attributes["Default"].Value.ToLower() == "true")
                {
                    break;
                }
                iRet++;
            }

            return iRet;
        }

        public string GetPlatformDir(int platformIdx)
        {
            XmlNodeList xmlPlatforms = platformConfig.SelectNodes("/PLATFORMS/PLATFORM");
            XmlNode xmlPlatform = xmlPlatforms.Item(platformIdx);

            // The raw Directory attribute value is returned, and a missing attribute throws.
            string bstrRet = xmlPlatform.Attributes["Directory"].Value;

            return bstrRet;
        }

        public string GetProjectDir(int platformIdx, int projectIdx)
        {
            XmlNodeList xmlPlatforms = platformConfig.SelectNodes("/PLATFORMS/PLATFORM");
            XmlNodeList xmlProjects = xmlPlatforms.Item(platformIdx).SelectNodes("PROJECTS/PROJECT");
            XmlNode xmlProject = xmlProjects.Item(projectIdx);

            string bstrRet = xmlProject.Attributes["Directory"].Value;

            return bstrRet;
        }

        /// <summary>
        /// Both flags start true and nothing in this class changes them, so the enabled-option
        /// reports below always report the option as on.
        /// </summary>
        private bool m_fSafeForScripting = true;
        private bool m_fSafeForInitializing = true;

        /// <summary>
        /// The two option bits are 1 and 2, and together they make the mask 3.
        /// </summary>
        private static int INTERFACESAFE_FOR_UNTRUSTED_CALLER = 0x00000001;
        private static int INTERFACESAFE_FOR_UNTRUSTED_DATA = 0x00000002;

        public int GetInterfaceSafetyOptions(ref Guid riid, ref int pdwSupportedOptions, ref int pdwEnabledOptions)
        {
            // Both bits, value 3, are reported as supported before the IID is examined.
            pdwSupportedOptions = INTERFACESAFE_FOR_UNTRUSTED_CALLER | INTERFACESAFE_FOR_UNTRUSTED_DATA;

            switch (riid.ToString())
            {
                case IID_IDispatch:
                    pdwEnabledOptions = m_fSafeForScripting ? INTERFACESAFE_FOR_UNTRUSTED_CALLER : 0;
                    break;

                case IID_IPersistStorage:
                case IID_IPersistStream:
                case IID_IPersistPropertyBag:
                    pdwEnabledOptions = m_fSafeForInitializing ? INTERFACESAFE_FOR_UNTRUSTED_DATA : 0;
                    break;

                default:
                    // Any other IID raises a COMException rather than returning a failure code
                    // through the int result.
                    throw new COMException("0x80004002");
            }
            return S_OK;
        }

        public int SetInterfaceSafetyOptions(ref Guid riid, int dwOptionSetMask, int dwEnabledOptions)
        {
            switch (riid.ToString())
            {
                case IID_IDispatch:
                    // For IDispatch, the requested options within the mask must be exactly the
                    // untrusted-caller bit. Mask 1 with options 1 passes, while mask 3 with
                    // options 3 gives 3 and is refused, and so is mask 1 with options 0.
                    if ( ( dwEnabledOptions & dwOptionSetMask) != INTERFACESAFE_FOR_UNTRUSTED_CALLER)
                        throw new COMException("0x80004005");

                    if (!m_fSafeForScripting)
                        throw new COMException("0x80004005");

                    break;

                case IID_IPersistStorage:
                case IID_IPersistStream:
                case IID_IPersistPropertyBag:
                    // Requests for the three persistence interfaces are accepted without being
                    // checked or stored.
                    break;

                default:
                    throw new COMException("0x80004002");
            }

            return S_OK;
        }
    }
}
