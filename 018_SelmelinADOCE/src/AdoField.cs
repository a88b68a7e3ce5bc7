/*
 * Wraps one field of a recordset row. The internal constructor takes over the handle of a
 * ComObject from AdoFields and disposes that temporary wrapper. Every getter invokes the component
 * by name and unboxes the result, so NumericScale and Precision need a boxed short and the int
 * properties need a boxed int; otherwise InvalidCastException is thrown.
 */
using System;
using Selmelin.CFCOM;

namespace Selmelin.ADOCE
{
	public class AdoField : Selmelin.CFCOM.ComObject
	{
		internal AdoField(Selmelin.CFCOM.ComObject o) : base(o.Handle)
		{
			o.Dispose();
		}

		public int ActualSize
		{
			get
			{
				return (int) Invoke("ActualSize", InvokeFlags.Method | InvokeFlags.PropertyGet);
			}
		}

		public int Attributes
		{
			get
			{
				return (int) Invoke("Attributes", InvokeFlags.Method | InvokeFlags.PropertyGet);
			}
		}

		public int DefinedSize
		{
			get
			{
				return (int) Invoke("DefinedSize", InvokeFlags.Method | InvokeFlags.PropertyGet);
			}
		}

		public string Name
		{
			get
			{
				return (string) Invoke("Name", InvokeFlags.Method | InvokeFlags.PropertyGet);
			}
		}

		public short NumericScale
		{
			get
			{
				return (short) Invoke("NumericScale", InvokeFlags.Method | InvokeFlags.PropertyGet);
			}
		}

		public short Precision
		{
			get
			{
				return (short) Invoke("Precision", InvokeFlags.Method | InvokeFlags.PropertyGet);
			}
		}

		public AdoDataTypeEnum Type
		{
			get
			{
				return (AdoDataTypeEnum) Invoke("Type", InvokeFlags.Method | InvokeFlags.PropertyGet);
			}
		}

		public object UnderlyingValue
		{
			get
			{
				// Returned without any cast, so whatever Invoke yields passes through, unlike the
				// typed getters above.
				return Invoke("UnderlyingValue", InvokeFlags.Method | InvokeFlags.PropertyGet);
			}
		}

		public object Value
		{
			get
			{
				return Invoke("Value", InvokeFlags.Method | InvokeFlags.PropertyGet);
			}

			set
			{
				Invoke("Value", InvokeFlags.PropertyPut | InvokeFlags.PropertyPutRef, value);
			}
		}


	}

}
