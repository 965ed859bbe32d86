/*
 * Exposes a draft document's sections to late-bound COM calls, both as an enumerable collection
 * and through two named sections. The background sheet changer uses BackgroundSection's sheets to
 * find sheets by key, and WorkingSection's sheets to resize working sheets after a background size
 * change.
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
    [Guid("823E92A0-5EB1-11CE-956A-08003601DFE5")]
    [InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
    [DefaultMember("Item")]
    [TypeIdentifier()]
    public partial interface Sections : System.Collections.IEnumerable
    {
        
        /// <summary>
        /// DispId 0 makes Item the default member, matching DefaultMember, and the index travels as
        /// a VARIANT.
        /// </summary>
        [DispId(0)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [return: MarshalAs(UnmanagedType.Interface)]
        Section Item([In()] [MarshalAs(UnmanagedType.Struct)] object Index);
        
        /// <summary>
        /// Section holding the drawing sheets whose size follows their background.
        /// </summary>
        [DispId(113)]
        Section WorkingSection
        {
            // The getter repeats the property's DispId so the dispatch call targets the same
            // member.
            [DispId(113)]
            [return: MarshalAs(UnmanagedType.Interface)]
            [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
            get;
        }
        
        /// <summary>
        /// Section holding the frame and title block sheets that the changer replaces.
        /// </summary>
        [DispId(114)]
        Section BackgroundSection
        {
            // AddMissingSheets reads this again for each key lookup, including keys of sheets it
            // has just added.
            [DispId(114)]
            [return: MarshalAs(UnmanagedType.Interface)]
            [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
            get;
        }
    }
}
