using System;

namespace Selmelin.CFCOM
{
	/// <summary>
	/// Low bits match the IDispatch DISPATCH_* flags, and the named members combine them bitwise.
	/// </summary>
	[Flags()]
	public enum InvokeFlags : int
	{
		DISPATCH_METHOD				= 1,
		DISPATCH_PROPERTYGET		= 2,
		DISPATCH_PROPERTYPUT		= 4,
		DISPATCH_PROPERTYPUTREF		= 8,

		CallMethod					= DISPATCH_METHOD | DISPATCH_PROPERTYGET,
		GetProperty					= DISPATCH_METHOD | DISPATCH_PROPERTYGET,
		SetProperty					= DISPATCH_PROPERTYPUT | DISPATCH_PROPERTYPUTREF,

		// Names the wrappers use. Each getter or method, alone or combined as the wrappers do, comes
		// out as GetProperty; each setter as SetProperty.
		Method						= DISPATCH_METHOD | DISPATCH_PROPERTYGET,
		PropertyGet					= DISPATCH_PROPERTYGET,
		PropertyPut					= DISPATCH_PROPERTYPUT,
		PropertyPutRef				= DISPATCH_PROPERTYPUTREF,
		DispMethod					= DISPATCH_METHOD,
		InvokeMethod				= DISPATCH_METHOD,
		PutRef						= DISPATCH_PROPERTYPUTREF,
		SetPropertyRef				= DISPATCH_PROPERTYPUTREF,
		Getter						= GetProperty,
		Setter						= SetProperty,
		PropertyGetAlt				= GetProperty,
		PropertySetAlt				= SetProperty
	}
}
