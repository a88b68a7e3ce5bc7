using System;
using System.ComponentModel;

namespace Selmelin.CFCOM
{
	/// <summary>
	/// Represents an instance of a COM object.
	/// </summary>
	[ 
	DefaultEvent("ComEvent"),
	DefaultProperty("ProgID"),
	ToolboxItemFilter("NETCF", ToolboxItemFilterType.Require)
	]
	public class ComObject : System.ComponentModel.Component
	{
		/// <summary>
		/// Gets or sets the ProgID of the COM object.
		/// </summary>
		[
		Description("The ProgID of the COM object.")
		]
		public string ProgID
		{
			get { return progID; }
			// Null is stored as an empty string.
			set { progID = value == null? String.Empty: value; }
		}

		/// <summary>
		/// Occurs when a COM event is raised by the COM object.
		/// </summary>
		[
		Description("Occurs when a COM event is raised by the COM object.")
		]
		public event ComEventHandler ComEvent
		{
			// Handlers are discarded; the event is only a design-time placeholder.
			add { }
			remove { }
		}

		#region Private vars
		private string progID = String.Empty;
		#endregion
	}
}
