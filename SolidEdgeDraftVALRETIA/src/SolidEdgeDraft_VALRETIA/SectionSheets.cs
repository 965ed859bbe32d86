/*
 * COM collection of the sheets in one section, usable from foreach. Item is the default member
 * (DispId 0) and takes its index as a VARIANT; the background changer passes 1-based integers from
 * 1 to Count. GetEnumerator uses DispId -4, the standard IDispatch new-enum id, and a custom
 * marshaler that wraps the COM enumerator as a .NET IEnumerator.
 */
namespace SolidEdgeDraft_VALRETIA
{
    using System;
    using System.CodeDom.Compiler;
    using System.Collections;
    using System.Reflection;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;
    
    
    [ComImport()]
    [Guid("C39CAE50-5FB0-11CE-956A-08003601DFE5")]
    [InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
    [DefaultMember("Item")]
    [TypeIdentifier()]
    public partial interface SectionSheets : System.Collections.IEnumerable
    {
        
        [DispId(103)]
        int Count
        {
            [DispId(103)]
            [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
            get;
        }
        
        [DispId(0)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [return: MarshalAs(UnmanagedType.Interface)]
        Sheet Item([In()] [MarshalAs(UnmanagedType.Struct)] object Index);
        
        [DispId(-4)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [return: MarshalAs(UnmanagedType.CustomMarshaler, MarshalType="System.Runtime.InteropServices.CustomMarshalers.EnumeratorToEnumVariantMarshaler" +
            ", CustomMarshalers, Version=4.0.0.0, Culture=neutral, PublicKeyToken=b03f5f7f11" +
            "d50a3a")]
        new IEnumerator GetEnumerator();
    }
}
