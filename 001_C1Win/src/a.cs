using System;
using C1.Util.Styles;
using System.Collections;
using System.ComponentModel.Design.Serialization;
using C1.Util.Styles.Borders;
using System.Drawing.Design;
using System.Windows.Forms;
using C1.Win.C1Chart;
using System.ComponentModel.Design;
using System.Drawing.Drawing2D;
using System.Drawing.Imaging;
using System.Windows.Forms.Design;
using System.Xml;
using System.Xml.Serialization;
using System.Reflection;
using C1.Util;

/// <summary>
/// Holds a table shared across the library.
/// </summary>
internal class SharedTables
{
    /// <summary>
    /// One static table with no synchronization shown. It starts as null until something assigns
    /// it, and concurrent writers would need their own locking.
    /// </summary>
    internal static Hashtable Entries;
}

namespace C1.Win
{
	/// <summary>
    /// Interface used internally to expose additional license subtype
    /// information to the library for control validation.
	/// </summary>
	internal interface IC1CompactSupportInfo
	{
		/// <summary>
		/// Passes a license subtype string into the implementer.
		/// </summary>
		void UpdateSupportInfo(string info);
	}

    /// <summary>
    /// Interface used internally by Chart for Compact Framework to
    /// obtain the version information for the installed .NET framework
    /// version.
    /// </summary>
    internal interface IC1RuntimeSupport
    {
        /// <summary>
        /// Returns the .NET version.
        /// </summary>
        /// <returns>String</returns>
        string GetRuntimeSupportInfo();
    }

    /// <summary>
    /// Interface that is used internally within the library to leverage the public
    /// key token for the C1 assemblies to verify the runtime license keys that have
    /// been created for the various product subtypes.
    /// </summary>
    internal interface IC1LibrarySupport
    {
        /// <summary>
        /// Returns the assembly whose identity is used to verify runtime license keys.
        /// </summary>
        Assembly GetCallingAssembly();
    }

    /// <summary>
    /// Specifies the green bits framework license subtype.
    /// </summary>
    internal enum LicenseSubtype {
        /// <summary>
        /// Fully functional Beta license subtype.
        /// </summary>
        Beta,

        /// <summary>
        /// (Deprecated) Includes both evaluation enforcement license subtypes, break-
        /// and run-time; these license states are deprecated as Microsoft has
        /// changed the certification criteria for software components preventing the
        /// same.
        /// </summary>
        Evaluation,

        /// <summary>
        /// The product has been purchased.
        /// </summary>
        Product,

        /// <summary>
        /// Set for all studio enterprise suite components.
        /// </summary>
        Studio,

        /// <summary>
        /// Set for all full studio suites and the legacy C1 WinForms Productivity Pack
        /// components.
        /// </summary>
        StudioEnterprise,

        /// <summary>
        /// Set for all legacy Xml WebUI Productivity Suite components.
        /// </summary>
        HostProduct
        ,
        
        /// <summary>
        /// This value has no XML comment. Appending or reordering members shifts the numeric values
        /// of later members such as GCLicense.
        /// </summary>
        Internal,

        /// <summary>
        /// Reserved.
        /// </summary>
        GCLicense

    }
}
