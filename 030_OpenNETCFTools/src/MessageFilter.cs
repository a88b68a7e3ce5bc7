/*
 * Installs a COM message filter on the calling thread so that COM calls the other side rejects as
 * busy are retried instead of failing at once. Register creates a MessageFilter and installs it
 * with CoRegisterMessageFilter, and Revoke installs null in its place. Calls made between the two
 * go through the three handlers below.
 */
using System;
using System.Runtime.InteropServices;

namespace OpenNETCF.Tools
{
	[ComImport(),Guid("00000016-0000-0000-C000-000000000046"), 
	InterfaceType(ComInterfaceType.InterfaceIsIUnknown)]
	interface IOleMessageFilter
	{
		/// <summary>
		/// PreserveSig passes each int return value back to COM as it is, so the values the
		/// handlers return reach COM unchanged.
		/// </summary>
		[PreserveSig]
		int HandleInComingCall(
			int dwCallType, 
			IntPtr hTaskCaller, 
			int dwTickCount, 
			IntPtr lpInterfaceInfo);

		[PreserveSig]
		int RetryRejectedCall(
			IntPtr hTaskCallee, 
			int dwTickCount, 
			int dwRejectType);
    
		[PreserveSig]
		int MessagePending(
			IntPtr hTaskCallee, 
			int dwTickCount, 
			int dwPendingType);
	}

	internal class MessageFilter : IOleMessageFilter
	{
		#region DllImports

		[DllImport("Ole32.dll")]
		private static extern int 
			CoRegisterMessageFilter(IOleMessageFilter newfilter, out IOleMessageFilter oldfilter);

		#endregion

		#region Static Methods

		public static void Register()
		{
			IOleMessageFilter newFilter = 
				new MessageFilter();
			IOleMessageFilter oldFilter = null;

			// The previous filter handed back in oldFilter is dropped, so Revoke clears the filter
			// instead of restoring the old one.
			CoRegisterMessageFilter(newFilter, out oldFilter);
		}

		public static void Revoke()
		{
			IOleMessageFilter oldFilter = null;

			CoRegisterMessageFilter(null, out oldFilter);
		}

		#endregion

		#region Call Implementations

		int IOleMessageFilter.HandleInComingCall(
			int dwCallType, 
			IntPtr hTaskCaller, 
			int dwTickCount, 
			IntPtr lpInterfaceInfo)
		{
			// Accepts every incoming call, whatever its type or caller.
			return 0;
		}

		int IOleMessageFilter.RetryRejectedCall(
			IntPtr hTaskCallee, 
			int dwTickCount, 
			int dwRejectType)
		{
			// Return values:  > 100 = try again
			//  [-1, 100]  seconds
			// -1 = cancel

			if (dwRejectType == 
				2)
				// SERVERCALL_RETRYLATER
			{
				// Retry the thread call immediately if return >=0 & 
				// <100.
				return 99;
			}
			// Too busy; cancel call.
			return -1;
		}

		int IOleMessageFilter.MessagePending(
			IntPtr hTaskCallee, 
			int dwTickCount, 
			int dwPendingType)
		{
			return 2;
		}

		#endregion
	}
}
