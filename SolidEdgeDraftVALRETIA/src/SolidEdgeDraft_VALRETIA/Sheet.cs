/*
 * COM dispatch interface for a single drawing sheet: its read-only Key and writable Name, the
 * section it belongs to, its page setup, the background sheet it is drawn over, and a call that
 * loads a background from another draft file. Strings travel as BSTRs and object references as COM
 * interfaces.
 */
namespace SolidEdgeDraft_VALRETIA
{
    using System;
    using System.CodeDom.Compiler;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;
    
    
    [ComImport()]
    [Guid("FFB20FA0-339B-11CE-956A-08003601DFE5")]
    [InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
    [TypeIdentifier()]
    public partial interface Sheet
    {
        
        /// <summary>
        /// Read-only, so writing Name leaves it as it was; this is why the changer finds sheets
        /// again by Key after it renames backgrounds.
        /// </summary>
        [DispId(124)]
        string Key
        {
            [DispId(124)]
            [return: MarshalAs(UnmanagedType.BStr)]
            [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
            get;
        }
        
        [DispId(106)]
        string Name
        {
            [DispId(106)]
            [return: MarshalAs(UnmanagedType.BStr)]
            [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
            get;
            [DispId(106)]
            [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
            [param: In()]
            [param: MarshalAs(UnmanagedType.BStr)]
            set;
        }
        
        [DispId(130)]
        SheetSectionTypeConstants SectionType
        {
            [DispId(130)]
            [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
            get;
        }
        
        [DispId(123)]
        SheetSetup SheetSetup
        {
            [DispId(123)]
            [return: MarshalAs(UnmanagedType.Interface)]
            [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
            get;
        }
        
        /// <summary>
        /// The changer compares this sheet's Name with a replaced background's new name to pick the
        /// working sheets to resize.
        /// </summary>
        [DispId(128)]
        Sheet Background
        {
            [DispId(128)]
            [return: MarshalAs(UnmanagedType.Interface)]
            [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
            get;
            [DispId(128)]
            [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
            [param: In()]
            [param: MarshalAs(UnmanagedType.Interface)]
            set;
        }
        
        /// <summary>
        /// Loads the sheet BackgroundSheetName from the draft file DraftFileName into this sheet;
        /// the changer always passes true for the flag and reacts to failures only through the
        /// exception message.
        /// </summary>
        [DispId(248)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void ReplaceBackgroundEx([In()] [MarshalAs(UnmanagedType.BStr)] string DraftFileName, [In()] [MarshalAs(UnmanagedType.BStr)] string BackgroundSheetName, [In()] bool bReplaceBlocksOfSameName);
    }
}
