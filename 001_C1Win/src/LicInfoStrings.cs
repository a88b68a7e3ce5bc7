using System;
using System.Windows.Forms;
using System.Resources;
using System.Reflection;
using Microsoft.Win32;
using System.ComponentModel;
using System.CodeDom;

namespace C1.Win 
{
	internal class LicInfoStrings
	{
		// Special license strings
		internal const string EvalLicenseKey = "eval";						// eval
		internal const string InternalLicenseKey = "int";						// int
		internal const string InternalCompanyName = "VelteNor LLC";	// internal license company
		internal const string InternalCustomerName = "(unknown)";				// customer for internal license

		// Config file names used by Visual Studio
		internal const string DevEnvCfgFileName = "devenv.exe.config";
		internal const string WebMatrixCfgFileName = "webmatrix.exe.config";
		internal const string BdsCfgFileName = "bds.exe.config";

		// Enterprise license constants
		internal const string EnterpriseGUID = "724E8A91-AF12-4a3b-9AEB-EF89612E692E";	// enterprise license GUID
		internal const string EntLicRegValueName = "1";		// enterprise license registry value name

		internal const string ProductSupportSuffix = "?subject=";

		internal  const string LicenseRegKey = "Licenses";

		// URLs
		internal const string urlHome = @"http://www.vendor.example/default.aspx";
		internal const string urlUpdates = @"http://www.vendor.example/Download.aspx?DownloadCode=1";
		internal const string urlNewsgroup = @"http://www.vendor.example/pages.aspx?pagesid=52";
		internal const string urlWebStore = @"http://store.vendor.example/";
		internal const string urlResellers = @"http://www.vendor.example/resellers.aspx?ResellerCode=1";
		internal const string urlContactUs = @"http://www.vendor.example/pages.aspx?pagesID=31";
		internal const string urlSupportOptions = @"http://www.vendor.example/Support.aspx?SupportCode=1";
		internal const string urlRegister = @"http://www.vendor.example/userpage/DesktopDefault.aspx?tabindex=0&tabsubindex=2&tabid=9";
		internal const string urlPurchase = @"http://www.vendor.example/pages.aspx?pagesid=60";
		internal const string urlEULA = @"http://www.vendor.example/userpage/DesktopDefault.aspx?tabindex=0&tabsubindex=3&tabid=9";
        
		// Studio GUIDs
		internal const string dotNET_StudioGUID = "21B11D57-9478-420e-A2B2-4C6AAEF98E46";
		internal const string ASPdotNET_StudioGUID = "08F7D405-7096-4b5f-A288-F749B8C83E6A";
		internal const string Mobile_StudioGUID = "5C114645-719C-4545-891F-1DE9152952A4";

		// Studio Names
		internal const string StudioNameFindWhat = ".NET";
        internal const string ASPStudioName = "ASP.NET";
        internal const string MobileStudioName = "Mobile Devices";

	}

	///<summary>
	///This attribute is used by the designers in the various components to supply information
	///about the component that they are attached to. It is also used at runtime by the licensing
	///framework to get the productcode for all the components the customer has purchased.
	///</summary>
	[System.AttributeUsage(System.AttributeTargets.Assembly,
		Inherited = false,
		AllowMultiple = false)]
	internal class C1ProductInfoAttribute : System.Attribute
	{
		private string _productCode;
		private string _productGUID;
		private bool _alwaysDesignTime = false;
		public C1ProductInfoAttribute(string productCode, string productGUID)
		{
			_productCode = productCode;
			_productGUID = productGUID;
		}

		/// <summary>
		/// alwaysDesignTime defaults to false when the two-argument constructor is used.
		/// </summary>
		public C1ProductInfoAttribute(string productCode, string productGUID, bool alwaysDesignTime)
			: this(productCode,productGUID)
		{
			_alwaysDesignTime = alwaysDesignTime;
		}

		internal string ProductCode
		{
			get { return _productCode; }
		}

		internal string ProductGUID
		{
			get { return _productGUID; }
		}

		internal bool AlwaysDesignTime
		{
			get { return _alwaysDesignTime; }
		}
	}

	///<summary>
	///This attribute supplies the GUID of the studio the product belongs to.
	///</summary>
	[System.AttributeUsage(System.AttributeTargets.Assembly,	Inherited = false, AllowMultiple = false)]
	internal class C1StudioKeyAttribute : System.Attribute
	{
		private string _studioGUID;

		public C1StudioKeyAttribute(string studioGUID)
		{
			_studioGUID = studioGUID;
		}

		internal string StudioGUID
		{
			get { return _studioGUID; }
		}
	}

	///<summary>
	///This attribute marks a runtime utility.
	///</summary>
	[System.AttributeUsage(System.AttributeTargets.Assembly, Inherited = false, AllowMultiple = false)]
	internal class C1RuntimeUtilityAttribute : System.Attribute
	{
		public C1RuntimeUtilityAttribute()
		{
		}
	}

	///<summary>
	///This attribute supplies an additional product code and GUID.
	///</summary>
	[System.AttributeUsage(System.AttributeTargets.Assembly, Inherited = false, AllowMultiple = true)]
	internal class C1ProductExtraCodeAttribute : System.Attribute
	{
		private string _code;
		private string _guid;

		public C1ProductExtraCodeAttribute(string code, string guid)
		{
			_code = code;
			_guid = guid;
		}

		internal string Code
		{
			get { return _code; }
		}

		internal string GUID
		{
			get { return _guid; }
		}
	}

	///<summary>
	///This attribute provides the support URL, newsgroup URL, and update URL
	///</summary>
	[System.AttributeUsage(System.AttributeTargets.Assembly, Inherited = false, AllowMultiple = false)]
	internal class C1ProductSupportAttribute : System.Attribute
	{
		private string _supportURL;
		private string _newsgroupURL;
		private string _updatesURL;

		/// <summary>
		/// Null URLs become empty strings, so the getters never return null.
		/// </summary>
		public C1ProductSupportAttribute(string supportURL, string newsgroupURL, string updatesURL)
		{
			if(supportURL != null)
				_supportURL = supportURL;
			else
				_supportURL = "";
			if(newsgroupURL != null)
				_newsgroupURL = newsgroupURL;
            else
                _newsgroupURL = "";
            if(updatesURL != null)
				_updatesURL = updatesURL;
			else
				_updatesURL = "";
		}

		internal string SupportURL
		{
			get { return _supportURL; }
		}

		internal string NewsgroupURL
		{
			get { return _newsgroupURL; }
		}

		internal string UpdatesURL
		{
			get { return _updatesURL; }
		}
	}


	///<summary>
	///Runtime License instance used by the service provider to return a license.
	///</summary>
	internal class C1License : System.ComponentModel.License
	{
		private string _licenseKey;
		private int _year;
		private int _quarter;
		private bool _expired = false;

		internal C1License (string licenseKey)
		{
			_licenseKey = licenseKey;
		}

		/// <summary>
		/// This overload always marks the license expired and records the year and quarter it
		/// belongs to. The one-argument form leaves them 0 and not expired.
		/// </summary>
		internal C1License(string licenseKey, int year, int quarter)
		{
			_licenseKey = licenseKey;
			_year = year;
			_quarter = quarter;
			_expired = true;
		}

		/// <summary>
		/// Holds no resources, so there is nothing to release.
		/// </summary>
		public override void Dispose()
		{
		}

		public override string LicenseKey
		{
			get { return _licenseKey; }
		}

		public bool Expired
		{
			get { return _expired; }
		}

		public int Year
		{
			get { return _year; }
		}
		public int Quarter
		{
			get { return _quarter; }
		}
	}

	// Contains all the info known about a License (i.e. license file or key)
	internal sealed class LicenseInfo
	{
		public LicenseInfo()
		{
		}

		/// <summary>
		/// Plain data holder. Year and Quarter stay 0 unless set, and Subtype and Expired take
		/// their type defaults.
		/// </summary>
		public bool Full = false;
		public LicenseSubtype Subtype;
		public bool Expired;
		public int Year= 0;
		public int Quarter= 0;
		public bool HostedInIE = false;
		public bool IsWebApplication = false;

		public string Name;
		public string Company;
	}
}
