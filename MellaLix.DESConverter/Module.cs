/*
 * Gives managed code direct entry points into native COM, OLE, memory, string, locale and
 * synchronization routines. It also provides static helpers that work on raw pointers to native
 * wrapper structures. Every helper takes the structure's address as its first argument and reads
 * or writes fields by fixed byte offsets, so callers must pass a real block with the expected
 * layout. Constructors zero or initialize the first slot before any accessor reads it; accessors
 * then return the stored pointer, or the slot's address so an out-parameter call can fill it.
 * String, variant and buffer helpers pair each allocating call with its matching free or clear
 * call, and allocation failures are passed to AtlThrow or RaiseException.
 */
using System;   
using System.Runtime.CompilerServices;   
using System.Runtime.InteropServices;   
using System.Security;
internal partial class Module   
{
	/// <summary>
	/// Each extern below is bound as unmanaged with PreserveSig, so HRESULTs and other status
	/// values come back as plain integers rather than being turned into managed exceptions.
	/// SuppressUnmanagedCodeSecurity skips the runtime's per-call security check.
	/// </summary>
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]   
	[SuppressUnmanagedCodeSecurity]   
	public static extern unsafe uint AMGetErrorTextA(int p0, sbyte* p1, uint p2);
	
	/// <summary>
	/// The created object is written through p4; when the returned HRESULT is negative, p4 must not
	/// be used.
	/// </summary>
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]   
	[SuppressUnmanagedCodeSecurity]   
	public static extern unsafe int CoCreateInstance(_GUID* p0, IUnknown* p1, uint p2, _GUID* p3, void** p4);
	
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]   
	[SuppressUnmanagedCodeSecurity]   
	public static extern unsafe void _CxxThrowException(void* p0, _s__ThrowInfo* p1);
	
	/// <summary>
	/// Every BSTR obtained from SysAllocString, SysAllocStringLen or SysAllocStringByteLen must be
	/// released exactly once with SysFreeString, which is the call Destroy(CComBSTR) makes.
	/// </summary>
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]   
	[SuppressUnmanagedCodeSecurity]   
	public static extern unsafe ushort* SysAllocString(ushort* p0);
	
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]   
	[SuppressUnmanagedCodeSecurity]   
	public static extern unsafe void SysFreeString(ushort* p0);
	
	/// <summary>
	/// A variant must go through VariantInit before VariantClear or VariantCopy touches it, because
	/// both read the existing type tag to release the old contents.
	/// </summary>
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]   
	[SuppressUnmanagedCodeSecurity]   
	public static extern unsafe void VariantInit(tagVARIANT* p0);
	
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]   
	[SuppressUnmanagedCodeSecurity]   
	public static extern unsafe int VariantClear(tagVARIANT* p0);
	
	/// <summary>
	/// The GUID comparers below call memcmp with a fixed length of 16 bytes, which covers a whole
	/// GUID.
	/// </summary>
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]   
	[SuppressUnmanagedCodeSecurity]   
	public static extern unsafe int memcmp(void* p0, void* p1, uint p2);
	
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]   
	[SuppressUnmanagedCodeSecurity]   
	public static extern unsafe void FreeMediaType(_AMMediaType* p0);
	
	/// <summary>
	/// Blocks from malloc are released with free, which RemoveAll, Destroy(dh) and AtlWinModuleTerm
	/// call on the buffer pointers they hold.
	/// </summary>
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]   
	[SuppressUnmanagedCodeSecurity]   
	public static extern unsafe void* malloc(uint p0);
	
	/// <summary>
	/// The interlocked calls update a 32-bit count atomically and return the new value.
	/// AddRef(CErrorReporter) relies on this for its reference count.
	/// </summary>
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]   
	[SuppressUnmanagedCodeSecurity]   
	public static extern unsafe int InterlockedIncrement(int* p0);
	
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]   
	[SuppressUnmanagedCodeSecurity]   
	public static extern unsafe void delete(void* p0);
	
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]   
	[SuppressUnmanagedCodeSecurity]   
	public static extern unsafe uint SysStringLen(ushort* p0);
	
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]   
	[SuppressUnmanagedCodeSecurity]   
	public static extern unsafe int InterlockedDecrement(int* p0);
	
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]   
	[SuppressUnmanagedCodeSecurity]   
	public static extern unsafe int InterlockedExchange(int* p0, int p1);
	
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]   
	[SuppressUnmanagedCodeSecurity]   
	public static extern uint GetACP();
	
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]   
	[SuppressUnmanagedCodeSecurity]   
	public static extern unsafe int GetLocaleInfoA(uint p0, uint p1, sbyte* p2, int p3);
	
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]   
	[SuppressUnmanagedCodeSecurity]   
	public static extern uint GetThreadLocale();
	
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]   
	[SuppressUnmanagedCodeSecurity]   
	public static extern unsafe int GetVersionExA(_OSVERSIONINFOA* p0);
	
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]   
	[SuppressUnmanagedCodeSecurity]   
	public static extern unsafe void RaiseException(uint p0, uint p1, uint p2, uint* p3);
	
	/// <summary>
	/// Init and Term wrap this pair. A critical section must be initialized once before use and
	/// deleted once after its last use.
	/// </summary>
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]   
	[SuppressUnmanagedCodeSecurity]   
	public static extern unsafe void InitializeCriticalSection(_RTL_CRITICAL_SECTION* p0);
	
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]   
	[SuppressUnmanagedCodeSecurity]   
	public static extern unsafe void DeleteCriticalSection(_RTL_CRITICAL_SECTION* p0);
	
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]   
	[SuppressUnmanagedCodeSecurity]   
	public static extern unsafe uint SysStringByteLen(ushort* p0);
	
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]   
	[SuppressUnmanagedCodeSecurity]   
	public static extern unsafe ushort* SysAllocStringByteLen(sbyte* p0, uint p1);
	
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]   
	[SuppressUnmanagedCodeSecurity]   
	public static extern unsafe int VariantCopy(tagVARIANT* p0, tagVARIANT* p1);
	
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]   
	[SuppressUnmanagedCodeSecurity]   
	public static extern unsafe void free(void* p0);
	
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]   
	[SuppressUnmanagedCodeSecurity]   
	public static extern unsafe int UnregisterClassA(sbyte* p0, HINSTANCE__* p1);
	
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]   
	[SuppressUnmanagedCodeSecurity]   
	public static extern void afz();
	
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]   
	[SuppressUnmanagedCodeSecurity]   
	public static extern unsafe int CoInitialize(void* p0);
	
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]   
	[SuppressUnmanagedCodeSecurity]   
	public static extern void CoUninitialize();
	
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]   
	[SuppressUnmanagedCodeSecurity]   
	public static extern unsafe void* CoTaskMemAlloc(uint p0);
	
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]   
	[SuppressUnmanagedCodeSecurity]   
	public static extern unsafe uint WaitForSingleObject(void* p0, uint p1);
	
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]   
	[SuppressUnmanagedCodeSecurity]   
	public static extern unsafe void DeleteMediaType(_AMMediaType* p0);
	
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]   
	[SuppressUnmanagedCodeSecurity]   
	public static extern unsafe int CopyMediaType(_AMMediaType* p0, _AMMediaType* p1);
	
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]   
	[SuppressUnmanagedCodeSecurity]   
	public static extern unsafe void* @new(uint p0);
	
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]   
	[SuppressUnmanagedCodeSecurity]   
	public static extern unsafe int StgCreateDocfile(ushort* p0, uint p1, uint p2, IStorage** p3);
	
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]   
	[SuppressUnmanagedCodeSecurity]   
	public static extern unsafe int GetRunningObjectTable(uint p0, IRunningObjectTable** p1);
	
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]   
	[SuppressUnmanagedCodeSecurity]   
	public static extern unsafe void CoTaskMemFree(void* p0);
	
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]   
	[SuppressUnmanagedCodeSecurity]   
	public static extern unsafe int OleCreatePropertyFrame(HWND__* p0, uint p1, uint p2, ushort* p3, uint p4, IUnknown** p5, uint p6, _GUID* p7, uint p8, uint p9, void* p10);
	
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]   
	[SuppressUnmanagedCodeSecurity]   
	public static extern unsafe int WideCharToMultiByte(uint p0, uint p1, ushort* p2, int p3, sbyte* p4, int p5, sbyte* p6, int* p7);
	
	/// <summary>
	/// StringVPrintfWorkerW depends on this call. When the output fills the whole count, no
	/// terminator is written, so the worker adds one itself.
	/// </summary>
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]   
	[SuppressUnmanagedCodeSecurity]   
	public static extern unsafe int _vsnwprintf(ushort* p0, uint p1, ushort* p2, sbyte* p3);
	
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]   
	[SuppressUnmanagedCodeSecurity]   
	public static extern unsafe int StringFromGUID2(_GUID* p0, ushort* p1, int p2);
	
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]   
	[SuppressUnmanagedCodeSecurity]   
	public static extern unsafe ushort* SysAllocStringLen(ushort* p0, uint p1);
	
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]   
	[SuppressUnmanagedCodeSecurity]   
	public static extern unsafe int MultiByteToWideChar(uint p0, uint p1, sbyte* p2, int p3, ushort* p4, int p5);
	
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]   
	[SuppressUnmanagedCodeSecurity]   
	public static extern unsafe int wcscmp(ushort* p0, ushort* p1);
	
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]   
	[SuppressUnmanagedCodeSecurity]   
	public static extern unsafe int CreateItemMoniker(ushort* p0, ushort* p1, IMoniker** p2);
	
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]   
	[SuppressUnmanagedCodeSecurity]   
	public static extern uint GetCurrentProcessId();
	
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]   
	[SuppressUnmanagedCodeSecurity]   
	public static extern unsafe int wcsncmp(ushort* p0, ushort* p1, uint p2);
	
	/// <summary>
	/// Puts the wrapper into its empty state by zeroing its first 4-byte slot, which the accessors
	/// read as the stored pointer. It returns the same address so the call can be chained. The
	/// other parameterless Construct overloads do the same thing.
	/// </summary>
	[SpecialName]   
	public static unsafe ATL.q* Construct(ATL.q* g)   
	{
		*(int*)g = 0;
		return g;
	}
	
	/// <summary>
	/// Reads the interface pointer kept in the first slot without adding a reference. The result is
	/// null until something has stored a pointer there.
	/// </summary>
	public static unsafe IBaseFilter* GetInterface(ATL.r* g)	
	{
		return *(IBaseFilter**)g;
	}
	
	/// <summary>
	/// Returns the address of the slot rather than its value, so a native call with an
	/// out-parameter can write a new interface pointer straight into the wrapper. This method
	/// releases nothing, so anything already held there is simply overwritten.
	/// </summary>
	public static unsafe IBaseFilter** GetAddress(ATL.r* g)	
	{
		return (IBaseFilter**)g;
	}
	
	[SpecialName]   
	public static unsafe ATL.r* Construct(ATL.r* g)   
	{
		*(int*)g = 0;
		return g;
	}
	
	/// <summary>
	/// Reads the stored pointer as an int and compares it with pT. An empty wrapper therefore
	/// equals a null pT.
	/// </summary>
	[SpecialName]   
	[return: MarshalAs(UnmanagedType.U1)]   
	public static unsafe bool IsEqual(ATL.r* g, IBaseFilter* pT)   
	{
		return *(int*)g == (nint)pT;
	}
	
	[SpecialName]   
	public static unsafe ATL.v* Construct(ATL.v* g)   
	{
		*(int*)g = 0;
		return g;
	}
	
	public static unsafe IGraphBuilder* GetInterface(ATL.af* g)   
	{
		return *(IGraphBuilder**)g;
	}
	
	/// <summary>
	/// Reads the same stored pointer as GetInterface(af) but returns it under a different pointer
	/// type, so callers can reach its members. The value itself does not change.
	/// </summary>
	public static unsafe ATL.am* OperatorArrow(ATL.af* g)   
	{
		return *(ATL.am**)g;
	}
	
	[SpecialName]   
	[return: MarshalAs(UnmanagedType.U1)]   
	public static unsafe bool IsEqual(ATL.af* g, IGraphBuilder* pT)   
	{
		return *(int*)g == (nint)pT;
	}
	
	[SpecialName]   
	public static unsafe ATL.u* Construct(ATL.u* g)   
	{
		*(int*)g = 0;
		return g;
	}
	
	public static unsafe ATL.an* OperatorArrow(ATL.ag* g)   
	{
		return *(ATL.an**)g;
	}
	
	public static unsafe ATL.ao* OperatorArrow(ATL.ah* g)   
	{
		return *(ATL.ao**)g;
	}
	
	[SpecialName]   
	[return: MarshalAs(UnmanagedType.U1)]   
	public static unsafe bool IsEqual(ATL.ah* g, IFileSinkFilter2* pT)   
	{
		return *(int*)g == (nint)pT;
	}
	
	[SpecialName]   
	public static unsafe ATL.w* Construct(ATL.w* g)   
	{
		*(int*)g = 0;
		return g;
	}
	
	public static unsafe IPin* GetInterface(ATL.ai* g)	
	{
		return *(IPin**)g;
	}
	
	public static unsafe IPin** GetAddress(ATL.ai* g)	
	{
		return (IPin**)g;
	}
	
	public static unsafe ATL.ap* OperatorArrow(ATL.aj* g)	
	{
		return *(ATL.ap**)g;
	}
	
	[SpecialName]   
	[return: MarshalAs(UnmanagedType.U1)]   
	public static unsafe bool IsEqual(ATL.aj* g, IMediaControl* pT)   
	{
		return *(int*)g == (nint)pT;
	}
	
	public static unsafe ATL.aq* OperatorArrow(ATL.ak* g)	
	{
		return *(ATL.aq**)g;
	}
	
	public static unsafe IModuleConfig* GetInterface(ATL.al* g)	
	{
		return *(IModuleConfig**)g;
	}
	
	public static unsafe ATL.ar* OperatorArrow(ATL.al* g)	
	{
		return *(ATL.ar**)g;
	}
	
	[SpecialName]   
	[return: MarshalAs(UnmanagedType.U1)]   
	public static unsafe bool IsEqual(ATL.al* g, IModuleConfig* pT)   
	{
		return *(int*)g == (nint)pT;
	}
	
	[SpecialName]   
	public static unsafe ATL.af* Construct(ATL.af* g)   
	{
		*(int*)g = 0;
		return g;
	}
	
	[SpecialName]   
	public static unsafe ATL.ag* Construct(ATL.ag* g)   
	{
		*(int*)g = 0;
		return g;
	}
	
	[SpecialName]   
	public static unsafe ATL.aa* Construct(ATL.aa* g)   
	{
		*(int*)g = 0;
		return g;
	}
	
	[SpecialName]   
	public static unsafe ATL.ai* Construct(ATL.ai* g)   
	{
		*(int*)g = 0;
		return g;
	}
	
	[SpecialName]   
	public static unsafe ATL.ab* Construct(ATL.ab* g)   
	{
		*(int*)g = 0;
		return g;
	}
	
	[SpecialName]   
	public static unsafe ATL.ac* Construct(ATL.ac* g)   
	{
		*(int*)g = 0;
		return g;
	}
	
	[SpecialName]   
	public static unsafe ATL.ae* Construct(ATL.ae* g)   
	{
		*(int*)g = 0;
		return g;
	}
	
	[SpecialName]   
	public static unsafe ATL.ah* Construct(ATL.ah* g)   
	{
		*(int*)g = 0;
		return g;
	}
	
	[SpecialName]   
	public static unsafe ATL.aj* Construct(ATL.aj* g)   
	{
		*(int*)g = 0;
		return g;
	}
	
	[SpecialName]   
	public static unsafe ATL.ak* Construct(ATL.ak* g)   
	{
		*(int*)g = 0;
		return g;
	}
	
	[SpecialName]   
	public static unsafe ATL.al* Construct(ATL.al* g)   
	{
		*(int*)g = 0;
		return g;
	}
	
	/// <summary>
	/// Releases whatever the variant holds through VariantClear and discards the returned code.
	/// Clear below makes the same call but returns the code.
	/// </summary>
	public static unsafe void Destroy(ATL.CComVariant* g)	
	{
		VariantClear((tagVARIANT*)g);
	}
	
	public static unsafe int Clear(ATL.CComVariant* g)	
	{
		int hr;
		hr = VariantClear((tagVARIANT*)g);
		return hr;
	}
	
	/// <summary>
	/// Runs VariantInit so the type tag is empty before any Copy, Clear or Destroy reads it.
	/// </summary>
	[SpecialName]   
	public static unsafe ATL.CComVariant* Construct(ATL.CComVariant* g)   
	{
		VariantInit((tagVARIANT*)g);
		return g;
	}
	
	/// <summary>
	/// Returns the BSTR held in the first slot without copying it. The wrapper still owns the
	/// string, and Destroy will free it.
	/// </summary>
	public static unsafe ushort* GetString(ATL.CComBSTR* g)	
	{
		return *(ushort**)g;
	}
	
	public static unsafe void Destroy(ATL.CComBSTR* g)	
	{
		SysFreeString(*(ushort**)g);
	}
	
	/// <summary>
	/// A null source leaves the wrapper empty and allocates nothing. Otherwise SysAllocString
	/// copies the characters, and the result is stored before the check, so on failure the slot
	/// already holds null when AtlThrow is called.
	/// </summary>
	[SpecialName]   
	public static unsafe ATL.CComBSTR* Construct(ATL.CComBSTR* g, ushort* pSrc)   
	{
		if (pSrc == null)   
		{
			*(int*)g = 0;
		}
		else   
		{
			ushort* str = SysAllocString(pSrc);
			*(ushort**)g = str;
			if (str == null)   
			{
				AtlThrow(-2147024882);
			}
		}
		return g;
	}
	
	/// <summary>
	/// Stores hr as the exception's first field; the rest of the structure is left untouched.
	/// </summary>
	[SpecialName]   
	public static unsafe ATL.CAtlException* Construct(ATL.CAtlException* g, int hr)   
	{
		*(int*)g = hr;
		return g;
	}
	
	[SpecialName]   
	public static unsafe ATL.aw* Construct(ATL.aw* g)   
	{
		*(int*)g = 0;
		return g;
	}
	
	public static unsafe IMediaDet* GetInterface(ATL.az* g)	
	{
		return *(IMediaDet**)g;
	}
	
	public static unsafe ATL.bb* OperatorArrow(ATL.az* g)	
	{
		return *(ATL.bb**)g;
	}
	
	[SpecialName]   
	[return: MarshalAs(UnmanagedType.U1)]   
	public static unsafe bool IsEqual(ATL.az* g, IMediaDet* pT)   
	{
		return *(int*)g == (nint)pT;
	}
	
	[SpecialName]   
	public static unsafe ATL.ay* Construct(ATL.ay* g)   
	{
		*(int*)g = 0;
		return g;
	}
	
	public static unsafe IEnumPins** GetAddress(ATL.ba* g)	
	{
		return (IEnumPins**)g;
	}
	
	public static unsafe ATL.bc* OperatorArrow(ATL.ba* g)	
	{
		return *(ATL.bc**)g;
	}
	
	public static unsafe ATL.bd* OperatorArrow(ATL.ai* g)	
	{
		return *(ATL.bd**)g;
	}
	
	[SpecialName]   
	public static unsafe ATL.az* Construct(ATL.az* g)   
	{
		*(int*)g = 0;
		return g;
	}
	
	[SpecialName]   
	public static unsafe ATL.ba* Construct(ATL.ba* g)   
	{
		*(int*)g = 0;
		return g;
	}
	
	/// <summary>
	/// Compares all 16 bytes and returns 1 when the GUIDs are identical, otherwise 0. IsEqualGUID
	/// gives the same result, and GuidNotEquals gives the reverse.
	/// </summary>
	[SpecialName]   
	public static unsafe int GuidEquals(_GUID* guidOne, _GUID* guidOther)   
	{
		return memcmp((void*)guidOne, (void*)guidOther, 16u) == 0 ? 1 : 0;
	}
	
	public static unsafe int IsEqualGUID(_GUID* rguid1, _GUID* rguid2)	
	{
		return memcmp((void*)rguid1, (void*)rguid2, 16u) == 0 ? 1 : 0;
	}
	
	/// <summary>
	/// Atomically increments the count stored at offset 4 and returns the new value; for example, a
	/// count of 1 becomes 2 and 2 is returned.
	/// </summary>
	public static unsafe uint AddRef(CErrorReporter* g)
	{
		int count;
		count = InterlockedIncrement((int*)((nint)g + 4));
		return (uint)count;
	}
	
	/// <summary>
	/// Identity conversion that returns the same pointer, with no AddRef and no QueryInterface.
	/// </summary>
	[SpecialName]   
	public static unsafe IAMGraphBuilderCallback* Cast(IAMGraphBuilderCallback* g)   
	{
		return g;
	}
	
	/// <summary>
	/// Increments the count at offset 4 with a plain read-modify-write rather than an interlocked
	/// call, then reads it again to return the new value. Calls on one object therefore should not
	/// overlap across threads.
	/// </summary>
	public static unsafe uint AddRef(GraphBuilderCB* g)
	{
		int count;
		++(*(int*) ((nint)g + 4));
		count = *(int*) ((nint)g + 4);
		return (uint)count;
	}
	
	/// <summary>
	/// Returns 0 for every filter and never reads pFilter.
	/// </summary>
	public static unsafe int IsGraphBuilderDVRTrigger(GraphBuilderCB* g, IBaseFilter* pFilter)
	{
		return 0;
	}
	
	[SpecialName]   
	public static unsafe ATL.bj* Construct(ATL.bj* g)   
	{
		*(int*)g = 0;
		return g;
	}
	
	public static unsafe IPropertyBag** GetAddress(ATL.bk* g)	
	{
		return (IPropertyBag**)g;
	}
	
	public static unsafe ATL.bl* OperatorArrow(ATL.bk* g)	
	{
		return *(ATL.bl**)g;
	}
	
	[SpecialName]   
	public static unsafe ATL.bk* Construct(ATL.bk* g)   
	{
		*(int*)g = 0;
		return g;
	}
	
	[SpecialName]   
	public static unsafe IUnknown* Cast(IUnknown* g)	
	{
		return g;
	}
	
	/// <summary>
	/// Swaps the slot at pp for pNew by passing both through the 32-bit InterlockedExchange, and
	/// returns the previous contents as a pointer. This fits the 4-byte slots used throughout this
	/// class.
	/// </summary>
	public static unsafe void* InterlockedExchangePointer(void** pp, void* pNew)	
	{
		return (void*)InterlockedExchange((int*)pp,(int) pNew);
	}
	
	/// <summary>
	/// Always returns the fixed value 3 and never consults GetACP or GetThreadLocale.
	/// </summary>
	public static uint _AtlGetConversionACP()	
	{
		return 3u;
	}
	
	/// <summary>
	/// Raises a native exception with zero arguments (count 0 and a null array), passing the code
	/// and flags through unchanged.
	/// </summary>
	public static unsafe void _AtlRaiseException(uint dwExceptionCode, uint dwExceptionFlags)	
	{
		RaiseException(dwExceptionCode,dwExceptionFlags,0u,null);
		return;
	}
	
	/// <summary>
	/// Returns 0 on success. If InitializeCriticalSection throws, the native exception code picks
	/// the result. One specific code maps to the same failure value that the string constructors
	/// pass to AtlThrow when allocation fails; every other code maps to a general failure value.
	/// </summary>
	public static unsafe int Init(ATL.CComCriticalSection* plbso)	
	{
		int hr = 0;
		try    
		{
			InitializeCriticalSection((_RTL_CRITICAL_SECTION*)plbso);
		}   
		catch   
		{
			int errorCode;
			if (-1073741801 != Marshal.GetExceptionCode())   
			{
				errorCode = -2147467259;
			}
			else   
			{
				errorCode = -2147024882;
			}
			hr = errorCode;
		}
		return hr;
	}
	
	/// <summary>
	/// Deletes the critical section and always returns 0. Call it only once, and only after a
	/// successful Init.
	/// </summary>
	public static unsafe int Term(ATL.CComCriticalSection* plbso)	
	{
		DeleteCriticalSection((_RTL_CRITICAL_SECTION*)plbso);
		return 0;
	}
	
	/// <summary>
	/// Reads the handle stored at offset 4 of the module structure without validating it.
	/// </summary>
	public static unsafe HINSTANCE__* GetResourceInstance(ATL.CAtlBaseModule* g)   
	{
		return *(HINSTANCE__**)((nint)g+4);
	}
	
	/// <summary>
	/// Duplicates the source BSTR by its byte length, so embedded nulls and odd byte counts survive
	/// the copy. A null source yields an empty wrapper and allocates nothing.
	/// </summary>
	[SpecialName]   
	public static unsafe ATL.CComBSTR* Construct(ATL.CComBSTR* g, ATL.CComBSTR* src)   
	{
		ushort* sysString;
		ushort* srcString = *(ushort**)src;
		if (srcString == null)   
		{
			sysString = null;
		}
		else   
		{
			sysString = SysAllocStringByteLen(*(sbyte**)src, SysStringByteLen(srcString));
		}
		*(ushort**)g = sysString;
		// Tests the source's slot, which holds the same pointer as srcString. The call only throws
		// when the source held a string but the copy came back null.
		if (*(int*)src!=0 && sysString==null)   
		{
			AtlThrow(-2147024882);
		}
		return g;
	}
	
	/// <summary>
	/// Returns a new BSTR with the same bytes; the caller owns it and must free it with
	/// SysFreeString. An empty wrapper returns null without allocating.
	/// </summary>
	public static unsafe ushort* Copy(ATL.CComBSTR* g)	
	{
		ushort* str = *(ushort**)g;
		if (str == null)   
		{
			return null;
		}
		return SysAllocStringByteLen(*(sbyte**)g, SysStringByteLen(str));
	}
	
	/// <summary>
	/// True only for a null pointer. A zero-length string allocated by SysAllocString is not null
	/// here.
	/// </summary>
	[return: MarshalAs(UnmanagedType.U1)]   
	public static unsafe bool IsNull(ATL.CComBSTR* g)	
	{
		return *(int*)g==0;
	}
	
	/// <summary>
	/// Clears the type tag so VariantCopy has no old contents to release, then copies. If
	/// VariantCopy fails, the tag is set to 10 and the failing HRESULT is written at offset 8, so
	/// the variant carries the error code instead of a value.
	/// </summary>
	[SpecialName]   
	public static unsafe ATL.CComVariant* Construct(ATL.CComVariant* g, ATL.CComVariant* varSrc)   
	{
		int hr;
		*(short*)g = (short)0;
		hr = VariantCopy((tagVARIANT*)g,(tagVARIANT*)varSrc);
		if (hr<0)   
		{
			*(short*)g = (short)10;
			*(int*)((nint)g+8) = hr;
		}
		return g;
	}
	
	/// <summary>
	/// Returns VariantCopy's code directly and, unlike CopyOrAttach, records nothing in the variant
	/// when the copy fails.
	/// </summary>
	public static unsafe int Copy(ATL.CComVariant* g, tagVARIANT* pSrc)	
	{
		int hr;
		hr = VariantCopy((tagVARIANT*)g,pSrc);
		return hr;
	}
	
	/// <summary>
	/// On failure, records the error in the variant the same way the copy constructor does. Nothing
	/// is returned, so callers check the tag instead.
	/// </summary>
	public static unsafe void CopyOrAttach(ATL.CComVariant* g, tagVARIANT* pSrc)	
	{
		int hr;
		hr = VariantCopy((tagVARIANT*)g,pSrc);
		if (hr<0)   
		{
			*(short*)g = (short)10;
			*(int*)((nint)g+8) = hr;
		}
		return;
	}
	
	/// <summary>
	/// Move constructor: takes the handle out of h and zeroes h, so exactly one wrapper holds it
	/// afterwards.
	/// </summary>
	[SpecialName]   
	public static unsafe ATL.CHandle* Construct(ATL.CHandle* g, ATL.CHandle* h)   
	{
		*(int*)g = 0;
		void* handle = *(void**)h;
		*(int*)h = 0;
		*(void**)g = handle;
		return g;
	}
	
	/// <summary>
	/// Stores h without checking or closing any handle already held. Use it on an empty wrapper or
	/// after a Detach.
	/// </summary>
	public static unsafe void Attach(ATL.CHandle* g, void* h)	
	{
		*(void**)g = h;
	}
	
	/// <summary>
	/// Returns the handle and empties the wrapper, which moves ownership to the caller.
	/// </summary>
	public static unsafe void* Detach(ATL.CHandle* g)	
	{
		void* handle = *(void**)g;
		*(int*)g = 0;
		return handle;
	}
	
	/// <summary>
	/// Frees the buffer whose pointer sits at offset 32 of the module structure, then zeroes that
	/// pointer and the ints at offsets 36 and 40. This is the same three-field reset that RemoveAll
	/// performs. The pointer is zeroed after the free, so a second call frees nothing.
	/// </summary>
	public static unsafe void AtlWinModuleTerm(ATL._ATL_WIN_MODULE70* g)	
	{
		ATL._ATL_WIN_MODULE70* ptr;
		ptr = (ATL._ATL_WIN_MODULE70*)((nint)g+32);
		void* data = *(void**)ptr;
		if (data!=null)   
		{
			free(data);
			*(int*)ptr = 0;
		}
		*(int*)((nint)ptr+4) = 0;
		*(int*)((nint)ptr+8) = 0;
		return;
	}
	
	/// <summary>
	/// Moves the key handle from key into the new wrapper and zeroes key, the same ownership
	/// transfer as the CHandle constructor.
	/// </summary>
	[SpecialName]   
	public static unsafe ATL.CRegKey* Construct(ATL.CRegKey* g, ATL.CRegKey* key)   
	{
		*(int*)g = 0;
		HKEY__* hKey = *(HKEY__**)key;
		*(int*)key = 0;
		*(HKEY__**)g = hKey;
		return g;
	}
	
	/// <summary>
	/// Returns the key handle and empties the wrapper; the caller becomes responsible for the
	/// handle.
	/// </summary>
	public static unsafe HKEY__* Detach(ATL.CRegKey* g)	
	{
		HKEY__* hKey;
		hKey = *(HKEY__**)g;
		*(int*)g = 0;
		return hKey;
	}
	
	/// <summary>
	/// Overwrites the slot without checking or closing any key already held.
	/// </summary>
	public static unsafe void Attach(ATL.CRegKey* g, HKEY__* hKey)	
	{
		*(HKEY__**)g = hKey;
		return;
	}
	
	/// <summary>
	/// Returns a failure code when the pointer is null or its first int is not 44. Otherwise it
	/// zeroes the int at offset 28 and initializes the critical section at offset 4, returning
	/// Init's result.
	/// </summary>
	public static unsafe int AtlWinModuleInit(ATL._ATL_WIN_MODULE70* pWinModule)	
	{
		int hr;
		if (pWinModule==null)   
		{
			hr = -2147024809;
		}
		else   
		{
			if (*(int*)pWinModule!=44)   
			{
				hr = -2147024809;
			}
			else   
			{
				*(int*)((nint)pWinModule+28) = 0;
				hr = Init((ATL.CComCriticalSection*)((nint)pWinModule+4));
			}
		}
		return hr;
	}
	
	/// <summary>
	/// Zeroes all three fields: the buffer pointer at offset 0, the element count at offset 4 (read
	/// by GetSize and GetAt), and a further int at offset 8.
	/// </summary>
	[SpecialName]   
	public static unsafe ATL.dh* Construct(ATL.dh* g)   
	{
		*(int*)g = 0;
		*(int*)((nint)g+4) = 0;
		*(int*)((nint)g+8) = 0;
		return g;
	}
	
	/// <summary>
	/// Frees the buffer if one is present and resets both ints. Because the pointer is zeroed,
	/// calling it again on an empty array frees nothing. Destroy below performs the identical
	/// steps.
	/// </summary>
	public static unsafe void RemoveAll(ATL.dh* g)	
	{
		void* data = *(void**)g;
		if (data != null)   
		{
			free(data);
			*(int*)g = 0;
		}
		*(int*)((nint)g+4) = 0;
		*(int*)((nint)g+8) = 0;
	}
	
	/// <summary>
	/// Returns the element count that GetAt uses as its upper bound.
	/// </summary>
	public static unsafe int GetSize(ATL.dh* g)	
	{
		return *(int*)((nint)g+4);
	}
	
	public static unsafe void Destroy(ATL.dh* g)	
	{
		void* data = *(void**)g;
		if (data != null)   
		{
			free(data);
			*(int*)g = 0;
		}
		*(int*)((nint)g+4) = 0;
		*(int*)((nint)g+8) = 0;
	}
	
	/// <summary>
	/// Valid indexes run from 0 to count minus 1. With a count of 3, index 2 returns a pointer to
	/// element 2 inside the buffer (not a copy), while index 3 or -1 raises a native exception. The
	/// null return after the raise is reached only if RaiseException returns.
	/// </summary>
	public static unsafe ushort* GetAt(ATL.dh* g, int nIndex)	
	{
		if (nIndex >= 0 && nIndex < *(int*)((nint)g+4))   
		{
			return *(ushort**)g + nIndex;
		}
		RaiseException(3221225612u, 1u, 0u, null);
		return null;
	}
	
	[SpecialName]   
	public static unsafe IAMErrorLog* Cast(IAMErrorLog* g)   
	{
		return g;
	}
	
	/// <summary>
	/// Hands out the slot's address so an out-parameter call can fill it, and releases nothing
	/// already held.
	/// </summary>
	public static unsafe IGraphBuilder** GetAddress(ATL.af* g)	
	{
		return (IGraphBuilder**)g;
	}
	
	public static unsafe IObjectWithSite* GetInterface(ATL.fb* g)	
	{
		return *(IObjectWithSite**)g;
	}
	
	public static unsafe ATL.fn* OperatorArrow(ATL.fb* g)	
	{
		return *(ATL.fn**)g;
	}
	
	public static unsafe ICaptureGraphBuilder2* GetInterface(ATL.ag* g)	
	{
		return *(ICaptureGraphBuilder2**)g;
	}
	
	public static unsafe ICaptureGraphBuilder2** GetAddress(ATL.ag* g)	
	{
		return (ICaptureGraphBuilder2**)g;
	}
	
	[SpecialName]   
	[return: MarshalAs(UnmanagedType.U1)]   
	public static unsafe bool IsEqual(ATL.ak* g, IMediaEvent* pT)   
	{
		return *(int*)g == (nint)pT;
	}
	
	public static unsafe IMediaSeeking* GetInterface(ATL.fc* g)	
	{
		return *(IMediaSeeking**)g;
	}
	
	[SpecialName]   
	[return: MarshalAs(UnmanagedType.U1)]   
	public static unsafe bool IsEqual(ATL.fc* g, IMediaSeeking* pT)   
	{
		return *(int*)g == (nint)pT;
	}
	
	[SpecialName]   
	public static unsafe ATL.eg* Construct(ATL.eg* g)   
	{
		*(int*)g = 0;
		return g;
	}
	
	public static unsafe IAMTimelineObj* GetInterface(ATL.fd* g)	
	{
		return *(IAMTimelineObj**)g;
	}
	
	public static unsafe IAMTimelineObj** GetAddress(ATL.fd* g)	
	{
		return (IAMTimelineObj**)g;
	}
	
	public static unsafe ATL.fo* OperatorArrow(ATL.fd* g)	
	{
		return *(ATL.fo**)g;
	}
	
	[SpecialName]   
	public static unsafe ATL.el* Construct(ATL.el* g)   
	{
		*(int*)g = 0;
		return g;
	}
	
	public static unsafe IAMTimelineGroup* GetInterface(ATL.fe* g)	
	{
		return *(IAMTimelineGroup**)g;
	}
	
	public static unsafe IAMTimelineGroup** GetAddress(ATL.fe* g)	
	{
		return (IAMTimelineGroup**)g;
	}
	
	public static unsafe ATL.fp* OperatorArrow(ATL.fe* g)	
	{
		return *(ATL.fp**)g;
	}
	
	[SpecialName]   
	[return: MarshalAs(UnmanagedType.U1)]   
	public static unsafe bool IsEqual(ATL.fe* g, IAMTimelineGroup* pT)   
	{
		return *(int*)g == (nint)pT;
	}
	
	[SpecialName]   
	public static unsafe ATL.em* Construct(ATL.em* g)   
	{
		*(int*)g = 0;
		return g;
	}
	
	public static unsafe IAMTimelineComp** GetAddress(ATL.ff* g)	
	{
		return (IAMTimelineComp**)g;
	}
	
	public static unsafe ATL.fq* OperatorArrow(ATL.ff* g)	
	{
		return *(ATL.fq**)g;
	}
	
	public static unsafe IAMTimelineTrack* GetInterface(ATL.fg* g)	
	{
		return *(IAMTimelineTrack**)g;
	}
	
	public static unsafe ATL.fr* OperatorArrow(ATL.fg* g)	
	{
		return *(ATL.fr**)g;
	}
	
	/// <summary>
	/// True when no pointer is stored, which is the same test as IsEqual with a null argument.
	/// </summary>
	[return: MarshalAs(UnmanagedType.U1)]   
	public static unsafe bool IsNull(ATL.fg* g)	
	{
		return *(int*)g == 0;
	}
	
	[SpecialName]   
	[return: MarshalAs(UnmanagedType.U1)]   
	public static unsafe bool IsEqual(ATL.fg* g, IAMTimelineTrack* pT)   
	{
		return *(int*)g == (nint)pT;
	}
	
	[SpecialName]   
	public static unsafe ATL.eo* Construct(ATL.eo* g)   
	{
		*(int*)g = 0;
		return g;
	}
	
	public static unsafe IAMTimelineSrc* GetInterface(ATL.fh* g)	
	{
		return *(IAMTimelineSrc**)g;
	}
	
	public static unsafe IAMTimelineSrc** GetAddress(ATL.fh* g)	
	{
		return (IAMTimelineSrc**)g;
	}
	
	public static unsafe ATL.fs* OperatorArrow(ATL.fh* g)	
	{
		return *(ATL.fs**)g;
	}
	
	[return: MarshalAs(UnmanagedType.U1)]   
	public static unsafe bool IsNull(ATL.fh* g)	
	{
		return *(int*)g == 0;
	}
	
	[SpecialName]   
	[return: MarshalAs(UnmanagedType.U1)]   
	public static unsafe bool IsEqual(ATL.fh* g, IAMTimelineSrc* pT)   
	{
		return *(int*)g == (nint)pT;
	}
	
	public static unsafe IAMSetErrorLog* GetInterface(ATL.fi* g)	
	{
		return *(IAMSetErrorLog**)g;
	}
	
	public static unsafe ATL.ft* OperatorArrow(ATL.fi* g)	
	{
		return *(ATL.ft**)g;
	}
	
	[SpecialName]   
	public static unsafe ATL.er* Construct(ATL.er* g)   
	{
		*(int*)g = 0;
		return g;
	}
	
	public static unsafe IAMTimeline* GetInterface(ATL.fj* g)	
	{
		return *(IAMTimeline**)g;
	}
	
	public static unsafe IAMTimeline** GetAddress(ATL.fj* g)	
	{
		return (IAMTimeline**)g;
	}
	
	[SpecialName]   
	public static unsafe ATL.ev* Construct(ATL.ev* g)   
	{
		*(int*)g = 0;
		return g;
	}
	
	public static unsafe IRenderEngine* GetInterface(ATL.fk* g)	
	{
		return *(IRenderEngine**)g;
	}
	
	public static unsafe ATL.fu* OperatorArrow(ATL.fl* g)	
	{
		return *(ATL.fu**)g;
	}
	
	[SpecialName]   
	[return: MarshalAs(UnmanagedType.U1)]   
	public static unsafe bool IsEqual(ATL.fl* g, ISmartRenderEngine* pT)   
	{
		return *(int*)g == (nint)pT;
	}
	
	public static unsafe ATL.fv* OperatorArrow(ATL.fm* g)	
	{
		return *(ATL.fv**)g;
	}
	
	[SpecialName]   
	[return: MarshalAs(UnmanagedType.U1)]   
	public static unsafe bool IsEqual(ATL.fm* g, IAMStreamConfig* pT)   
	{
		return *(int*)g == (nint)pT;
	}
	
	[SpecialName]   
	public static unsafe ATL.dz* Construct(ATL.dz* g)   
	{
		*(int*)g = 0;
		return g;
	}
	
	[SpecialName]   
	public static unsafe ATL.ee* Construct(ATL.ee* g)   
	{
		*(int*)g = 0;
		return g;
	}
	
	[SpecialName]   
	public static unsafe ATL.fd* Construct(ATL.fd* g)   
	{
		*(int*)g = 0;
		return g;
	}
	
	[SpecialName]   
	public static unsafe ATL.fe* Construct(ATL.fe* g)   
	{
		*(int*)g = 0;
		return g;
	}
	
	[SpecialName]   
	public static unsafe ATL.ff* Construct(ATL.ff* g)   
	{
		*(int*)g = 0;
		return g;
	}
	
	[SpecialName]   
	public static unsafe ATL.en* Construct(ATL.en* g)   
	{
		*(int*)g = 0;
		return g;
	}
	
	[SpecialName]   
	public static unsafe ATL.fh* Construct(ATL.fh* g)   
	{
		*(int*)g = 0;
		return g;
	}
	
	[SpecialName]   
	public static unsafe ATL.eq* Construct(ATL.eq* g)   
	{
		*(int*)g = 0;
		return g;
	}
	
	[SpecialName]   
	public static unsafe ATL.fj* Construct(ATL.fj* g)   
	{
		*(int*)g = 0;
		return g;
	}
	
	[SpecialName]   
	public static unsafe ATL.fk* Construct(ATL.fk* g)   
	{
		*(int*)g = 0;
		return g;
	}
	
	[SpecialName]   
	public static unsafe ATL.ex* Construct(ATL.ex* g)   
	{
		*(int*)g = 0;
		return g;
	}
	
	[SpecialName]   
	public static unsafe ATL.fa* Construct(ATL.fa* g)   
	{
		*(int*)g = 0;
		return g;
	}
	
	[SpecialName]   
	public static unsafe ATL.fb* Construct(ATL.fb* g)   
	{
		*(int*)g = 0;
		return g;
	}
	
	[SpecialName]   
	public static unsafe ATL.fc* Construct(ATL.fc* g)   
	{
		*(int*)g = 0;
		return g;
	}
	
	[SpecialName]   
	public static unsafe ATL.fg* Construct(ATL.fg* g)   
	{
		*(int*)g = 0;
		return g;
	}
	
	[SpecialName]   
	public static unsafe ATL.fi* Construct(ATL.fi* g)   
	{
		*(int*)g = 0;
		return g;
	}
	
	[SpecialName]   
	public static unsafe ATL.fl* Construct(ATL.fl* g)   
	{
		*(int*)g = 0;
		return g;
	}
	
	[SpecialName]   
	public static unsafe ATL.fm* Construct(ATL.fm* g)   
	{
		*(int*)g = 0;
		return g;
	}
	
	/// <summary>
	/// Returns 1 when any of the 16 bytes differ and 0 when the GUIDs are identical, the reverse of
	/// GuidEquals.
	/// </summary>
	[SpecialName]   
	public static unsafe int GuidNotEquals(_GUID* guidOne, _GUID* guidOther)   
	{
		int result;
		if (memcmp((void*)guidOne, (void*)guidOther, 16u) == 0)   
		{
			result = 0;
		}
		else   
		{
			result = 1;
		}
		return result;
	}
	
	public static unsafe ATL.gt* OperatorArrow(ATL.r* g)	
	{
		return *(ATL.gt**)g;
	}
	
	[SpecialName]   
	public static unsafe ATL.fw* Construct(ATL.fw* g)   
	{
		*(int*)g = 0;
		return g;
	}
	
	public static unsafe ATL.gu* OperatorArrow(ATL.gl* g)	
	{
		return *(ATL.gu**)g;
	}
	
	/// <summary>
	/// nNull is ignored; the slot is zeroed just as in the parameterless constructors.
	/// Construct(gm, int) below behaves the same way.
	/// </summary>
	[SpecialName]   
	public static unsafe ATL.fx* Construct(ATL.fx* g, int nNull)   
	{
		*(int*)g = 0;
		return g;
	}
	
	public static unsafe IEnumMoniker** GetAddress(ATL.gm* g)	
	{
		return (IEnumMoniker**)g;
	}
	
	public static unsafe ATL.gv* OperatorArrow(ATL.gm* g)	
	{
		return *(ATL.gv**)g;
	}
	
	[SpecialName]   
	public static unsafe ATL.fy* Construct(ATL.fy* g)   
	{
		*(int*)g = 0;
		return g;
	}
	
	public static unsafe IMoniker** GetAddress(ATL.gn* g)	
	{
		return (IMoniker**)g;
	}
	
	public static unsafe ATL.gw* OperatorArrow(ATL.gn* g)	
	{
		return *(ATL.gw**)g;
	}
	
	[SpecialName]   
	public static unsafe ATL.fz* Construct(ATL.fz* g)   
	{
		*(int*)g = 0;
		return g;
	}
	
	public static unsafe IEnumMediaTypes** GetAddress(ATL.go* g)	
	{
		return (IEnumMediaTypes**)g;
	}
	
	public static unsafe ATL.gx* OperatorArrow(ATL.go* g)	
	{
		return *(ATL.gx**)g;
	}
	
	[SpecialName]   
	public static unsafe ATL.gc* Construct(ATL.gc* g)   
	{
		*(int*)g = 0;
		return g;
	}
	
	public static unsafe IEnumFilters** GetAddress(ATL.gp* g)	
	{
		return (IEnumFilters**)g;
	}
	
	public static unsafe ATL.gy* OperatorArrow(ATL.gp* g)	
	{
		return *(ATL.gy**)g;
	}
	
	public static unsafe ATL.gz* OperatorArrow(ATL.gq* g)	
	{
		return *(ATL.gz**)g;
	}
	
	[SpecialName]   
	[return: MarshalAs(UnmanagedType.U1)]   
	public static unsafe bool IsEqual(ATL.gq* g, IConfigAviMux* pT)   
	{
		return *(int*)g == (nint)pT;
	}
	
	public static unsafe ATL.ha* OperatorArrow(ATL.gr* g)	
	{
		return *(ATL.ha**)g;
	}
	
	[SpecialName]   
	[return: MarshalAs(UnmanagedType.U1)]   
	public static unsafe bool IsEqual(ATL.gr* g, IConfigInterleaving* pT)   
	{
		return *(int*)g == (nint)pT;
	}
	
	public static unsafe ATL.hb* OperatorArrow(ATL.gs* g)	
	{
		return *(ATL.hb**)g;
	}
	
	[SpecialName]   
	[return: MarshalAs(UnmanagedType.U1)]   
	public static unsafe bool IsEqual(ATL.gs* g, IAMVfwCompressDialogs* pT)   
	{
		return *(int*)g == (nint)pT;
	}
	
	[SpecialName]   
	public static unsafe ATL.gl* Construct(ATL.gl* g)   
	{
		*(int*)g = 0;
		return g;
	}
	
	[SpecialName]   
	public static unsafe ATL.gm* Construct(ATL.gm* g, int nNull)   
	{
		*(int*)g = 0;
		return g;
	}
	
	[SpecialName]   
	public static unsafe ATL.gn* Construct(ATL.gn* g)   
	{
		*(int*)g = 0;
		return g;
	}
	
	[SpecialName]   
	public static unsafe ATL.go* Construct(ATL.go* g)   
	{
		*(int*)g = 0;
		return g;
	}
	
	[SpecialName]   
	public static unsafe ATL.gp* Construct(ATL.gp* g)   
	{
		*(int*)g = 0;
		return g;
	}
	
	[SpecialName]   
	public static unsafe ATL.gg* Construct(ATL.gg* g)   
	{
		*(int*)g = 0;
		return g;
	}
	
	[SpecialName]   
	public static unsafe ATL.gh* Construct(ATL.gh* g)   
	{
		*(int*)g = 0;
		return g;
	}
	
	[SpecialName]   
	public static unsafe ATL.gj* Construct(ATL.gj* g)   
	{
		*(int*)g = 0;
		return g;
	}
	
	[SpecialName]   
	public static unsafe ATL.gq* Construct(ATL.gq* g)   
	{
		*(int*)g = 0;
		return g;
	}
	
	[SpecialName]   
	public static unsafe ATL.gr* Construct(ATL.gr* g)   
	{
		*(int*)g = 0;
		return g;
	}
	
	[SpecialName]   
	public static unsafe ATL.gs* Construct(ATL.gs* g)   
	{
		*(int*)g = 0;
		return g;
	}
	
	/// <summary>
	/// A null source leaves the wrapper empty. Otherwise A2WBSTR produces a new BSTR that is stored
	/// before the check, and a null result leads to AtlThrow. The zeroing after the if block runs
	/// for a null source, or if AtlThrow returns.
	/// </summary>
	[SpecialName]   
	public static unsafe ATL.CComBSTR* Construct(ATL.CComBSTR* g, sbyte* pSrc)   
	{
		if (pSrc != null)   
		{
			ushort* str = A2WBSTR(pSrc, -1);
			*(ushort**)g = str;
			if (str != null)   
			{
				return g;
			}
			AtlThrow(-2147024882);
		}
		*(int*)g = 0;
		return g;
	}
	
	[SpecialName]   
	public static unsafe ATL._ATL_SAFE_ALLOCA_IMPL.bq* Construct(ATL._ATL_SAFE_ALLOCA_IMPL.bq* g)   
	{
		*(int*)g = 0;
		return g;
	}
	
	/// <summary>
	/// Passes p to the C runtime free. Use it only for blocks obtained from malloc.
	/// </summary>
	public static unsafe void Free(void* p)	
	{
		free(p);
		return;
	}
	
	/// <summary>
	/// Formats into pszDest and reserves one slot for the terminator. For example, with cchDest 10,
	/// _vsnwprintf may write at most 9 characters and index 9 is kept for the 0. A cchDest of 0
	/// returns a failure code without touching the buffer.
	/// </summary>
	public static unsafe int StringVPrintfWorkerW(ushort* pszDest, uint cchDest, ushort* pszFormat, sbyte* argList)	
	{
		uint nCount;
		int nRet;
		int hr = 0;
		if (cchDest==0)   
		{
			hr = -2147024809;
		}
		else
		{
			nCount = cchDest-1;
			nRet = _vsnwprintf(pszDest,nCount,pszFormat,argList);
			// A negative return, or one above nCount, means the output was cut off. The last slot
			// is then set to 0 and a distinct failure code is returned, so the caller receives the
			// truncated, terminated text along with the error.
			if (nRet < 0 || (uint) nRet>nCount)   
			{
				pszDest[nCount] = 0;
				hr = -2147024774;
			}
			else
			{
				// When exactly nCount characters fit, _vsnwprintf writes no terminator, so one is
				// added at index nCount. Shorter output is already terminated by _vsnwprintf.
				if (nRet==(int)nCount)   
				{
					pszDest[nCount] = 0;
				}
			}
		}
		return hr;
	}
}
