/*
 * COM dispatch interface for one section of a draft document; its one getter returns the sheets
 * that belong to that section, fetched through IDispatch by DispId 104.
 */
namespace SolidEdgeDraft_VALRETIA
{
    using System;
    using System.CodeDom.Compiler;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;
    
    
    [ComImport()]
    [Guid("2F364920-5EB1-11CE-956A-08003601DFE5")]
    [InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
    [TypeIdentifier()]
    public partial interface Section
    {
        
        [DispId(104)]
        SectionSheets Sheets
        {
            [return: MarshalAs(UnmanagedType.Interface)]
            [DispId(104)]
            [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
            get;
        }
    }
}
