/*
 * Provides start-up and shutdown bookkeeping for a C++ module, plus native entry points and field
 * readers for a PDF rendering library. Start-up runs through InitializeModule. It stores a failure
 * message in a GCHandle kept inside a b.LanguageSupport block, raises aw and then calls cu.
 * OnDomainUnload and CleanupOnFailure later lower aw and call cx when it reaches zero. The
 * exit-list initialisers allocate unmanaged blocks and keep their encoded pointers in static
 * fields. The remaining helpers read fixed byte offsets of native bitmap, catalog and page
 * structures and tear down native PDFDoc objects.
 */
using System;
using System.Diagnostics;
using System.Runtime.CompilerServices;
using System.Runtime.ConstrainedExecution;
using System.Runtime.InteropServices;
using System.Security;
using System.Threading;

internal partial class Module1
{
	/// <summary>
	/// Set to 1 by the first OnDomainUnload that passes its check; the Interlocked.Exchange there
	/// lets only one caller do the unload work.
	/// </summary>
	[FixedAddressValueType]
	internal static int uninitializedFlag;

	/// <summary>
	/// Each of the four phase states is set back to kBegin by its own Reset method.
	/// </summary>
	[FixedAddressValueType]
	internal static b.Progress.State phaseOneState;

	/// <summary>
	/// Cleared by ResetStartupFlag; GetStartupFlag reads au, not this field.
	/// </summary>
	[FixedAddressValueType]
	internal static bool startupFlag;

	[FixedAddressValueType]
	internal static b.Progress.State phaseTwoState;

	/// <summary>
	/// OnDomainUnload does nothing while this is 0, and ResetInitializedFlag returns it to 0.
	/// </summary>
	[FixedAddressValueType]
	internal static int initializedFlag;

	[FixedAddressValueType]
	internal static b.Progress.State phaseThreeState;

	[FixedAddressValueType]
	internal static b.Progress.State phaseFourState;

	/// <summary>
	/// Set to 32 by _initatexit_app_domain together with the begin and end pointers below.
	/// </summary>
	[FixedAddressValueType]
	internal static uint __exit_list_size_app_domain;

	[FixedAddressValueType]
	internal static b.j rootHandle;

	/// <summary>
	/// Holds the start of the unmanaged block from _initatexit_app_domain in the encoded form
	/// returned by _encode_pointer, not the raw AllocHGlobal address.
	/// </summary>
	[FixedAddressValueType]
	internal static unsafe delegate*<void>* __onexitbegin_app_domain;

	[FixedAddressValueType]
	internal static unsafe delegate*<void>* __onexitend_app_domain;

	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	public static extern unsafe void* _getFiberPtrId();

	[DllImport("", CallingConvention = CallingConvention.Cdecl, SetLastError = true, EntryPoint = "")]
	[MethodImpl(MethodImplOptions.Unmanaged)]
	[SuppressUnmanagedCodeSecurity]
	public static extern void _amsg_exit(int code);

	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	public static extern void __security_init_cookie();

	[DllImport("", CallingConvention = CallingConvention.StdCall, SetLastError = true, EntryPoint = "")]
	[MethodImpl(MethodImplOptions.Unmanaged)]
	[SuppressUnmanagedCodeSecurity]
	public static extern void Sleep(uint milliseconds);

	/// <summary>
	/// InitializeModule uses this to raise the load failure with the stored message and the caught
	/// exception, or with null.
	/// </summary>
	[SuppressUnmanagedCodeSecurity]
	[DllImport("", CallingConvention = CallingConvention.Cdecl, SetLastError = true, EntryPoint = "")]
	[MethodImpl(MethodImplOptions.Unmanaged)]
	public static extern void ThrowModuleLoadException(string text, Exception bstrHandle);

	[DllImport("", CallingConvention = CallingConvention.Cdecl, SetLastError = true, EntryPoint = "")]
	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.Unmanaged)]
	public static extern void ThrowModuleLoadException(string text);

	[DllImport("", CallingConvention = CallingConvention.Cdecl, SetLastError = true, EntryPoint = "")]
	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.Unmanaged)]
	public static extern void ReportModuleLoadFailure();

	[SuppressUnmanagedCodeSecurity]
	[DllImport("", CallingConvention = CallingConvention.Cdecl, SetLastError = true, EntryPoint = "")]
	[MethodImpl(MethodImplOptions.Unmanaged)]
	public static extern void ThrowCleanupException(Exception e, Exception cause);

	[DllImport("", CallingConvention = CallingConvention.Cdecl, SetLastError = true, EntryPoint = "")]
	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.Unmanaged)]
	public static extern void RegisterModuleUninitializer(EventHandler e);

	[DllImport("", CallingConvention = CallingConvention.Cdecl, SetLastError = true, EntryPoint = "")]
	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.Unmanaged)]
	public static extern void _cexit();

	[DllImport("", CallingConvention = CallingConvention.Cdecl, SetLastError = true, EntryPoint = "")]
	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.Unmanaged)]
	public static extern unsafe void* _encode_pointer(void* ptr);

	[DllImport("", CallingConvention = CallingConvention.Cdecl, SetLastError = true, EntryPoint = "")]
	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.Unmanaged)]
	public static extern unsafe void* _decode_pointer(void* ptr);

	[DllImport("", CallingConvention = CallingConvention.Cdecl, SetLastError = true, EntryPoint = "")]
	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.Unmanaged)]
	public static extern unsafe void* _encoded_null();

	[DllImport("", CallingConvention = CallingConvention.Cdecl, SetLastError = true, EntryPoint = "")]
	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.Unmanaged)]
	public static extern unsafe int __FrameUnwindFilter(_EXCEPTION_POINTERS* ep);

	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	public static extern unsafe void delete(void* mem);

	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	public static extern unsafe void* @new(uint itemSizeInBytes);

	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	public static extern unsafe void PDFDoc_Destructor(PDFDoc* thisObject);

	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	public static extern unsafe SplashBitmap* SplashOutputDev_GetBitmap(SplashOutputDev* thisObject);

	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	public static extern unsafe DisplayModel* DisplayModel_CreateFromPdfDoc(PDFDoc* outDoc, SplashOutputDev* outputDev, RectDSize pageSize, int iDPI, int iRotate, DisplayMode displayMode, int iFirstPage);

	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	public static extern unsafe SplashOutputDev* SplashOutputDev_Construct(SplashOutputDev* thisObject, SplashColorMode colorMode, int bitmapRowPad, int bitmapTopDown, byte* paperColor, int bitmapTopDown2, int bitmapTopDown3);

	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	public static extern void InitRenderer();

	/// <summary>
	/// One overload builds the document from file-name and password strings. The other builds it
	/// from an in-memory buffer of a given length, which is the one LoadPDF uses.
	/// </summary>
	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	public static extern unsafe PDFDoc* PDFDoc_Construct(PDFDoc* thisObject, GooString* fileName, GooString* bstrOwnerPassword, GooString* stUserPassword, void* xref);

	[DllImport("", CallingConvention = CallingConvention.Cdecl, SetLastError = true, EntryPoint = "")]
	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.Unmanaged)]
	public static extern unsafe void __CxxUnregisterExceptionObject(void* exceptionObject, int rethrow);

	[DllImport("", CallingConvention = CallingConvention.Cdecl, SetLastError = true, EntryPoint = "")]
	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.Unmanaged)]
	public static extern int __CxxQueryExceptionSize();

	[DllImport("", CallingConvention = CallingConvention.Cdecl, SetLastError = true, EntryPoint = "")]
	[MethodImpl(MethodImplOptions.Unmanaged)]
	[SuppressUnmanagedCodeSecurity]
	public static extern unsafe int __CxxDetectRethrow(void* exceptionObject);

	[MethodImpl(MethodImplOptions.Unmanaged)]
	[DllImport("", CallingConvention = CallingConvention.Cdecl, SetLastError = true, EntryPoint = "")]
	[SuppressUnmanagedCodeSecurity]
	public static extern unsafe int __CxxRegisterExceptionObject(void* exceptionObject, void* registrationCookie);

	[SuppressUnmanagedCodeSecurity]
	[DllImport("", CallingConvention = CallingConvention.Cdecl, SetLastError = true, EntryPoint = "")]
	[MethodImpl(MethodImplOptions.Unmanaged)]
	public static extern unsafe int __CxxExceptionFilter(void* ep, void* registrationCookie, int frameCookie, void* pExceptionObject);

	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	public static extern unsafe PDFDoc* PDFDoc_Construct(PDFDoc* thisObject, byte* buffer, int length);

	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	public static extern unsafe GooString* GooString_Construct(GooString* thisObject, sbyte* chars);

	[return: MarshalAs(UnmanagedType.U1)]
	internal static bool IsInDllMain()
	{
		// uint.MaxValue is the one value treated as outside DllMain; any other reason, 0 and 1
		// included, returns true.
		if (__native_dllmain_reason != uint.MaxValue)
		{
			return true;
		}
		return false;
	}

	[return: MarshalAs(UnmanagedType.U1)]
	internal static bool IsInProcessAttach()
	{
		// 1 is the Windows process-attach reason code.
		if (__native_dllmain_reason != 1U)
		{
			return false;
		}
		return true;
	}

	[return: MarshalAs(UnmanagedType.U1)]
	internal static bool IsInProcessDetach()
	{
		// 0 is the Windows process-detach reason code.
		if (__native_dllmain_reason != 0U)
		{
			return false;
		}
		return true;
	}

	[return: MarshalAs(UnmanagedType.U1)]
	internal static bool IsInVcclrit()
	{
		if (__native_vcclrit_reason != uint.MaxValue)
		{
			return true;
		}
		return false;
	}

	[return: MarshalAs(UnmanagedType.U1)]
	internal static bool IsUnsafeInitState()
	{
		// Returns false only when __native_vcclrit_reason is uint.MaxValue and
		// __native_dllmain_reason is 0 or 1. For example, reason 2 with vcclrit unset reaches the
		// last test and returns true.
		if (__native_dllmain_reason == uint.MaxValue)
		{
			return true;
		}
		if (__native_vcclrit_reason != uint.MaxValue)
		{
			return true;
		}
		if ((__native_dllmain_reason != 1U) && (__native_dllmain_reason != 0U))
		{
			return true;
		}
		return false;
	}

	/// <summary>
	/// Ignores cookie and always returns 0.
	/// </summary>
	internal unsafe static int NoOpCallback(void* cookie)
	{
		GC.KeepAlive(int.MaxValue);
		return 0;
	}

	[return: MarshalAs(UnmanagedType.U1)]
	internal static bool IsInitializationRequired()
	{
		// True when cc() holds and at is clear, or when cd() holds, av is clear and the start-up
		// state is still uninitialized. ExitCallback clears at and av, so this can report true
		// again after it runs.
		if ((cc() && !at) || (cd() && !av && __native_startup_state == __enative_startup_state.__uninitialized__))
		{
			return true;
		}
		return false;
	}

	[return: MarshalAs(UnmanagedType.U1)]
	internal static bool GetStartupFlag()
	{
		return au;
	}

	internal static void ResetInitializedFlag()
	{
		Module1.initializedFlag = 0;
	}

	internal static void ResetUninitializedFlag()
	{
		Module1.uninitializedFlag = 0;
	}

	internal static void ResetStartupFlag()
	{
		Module1.startupFlag = false;
	}

	internal static void ResetPhaseThreeState()
	{
		Module1.phaseThreeState = b.Progress.State.kBegin;
	}

	internal static void ResetPhaseTwoState()
	{
		Module1.phaseTwoState = b.Progress.State.kBegin;
	}

	internal static void ResetPhaseFourState()
	{
		Module1.phaseFourState = b.Progress.State.kBegin;
	}

	internal static void ResetPhaseOneState()
	{
		Module1.phaseOneState = b.Progress.State.kBegin;
	}

	internal static unsafe void InitializeDefaultAppDomain(b.LanguageSupport* i)
	{
		// Records the failure message in the handle before cg runs, replacing whatever message was
		// stored before.
		Module1.SetHandleTarget((e*)i, "The C++ module failed to load while attempting to initialize the default appdomain.\n");
		Module1.cg();
	}

	[DebuggerStepThrough]
	internal static unsafe void RegisterUnloadHandler(b.LanguageSupport* i)
	{
		Module1.SetHandleTarget((e*)i, "The C++ module failed to load during registration for the unload events.\n");
		// The message is set first so that a failure during registration can be reported with this
		// text.
		Module1.RegisterModuleUninitializer(new EventHandler(Module1.OnDomainUnload));
	}

	internal static void InvokeAppExitCallback()
	{
		_app_exit_callback();
	}

	internal static unsafe int ExitCallback(void* cookie)
	{
		// Clearing at and av lets IsInitializationRequired report true again. _cexit and the reset
		// to uninitialized happen only while be is set, and be is then cleared, so a second call
		// skips them.
		_exit_callback();
		at = false;
		if (be)
		{
			Module1._cexit();
			__native_startup_state = __enative_startup_state.__uninitialized__;
			be = false;
		}
		av = false;
		return 0;
	}

	[PrePrepareMethod]
	[ReliabilityContract(Consistency.WillNotCorruptState, Cer.Success)]
	internal static void OnDomainUnload(object source, EventArgs arguments)
	{
		// Only the first caller with initializedFlag set gets 0 back from the exchange, so
		// repeated unload notifications run the body at most once.
		if (Module1.initializedFlag != 0 && Interlocked.Exchange(ref Module1.uninitializedFlag, 1) == 0)
		{
			// The decrement result is taken before the exit callback runs. With aw at 1 it yields
			// 0 and cx runs after the callback; with aw at 2 it leaves 1 and cx is skipped.
			bool flag = Interlocked.Decrement(ref Module1.aw) == 0;
			_app_exit_callback();
			if (flag)
			{
				Module1.cx();
			}
		}
	}

	[ReliabilityContract(Consistency.WillNotCorruptState, Cer.Success)]
	[DebuggerStepThrough]
	internal static unsafe void CleanupOnFailure(b.LanguageSupport* i, Exception innerException)
	{
		try
		{
			// Undoes the increment that InitializeModule made, in the same order as OnDomainUnload
			// but without its once-only guard.
			bool flag = Interlocked.Decrement(ref Module1.aw) == 0;
			Module1.InvokeAppExitCallback();
			if (flag)
			{
				Module1.cx();
			}
		}
		catch (Exception innerException2)
		{
			// A failure during cleanup is reported together with the original load exception, so
			// neither cause is lost.
			Module1.ThrowCleanupException(innerException, innerException2);
		}
		catch
		{
			// Exceptions that are not System.Exception arrive here, and null stands in for the
			// cleanup cause.
			Module1.ThrowCleanupException(innerException, null);
		}
	}

	[DebuggerStepThrough]
	[ReliabilityContract(Consistency.WillNotCorruptState, Cer.Success)]
	internal static unsafe void InitializeModule(b.LanguageSupport* i)
	{
		// Records whether aw was actually incremented, so that a failure before the increment does
		// not lower aw during cleanup.
		bool flag = false;
		RuntimeHelpers.PrepareConstrainedRegions();
		try
		{
			Module1.SetHandleTarget((e*)i, "The C++ module failed to load.\n");
			RuntimeHelpers.PrepareConstrainedRegions();
			try
			{
			}
			finally
			{
				// The increment and the flag are set inside the finally of an empty try in a
				// constrained region, so a thread abort cannot split them.
				Interlocked.Increment(ref Module1.aw);
				flag = true;
			}
			// cu runs with aw already raised; if it throws, CleanupOnFailure lowers aw again.
			Module1.cu(i);
		}
		catch (Exception innerException)
		{
			if (flag)
			{
				Module1.CleanupOnFailure(i, innerException);
			}
			// The message is read back from the handle, so it is whatever SetHandleTarget last
			// stored in i.
			Module1.ThrowModuleLoadException(Module1.GetHandleTarget((e*)i), innerException);
		}
		catch
		{
			if (flag)
			{
				Module1.CleanupOnFailure(i, null);
			}
			Module1.ThrowModuleLoadException(Module1.GetHandleTarget((e*)i), null);
		}
	}

	internal static unsafe b.LanguageSupport* ConstructLanguageSupport(b.LanguageSupport* i)
	{
		Module1.AllocHandle((e*)i);
		return i;
	}

	internal static unsafe void DestroyLanguageSupport(b.LanguageSupport* i)
	{
		Module1.FreeHandle((e*)i);
	}

	[DebuggerStepThrough]
	internal static unsafe e* AllocHandle(e* i)
	{
		// Allocates a GCHandle with no target and writes its value into the first four bytes of i.
		// SetHandleTarget, GetHandleTarget and FreeHandle read it from there, so this must run
		// first and FreeHandle last.
		IntPtr intPtr = (IntPtr)GCHandle.Alloc(null);
		*(int*)i = (int)intPtr.ToPointer();
		return i;
	}

	[DebuggerStepThrough]
	internal static unsafe void FreeHandle(e* i)
	{
		IntPtr value = new IntPtr(*(int*)i);
		GCHandle gchandle = (GCHandle)value;
		// After freeing, the slot is left at 0.
		gchandle.Free();
		*(int*)i = 0;
	}

	[DebuggerStepThrough]
	internal static unsafe e* SetHandleTarget(e* i, string t)
	{
		IntPtr value = new IntPtr(*(int*)i);
		GCHandle gchandle = (GCHandle)value;
		gchandle.Target = t;
		return i;
	}

	internal static unsafe string GetHandleTarget(e* i)
	{
		IntPtr value = new IntPtr(*(int*)i);
		GCHandle gchandle = (GCHandle)value;
		// The cast holds because SetHandleTarget only takes strings; before any SetHandleTarget
		// call the target is null.
		return (string)gchandle.Target;
	}

	internal static unsafe void RegisterAppDomainExit()
	{
		// Passes dm's address to _atexit_m_appdomain as the callback to register.
		Module1._atexit_m_appdomain((delegate*<void>)(&dm));
	}

	[DebuggerStepThrough]
	[return: MarshalAs(UnmanagedType.U1)]
	internal static bool EnsureStartupReady()
	{
		// Calls dh only when di reports false, then returns what di reports after that attempt.
		if (!Module1.di())
		{
			Module1.dh();
		}
		return Module1.di();
	}

	[DebuggerStepThrough]
	internal static unsafe int _initatexit_m()
	{
		bool flag = true;
		int result = 0;
		// Allocation happens only when EnsureStartupReady succeeds. Otherwise 0 is returned and
		// bl, bm and bk are left unchanged.
		if (Module1.EnsureStartupReady() == flag)
		{
			IntPtr intPtr = Marshal.AllocHGlobal(128);
			// The block pointer is kept in encoded form, and bm starts equal to bl.
			Module1.bl = (delegate*<void>*)Module1._encode_pointer(intPtr.ToPointer());
			Module1.bm = Module1.bl;
			Module1.bk = 32U;
			result = 1;
		}
		return result;
	}

	[DebuggerStepThrough]
	internal static unsafe int _initatexit_app_domain()
	{
		bool flag = true;
		// Unlike _initatexit_m, this returns 1 even when EnsureStartupReady fails, in which case
		// the three fields are not touched.
		if (Module1.EnsureStartupReady() == flag)
		{
			IntPtr intPtr = Marshal.AllocHGlobal(128);
			Module1.__onexitbegin_app_domain = (delegate*<void>*)Module1._encode_pointer(intPtr.ToPointer());
			Module1.__onexitend_app_domain = Module1.__onexitbegin_app_domain;
			Module1.__exit_list_size_app_domain = 32U;
		}
		return 1;
	}

	[DebuggerStepThrough]
	internal static unsafe void InitHandleRoot(b.j* i, object value)
	{
		*(int*)i = 0;
		Module1.dv(i, value);
	}

	[DebuggerStepThrough]
	internal static unsafe ValueType GetHandleValue(b.j* i)
	{
		// A zero slot yields null. Any other value is rebuilt into a GCHandle and returned boxed.
		uint num = (uint)(*(int*)i);
		if (num != 0U)
		{
			IntPtr intPtr = new IntPtr(num);
			GCHandle gchandle = GCHandle.FromIntPtr(intPtr);
			return (ValueType)gchandle;
		}
		return null;
	}

	[DebuggerStepThrough]
	internal static ModuleHandle GetThisModuleHandle()
	{
		return typeof(b.ThisModule).Module.ModuleHandle;
	}

	[DebuggerStepThrough]
	internal static unsafe delegate*<void*> ResolveMethodPointer(delegate*<void*> methodToken)
	{
		// The pointer's value is used as a metadata token and resolved within this module, and the
		// method's native entry point is returned.
		IntPtr functionPointer = Module1.GetThisModuleHandle().ResolveMethodHandle((int)(void*)methodToken).GetFunctionPointer();
		return (delegate*<void*>)functionPointer.ToPointer();
	}

	/// <summary>
	/// The bitmap readers take fields at fixed byte offsets: width at 0, height at 4, row size at
	/// 8, and the data pointer, read as a 32-bit value, at 16.
	/// </summary>
	internal static unsafe int GetBitmapWidth(SplashBitmap* i)
	{
		return *(int*)i;
	}

	internal static unsafe int GetBitmapHeight(SplashBitmap* i)
	{
		return *(int*)((byte*)i + 4L);
	}

	internal static unsafe int GetBitmapRowSize(SplashBitmap* i)
	{
		return *(int*)((byte*)i + 8L);
	}

	internal static unsafe byte* GetBitmapData(SplashBitmap* i)
	{
		return (byte*)(*(int*)((byte*)i + 16L));
	}

	/// <summary>
	/// Reads the page count as a 32-bit value at byte offset 12.
	/// </summary>
	internal static unsafe int GetCatalogPageCount(Catalog* i)
	{
		return *(int*)((byte*)i + 12L);
	}

	internal static unsafe PDFRectangle* GetMediaBox(PageAttrs* i)
	{
		// The media box sits at the very start of the page attributes, so the same address is
		// returned.
		return (PDFRectangle*)i;
	}

	/// <summary>
	/// Writes red, green and blue to col[0], col[1] and col[2].
	/// </summary>
	internal static unsafe void SetColor(byte* col, byte red, byte green, byte blue, byte alpha)
	{
		*col = red;
		*(col + 1) = green;
		*(col + 2) = blue;
	}

	/// <summary>
	/// Bit 0 of t decides whether the memory is also freed. With t = 1 the object is destroyed and
	/// deleted; with t = 0 it is only destroyed. The pointer is returned in both cases.
	/// </summary>
	internal static unsafe void* PDFDoc_DeletingDestructor(PDFDoc* i, uint t)
	{
		Module1.PDFDoc_Destructor(i);
		if ((t & 1U) != 0U)
		{
			Module1.delete(i);
		}
		return i;
	}
}
