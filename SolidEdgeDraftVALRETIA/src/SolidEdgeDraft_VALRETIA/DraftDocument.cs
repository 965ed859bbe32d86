/*
 * Late-bound COM interface for a draft document, giving access to its whole sheet collection and
 * to its sections. Each getter is dispatched through IDispatch by its DispId, so those numbers,
 * not member order or names, decide which property the server returns.
 */
namespace SolidEdgeDraft_VALRETIA
{
    using System;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;
    
    
    [ComImport()]
    [Guid("016B11FB-CDC0-11CE-A035-08003601E53B")]
    [InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
    [TypeIdentifier()]
    public partial interface DraftDocument
    {
        
        [DispId(4197)]
        Sheets Sheets
        {
            [DispId(4197)]
            [return: MarshalAs(UnmanagedType.Interface)]
            [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
            get;
        }
        
        [DispId(4199)]
        Sections Sections
        {
            [DispId(4199)]
            [return: MarshalAs(UnmanagedType.Interface)]
            [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
            get;
        }
    }
}
