/*
 * Declares native routines as extern methods that take raw pointers, and adds one helper that
 * turns the outcome of initializing a critical section into an integer status. That helper, cs,
 * returns 0 on success and a negative code otherwise.
 */
using System.Runtime;
using System.Runtime.InteropServices;
using System.Runtime.CompilerServices;
using System.Windows.Forms;
using System.Reflection;
using System.Resources;
using System.Security;

using ATL;
static class Module
{
    /// <summary>
    /// PreserveSig hands back the native return value unchanged instead of converting failures into
    /// exceptions.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
    [SuppressUnmanagedCodeSecurity]
    public static extern  unsafe int memcmp (void* param0, void* param1, uint param2);

    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
    [SuppressUnmanagedCodeSecurity]
    public static extern unsafe void InitializeCriticalSection(_RTL_CRITICAL_SECTION* param0);

    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
    [SuppressUnmanagedCodeSecurity]
    public static extern  unsafe int VariantClear( tagVARIANT* param0);

    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
    [SuppressUnmanagedCodeSecurity]
    public static extern  unsafe void VariantInit(tagVARIANT* param0);

    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
    [SuppressUnmanagedCodeSecurity]
    public static extern  unsafe int CoCreateInstance( _GUID* param0, IUnknown* param1, uint param2,  _GUID* param3,  void** param4);

    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
    [SuppressUnmanagedCodeSecurity]
    public static extern  unsafe void free(void* param0);

    /// <summary>
    /// Callers test the result for 0 rather than catching exceptions.
    /// </summary>
    public static unsafe int cs(CComCriticalSection* s)
    {
        int result;
        try {
            // The cast passes the same address on, so the critical section is initialized in
            // place.
            InitializeCriticalSection((_RTL_CRITICAL_SECTION*)s);
            result = 0;
        } catch {
            // If the exception code equals -1073741801, the result is -2147024882. Any other code
            // gives -2147467259.
            if (-1073741801 != System.Runtime.InteropServices.Marshal.GetExceptionCode())
                result = -2147467259;
            else
                result = -2147024882;
        }
        return result;
    }
}
