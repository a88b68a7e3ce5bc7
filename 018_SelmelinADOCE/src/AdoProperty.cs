/*
 * Wraps one entry of an ADOCE properties collection, built from a ComObject whose handle it adopts
 * before disposing that wrapper. Name and Type are read-only, while Attributes and Value can be
 * written; each write passes PropertyPut | PropertyPutRef with the boxed value.
 */
using System;
using Selmelin.CFCOM;

namespace Selmelin.ADOCE
{
	public class AdoProperty : Selmelin.CFCOM.ComObject
	{
		internal AdoProperty(Selmelin.CFCOM.ComObject o) : base(o.Handle)
		{
			o.Dispose();
		}

		public AdoPropertyAttributesEnum Attributes
		{
			get
			{
				return (AdoPropertyAttributesEnum) Invoke("Attributes", InvokeFlags.Method | InvokeFlags.PropertyGet);
			}

			set
			{
				Invoke("Attributes", InvokeFlags.PropertyPut | InvokeFlags.PropertyPutRef, value);
			}
		}

		public string Name
		{
			get
			{
				return (string) Invoke("Name", InvokeFlags.Method | InvokeFlags.PropertyGet);
			}
		}

		public AdoDataTypeEnum Type
		{
			get
			{
				return (AdoDataTypeEnum) Invoke("Type", InvokeFlags.Method | InvokeFlags.PropertyGet);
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
