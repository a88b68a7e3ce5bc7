/*
 * Declares an IUnknown-based COM interface that lets a managed class report and accept, per
 * interface ID, which safety options it supports and has enabled.
 */
using System;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace OpenNETCF.Runtime.InteropServices
{
    [ComImport]
        [InterfaceType(ComInterfaceType.InterfaceIsIUnknown)]
        [Guid("CB5BDC81-93C1-11CF-8F20-00805F2CD064")]
        public interface IObjectSafety
        {
            /// <summary>
            /// PreserveSig keeps the int result as the raw HRESULT; the option arguments are
            /// marshalled as unsigned 32-bit values.
            /// </summary>
            [MethodImpl( MethodImplOptions.PreserveSig ) ]
            int GetInterfaceSafetyOptions(
                ref Guid riid,
                [MarshalAs(UnmanagedType.U4)] ref int pdwSupportedOptions,
                [MarshalAs(UnmanagedType.U4)] ref int pdwEnabledOptions );

            [MethodImpl( MethodImplOptions.PreserveSig ) ] 
            int SetInterfaceSafetyOptions( 
                ref Guid riid, 
                [MarshalAs(UnmanagedType.U4)] int dwOptionSetMask, 
                [MarshalAs(UnmanagedType.U4)] int dwEnabledOptions );
        }
}
