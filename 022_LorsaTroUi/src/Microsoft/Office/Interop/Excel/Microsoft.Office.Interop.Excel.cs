/*
 * Declares Excel's workbook collection as a COM interface that can be enumerated and whose Open
 * call takes a file name plus fourteen optional arguments marshalled as VARIANTs.
 */
using System.Collections;
using System.Reflection;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace Microsoft.Office.Interop.Excel;

/// <summary>
/// TypeIdentifier plus this GUID lets the runtime treat the interface as equivalent to Excel's own
/// one, so the GUID must not change.
/// </summary>
[ComImport]
[Guid("000208DB-0000-0000-C000-000000000046")]
[DefaultMember("_Default")]
[TypeIdentifier]
public interface Workbooks : IEnumerable
{
    [MethodImpl(MethodImplOptions.InternalCall)]
    [DispId(1923)]
    [LCIDConversion(15)]
    [return: MarshalAs(UnmanagedType.Interface)]
    Workbook Open([MarshalAs(UnmanagedType.BStr), In] string Filename, [MarshalAs(UnmanagedType.Struct), In, Optional] object UpdateLinks, [MarshalAs(UnmanagedType.Struct), In, Optional] object ReadOnly, [MarshalAs(UnmanagedType.Struct), In, Optional] object Format, [MarshalAs(UnmanagedType.Struct), In, Optional] object Password, [MarshalAs(UnmanagedType.Struct), In, Optional] object WriteResPassword, [MarshalAs(UnmanagedType.Struct), In, Optional] object IgnoreReadOnlyRecommended, [MarshalAs(UnmanagedType.Struct), In, Optional] object Origin, [MarshalAs(UnmanagedType.Struct), In, Optional] object Delimiter, [MarshalAs(UnmanagedType.Struct), In, Optional] object Editable, [MarshalAs(UnmanagedType.Struct), In, Optional] object Notify, [MarshalAs(UnmanagedType.Struct), In, Optional] object Converter, [MarshalAs(UnmanagedType.Struct), In, Optional] object AddToMru, [MarshalAs(UnmanagedType.Struct), In, Optional] object Local, [MarshalAs(UnmanagedType.Struct), In, Optional] object CorruptLoad);
}
