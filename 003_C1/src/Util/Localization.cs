using System;
using System.ComponentModel;

namespace C1.Util.Localization
{
	/// <summary>Description of a member, looked up by key; the given text is the description.</summary>
	[AttributeUsage(AttributeTargets.All)]
	internal class C1DescriptionAttribute : DescriptionAttribute
	{
		public C1DescriptionAttribute(string key, string text) : base(text)
		{
		}
	}

	/// <summary>Property browser category of a member.</summary>
	[AttributeUsage(AttributeTargets.All)]
	internal class C1CategoryAttribute : CategoryAttribute
	{
		public C1CategoryAttribute(string category) : base(category)
		{
		}
	}
}
