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
		SetProperty					= DISPATCH_PROPERTYPUT | DISPATCH_PROPERTYPUTREF
	}
}
