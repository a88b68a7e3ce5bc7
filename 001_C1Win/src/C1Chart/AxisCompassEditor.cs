using System;
using System.Drawing.Design;
using System.ComponentModel;
using System.CodeDom;
using System.Xml.Serialization;
using C1.Win.C1ChartBase;
using C1.Win.C1Chart.Designer;

namespace C1.Win.C1Chart
{
	#region AxisCompassEditor
	/// <summary>
	/// Provides a UITypeEditor which returns valid CompassEnum values.
	/// </summary>
	public class AxisCompassEditor : BaseEnumEditor
	{
		/// <summary>
		/// Converts from a Compass enum value to a string representation.
		/// </summary>
		/// <param name="o">CompassEnum value to be converted</param>
		/// <returns>string representation of the Compass value</returns>
		protected override string stringFromObject(Object o)
		{
			
			// Any other value, and anything that is not a CompassEnum, gives null.
			if (o is CompassEnum)
			{
				CompassEnum i = (CompassEnum)o;
				switch(i)
				{
					case CompassEnum.East : return "East";
					case CompassEnum.North : return "North";
					case CompassEnum.South : return "South";
					case CompassEnum.West : return "West";
				}
			}
			return null;

		}
		
		/// <summary>
		/// Converts from a Compass string value to a CompassEnum value.
		/// </summary>
		/// <param name="s">Compass string to be converted</param>
		/// <returns>CompassEnum value represented by string value.</returns>
		protected override Object objectFromString(string s)
		{
			switch (s)
			{
				case "East": return CompassEnum.East;
				case "North": return CompassEnum.North;
				case "South": return CompassEnum.South;
				case "West": return CompassEnum.West;
			}
			return null;
		}

		/// <summary>
		/// Gets the string values able to be represented by CompassEnum values.
		/// </summary>
		/// <param name="context">Context of the property editor.</param>
		/// <returns>Array of valid Compass strings which are valid depending on the
		/// orientation of the owner axis.</returns>
		protected override string[] GetStrings(System.ComponentModel.ITypeDescriptorContext context)
		{
			// For a cartesian axis only the two sides that run alongside it are offered: East or
			// West for a vertical axis, North or South otherwise. Other axes get all four.
			// Contexts that are not an Axis get null.
			if (context.Instance is Axis)
			{
				Axis ax = (Axis) context.Instance;
				ChartAxis axis = ax.m_axis;
				if (axis._isCartesian)
				{
					if (axis.isVertical)
					{
						return new string[] { "East", "West" };
					}
					return new string[] { "North", "South" };
				}
				return new string[] { "North", "South", "East", "West" };
			}
			return null;
		}
	}
	#endregion	
}
