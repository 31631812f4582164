/*
 * Bridges managed imaging wrappers to a native imaging library and to Windows GDI, COM and C
 * runtime functions, and carries the module's own load and unload bookkeeping. Image, buffer and
 * parameter data reach native code through extern entry points. Small helpers read native objects
 * directly at fixed byte offsets, most of them taking the native pointer stored at offset 4 of a
 * reference struct, and several enum mappers call ThrowError on values they do not know. Native
 * string, vector and BSTR layouts are handled by hand, and AllocAligned and FreeAlignedBlock share
 * one convention for large blocks. Loading counts modules in ModuleCount before initialising,
 * while unloading or a failed load decrements it and uninitialises only when it reaches zero. Exit
 * callbacks are appended to encoded, growable pointer lists under a depth-counted managed lock,
 * and many helpers treat pointers as 32-bit integers, so the offsets assume a 32-bit process.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using System.Runtime.CompilerServices;
using System.Runtime.ConstrainedExecution;
using System.Runtime.InteropServices;
using System.Security;
using System.Threading;
using System.Windows;
using BRAROZO.X4D.Imaging;
using msclr.interop.details;

internal partial class Module1
{
	/// <summary>
	/// Startup progress marker; FixedAddressValueType keeps this and the other static fields below
	/// at a fixed address so native code can hold pointers to them. ResetStartupProgress sets it
	/// back to NotStarted.
	/// </summary>
	[FixedAddressValueType]
	internal unsafe static CrtDetails.Progress StartupProgress;

	/// <summary>
	/// Once-only latch for OnDomainUnload: the first caller swaps it from 0 to 1 with
	/// Interlocked.Exchange, and later callers skip the unload work until ResetUnloadGuard clears
	/// it.
	/// </summary>
	[FixedAddressValueType]
	internal unsafe static int UnloadGuard;

	/// <summary>
	/// Shutdown progress marker, returned to NotStarted by ResetShutdownProgress.
	/// </summary>
	[FixedAddressValueType]
	internal unsafe static CrtDetails.Progress ShutdownProgress;

	/// <summary>
	/// Nonzero once the unload handler counts as registered; while it is zero OnDomainUnload does
	/// nothing, and ResetHandlerRegistered puts it back to zero.
	/// </summary>
	[FixedAddressValueType]
	internal unsafe static int HandlerRegistered;

	/// <summary>
	/// Exit progress marker, returned to NotStarted by ResetExitProgress.
	/// </summary>
	[FixedAddressValueType]
	internal unsafe static CrtDetails.Progress ExitProgress;

	/// <summary>
	/// Initialisation flag, cleared by ResetIsInitialized.
	/// </summary>
	[FixedAddressValueType]
	internal unsafe static bool IsInitialized;

	/// <summary>
	/// Unload progress marker, returned to NotStarted by ResetUnloadProgressState.
	/// </summary>
	[FixedAddressValueType]
	internal unsafe static CrtDetails.Progress UnloadProgressState;

	/// <summary>
	/// Encoded pointer one past the last entry of the app-domain exit list; _initatexit_app_domain
	/// sets it equal to the begin pointer, which marks the list as empty.
	/// </summary>
	[FixedAddressValueType]
	internal unsafe static delegate*<void>* __onexitend_app_domain;

	/// <summary>
	/// Raw integer value of a GCHandle; GetManagedValue rebuilds the handle from it, and null means
	/// no value is stored.
	/// </summary>
	[FixedAddressValueType]
	internal unsafe static void* ManagedHandle;

	/// <summary>
	/// Nesting depth for AcquireLockDepth and ReleaseLockDepth; the lock object is dropped when a
	/// release brings it back to zero.
	/// </summary>
	[FixedAddressValueType]
	internal unsafe static int LockDepth;

	/// <summary>
	/// Capacity of the app-domain exit list, counted in 4-byte entries rather than bytes, so the
	/// initial 128-byte block gives 32.
	/// </summary>
	[FixedAddressValueType]
	internal unsafe static uint __exit_list_size_app_domain;

	/// <summary>
	/// Encoded pointer to the first entry of the app-domain exit list; it must go through
	/// DecodePointer before it is dereferenced.
	/// </summary>
	[FixedAddressValueType]
	internal unsafe static delegate*<void>* __onexitbegin_app_domain;

	/// <summary>
	/// Reverses EncodePointer. The exit-list begin and end pointers are stored encoded, and
	/// _atexit_helper decodes both before it walks or grows the list.
	/// </summary>
	[DllImport("KERNEL32.dll", EntryPoint = "DecodePointer")]
	[SuppressUnmanagedCodeSecurity]
	[SecurityCritical]
	[ReliabilityContract(Consistency.WillNotCorruptState, Cer.Success)]
	public unsafe static extern void* DecodePointer(void* _Ptr);

	/// <summary>
	/// Encodes a pointer for storage; every value written to the exit-list begin and end fields
	/// passes through here first.
	/// </summary>
	[DllImport("KERNEL32.dll", EntryPoint = "EncodePointer")]
	[ReliabilityContract(Consistency.WillNotCorruptState, Cer.Success)]
	[SuppressUnmanagedCodeSecurity]
	[SecurityCritical]
	public unsafe static extern void* EncodePointer(void* _Ptr);

	/// <summary>
	/// Externs marked MethodImplOptions.Unmanaged are implemented in native code. Those taking a
	/// result pointer receive caller-provided storage and return a pointer of the same type. This
	/// one binarises with a native parameter block, such as one filled by SetBinarisationParams.
	/// </summary>
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	internal unsafe static extern NativeBinRef* BinarizeWithParams(CBinarisation* binarizer, NativeBinRef* result, CIBinarizationPar* par);

	/// <summary>
	/// Window-based binarisation variant that takes a grey threshold and a black and white mode
	/// directly instead of a parameter block.
	/// </summary>
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	internal unsafe static extern NativeBinRef* BinarizeWindow(CBinarisation* binarizer, NativeBinRef* result, int grayThreshold, int blackWhiteMode);

	[DllImport("", EntryPoint = "", SetLastError = true, CallingConvention = CallingConvention.Cdecl)]
	[MethodImpl(MethodImplOptions.Unmanaged)]
	[SuppressUnmanagedCodeSecurity]
	internal unsafe static extern void __CxxUnregisterExceptionObject(void* exceptionObject, int state);

	[DllImport("", EntryPoint = "", SetLastError = true, CallingConvention = CallingConvention.Cdecl)]
	[MethodImpl(MethodImplOptions.Unmanaged)]
	[SuppressUnmanagedCodeSecurity]
	internal static extern int __CxxQueryExceptionSize();

	[DllImport("", EntryPoint = "", SetLastError = true, CallingConvention = CallingConvention.Cdecl)]
	[MethodImpl(MethodImplOptions.Unmanaged)]
	[SuppressUnmanagedCodeSecurity]
	internal unsafe static extern int __CxxDetectRethrow(void* exceptionPointers);

	[DllImport("", EntryPoint = "", SetLastError = true, CallingConvention = CallingConvention.Cdecl)]
	[MethodImpl(MethodImplOptions.Unmanaged)]
	[SuppressUnmanagedCodeSecurity]
	internal unsafe static extern int __CxxRegisterExceptionObject(void* exceptionPointers, void* storage);

	[DllImport("", EntryPoint = "", SetLastError = true, CallingConvention = CallingConvention.Cdecl)]
	[MethodImpl(MethodImplOptions.Unmanaged)]
	[SuppressUnmanagedCodeSecurity]
	internal unsafe static extern int __CxxExceptionFilter(void* exceptionPointers, void* type, int adjectives, void* buildObject);

	/// <summary>
	/// Sized release of a native block, taking the byte count along with the pointer; the
	/// one-argument FreeMemory overload further down takes only the pointer.
	/// </summary>
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	internal unsafe static extern void FreeMemory(void* block, uint size);

	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	internal unsafe static extern NativeBinRef* BinarizeImage(CBinarisation* binarizer, NativeBinRef* result);

	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	internal unsafe static extern void InvertBinarisation(CBinarisation* binarizer, CIImageGrey* image);

	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	internal unsafe static extern void ReleaseBinarizer(CBinarisation* binarizer);

	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	internal unsafe static extern CBinarisation* CreateBinarizer(CBinarisation* binarizer);

	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	internal unsafe static extern CIBinarizationPar* CreateBinarizationParams(CIBinarizationPar* par);

	/// <summary>
	/// Sized delete for blocks of known size, as in DestroyTiffWrapper (4 bytes) and the BSTR
	/// helpers (12 bytes).
	/// </summary>
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	internal unsafe static extern void delete(void* block, uint size);

	/// <summary>
	/// Native allocation of cb bytes; AllocAligned and InitBstrWrapper check its result for null
	/// before using it.
	/// </summary>
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	internal unsafe static extern void* @new(uint cb);

	/// <summary>
	/// The five setters from here to SetWindowWidth each write one field of a native binarisation
	/// parameter block, and SetBinarisationParams drives them together.
	/// </summary>
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	internal unsafe static extern void SetDeleteSingleBits(CIBinarizationPar* par, [MarshalAs(UnmanagedType.U1)] bool _bDeleteSingleBits);

	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	internal unsafe static extern void SetWhiteValue(CIBinarizationPar* par, int _nWhiteValue);

	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	internal unsafe static extern void SetBlackValue(CIBinarizationPar* par, int _nBlackValue);

	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	internal unsafe static extern void SetRelThreshold(CIBinarizationPar* par, double _dRelThreshold);

	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	internal unsafe static extern void SetWindowWidth(CIBinarizationPar* par, int _nWindowWidth);

	/// <summary>
	/// Char buffer accessors for clone, length, raw data, resize and append on native byte buffers,
	/// the same type that LoadFromBuffer and ReadImageFromBuffer read images from.
	/// </summary>
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	internal unsafe static extern CECCharBuffer* CloneCharBuffer(CECCharBuffer* buffer);

	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	internal unsafe static extern int GetCharBufferLength(CECCharBuffer* buffer);

	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	internal unsafe static extern sbyte* GetCharBufferData(CECCharBuffer* buffer);

	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	internal unsafe static extern CECCharBuffer* ResizeCharBuffer(CECCharBuffer* buffer, int size);

	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	internal unsafe static extern CECCharBuffer* AppendCharBuffer(CECCharBuffer* buffer, CECCharBuffer* _Right);

	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	internal unsafe static extern void FreeMemory(void* block);

	/// <summary>
	/// Allocates raw native memory. AllocByteHandle and AllocWideHandle store its result in their
	/// handles, and FreeByteHandle and FreeWideHandle later pass that pointer to FreeMemory.
	/// </summary>
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	internal unsafe static extern void* AllocNative(uint size);

	/// <summary>
	/// Origin setters and getters carry two floats per image; SetWrappedGreyOrigin and
	/// SetWrappedImageOrigin narrow their double arguments to float before calling them.
	/// </summary>
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	internal unsafe static extern void SetGreyOrigin(CIImageGrey* image, float dxMmPerPixel, float dyMMPerPixel);

	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	internal unsafe static extern void GetGreyOrigin(CIImageGrey* image, float* dxMmPerPixel, float* dyMMPerPixel);

	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	internal unsafe static extern void SetImageOrigin(CIImage* image, float dxMmPerPixel, float dyMMPerPixel);

	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	internal unsafe static extern void GetImageOrigin(CIImage* image, float* dxMmPerPixel, float* dyMMPerPixel);

	/// <summary>
	/// Dimension getters used by the OrZero helpers and the emptiness checks, where a width or
	/// height of zero or less counts as an empty image.
	/// </summary>
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	internal unsafe static extern int GetGreyHeight(CIImageGrey* image);

	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	internal unsafe static extern int GetImageHeight(CIImage* image);

	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	internal unsafe static extern int GetGreyWidth(CIImageGrey* image);

	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	internal unsafe static extern int GetImageWidth(CIImage* image);

	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	internal unsafe static extern CIImageGrey* CloneGreyImage(CIImageGrey* image);

	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	internal unsafe static extern CIImage* CloneImage(CIImage* image);

	/// <summary>
	/// Grey rotation entry points fill a caller-supplied NativeRecordA and take a rotate mode, for
	/// which DefaultGreyRotateMode supplies RotateInterpolate.
	/// </summary>
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	internal unsafe static extern NativeRecordA* RotateGreyAroundCenter(NativeRecordA* result, CIImageGrey* image, double angle, CIRotateScaleGrey.ERotateMode mode);

	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	internal unsafe static extern NativeRecordA* RotateGreyExpanded(NativeRecordA* result, CIImageGrey* image, double angle, CIRotateScaleGrey.ERotateMode mode);

	/// <summary>
	/// Binary scaling entry points; the mode argument comes from ToNativeScaleMode, which only
	/// yields ScaleErode, ScaleDilate or ScaleWithGrid.
	/// </summary>
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	internal unsafe static extern NativeBinRef* ScaleImage(NativeBinRef* result, CIImage* image, double angle, CIRotateScale.EScaleMode mode);

	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	internal unsafe static extern NativeBinRef* ScaleImageExpanded(NativeBinRef* result, CIImage* image, double angle, CIRotateScale.EScaleMode mode);

	/// <summary>
	/// Rectangle fill, clear and copy operations take a native rectangle, whose corners
	/// SetRectBounds writes in any order, plus a flag that lets the operation adjust the image size
	/// to the rectangle.
	/// </summary>
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	internal unsafe static extern void FillGreyRect(CIImageGrey* image, CECRect* rect_, [MarshalAs(UnmanagedType.U1)] bool adjustImageSizeToDataRect);

	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	internal unsafe static extern void FillImageRect(CIImage* image, CECRect* rect_, [MarshalAs(UnmanagedType.U1)] bool adjustImageSizeToDataRect);

	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	internal unsafe static extern void ClearGreyRect(CIImageGrey* image, CECRect* rect_, [MarshalAs(UnmanagedType.U1)] bool adjustImageSizeToDataRect);

	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	internal unsafe static extern void ClearImageRect(CIImage* image, CECRect* rect_, [MarshalAs(UnmanagedType.U1)] bool adjustImageSizeToDataRect);

	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	internal unsafe static extern void ResetGreyImage(CIImageGrey* image);

	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	internal unsafe static extern void ResetImage(CIImage* image);

	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	internal unsafe static extern void ClearGreyImage(CIImageGrey* image);

	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	internal unsafe static extern void ClearImage(CIImage* image);

	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	internal unsafe static extern NativeRecordA* CopyGreyRect(CIImageGrey* image, NativeRecordA* result, CECRect* rect_, [MarshalAs(UnmanagedType.U1)] bool adjustImageSizeToRect);

	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	internal unsafe static extern NativeBinRef* CopyImageRect(CIImage* image, NativeBinRef* result, CECRect* rect_, [MarshalAs(UnmanagedType.U1)] bool adjustImageSizeToRect);

	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	internal unsafe static extern void FreePointBase(CECPointBase* point);

	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	internal unsafe static extern void delete(void* block);

	/// <summary>
	/// Point access differs by kind: the grey variant fills a caller-supplied NativePointRef, while
	/// the binary variant returns a CECPoint pointer directly.
	/// </summary>
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	internal unsafe static extern NativePointRef* GetGreyPoints(CIImageGrey* image, NativePointRef* result);

	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	internal unsafe static extern CECPoint* GetImagePoints(CIImage* image);

	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	internal unsafe static extern void SetGreyPoint(CIImageGrey* image, CECPoint* xyOffset);

	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	internal unsafe static extern void SetImagePoint(CIImage* image, CECPoint* xyOffset);

	/// <summary>
	/// Creation entry points set up the given native image storage at width by height and return a
	/// pointer to it.
	/// </summary>
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	internal unsafe static extern CIImageGrey* CreateGreyImage(CIImageGrey* image, int width, int height);

	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	internal unsafe static extern CIImage* CreateImage(CIImage* image, int width, int height);

	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	internal unsafe static extern NativeRecordA* CopyGreyImage(CIImageGrey* image, NativeRecordA* result);

	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	internal unsafe static extern NativeBinRef* CopyImage(CIImage* image, NativeBinRef* result);

	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	internal unsafe static extern void InvertImage(CIImage* image);

	/// <summary>
	/// Threshold, clean and fleck operations on binary images; the threshold and clean variants
	/// fill a caller-supplied NativeBinRef.
	/// </summary>
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	internal unsafe static extern NativeBinRef* ThresholdImage(NativeBinRef* result, CIImage* image, int thresOfGrey);

	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	internal unsafe static extern NativeBinRef* ThresholdImageCopy(NativeBinRef* result, CIImage* image, int thresOfGrey);

	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	internal unsafe static extern NativeBinRef* CleanImage(NativeBinRef* result, CIImage* image, [MarshalAs(UnmanagedType.U1)] bool eraseFlecks);

	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	internal unsafe static extern NativeBinRef* CleanImageCopy(NativeBinRef* result, CIImage* image, [MarshalAs(UnmanagedType.U1)] bool eraseFlecks);

	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	internal unsafe static extern int GetGreyThreshold(CIImage* image);

	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	internal unsafe static extern int EraseFlecks(CIImage* image);

	/// <summary>
	/// Object search fills a NativeRectRef, whose rectangle ToInt32Rect converts to a managed
	/// Int32Rect.
	/// </summary>
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	internal unsafe static extern NativeRectRef* FindObjects(CIImage* image, NativeRectRef* result, [MarshalAs(UnmanagedType.U1)] bool bExtract8Con);

	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	internal unsafe static extern void FindObjectRectangle(CIImage* image, CIImage* snipeImage, CECPoint* xyOffset);

	/// <summary>
	/// GDI imports for device contexts, DIB sections, bitmaps and brushes, declared with the
	/// StdCall convention that Win32 functions use.
	/// </summary>
	[DllImport("", EntryPoint = "", SetLastError = true, CallingConvention = CallingConvention.StdCall)]
	[MethodImpl(MethodImplOptions.Unmanaged)]
	[SuppressUnmanagedCodeSecurity]
	internal unsafe static extern int BitBlt(HDC__* hdc, int x, int y, int cx, int cy, HDC__* hdcSrc, int x1, int y1, uint rop);

	[DllImport("", EntryPoint = "", SetLastError = true, CallingConvention = CallingConvention.StdCall)]
	[MethodImpl(MethodImplOptions.Unmanaged)]
	[SuppressUnmanagedCodeSecurity]
	internal unsafe static extern int FillRect(HDC__* hDC, tagRECT* lprc, HBRUSH__* hbr);

	[DllImport("", EntryPoint = "", SetLastError = true, CallingConvention = CallingConvention.StdCall)]
	[MethodImpl(MethodImplOptions.Unmanaged)]
	[SuppressUnmanagedCodeSecurity]
	internal unsafe static extern uint SetDIBColorTable(HDC__* hdc, uint iStart, uint cEntries, tagRGBQUAD* prgbq);

	[DllImport("", EntryPoint = "", SetLastError = true, CallingConvention = CallingConvention.StdCall)]
	[MethodImpl(MethodImplOptions.Unmanaged)]
	[SuppressUnmanagedCodeSecurity]
	internal unsafe static extern HBITMAP__* CreateDIBSection(HDC__* hdc, tagBITMAPINFO* bitmapInfo, uint usage, void** bits, void* section, uint offset);

	[DllImport("", EntryPoint = "", SetLastError = true, CallingConvention = CallingConvention.StdCall)]
	[MethodImpl(MethodImplOptions.Unmanaged)]
	[SuppressUnmanagedCodeSecurity]
	internal unsafe static extern void* SelectObject(HDC__* hdc, void* gdiObject);

	[DllImport("", EntryPoint = "", SetLastError = true, CallingConvention = CallingConvention.StdCall)]
	[MethodImpl(MethodImplOptions.Unmanaged)]
	[SuppressUnmanagedCodeSecurity]
	internal unsafe static extern HBITMAP__* CreateBitmap(int cWidth, int cHeight, uint cPlanes, uint cBitsPerPel, void* lpvBits);

	[DllImport("", EntryPoint = "", SetLastError = true, CallingConvention = CallingConvention.StdCall)]
	[MethodImpl(MethodImplOptions.Unmanaged)]
	[SuppressUnmanagedCodeSecurity]
	internal unsafe static extern HBRUSH__* CreateSolidBrush(uint color);

	[DllImport("", EntryPoint = "", SetLastError = true, CallingConvention = CallingConvention.StdCall)]
	[MethodImpl(MethodImplOptions.Unmanaged)]
	[SuppressUnmanagedCodeSecurity]
	internal unsafe static extern int ReleaseDC(HWND__* hWnd, HDC__* hDC);

	[DllImport("", EntryPoint = "", SetLastError = true, CallingConvention = CallingConvention.StdCall)]
	[MethodImpl(MethodImplOptions.Unmanaged)]
	[SuppressUnmanagedCodeSecurity]
	internal unsafe static extern HDC__* CreateCompatibleDC(HDC__* hdc);

	[DllImport("", EntryPoint = "", SetLastError = true, CallingConvention = CallingConvention.StdCall)]
	[MethodImpl(MethodImplOptions.Unmanaged)]
	[SuppressUnmanagedCodeSecurity]
	internal unsafe static extern HDC__* GetDC(HWND__* hWnd);

	[DllImport("", EntryPoint = "", SetLastError = true, CallingConvention = CallingConvention.StdCall)]
	[MethodImpl(MethodImplOptions.Unmanaged)]
	[SuppressUnmanagedCodeSecurity]
	internal unsafe static extern int DeleteObject(void* ho);

	[DllImport("", EntryPoint = "", SetLastError = true, CallingConvention = CallingConvention.StdCall)]
	[MethodImpl(MethodImplOptions.Unmanaged)]
	[SuppressUnmanagedCodeSecurity]
	internal unsafe static extern int DeleteDC(HDC__* hdc);

	/// <summary>
	/// Opens a TIFF through the wrapper. ConstructTiffWrapper zeroes the wrapper's first int before
	/// calling this, and DestroyTiffWrapper closes it again with CloseTiffFile.
	/// </summary>
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	internal unsafe static extern void OpenTiffFile(CITiffWrapper* wrapper, ushort* filePath, sbyte* openMode);

	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	internal unsafe static extern CITiffIO.ETiffType GetTiffType(CITiffWrapper* wrapper);

	/// <summary>
	/// JPEG type probing exists for a wide string path and, further down, for a char buffer;
	/// ToFileFormat and JpegTypeToImageType translate the result.
	/// </summary>
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	internal unsafe static extern CIJPegIO.EJPegType GetJpegType(CECWString* filePath);

	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	internal unsafe static extern CECWString* InitWString(CECWString* text, ushort* suggestedFileName);

	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	[return: MarshalAs(UnmanagedType.U1)]
	internal unsafe static extern bool FileExists(CECWString* filePath);

	[DllImport("", EntryPoint = "", SetLastError = true, CallingConvention = CallingConvention.Cdecl)]
	[MethodImpl(MethodImplOptions.Unmanaged)]
	[SuppressUnmanagedCodeSecurity]
	internal static extern void _invalid_parameter_noinfo_noreturn();

	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	internal unsafe static extern void CloseTiffFile(CITiffWrapper* wrapper);

	/// <summary>
	/// Multi-page TIFF buffer writer entry points, with StoreImage overloads for grey and binary
	/// images, each taking its own compression and JPEG quality.
	/// </summary>
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	internal static extern uint StartTiffPage(int width, int height, CITiffIO.ETiffCompression compression, int jpegQuality);

	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	internal unsafe static extern NativeCharBufferRef* AssignBufferWriter(CIMultiTiffBufferWriter* writer, NativeCharBufferRef* buffer);

	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	internal unsafe static extern void StoreImage(CIMultiTiffBufferWriter* writer, CIImageGrey* image, CITiffIO.ETiffCompression compression, int jpegQuality);

	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	internal unsafe static extern void StoreImage(CIMultiTiffBufferWriter* writer, CIImage* image, CITiffIO.ETiffCompression compression, int jpegQuality);

	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	internal unsafe static extern CIMultiTiffBufferWriter* PrepareBufferWriter(CIMultiTiffBufferWriter* writer, uint imageCount);

	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	internal unsafe static extern int GetTiffPageCount(CITiffWrapper* wrapper);

	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	internal unsafe static extern void SetWStringDefault(CECWString* filePathExtension);

	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	internal unsafe static extern ushort* GetWStringBuffer(CECWString* text);

	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	internal unsafe static extern int GetColourWidth(CIImageColour* image);

	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	internal unsafe static extern int GetColourHeight(CIImageColour* image);

	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	internal unsafe static extern CECWString* GetMessageText(CECMessage* message, CECWString* returnValue);

	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	internal unsafe static extern ushort* GetWStringChars(CECWString* text);

	[DllImport("", EntryPoint = "", SetLastError = true, CallingConvention = CallingConvention.Cdecl)]
	[MethodImpl(MethodImplOptions.Unmanaged)]
	[SuppressUnmanagedCodeSecurity]
	internal unsafe static extern void __std_exception_copy(__std_exception_data* source, __std_exception_data* target);

	[DllImport("", EntryPoint = "", SetLastError = true, CallingConvention = CallingConvention.Cdecl)]
	[MethodImpl(MethodImplOptions.Unmanaged)]
	[SuppressUnmanagedCodeSecurity]
	internal unsafe static extern void ThrowLengthError(sbyte* message);

	[DllImport("", EntryPoint = "", SetLastError = true, CallingConvention = CallingConvention.Cdecl)]
	[MethodImpl(MethodImplOptions.Unmanaged)]
	[SuppressUnmanagedCodeSecurity]
	internal unsafe static extern void* memmove(void* _Dst, void* _Src, uint _Size);

	[DllImport("", EntryPoint = "", SetLastError = true, CallingConvention = CallingConvention.Cdecl)]
	[MethodImpl(MethodImplOptions.Unmanaged)]
	[SuppressUnmanagedCodeSecurity]
	internal unsafe static extern void ThrowOutOfRange(sbyte* message);

	[DllImport("", EntryPoint = "", SetLastError = true, CallingConvention = CallingConvention.Cdecl)]
	[MethodImpl(MethodImplOptions.Unmanaged)]
	[SuppressUnmanagedCodeSecurity]
	internal static extern void ThrowBadAlloc();

	[DllImport("", EntryPoint = "", SetLastError = true, CallingConvention = CallingConvention.StdCall)]
	[MethodImpl(MethodImplOptions.Unmanaged)]
	[SuppressUnmanagedCodeSecurity]
	internal unsafe static extern void _CxxThrowException(void* pThrowObject, _s__ThrowInfo* pThrowInfo);

	/// <summary>
	/// CountWideChars uses this to measure and ConvertToWideChars uses it to convert. Both reject
	/// lengths above int.MaxValue before calling, because the counts are passed as int.
	/// </summary>
	[DllImport("", EntryPoint = "", SetLastError = true, CallingConvention = CallingConvention.StdCall)]
	[MethodImpl(MethodImplOptions.Unmanaged)]
	[SuppressUnmanagedCodeSecurity]
	internal unsafe static extern int MultiByteToWideChar(uint CodePage, uint dwFlags, sbyte* lpMultiByteStr, int cbMultiByte, ushort* lpWideCharStr, int cchWideChar);

	[DllImport("", EntryPoint = "", SetLastError = true, CallingConvention = CallingConvention.StdCall)]
	[MethodImpl(MethodImplOptions.Unmanaged)]
	[SuppressUnmanagedCodeSecurity]
	internal unsafe static extern int WideCharToMultiByte(uint CodePage, uint dwFlags, ushort* lpWideCharStr, int cchWideChar, sbyte* lpMultiByteStr, int cbMultiByte, sbyte* lpDefaultChar, int* lpUsedDefaultChar);

	[DllImport("", EntryPoint = "", SetLastError = true, CallingConvention = CallingConvention.Cdecl)]
	[MethodImpl(MethodImplOptions.Unmanaged)]
	[SuppressUnmanagedCodeSecurity]
	internal unsafe static extern void __std_exception_destroy(__std_exception_data* data);

	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	internal unsafe static extern CIJPegIO.EJPegType GetJpegType(CECCharBuffer* filePath);

	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	internal unsafe static extern void LoadFromBuffer(CECCharBuffer* filePath, NativeRecordA* suggestedFileName);

	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	internal unsafe static extern void LoadFromFile(CECWString* filePath, NativeRecordA* suggestedFileName);

	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	internal unsafe static extern void LoadFromBuffer(CECCharBuffer* filePath, NativeColourRef* suggestedFileName);

	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	internal unsafe static extern void LoadFromFile(CECWString* filePath, NativeColourRef* suggestedFileName);

	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	internal unsafe static extern void WriteToBuffer(CIImageGrey* image, int position, NativeCharBufferRef* i);

	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	internal unsafe static extern void WriteToFile(CIImageGrey* image, int position, CECWString* fileName);

	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	internal unsafe static extern void WriteToBuffer(CIImageColour* image, int position, NativeCharBufferRef* i);

	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	internal unsafe static extern void WriteToFile(CIImageColour* image, int position, CECWString* fileName);

	/// <summary>
	/// Pixel buffer export writes pixels into a NativeCharBufferRef and reports the pitch, height
	/// and two float sizes through out pointers; the alignment comes from ToGreyAlignment or
	/// ToBinaryAlignment.
	/// </summary>
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	internal unsafe static extern void StorePixelBuffer(CIImageGrey* image, CIPixelBufferIO.EGreyAlignment pixelAlignment, NativeCharBufferRef* pixels, int* pixelpitch, int* height, float* widthInMm, float* heightInMm);

	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	internal unsafe static extern void StorePixelBuffer(CIImage* image, CIPixelBufferIO.EBinaryAlignment pixelAlignment, NativeCharBufferRef* pixels, int* pixelpitch, int* height, float* widthInMm, float* heightInMm);

	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	internal unsafe static extern void LoadPixelBuffer(CIPixelBufferIO.EGreyAlignment pixelAlignment, CECCharBuffer* pixelBuffer, int pixelpitch, int height, float widthInMm, float heightInMm, NativeRecordA* image);

	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	internal unsafe static extern void LoadPixelBuffer(CIPixelBufferIO.EBinaryAlignment pixelAlignment, CECCharBuffer* pixelBuffer, int pixelpitch, int height, float widthInMm, float heightInMm, NativeBinRef* image);

	/// <summary>
	/// Rotation with flags for automatic reduction, a second border mode and an edge filter, in
	/// grey and binary forms, each filling caller-supplied result storage.
	/// </summary>
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	internal unsafe static extern NativeRecordA* RotateGreyImage(NativeRecordA* result, CIImageGrey* image, double angle, [MarshalAs(UnmanagedType.U1)] bool autoReduce, [MarshalAs(UnmanagedType.U1)] bool useBorder2Mode, [MarshalAs(UnmanagedType.U1)] bool useEdgeFilter);

	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	internal unsafe static extern NativeRecordA* RotateGreyModeA(NativeRecordA* result, CIImageGrey* image, CIRotateScaleGrey.ERotateMode mode);

	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	internal unsafe static extern NativeRecordA* RotateGreyModeB(NativeRecordA* result, CIImageGrey* image, CIRotateScaleGrey.ERotateMode mode);

	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	internal unsafe static extern NativeRecordA* RotateGreyModeC(NativeRecordA* result, CIImageGrey* image, CIRotateScaleGrey.ERotateMode rotateMode);

	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	internal unsafe static extern NativeBinRef* RotateImage(NativeBinRef* result, CIImage* image, double angle, [MarshalAs(UnmanagedType.U1)] bool autoReduce, [MarshalAs(UnmanagedType.U1)] bool useBorder2Mode, [MarshalAs(UnmanagedType.U1)] bool useEdgeFilter);

	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	internal unsafe static extern NativeBinRef* RotateImageModeA(NativeBinRef* result, CIImage* image, CIRotateScale.ERotateMode mode);

	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	internal unsafe static extern NativeBinRef* RotateImageModeB(NativeBinRef* result, CIImage* image, CIRotateScale.ERotateMode mode);

	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	internal unsafe static extern NativeBinRef* RotateImageModeC(NativeBinRef* result, CIImage* image, CIRotateScale.ERotateMode rotateMode);

	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	internal unsafe static extern CECWString* InitWString(CECWString* text, CECWString* source);

	/// <summary>
	/// COM VARIANT and BSTR imports used by CopyVariant, AssignVariant, ClearVariant and the BSTR
	/// data helpers.
	/// </summary>
	[DllImport("", EntryPoint = "", SetLastError = true, CallingConvention = CallingConvention.StdCall)]
	[MethodImpl(MethodImplOptions.Unmanaged)]
	[SuppressUnmanagedCodeSecurity]
	internal unsafe static extern void VariantInit(tagVARIANT* pvarg);

	[DllImport("", EntryPoint = "", SetLastError = true, CallingConvention = CallingConvention.StdCall)]
	[MethodImpl(MethodImplOptions.Unmanaged)]
	[SuppressUnmanagedCodeSecurity]
	internal unsafe static extern void* LocalFree(void* hLocal);

	[DllImport("", EntryPoint = "", SetLastError = true, CallingConvention = CallingConvention.StdCall)]
	[MethodImpl(MethodImplOptions.Unmanaged)]
	[SuppressUnmanagedCodeSecurity]
	internal unsafe static extern void SysFreeString(ushort* bstrString);

	[DllImport("", EntryPoint = "", SetLastError = true, CallingConvention = CallingConvention.Cdecl)]
	[MethodImpl(MethodImplOptions.Unmanaged)]
	[SuppressUnmanagedCodeSecurity]
	internal unsafe static extern int* _errno();

	[DllImport("", EntryPoint = "", SetLastError = true, CallingConvention = CallingConvention.StdCall)]
	[MethodImpl(MethodImplOptions.Unmanaged)]
	[SuppressUnmanagedCodeSecurity]
	internal unsafe static extern uint SysStringByteLen(ushort* bstr);

	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	internal unsafe static extern void InitRange(CECRangeBase* range);

	/// <summary>
	/// Allocates a BSTR holding len bytes copied from psz. InitBstrData pairs it with
	/// SysStringByteLen so the copy is exact, embedded zeros included.
	/// </summary>
	[DllImport("", EntryPoint = "", SetLastError = true, CallingConvention = CallingConvention.StdCall)]
	[MethodImpl(MethodImplOptions.Unmanaged)]
	[SuppressUnmanagedCodeSecurity]
	internal unsafe static extern ushort* SysAllocStringByteLen(sbyte* psz, uint len);

	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	internal unsafe static extern CECWStringVector* AppendWStringVector(CECWStringVector* target, CECWStringVector* source);

	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	internal unsafe static extern void ClearWStringVector(CECWStringVector* vector);

	[DllImport("", EntryPoint = "", SetLastError = true, CallingConvention = CallingConvention.Cdecl)]
	[MethodImpl(MethodImplOptions.Unmanaged)]
	[SuppressUnmanagedCodeSecurity]
	internal unsafe static extern void __ExceptionPtrDestroy(void* exceptionPtr);

	[DllImport("", EntryPoint = "", SetLastError = true, CallingConvention = CallingConvention.StdCall)]
	[MethodImpl(MethodImplOptions.Unmanaged)]
	[SuppressUnmanagedCodeSecurity]
	internal unsafe static extern int VariantCopy(tagVARIANT* pvargDest, tagVARIANT* pvargSrc);

	[DllImport("", EntryPoint = "", SetLastError = true, CallingConvention = CallingConvention.Cdecl)]
	[MethodImpl(MethodImplOptions.Unmanaged)]
	[SuppressUnmanagedCodeSecurity]
	internal static extern void _invalid_parameter_noinfo();

	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	internal unsafe static extern void ResetError(CECError* err);

	[DllImport("", EntryPoint = "", SetLastError = true, CallingConvention = CallingConvention.Cdecl)]
	[MethodImpl(MethodImplOptions.Unmanaged)]
	[SuppressUnmanagedCodeSecurity]
	internal unsafe static extern void __ExceptionPtrCopy(void* target, void* source);

	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	internal unsafe static extern void ResetMessage(CECMessage* msg);

	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	internal unsafe static extern void _com_issue_errorex(int hr, IUnknown* pIServer, _GUID* riid);

	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	internal static extern void _com_issue_error(int hr);

	[DllImport("", EntryPoint = "", SetLastError = true, CallingConvention = CallingConvention.StdCall)]
	[MethodImpl(MethodImplOptions.Unmanaged)]
	[SuppressUnmanagedCodeSecurity]
	internal unsafe static extern int VariantClear(tagVARIANT* pvarg);

	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	internal unsafe static extern void CopyRectBase(CECRectBase* value, CECRectBase* boundsValue);

	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	[return: MarshalAs(UnmanagedType.U1)]
	internal unsafe static extern bool WStringEquals(CECWString* filePath, ushort* extension);

	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	internal unsafe static extern void ClearWString(CECWString* filePath);

	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	internal unsafe static extern int GetWStringLength(CECWString* text);

	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	internal unsafe static extern CECWString* SubWString(CECWString* returnValue, CECWString* text, int count);

	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	internal unsafe static extern CECWString* AppendWString(CECWString* text, CECWString* suffix);

	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	internal unsafe static extern int FindWChar(CECWString* text, ushort ch);

	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	internal unsafe static extern CECWString* AppendWString(CECWString* text, ushort* suffix);

	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	internal unsafe static extern CECWString* InitWString(CECWString* text);

	/// <summary>
	/// Vector writers encode a whole native image vector into one buffer or file with a single
	/// compression and JPEG quality.
	/// </summary>
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	internal unsafe static extern void WriteVecToBuffer(NativeRecordC* images, NativeCharBufferRef* image_, CITiffIO.ETiffCompression compression, int jpegQuality);

	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	internal unsafe static extern void WriteVecToBuffer(NativeRecordB* images, NativeCharBufferRef* image_, CITiffIO.ETiffCompression compression, int jpegQuality);

	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	internal unsafe static extern void WriteImageToBuffer(CIImageGrey* image, NativeCharBufferRef* image_, CITiffIO.ETiffCompression compression, int jpegQuality);

	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	internal unsafe static extern void WriteImageToBuffer(CIImage* image, NativeCharBufferRef* image_, CITiffIO.ETiffCompression compression, int jpegQuality);

	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	internal unsafe static extern void ReadBufferData(CECCharBuffer* buffer, uint count_, NativeDataBuffer* dataBuffer, int* offset);

	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	internal unsafe static extern void ReadVecFromBuffer(CECCharBuffer* buffer, NativeRecordC* bBufWriter, int* offset);

	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	internal unsafe static extern void ReadVecFromBuffer(CECCharBuffer* buffer, NativeRecordB* bBufWriter, int* offset);

	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	internal unsafe static extern void ReadImageFromBuffer(CECCharBuffer* buffer, NativeRecordA* bBufReader);

	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	internal unsafe static extern void ReadImageFromBuffer(CECCharBuffer* buffer, NativeBinRef* bBufReader);

	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	internal unsafe static extern void WriteImageToTiff(CIImageColour* image, CITiffWrapper* tiffIO, CITiffIO.ETiffCompression compression, int jpegQuality);

	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	internal unsafe static extern void WriteImageToTiff(CIImageGrey* image, CITiffWrapper* tiffIO, CITiffIO.ETiffCompression compression, int jpegQuality);

	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	internal unsafe static extern void WriteImageToTiff(CIImage* image, CITiffWrapper* tiffIO, CITiffIO.ETiffCompression compression, int jpegQuality);

	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	internal unsafe static extern void WriteVecToFile(NativeRecordC* images, CECWString* filePath, CITiffIO.ETiffCompression compression, int jpegQuality);

	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	internal unsafe static extern void WriteVecToFile(NativeRecordB* images, CECWString* filePath, CITiffIO.ETiffCompression compression, int jpegQuality);

	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	internal unsafe static extern void WriteImageToFile(CIImageColour* image, CECWString* filePath, CITiffIO.ETiffCompression compression, int jpegQuality);

	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	internal unsafe static extern void AppendImageToFile(CIImageColour* image, CECWString* filePath, CITiffIO.ETiffCompression compression, int jpegQuality);

	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	internal unsafe static extern void WriteImageToFile(CIImageGrey* image, CECWString* filePath, CITiffIO.ETiffCompression compression, int jpegQuality);

	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	internal unsafe static extern void AppendImageToFile(CIImageGrey* image, CECWString* filePath, CITiffIO.ETiffCompression compression, int jpegQuality);

	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	internal unsafe static extern void WriteImageToFile(CIImage* image, CECWString* filePath, CITiffIO.ETiffCompression compression, int jpegQuality);

	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	internal unsafe static extern void AppendImageToFile(CIImage* image, CECWString* filePath, CITiffIO.ETiffCompression compression, int jpegQuality);

	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	internal unsafe static extern void ReadImageFromFile(CECWString* filePath, NativeColourRef* bBufWriter);

	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	internal unsafe static extern void ReadVecFromFile(CECWString* filePath, NativeRecordC* bBufReader, int* offset);

	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	internal unsafe static extern void ReadImageFromFile(CECWString* filePath, NativeRecordA* bBufReader);

	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	internal unsafe static extern void ReadVecFromFile(CECWString* filePath, NativeRecordB* bBufReader, int* offset);

	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	internal unsafe static extern void ReadImageFromFile(CECWString* filePath, NativeBinRef* bBufReader);

	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	[return: MarshalAs(UnmanagedType.U1)]
	internal unsafe static extern bool FileExists(CECCharBuffer* filePath);

	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	internal unsafe static extern CITiffIO.ETiffType GetTiffType(CECCharBuffer* filePath);

	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	internal unsafe static extern CITiffIO.ETiffType GetTiffType(CECWString* filePath);

	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	internal unsafe static extern void* _getFiberPtrId();

	/// <summary>
	/// Runs C runtime exit processing; ExitCallbackCookie calls it only when NativeStartupCompleted
	/// is set.
	/// </summary>
	[DllImport("", EntryPoint = "", SetLastError = true, CallingConvention = CallingConvention.Cdecl)]
	[MethodImpl(MethodImplOptions.Unmanaged)]
	[SuppressUnmanagedCodeSecurity]
	internal static extern void _cexit();

	[DllImport("", EntryPoint = "", SetLastError = true, CallingConvention = CallingConvention.StdCall)]
	[MethodImpl(MethodImplOptions.Unmanaged)]
	[SuppressUnmanagedCodeSecurity]
	internal static extern void Sleep(uint dwMilliseconds);

	[DllImport("", EntryPoint = "", SetLastError = true, CallingConvention = CallingConvention.Cdecl)]
	[MethodImpl(MethodImplOptions.Unmanaged)]
	[SuppressUnmanagedCodeSecurity]
	internal static extern void abort();

	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	internal static extern void __security_init_cookie();

	[DllImport("", EntryPoint = "", SetLastError = true, CallingConvention = CallingConvention.Cdecl)]
	[MethodImpl(MethodImplOptions.Unmanaged)]
	[SuppressUnmanagedCodeSecurity]
	internal unsafe static extern int __FrameUnwindFilter(_EXCEPTION_POINTERS* exceptionPointers);

	[DllImport("", EntryPoint = "", SetLastError = true, CallingConvention = CallingConvention.Cdecl)]
	[MethodImpl(MethodImplOptions.Unmanaged)]
	[SuppressUnmanagedCodeSecurity]
	internal static extern void terminate();

	/// <summary>
	/// Copies the five managed binarisation settings into a native parameter block in a fixed
	/// order. nativeParams must already point at a valid block, while a null managed argument is
	/// accepted.
	/// </summary>
	internal unsafe static void SetBinarisationParams(BinarisationParams @params, CIBinarizationPar* nativeParams)
	{
		// A null argument is replaced by a freshly built BinarisationParams, so the native block
		// receives the managed defaults instead of keeping whatever it held.
		if (@params == null)
		{
			@params = new BinarisationParams();
		}
		SetWindowWidth(nativeParams, @params.WindowWidth);
		SetRelThreshold(nativeParams, @params.RelThreshold);
		SetBlackValue(nativeParams, @params.BlackValue);
		SetWhiteValue(nativeParams, @params.WhiteValue);
		SetDeleteSingleBits(nativeParams, @params.DeleteSingleBits);
	}

	/// <summary>
	/// Reference structs keep their native object pointer at byte offset 4, after a 4-byte leading
	/// field. Many of the one-line getters below read that same slot without checking for null.
	/// </summary>
	internal unsafe static CIBinarizationPar* GetParamsPointer(NativeParamsRef* reference)
	{
		return *(CIBinarizationPar**)((byte*)reference + 4);
	}

	/// <summary>
	/// Same read as GetParamsPointer; the two differ only in name.
	/// </summary>
	internal unsafe static CIBinarizationPar* GetParamsPointerConst(NativeParamsRef* reference)
	{
		return *(CIBinarizationPar**)((byte*)reference + 4);
	}

	/// <summary>
	/// Treats the int at offset 4 of a native object as its reference count and stores the
	/// incremented value back with a plain read and write, not an interlocked one. For example, a
	/// count of 2 becomes 3 and 3 is returned.
	/// </summary>
	internal unsafe static int IncrementRefCount(CECObject* obj)
	{
		int count = *(int*)((byte*)obj + 4) + 1;
		int result = count;
		*(int*)((byte*)obj + 4) = count;
		return result;
	}

	/// <summary>
	/// Mirror of IncrementRefCount: 1 becomes 0 and 0 is returned. Reaching zero is only reported;
	/// nothing is released here.
	/// </summary>
	internal unsafe static int DecrementRefCount(CECObject* obj)
	{
		int count = *(int*)((byte*)obj + 4) - 1;
		int result = count;
		*(int*)((byte*)obj + 4) = count;
		return result;
	}

	internal unsafe static CIImage* GetBinImage(NativeBinRef* reference)
	{
		return *(CIImage**)((byte*)reference + 4);
	}

	/// <summary>
	/// Forwards to Math.Abs, which throws OverflowException for int.MinValue because its positive
	/// value does not fit in an int.
	/// </summary>
	internal static int abs(int _X)
	{
		return System.Math.Abs(_X);
	}

	internal unsafe static CIImageGrey* GetGreyImage(NativeRecordA* reference)
	{
		return *(CIImageGrey**)((byte*)reference + 4);
	}

	internal unsafe static CIImage* GetBinImageConst(NativeBinRef* reference)
	{
		return *(CIImage**)((byte*)reference + 4);
	}

	internal unsafe static CECPoint* GetPoint(NativePointRef* reference)
	{
		return *(CECPoint**)((byte*)reference + 4);
	}

	/// <summary>
	/// GetNative may yield null for an unset image; then 0 is returned without any native call.
	/// GetGreyWidthOrZero and the two height variants follow the same rule.
	/// </summary>
	internal unsafe static int GetImageWidthOrZero(NativeBinHandle w)
	{
		CIImage* image = w.GetNative();
		return (image != null) ? GetImageWidth(image) : 0;
	}

	internal unsafe static int GetGreyWidthOrZero(NativeGreyHandle w)
	{
		CIImageGrey* image = w.GetNative();
		return (image != null) ? GetGreyWidth(image) : 0;
	}

	internal unsafe static int GetImageHeightOrZero(NativeBinHandle w)
	{
		CIImage* image = w.GetNative();
		return (image != null) ? GetImageHeight(image) : 0;
	}

	internal unsafe static int GetGreyHeightOrZero(NativeGreyHandle w)
	{
		CIImageGrey* image = w.GetNative();
		return (image != null) ? GetGreyHeight(image) : 0;
	}

	/// <summary>
	/// Uses ObtainNative rather than GetNative and narrows both doubles to float, so values beyond
	/// float precision are rounded before they reach native code.
	/// </summary>
	internal unsafe static void SetWrappedImageOrigin(NativeBinHandle w, double x, double y)
	{
		SetImageOrigin(w.ObtainNative(), (float)x, (float)y);
	}

	internal unsafe static void SetWrappedGreyOrigin(NativeGreyHandle w, double x, double y)
	{
		SetGreyOrigin(w.ObtainNative(), (float)x, (float)y);
	}

	/// <summary>
	/// Maps the three supported managed scale types one to one. Any other value is reported through
	/// ThrowError with its name, and ScaleDilate is returned only if ThrowError comes back.
	/// </summary>
	internal static CIRotateScale.EScaleMode ToNativeScaleMode(ScaleType scaleType)
	{
		switch (scaleType)
		{
		case ScaleType.ScaleErode:
			return CIRotateScale.EScaleMode.ScaleErode;
		case ScaleType.ScaleDilate:
			return CIRotateScale.EScaleMode.ScaleDilate;
		case ScaleType.ScaleWithGrid:
			return CIRotateScale.EScaleMode.ScaleWithGrid;
		default:
		{
			ThrowError("Unsupported scale mode", scaleType.ToString());
			return CIRotateScale.EScaleMode.ScaleDilate;
		}
		}
	}

	/// <summary>
	/// Writes the four corner coordinates at offsets 4, 8, 12 and 16 as given, without ordering
	/// them and without touching the leading field; the min, width and height helpers below accept
	/// either corner order.
	/// </summary>
	internal unsafe static void SetRectBounds(CECRectBase* rect, int x0, int y0, int x1, int y1)
	{
		*(int*)((byte*)rect + 4) = x0;
		*(int*)((byte*)rect + 8) = y0;
		*(int*)((byte*)rect + 12) = x1;
		*(int*)((byte*)rect + 16) = y1;
	}

	/// <summary>
	/// Returns the exclusive bottom edge: Y 10 with Height 5 gives 15, one past the last row,
	/// unlike the inclusive native rectangle corners.
	/// </summary>
	internal static int GetRectBottom(Int32Rect rect)
	{
		return rect.Y + rect.Height;
	}

	/// <summary>
	/// Exclusive right edge; for example, X 3 with Width 4 gives 7.
	/// </summary>
	internal static int GetRectRight(Int32Rect rect)
	{
		return rect.X + rect.Width;
	}

	/// <summary>
	/// Native points keep X at offset 4 and Y at offset 8, after a 4-byte leading field.
	/// </summary>
	internal unsafe static int GetPointBaseY(CECPointBase* point)
	{
		return *(int*)((byte*)point + 8);
	}

	internal unsafe static int GetPointBaseX(CECPointBase* point)
	{
		return *(int*)((byte*)point + 4);
	}

	/// <summary>
	/// Reads the same count that IncrementRefCount and DecrementRefCount update.
	/// </summary>
	internal unsafe static int GetObjectRefCount(CECObject* obj)
	{
		return *(int*)((byte*)obj + 4);
	}

	/// <summary>
	/// Calls ThrowError with a fixed message when the condition is false and does nothing
	/// otherwise.
	/// </summary>
	internal static void CheckCoherence([MarshalAs(UnmanagedType.U1)] bool cond)
	{
		if (!cond)
		{
			ThrowError("coherence check failed");
		}
	}

	internal static void ThrowImageNotInitialized()
	{
		ThrowError("Image not initialized !");
	}

	internal unsafe static CIImageGrey* GetGreyImageHandle(NativeRecordA* reference)
	{
		return *(CIImageGrey**)((byte*)reference + 4);
	}

	internal unsafe static CECRect* GetRectHandle(NativeRectRef* reference)
	{
		return *(CECRect**)((byte*)reference + 4);
	}

	/// <summary>
	/// Native rectangle corners are inclusive, so the height is the absolute corner difference plus
	/// one: y corners 3 and 7 give 5 in either order, and equal corners give 1. The CECRect
	/// overload reads the same offsets.
	/// </summary>
	internal unsafe static int GetRectHeight(CECRectBase* rect)
	{
		return System.Math.Abs(*(int*)((byte*)rect + 16) - *(int*)((byte*)rect + 8)) + 1;
	}

	internal unsafe static int GetRectHeight(CECRect* rect)
	{
		return System.Math.Abs(*(int*)((byte*)rect + 16) - *(int*)((byte*)rect + 8)) + 1;
	}

	/// <summary>
	/// Inclusive width from the x corners at offsets 4 and 12; for example, corners 10 and 4 give
	/// 7.
	/// </summary>
	internal unsafe static int GetRectWidth(CECRectBase* rect)
	{
		return System.Math.Abs(*(int*)((byte*)rect + 12) - *(int*)((byte*)rect + 4)) + 1;
	}

	internal unsafe static int GetRectWidth(CECRect* rect)
	{
		return System.Math.Abs(*(int*)((byte*)rect + 12) - *(int*)((byte*)rect + 4)) + 1;
	}

	/// <summary>
	/// Returns the smaller y corner whichever slot holds it; when the two are equal it returns y1,
	/// which is the same number.
	/// </summary>
	internal unsafe static int GetRectMinY(CECRectBase* rect)
	{
		int y0 = *(int*)((byte*)rect + 8);
		int y1 = *(int*)((byte*)rect + 16);
		return (y0 >= y1) ? y1 : y0;
	}

	internal unsafe static int GetRectMinY(CECRect* rect)
	{
		int y0 = *(int*)((byte*)rect + 8);
		int y1 = *(int*)((byte*)rect + 16);
		return (y0 >= y1) ? y1 : y0;
	}

	internal unsafe static int GetRectMinX(CECRectBase* rect)
	{
		int x0 = *(int*)((byte*)rect + 4);
		int x1 = *(int*)((byte*)rect + 12);
		return (x0 >= x1) ? x1 : x0;
	}

	internal unsafe static int GetRectMinX(CECRect* rect)
	{
		int x0 = *(int*)((byte*)rect + 4);
		int x1 = *(int*)((byte*)rect + 12);
		return (x0 >= x1) ? x1 : x0;
	}

	/// <summary>
	/// Converts a native rectangle to an Int32Rect with a top-left origin and inclusive size, and a
	/// null native rectangle yields default(Int32Rect), all zeros. Corners (10, 20) and (4, 25)
	/// give X 4, Y 20, width 7 and height 6.
	/// </summary>
	internal unsafe static Int32Rect ToInt32Rect(NativeRectRef* rect)
	{
		CECRect* native = *(CECRect**)((byte*)rect + 4);
		if (native == null)
		{
			return default(Int32Rect);
		}
		int y1 = *(int*)((byte*)native + 16);
		int y0 = *(int*)((byte*)native + 8);
		int height = System.Math.Abs(y1 - y0) + 1;
		int x1 = *(int*)((byte*)native + 12);
		int x0 = *(int*)((byte*)native + 4);
		int width = System.Math.Abs(x1 - x0) + 1;
		int minY = (y0 >= y1) ? y1 : y0;
		int minX = (x0 >= x1) ? x1 : x0;
		return new Int32Rect(minX, minY, width, height);
	}

	internal static int GetRectY(Int32Rect rect)
	{
		return rect.Y;
	}

	internal static int GetRectX(Int32Rect rect)
	{
		return rect.X;
	}

	/// <summary>
	/// A null image counts as 0 high instead of raising; GetImageWidthOf does the same for width.
	/// </summary>
	internal static int GetImageHeightOf(ImageBase image)
	{
		return (image != null) ? image.Height : 0;
	}

	internal static int GetImageWidthOf(ImageBase image)
	{
		return (image != null) ? image.Width : 0;
	}

	/// <summary>
	/// Deleting-destructor pattern: the TIFF is always closed, bit 0 of flags decides whether the
	/// 4-byte wrapper itself is freed, and the same pointer is returned either way, so callers must
	/// not use it after a freeing call.
	/// </summary>
	internal unsafe static void* DestroyTiffWrapper(CITiffWrapper* wrapper, uint flags)
	{
		CloseTiffFile(wrapper);
		if ((flags & 1) != 0)
		{
			delete(wrapper, 4u);
		}
		return wrapper;
	}

	/// <summary>
	/// The wrapper's first int is zeroed before OpenTiffFile runs, so the native open never sees
	/// leftover memory in it.
	/// </summary>
	internal unsafe static CITiffWrapper* ConstructTiffWrapper(CITiffWrapper* wrapper, ushort* filePath, sbyte* openMode)
	{
		*(int*)wrapper = 0;
		OpenTiffFile(wrapper, filePath, openMode);
		return wrapper;
	}

	/// <summary>
	/// Binary and grey TIFF types map by name. A palette candidate becomes FileFormat value 2 and
	/// every other type value 5, both by numeric cast.
	/// </summary>
	internal static FileFormat ToFileFormat(CITiffIO.ETiffType type)
	{
		switch (type)
		{
		case CITiffIO.ETiffType.tvl_BINARY:
			return FileFormat.TiffBinary;
		case CITiffIO.ETiffType.tvl_GREY:
			return FileFormat.TiffGrey;
		default:
			return (FileFormat)((type == CITiffIO.ETiffType.tvl_PALETTECANDIDATE) ? 2 : 5);
		}
	}

	/// <summary>
	/// A zero JPEG type maps to JpegGrey. JChannelCandidate becomes FileFormat value 4 and any
	/// other type value 5, by numeric cast.
	/// </summary>
	internal static FileFormat ToFileFormat(CIJPegIO.EJPegType type)
	{
		if (type != 0)
		{
			return (FileFormat)((type == CIJPegIO.EJPegType.JChannelCandidate) ? 4 : 5);
		}
		return FileFormat.JpegGrey;
	}

	/// <summary>
	/// The value block sits at the start of the string object, so these casts return the same
	/// address under a different type and move no data.
	/// </summary>
	internal unsafe static std.WideStringVal* GetWideStringVal(std.WideStringPair* pair)
	{
		return (std.WideStringVal*)pair;
	}

	internal unsafe static std.WideStringVal* GetWideStringVal(std.WideStringAlloc* alloc)
	{
		return (std.WideStringVal*)alloc;
	}

	/// <summary>
	/// Destroying a wide char pointer element has nothing to release, so these bodies are empty.
	/// </summary>
	internal unsafe static void DestroyWideChar(std.WideAllocator* allocator, ushort** _Ptr)
	{
	}

	internal unsafe static void DestroyWideCharStatic(std.WideAllocator* _Al, ushort** _Ptr)
	{
	}

	internal unsafe static void DestroyWideChar(std.WideWrapAllocator* allocator, ushort** _Ptr)
	{
	}

	internal unsafe static std.WideStringVal._Bxty* GetWideStringBuffer(std.WideStringAlloc* alloc)
	{
		return (std.WideStringVal._Bxty*)alloc;
	}

	/// <summary>
	/// Frees memory from AllocAligned when given the same element count and size. Blocks of 4096
	/// bytes or more were over-allocated and 32-byte aligned, with the raw address stored in the 4
	/// bytes just below the returned pointer; that raw address is recovered and checked before it
	/// is freed. Smaller blocks are freed as given.
	/// </summary>
	internal unsafe static void FreeAlignedBlock(void* _Ptr, uint _Count, uint _Sz)
	{
		// Rejects counts whose byte size would overflow 32 bits; _Sz must be nonzero, and the
		// callers here pass 1 or 2.
		if (_Count > uint.MaxValue / _Sz)
		{
			_invalid_parameter_noinfo_noreturn();
		}
		if (4096u <= _Count * _Sz)
		{
			// A large aligned block always starts on a 32-byte boundary, so any of the low five
			// bits being set means the pointer did not come from the aligned path.
			if (((nint)_Ptr & 31) != 0)
			{
				_invalid_parameter_noinfo_noreturn();
			}
			// Reads back the raw address that AllocAligned stored just below the aligned pointer.
			uint rawAddress = *(uint*)((byte*)_Ptr - 4);
			if (rawAddress >= (uint)_Ptr)
			{
				_invalid_parameter_noinfo_noreturn();
			}
			// AllocAligned leaves a gap of 4 to 35 bytes between the raw and aligned addresses,
			// and any gap outside that range is refused. For example, raw address 0x1004 aligns to
			// 0x1020, a gap of 28.
			uint offset = (uint)_Ptr - rawAddress;
			if (4 > offset)
			{
				_invalid_parameter_noinfo_noreturn();
			}
			if (offset > 35)
			{
				_invalid_parameter_noinfo_noreturn();
			}
			// The raw address, not the aligned one, is what delete must receive.
			_Ptr = (void*)rawAddress;
		}
		delete(_Ptr);
	}

	/// <summary>
	/// Wide chars are 2 bytes each, so the element size passed on is 2; a count of 2048 or more
	/// takes the aligned path.
	/// </summary>
	internal unsafe static void DeallocateWide(std.WideAllocator* allocator, ushort* _Ptr, uint _Count)
	{
		FreeAlignedBlock(_Ptr, _Count, 2u);
	}

	internal unsafe static void DeallocateWide(std.WideWrapAllocator* allocator, ushort* _Ptr, uint _Count)
	{
		FreeAlignedBlock(_Ptr, _Count, 2u);
	}

	internal unsafe static std.WideWrapAllocator* GetWideWrapAllocator(std.WideStringPair* pair)
	{
		return (std.WideWrapAllocator*)pair;
	}

	internal unsafe static std.WideWrapAllocator* GetWideWrapAllocator(std.WideStringAlloc* alloc)
	{
		return (std.WideWrapAllocator*)alloc;
	}

	/// <summary>
	/// String layout: a 16-byte area holding either the inline characters or a heap pointer, then
	/// the size at offset 16 and the capacity at offset 20.
	/// </summary>
	internal unsafe static uint* GetWideCapacityRef(std.WideStringAlloc* alloc)
	{
		return (uint*)((byte*)alloc + 20);
	}

	internal unsafe static void AssignWideChar(ushort* _Left, ushort* _Right)
	{
		*_Left = *_Right;
	}

	internal unsafe static ushort* PassThrough(ushort* _Val, std.UncheckedTag tag)
	{
		return _Val;
	}

	internal unsafe static ushort* PassThrough(ushort* _Val)
	{
		return _Val;
	}

	internal unsafe static std.WideStringVal* GetWideStringValConst(std.WideStringPair* pair)
	{
		return (std.WideStringVal*)pair;
	}

	internal unsafe static std.WideStringVal* GetWideStringValConst(std.WideStringAlloc* alloc)
	{
		return (std.WideStringVal*)alloc;
	}

	internal unsafe static uint* GetWideSizeRef(std.WideStringAlloc* alloc)
	{
		return (uint*)((byte*)alloc + 16);
	}

	/// <summary>
	/// Sets the size and writes a terminator at the new end. Wide strings with capacity 8 or more
	/// keep their characters on the heap through the pointer at offset 0, and smaller ones keep
	/// them inline. _Newsize must not exceed the capacity, because the terminator is written
	/// without a check.
	/// </summary>
	internal unsafe static void SetWideSize(std.WideString* text, uint _Newsize)
	{
		*(int*)((byte*)text + 16) = (int)_Newsize;
		ushort* buffer = ((*(uint*)((byte*)text + 20) >= 8) ? (*(ushort**)text) : ((ushort*)text));
		buffer[_Newsize] = 0;
	}

	internal unsafe static void ClearWideString(std.WideString* text)
	{
		TidyWideString(text, true, 0u);
	}

	/// <summary>
	/// Bits per pixel by file format: 1 for binary TIFF, 8 for grey TIFF and grey JPEG, 24 for the
	/// Any formats, and 0 for anything unlisted.
	/// </summary>
	internal static int GetBitsPerPixel(FileFormat format)
	{
		switch (format)
		{
		case FileFormat.TiffBinary:
			return 1;
		case FileFormat.TiffGrey:
			return 8;
		case FileFormat.TiffAny:
			return 24;
		case FileFormat.JpegGrey:
			return 8;
		case FileFormat.JpegAny:
			return 24;
		default:
			return 0;
		}
	}

	internal unsafe static void CloseTiff(CITiffWrapper* tiffWriter)
	{
		CloseTiffFile(tiffWriter);
	}

	/// <summary>
	/// Disposes every non-null element, clears each slot before moving on, and finally empties the
	/// list; a null list is ignored. If a Dispose call throws, the later elements keep their
	/// references and the list is not cleared.
	/// </summary>
	internal static void DisposeImages(List<ImageBase> images)
	{
		if (images == null)
		{
			return;
		}
		int index = 0;
		// Count is read again on every pass, so the loop follows the list's current length.
		if (0 < images.Count)
		{
			do
			{
				IDisposable disposable = images[index];
				if (disposable != null)
				{
					disposable.Dispose();
				}
				images[index] = null;
				index++;
			}
			while (index < images.Count);
		}
		images.Clear();
	}

	internal unsafe static CIImageGreyVec* GetGreyVecHandle(NativeRecordC* reference)
	{
		return *(CIImageGreyVec**)((byte*)reference + 4);
	}

	internal unsafe static CIImageGreyVec* GetGreyVecHandleConst(NativeRecordC* reference)
	{
		return *(CIImageGreyVec**)((byte*)reference + 4);
	}

	internal unsafe static CIImageVec* GetImageVecHandle(NativeRecordB* reference)
	{
		return *(CIImageVec**)((byte*)reference + 4);
	}

	internal unsafe static CIImageVec* GetImageVecHandleConst(NativeRecordB* reference)
	{
		return *(CIImageVec**)((byte*)reference + 4);
	}

	internal unsafe static CECCharBuffer* GetCharBufferHandle(NativeCharBufferRef* reference)
	{
		return *(CECCharBuffer**)((byte*)reference + 4);
	}

	internal unsafe static CIImageGreyVec* GetGreyVecPointer(NativeRecordC* reference)
	{
		return *(CIImageGreyVec**)((byte*)reference + 4);
	}

	internal unsafe static CIImageVec* GetImageVecPointer(NativeRecordB* reference)
	{
		return *(CIImageVec**)((byte*)reference + 4);
	}

	/// <summary>
	/// The vector's first field is the begin pointer and elements are 8 bytes, so position 3 lies
	/// 24 bytes in. There is no bounds check against the vector size.
	/// </summary>
	internal unsafe static NativeRecordA* GetRecordAt(std.RecordAVector* vector, uint _Pos)
	{
		return (NativeRecordA*)(*(byte**)vector + _Pos * 8);
	}

	/// <summary>
	/// Element count is the byte distance from begin (offset 0) to end (offset 4), shifted right by
	/// 3 for 8-byte elements: begin 0x1000 and end 0x1028 give 5.
	/// </summary>
	internal unsafe static uint GetVectorSize(std.RecordAVector* vector)
	{
		return (uint)(*(int*)((byte*)vector + 4) - *(int*)vector >> 3);
	}

	internal unsafe static NativeBinRef* GetBinRefAt(std.BinRefVector* vector, uint _Pos)
	{
		return (NativeBinRef*)(*(byte**)vector + _Pos * 8);
	}

	internal unsafe static uint GetVectorSize(std.BinRefVector* vector)
	{
		return (uint)(*(int*)((byte*)vector + 4) - *(int*)vector >> 3);
	}

	/// <summary>
	/// The end pointer lives at offset 4 and the begin pointer at offset 0, matching the two
	/// getters that follow.
	/// </summary>
	internal unsafe static NativeRecordA** GetRecordVectorLast(std.RecordAVectorVal* vector)
	{
		return (NativeRecordA**)((byte*)vector + 4);
	}

	internal unsafe static NativeRecordA** GetRecordVectorFirst(std.RecordAVectorVal* vector)
	{
		return (NativeRecordA**)vector;
	}

	internal unsafe static NativeBinRef** GetBinRefVectorLast(std.BinRefVectorVal* vector)
	{
		return (NativeBinRef**)((byte*)vector + 4);
	}

	internal unsafe static NativeBinRef** GetBinRefVectorFirst(std.BinRefVectorVal* vector)
	{
		return (NativeBinRef**)vector;
	}

	internal unsafe static std.RecordAAllocator* GetRecordAllocator(std.RecordAVectorVal* vector)
	{
		return (std.RecordAAllocator*)vector;
	}

	internal unsafe static std.BinRefAllocator* GetBinRefAllocator(std.BinRefVectorVal* vector)
	{
		return (std.BinRefAllocator*)vector;
	}

	internal unsafe static std.RecordAAllocator* GetRecordAllocator(std.RecordAVectorPair* pair)
	{
		return (std.RecordAAllocator*)pair;
	}

	internal unsafe static std.BinRefAllocator* GetBinRefAllocator(std.BinRefVectorPair* pair)
	{
		return (std.BinRefAllocator*)pair;
	}

	internal unsafe static NativeBinRef** GetBinRefVectorFirstConst(std.BinRefVectorVal* vector)
	{
		return (NativeBinRef**)vector;
	}

	internal unsafe static NativeBinRef** GetBinRefVectorLastConst(std.BinRefVectorVal* vector)
	{
		return (NativeBinRef**)((byte*)vector + 4);
	}

	internal unsafe static NativeBinRef* PassThrough(NativeBinRef* _Val, std.UncheckedTag tag)
	{
		return _Val;
	}

	internal unsafe static NativeBinRef* PassThrough(NativeBinRef* _Val)
	{
		return _Val;
	}

	/// <summary>
	/// Returns an empty tag value that only selects an overload; the pointers are not read.
	/// </summary>
	internal unsafe static std._Nonscalar_ptr_iterator_tag GetPointerCategory(NativeBinRef* first, NativeBinRef* last)
	{
		return default(std._Nonscalar_ptr_iterator_tag);
	}

	internal unsafe static std.BinRefWrapAllocator* GetBinRefWrapAllocator(std.BinRefVectorPair* pair)
	{
		return (std.BinRefWrapAllocator*)pair;
	}

	internal unsafe static std.BinRefWrapAllocator* GetBinRefWrapAllocator(std.BinRefVectorVal* vector)
	{
		return (std.BinRefWrapAllocator*)vector;
	}

	internal unsafe static std.BinRefAllocator* GetBinRefAllocatorConst(std.BinRefVectorPair* pair)
	{
		return (std.BinRefAllocator*)pair;
	}

	internal unsafe static std.BinRefAllocator* GetBinRefAllocatorConst(std.BinRefVectorVal* vector)
	{
		return (std.BinRefAllocator*)vector;
	}

	internal unsafe static void OrphanBinRefIterators(std.BinRefVectorVal* vector)
	{
	}

	internal unsafe static NativeRecordA** GetRecordVectorFirstConst(std.RecordAVectorVal* vector)
	{
		return (NativeRecordA**)vector;
	}

	internal unsafe static NativeRecordA** GetRecordVectorLastConst(std.RecordAVectorVal* vector)
	{
		return (NativeRecordA**)((byte*)vector + 4);
	}

	internal unsafe static NativeRecordA* PassThrough(NativeRecordA* _Val, std.UncheckedTag tag)
	{
		return _Val;
	}

	internal unsafe static NativeRecordA* PassThrough(NativeRecordA* _Val)
	{
		return _Val;
	}

	internal unsafe static std._Nonscalar_ptr_iterator_tag GetPointerCategory(NativeRecordA* first, NativeRecordA* last)
	{
		return default(std._Nonscalar_ptr_iterator_tag);
	}

	internal unsafe static std.RecordAWrapAllocator* GetRecordWrapAllocator(std.RecordAVectorPair* pair)
	{
		return (std.RecordAWrapAllocator*)pair;
	}

	internal unsafe static std.RecordAWrapAllocator* GetRecordWrapAllocator(std.RecordAVectorVal* vector)
	{
		return (std.RecordAWrapAllocator*)vector;
	}

	internal unsafe static void OrphanAll(std._Container_base0* container)
	{
	}

	internal unsafe static std.RecordAAllocator* GetRecordAllocatorConst(std.RecordAVectorPair* pair)
	{
		return (std.RecordAAllocator*)pair;
	}

	internal unsafe static std.RecordAAllocator* GetRecordAllocatorConst(std.RecordAVectorVal* vector)
	{
		return (std.RecordAAllocator*)vector;
	}

	internal unsafe static void OrphanRecordIterators(std.RecordAVectorVal* vector)
	{
	}

	/// <summary>
	/// An image link holds the binary image pointer at offset 4, the grey one at 12, the colour one
	/// at 20 (see GetColourImagePointer) and an ImageType value at 24.
	/// </summary>
	internal unsafe static CIImageGrey* GetGreyImagePointer(NativeImageLink* link)
	{
		return *(CIImageGrey**)((byte*)link + 12);
	}

	internal unsafe static CIImage* GetImagePointer(NativeImageLink* link)
	{
		return *(CIImage**)((byte*)link + 4);
	}

	internal unsafe static ImageType GetImageKind(NativeImageLink* link)
	{
		return (ImageType)(*(int*)((byte*)link + 24));
	}

	/// <summary>
	/// Returns the UTF-16 buffer size needed for _count bytes, terminator included. Passing a null
	/// destination with size 0 makes MultiByteToWideChar report the length only. Three input bytes
	/// that convert to three chars give 4, and an empty input gives 1.
	/// </summary>
	internal unsafe static uint CountWideChars(sbyte* _str, uint _count)
	{
		// Counts above int.MaxValue are refused because the API takes an int length.
		if (_count > 2147483647u)
		{
			throw new ArgumentOutOfRangeException("Size of string exceeds INT_MAX.");
		}
		uint length = (uint)MultiByteToWideChar(3u, 0u, _str, (int)_count, null, 0);
		// A zero result counts as a failure only when there was input to convert, since zero input
		// yields zero.
		if (length == 0 && _count != 0)
		{
			throw new ArgumentException("Conversion from MultiByte to WideChar failed.  Please check the content of the string and/or locale settings.");
		}
		return length + 1;
	}

	/// <summary>
	/// Converts into a caller buffer of _size chars and terminates it, so the converted text must
	/// leave room for the terminator.
	/// </summary>
	internal unsafe static void ConvertToWideChars(ushort* _dest, uint _size, sbyte* _src, uint _count)
	{
		if (_size <= 2147483647u && _count <= 2147483647u)
		{
			uint length = (uint)MultiByteToWideChar(3u, 0u, _src, (int)_count, _dest, (int)_size);
			// Success needs length < _size so that dest[length] stays in bounds: with size 4 and
			// three converted chars the terminator goes at index 3, while size 3 throws. A zero
			// length passes only when _size is 1, the empty-string case.
			if (length < _size && (length != 0 || _size == 1))
			{
				_dest[length] = 0;
				return;
			}
			throw new ArgumentException("Conversion from MultiByte to WideChar failed.  Please check the content of the string and/or locale settings.");
		}
		throw new ArgumentOutOfRangeException("Size of string exceeds INT_MAX.");
	}

	/// <summary>
	/// Builds a string from exactly _count UTF-16 units, so no terminator is needed and embedded
	/// zeros are kept.
	/// </summary>
	internal unsafe static string ReadWideString(ushort* _src, uint _count)
	{
		if (_count > 2147483647u)
		{
			throw new ArgumentOutOfRangeException("Size of string exceeds INT_MAX.");
		}
		return new string((char*)_src, 0, (int)_count);
	}

	/// <summary>
	/// Takes a pointer to a pointer; a null inner pointer yields null, otherwise the text up to its
	/// terminator.
	/// </summary>
	internal unsafe static string ReadWideStringPointer(ushort** _from_object)
	{
		ushort* text = *_from_object;
		return (text != null) ? new string((char*)text) : null;
	}

	/// <summary>
	/// Message and details are joined with one space and a blank part is dropped; a null result
	/// becomes an empty message before System.Exception is thrown.
	/// </summary>
	internal static void ThrowWithDetails(string message, string details)
	{
		throw new System.Exception(NullToEmpty(JoinWithSeparator(message, details, " ")));
	}

	/// <summary>
	/// The exception's wide string text sits at offset 12 of the native exception object.
	/// </summary>
	internal unsafe static std.WideString* GetExceptionText(ImagingException* exception)
	{
		return (std.WideString*)((byte*)exception + 12);
	}

	internal static void ThrowEmptyImagingError()
	{
		ThrowImagingError(string.Empty);
	}

	/// <summary>
	/// Formats as the message, a colon, the quoted element and ' !': ("Bad mode", "x") gives "Bad
	/// mode: 'x' !".
	/// </summary>
	internal static void ThrowFormattedError(string message, string offendingElement)
	{
		ThrowImagingError($"{message}: '{offendingElement}' !");
	}

	/// <summary>
	/// Null short-circuits to true with no native call; otherwise a width or height of zero or less
	/// counts as empty.
	/// </summary>
	[return: MarshalAs(UnmanagedType.U1)]
	internal unsafe static bool IsImageEmpty(CIImage* image)
	{
		return image == null || GetImageWidth(image) <= 0 || GetImageHeight(image) <= 0;
	}

	[return: MarshalAs(UnmanagedType.U1)]
	internal unsafe static bool IsGreyImageEmpty(CIImageGrey* image)
	{
		return image == null || GetGreyWidth(image) <= 0 || GetGreyHeight(image) <= 0;
	}

	[return: MarshalAs(UnmanagedType.U1)]
	internal unsafe static bool IsColourImageEmpty(CIImageColour* image)
	{
		return image == null || GetColourHeight(image) <= 0 || GetColourWidth(image) <= 0;
	}

	/// <summary>
	/// Maps each explicit managed compression to its native twin. ComprDefault depends on the image
	/// kind: binary images get BinCCITTFax4 and every other kind ComprZLIB. Unknown values go to
	/// ThrowError, and ComprZLIB is returned if it comes back.
	/// </summary>
	internal static CITiffIO.ETiffCompression ToTiffCompression(CompressionFormat format, ImageType colorClass)
	{
		switch (format)
		{
		case CompressionFormat.ComprNone:
			return CITiffIO.ETiffCompression.ComprNone;
		case CompressionFormat.ComprZLIB:
			return CITiffIO.ETiffCompression.ComprZLIB;
		case CompressionFormat.ComprLZW:
			return CITiffIO.ETiffCompression.ComprLZW;
		case CompressionFormat.ComprPACKBITS:
			return CITiffIO.ETiffCompression.ComprPACKBITS;
		case CompressionFormat.BinCCITTFax3:
			return CITiffIO.ETiffCompression.BinCCITTFax3;
		case CompressionFormat.BinCCITTFax4:
			return CITiffIO.ETiffCompression.BinCCITTFax4;
		case CompressionFormat.BinCCITTRle:
			return CITiffIO.ETiffCompression.BinCCITTRle;
		case CompressionFormat.GreyJpeg:
			return CITiffIO.ETiffCompression.GreyJpeg;
		case CompressionFormat.ComprDefault:
			return (colorClass != ImageType.ImageBin) ? CITiffIO.ETiffCompression.ComprZLIB : CITiffIO.ETiffCompression.BinCCITTFax4;
		default:
			ThrowError("Unknown CompressionFormat", format.ToString());
			return CITiffIO.ETiffCompression.ComprZLIB;
		}
	}

	/// <summary>
	/// Hands the buffer to the caller: the pointer is returned and the handle slot is set to null,
	/// so the handle no longer refers to it.
	/// </summary>
	internal unsafe static sbyte* ReleaseByteHandle(CharBufferHandle* handle)
	{
		sbyte* value = *(sbyte**)handle;
		*(sbyte**)handle = null;
		return value;
	}

	internal unsafe static sbyte* GetByteHandleValue(CharBufferHandle* handle)
	{
		return *(sbyte**)handle;
	}

	/// <summary>
	/// Frees whatever the handle holds without clearing the slot, so the handle must not be read or
	/// freed again afterwards.
	/// </summary>
	internal unsafe static void FreeByteHandle(CharBufferHandle* handle)
	{
		FreeMemory(*(void**)handle);
	}

	internal unsafe static CharBufferHandle* AllocByteHandle(CharBufferHandle* handle, uint _size)
	{
		*(void**)handle = AllocNative(_size);
		return handle;
	}

	internal unsafe static ushort* GetWideHandleValue(WideCharBufferHandle* handle)
	{
		return *(ushort**)handle;
	}

	internal unsafe static void FreeWideHandle(WideCharBufferHandle* handle)
	{
		FreeMemory(*(void**)handle);
	}

	/// <summary>
	/// Converts a char count to bytes at 2 each. Counts above int.MaxValue become uint.MaxValue so
	/// the doubling cannot wrap: 10 gives 20 bytes, and 0x80000000 gives 0xFFFFFFFF.
	/// </summary>
	internal unsafe static WideCharBufferHandle* AllocWideHandle(WideCharBufferHandle* handle, uint _size)
	{
		uint byteCount = ((_size > 2147483647u) ? uint.MaxValue : (_size << 1));
		*(void**)handle = AllocNative(byteCount);
		return handle;
	}

	internal unsafe static uint GetWideLength(std.WideString* text)
	{
		return *(uint*)((byte*)text + 16);
	}

	/// <summary>
	/// Moving a string into itself leaves it unchanged; otherwise the target's storage is released
	/// first and then the source's contents are taken over.
	/// </summary>
	internal unsafe static std.WideString* MoveAssignWideString(std.WideString* target, std.WideString* _Right)
	{
		if (target != _Right)
		{
			TidyWideString(target, true, 0u);
			MoveWideString(target, _Right);
		}
		return target;
	}

	/// <summary>
	/// Zeroes size and capacity so TidyWideString treats the target as an empty inline string, then
	/// copies from offset 0 with count uint.MaxValue, the npos value, which takes all of _Right.
	/// </summary>
	[SpecialName]
	internal unsafe static std.WideString* AssignString(std.WideString* target, std.WideString* _Right)
	{
		*(int*)((byte*)target + 16) = 0;
		*(int*)((byte*)target + 20) = 0;
		TidyWideString(target, false, 0u);
		AssignWideFrom(target, _Right, 0u, uint.MaxValue);
		return target;
	}

	internal unsafe static std.NarrowStringIterator* GetStringEnd(std.NarrowString* text, std.NarrowStringIterator* iterator)
	{
		// Narrow strings keep up to 16 bytes inline, so a capacity of 16 or more means the pointer
		// at offset 0 is used, while capacity 15 stays inline. The end iterator is the buffer plus
		// the size.
		sbyte* buffer = ((*(uint*)((byte*)text + 20) >= 16) ? (*(sbyte**)text) : ((sbyte*)text));
		*(sbyte**)iterator = buffer + *(int*)((byte*)text + 16);
		return iterator;
	}

	internal unsafe static std.NarrowStringIterator* GetStringBegin(std.NarrowString* text, std.NarrowStringIterator* iterator)
	{
		sbyte* buffer = ((*(uint*)((byte*)text + 20) >= 16) ? (*(sbyte**)text) : ((sbyte*)text));
		*(sbyte**)iterator = buffer;
		return iterator;
	}

	internal unsafe static std.WideWrapAllocator* SelectWideAllocator(std.WideWrapAllocator* target, std.WideWrapAllocator* source, std._Nil nil)
	{
		return source;
	}

	internal unsafe static void FreeWideProxy(std.WideStringAlloc* alloc, std.WideWrapAllocator* _Al)
	{
	}

	internal unsafe static std.NarrowStringIterator* InitStringIterator(std.NarrowStringIterator* iterator, sbyte* _Parg, std._Container_base0* _Pstring)
	{
		*(sbyte**)iterator = _Parg;
		return iterator;
	}

	internal unsafe static std.WideStringIterator* GetWideStringEnd(std.WideString* text, std.WideStringIterator* iterator)
	{
		// Wide form of the end iterator; the inline limit is 8 chars, which fill the same 16-byte
		// area.
		ushort* buffer = ((*(uint*)((byte*)text + 20) >= 8) ? (*(ushort**)text) : ((ushort*)text));
		*(ushort**)iterator = buffer + *(int*)((byte*)text + 16);
		return iterator;
	}

	internal unsafe static std.WideStringIterator* GetWideStringBegin(std.WideString* text, std.WideStringIterator* iterator)
	{
		ushort* buffer = ((*(uint*)((byte*)text + 20) >= 8) ? (*(ushort**)text) : ((ushort*)text));
		*(ushort**)iterator = buffer;
		return iterator;
	}

	internal unsafe static std.WideStringIterator* InitWideIterator(std.WideStringIterator* iterator, ushort* _Parg, std._Container_base0* _Pstring)
	{
		*(ushort**)iterator = _Parg;
		return iterator;
	}

	internal unsafe static std.WideAllocator* CopyWideAllocator(std.WideAllocator* allocator, std.WideAllocator* _Al)
	{
		return allocator;
	}

	internal unsafe static std.WideStringConstIterator* InitWideConstIterator(std.WideStringConstIterator* iterator, ushort* _Parg, std._Container_base0* _Pstring)
	{
		*(ushort**)iterator = _Parg;
		return iterator;
	}

	/// <summary>
	/// Scans to the terminating zero, so the length excludes the terminator; an empty string gives
	/// length 0 and a null pointer gives null.
	/// </summary>
	internal unsafe static string ToManagedString(sbyte* _from_object)
	{
		if (_from_object == null)
		{
			return null;
		}
		sbyte* end = _from_object;
		if (*_from_object != 0)
		{
			do
			{
				end++;
			}
			while (*end != 0);
		}
		int length = (int)(end - _from_object);
		return ReadNarrowString(_from_object, (uint)length);
	}

	internal unsafe static string ToManagedWideString(ushort* _from_object)
	{
		return (_from_object != null) ? new string((char*)_from_object) : null;
	}

	internal unsafe static void PropagateWideAllocator(std.WideWrapAllocator* _Left, std.WideWrapAllocator* _Right)
	{
	}

	[return: MarshalAs(UnmanagedType.U1)]
	internal unsafe static bool IsIteratorEqual(std.WideStringConstIterator* iterator, std.WideStringConstIterator* _Right)
	{
		// Compares the two stored pointers as 32-bit values.
		return *(int*)iterator == *(int*)_Right;
	}

	internal unsafe static int WideIteratorDistance(std.WideStringConstIterator* iterator, std.WideStringConstIterator* _Right)
	{
		// Halves the byte distance into a char count: 0x1010 minus 0x1008 is 8 bytes, giving 4.
		// The arithmetic shift keeps negative distances negative.
		return *(int*)iterator - *(int*)_Right >> 1;
	}

	internal unsafe static int WideIteratorDistance(std.WideStringIterator* iterator, std.WideStringConstIterator* _Right)
	{
		return *(int*)iterator - *(int*)_Right >> 1;
	}

	internal unsafe static ushort* GetWideIteratorPointer(std.WideStringIterator* iterator)
	{
		return *(ushort**)iterator;
	}

	internal unsafe static void VerifyWideIterators(std.WideStringConstIterator* iterator, std.WideStringConstIterator* other)
	{
	}

	internal unsafe static ushort* GetWideConstIteratorPointer(std.WideStringConstIterator* iterator)
	{
		return *(ushort**)iterator;
	}

	internal unsafe static std.random_access_iterator_tag* GetIteratorCategory(std.random_access_iterator_tag* tag, std.NarrowStringIterator* iterator)
	{
		return tag;
	}

	/// <summary>
	/// Reserves room for Last minus First chars first, then lets the input_iterator_tag overload
	/// add them.
	/// </summary>
	internal unsafe static void ConstructWideFromRange(std.WideString* text, sbyte* _First, sbyte* _Last, std.forward_iterator_tag tag)
	{
		ReserveWideString(text, (uint)(_Last - _First));
		std.input_iterator_tag inputTag = default(std.input_iterator_tag);
		ConstructWideFromRange(text, _First, _Last, inputTag);
	}

	internal unsafe static void PropagateWideAllocator(std.WideWrapAllocator* _Left, std.WideWrapAllocator* _Right, std.PropagateTag tag)
	{
	}

	internal unsafe static std.WideWrapAllocator* CopyWideWrapAllocator(std.WideWrapAllocator* allocator, std.WideWrapAllocator* _Right)
	{
		return allocator;
	}

	internal unsafe static sbyte* GetStringIteratorPointer(std.NarrowStringIterator* iterator)
	{
		return *(sbyte**)iterator;
	}

	/// <summary>
	/// Grows the capacity to at least _Newcap but never below the current size: it returns early
	/// when the size already exceeds the request or the capacity already equals it.
	/// </summary>
	internal unsafe static void ReserveWideString(std.WideString* text, uint _Newcap)
	{
		uint size = *(uint*)((byte*)text + 16);
		if (size > _Newcap || *(int*)((byte*)text + 20) == (int)_Newcap)
		{
			return;
		}
		uint oldSize = size;
		// When GrowWideString reports true, the old size is written back and the terminator placed
		// again in the possibly new buffer, so the contents stay as they were.
		if (GrowWideString(text, _Newcap, true))
		{
			*(int*)((byte*)text + 16) = (int)oldSize;
			ushort* buffer = ((*(uint*)((byte*)text + 20) >= 8) ? (*(ushort**)text) : ((ushort*)text));
			buffer[oldSize] = 0;
		}
	}

	/// <summary>
	/// Adds the pointer distance from _First to _Last to *_Off in place.
	/// </summary>
	internal unsafe static void AddDistance(sbyte* _First, sbyte* _Last, uint* _Off)
	{
		*(int*)_Off = (int)(*(int*)_Off + (_Last - _First));
	}

	internal unsafe static std.random_access_iterator_tag* GetIteratorCategory(std.random_access_iterator_tag* tag, sbyte** iterator)
	{
		return tag;
	}

	internal unsafe static void AddDistance(sbyte* _First, sbyte* _Last, uint* _Off, std.random_access_iterator_tag tag)
	{
		*(int*)_Off = (int)(*(int*)_Off + (_Last - _First));
	}

	/// <summary>
	/// Stores _C into _N consecutive chars and returns the start; an _N of 0 writes nothing.
	/// </summary>
	internal unsafe static ushort* wmemset(ushort* _S, ushort _C, uint _N)
	{
		ushort* current = _S;
		if (0 < _N)
		{
			do
			{
				*current = _C;
				current++;
				_N--;
			}
			while (_N > 0);
		}
		return _S;
	}

	internal unsafe static ushort* FillWideChars(ushort* _First, uint _Count, ushort _Ch)
	{
		uint remaining = _Count;
		ushort* current = _First;
		if (0 < _Count)
		{
			do
			{
				*current = _Ch;
				current++;
				remaining--;
			}
			while (remaining > 0);
		}
		return _First;
	}

	/// <summary>
	/// Writes _Count copies of _Ch from index _Off without checking bounds and without updating the
	/// size or terminator, so the caller must make sure _Off + _Count fits the capacity. A count of
	/// 1 is a single direct store.
	/// </summary>
	internal unsafe static void FillWideString(std.WideString* text, uint _Off, uint _Count, ushort _Ch)
	{
		if (_Count == 1)
		{
			ushort* buffer = ((*(uint*)((byte*)text + 20) >= 8) ? (*(ushort**)text) : ((ushort*)text));
			buffer[_Off] = _Ch;
			return;
		}
		ushort* start = ((*(uint*)((byte*)text + 20) >= 8) ? (*(ushort**)text) : ((ushort*)text));
		uint remaining = _Count;
		ushort* current = start + _Off;
		if (0 < _Count)
		{
			do
			{
				*current = _Ch;
				current++;
				remaining--;
			}
			while (remaining > 0);
		}
	}

	internal unsafe static std._Container_base0* GetIteratorContainer(std._Iterator_base0* iterator)
	{
		return null;
	}

	internal unsafe static void AdoptIterator(std._Iterator_base0* iterator, void* container)
	{
	}

	internal unsafe static uint* GetNarrowSizeRef(std.NarrowStringAlloc* alloc)
	{
		return (uint*)((byte*)alloc + 16);
	}

	/// <summary>
	/// The allocators carry no state, so any two compare equal and WrapAllocatorsDiffer reports
	/// false.
	/// </summary>
	[return: MarshalAs(UnmanagedType.U1)]
	internal unsafe static bool AllocatorsEqual(std.WideAllocator* left, std.WideAllocator* right)
	{
		return true;
	}

	[return: MarshalAs(UnmanagedType.U1)]
	internal unsafe static bool WrapAllocatorsEqual(std.WideWrapAllocator* _Left, std.WideWrapAllocator* _Right)
	{
		return true;
	}

	[return: MarshalAs(UnmanagedType.U1)]
	internal unsafe static bool WrapAllocatorsDiffer(std.WideWrapAllocator* _Left, std.WideWrapAllocator* _Right)
	{
		return false;
	}

	/// <summary>
	/// Zero size and capacity mark the string as empty and inline before TidyWideString runs, since
	/// a capacity below 8 selects the inline buffer.
	/// </summary>
	internal unsafe static std.WideString* InitWideString(std.WideString* text)
	{
		*(int*)((byte*)text + 16) = 0;
		*(int*)((byte*)text + 20) = 0;
		TidyWideString(text, false, 0u);
		return text;
	}

	internal unsafe static std.WideAllocator* ForwardWideAllocator(std.WideAllocator* _Arg)
	{
		return _Arg;
	}

	internal unsafe static std.WideStringPair* InitWidePair(std.WideStringPair* pair, std._One_then_variadic_args_t tag, std.WideAllocator* _Val1)
	{
		*(int*)((byte*)pair + 16) = 0;
		*(int*)((byte*)pair + 20) = 0;
		return pair;
	}

	internal unsafe static std.WideAllocator* ForwardWideAllocatorAlt(std.WideAllocator* _Arg)
	{
		return _Arg;
	}

	internal unsafe static std.WideStringAlloc* InitWideStringAlloc(std.WideStringAlloc* alloc, std.WideAllocator* _Al)
	{
		*(int*)((byte*)alloc + 16) = 0;
		*(int*)((byte*)alloc + 20) = 0;
		return alloc;
	}

	internal unsafe static std.WideWrapAllocator* ForwardWrapAllocator(std.WideWrapAllocator* _Arg)
	{
		return _Arg;
	}

	/// <summary>
	/// Transfers _Right's contents to target. An inline source (capacity below 8) is copied
	/// including its terminator, while a heap source gives up its pointer and has it set to null.
	/// Size and capacity are then copied and the source is reset to empty.
	/// </summary>
	internal unsafe static void MoveWideString(std.WideString* target, std.WideString* _Right)
	{
		if (*(uint*)((byte*)_Right + 20) < 8u)
		{
			// Size plus one includes the terminator: a 5-char inline string copies 6 chars, which
			// is 12 bytes.
			uint count = (uint)(*(int*)((byte*)_Right + 16) + 1);
			if (count != 0)
			{
				memmove(target, _Right, count << 1);
			}
		}
		else
		{
			if (target != null)
			{
				*(void**)target = *(void**)_Right;
			}
			*(void**)_Right = null;
		}
		*(int*)((byte*)target + 16) = *(int*)((byte*)_Right + 16);
		*(int*)((byte*)target + 20) = *(int*)((byte*)_Right + 20);
		TidyWideString(_Right, false, 0u);
	}

	internal unsafe static std.WideString* ForwardWideString(std.WideString* _Arg)
	{
		return _Arg;
	}

	internal unsafe static std.WideString* MoveConstructWideString(std.WideString* target, std.WideString* _Right)
	{
		*(int*)((byte*)target + 16) = 0;
		*(int*)((byte*)target + 20) = 0;
		TidyWideString(target, false, 0u);
		MoveWideString(target, _Right);
		return target;
	}

	[SpecialName]
	internal unsafe static std.WideAllocator* AssignWideAllocator(std.WideAllocator* allocator, std.WideAllocator* other)
	{
		return allocator;
	}

	internal unsafe static std.WideWrapAllocator* AssignAllocator(std.WideWrapAllocator* allocator, std.WideAllocator* _Right)
	{
		return allocator;
	}

	internal unsafe static std.WideAllocator* ForwardWideAllocatorCopy(std.WideAllocator* _Arg)
	{
		return _Arg;
	}

	internal unsafe static std.WideStringVal* InitWideStringVal(std.WideStringVal* value)
	{
		*(int*)((byte*)value + 16) = 0;
		*(int*)((byte*)value + 20) = 0;
		return value;
	}

	internal unsafe static std.WideStringPair* InitWidePairAlt(std.WideStringPair* pair, std._One_then_variadic_args_t tag, std.WideAllocator* _Val1)
	{
		*(int*)((byte*)pair + 16) = 0;
		*(int*)((byte*)pair + 20) = 0;
		return pair;
	}

	internal unsafe static std.WideStringAlloc* InitWideStringAllocAlt(std.WideStringAlloc* alloc, std.WideAllocator* _Al)
	{
		*(int*)((byte*)alloc + 16) = 0;
		*(int*)((byte*)alloc + 20) = 0;
		return alloc;
	}

	internal unsafe static std.WideAllocator* InitWideAllocator(std.WideAllocator* allocator)
	{
		return allocator;
	}

	/// <summary>
	/// True when _Ptr points inside the current characters, from the buffer start up to but not
	/// including the size end; a null pointer is never inside. A caller can use this to detect a
	/// source that aliases the string itself.
	/// </summary>
	[return: MarshalAs(UnmanagedType.U1)]
	internal unsafe static bool IsInWideStringBuffer(std.WideString* text, ushort* _Ptr)
	{
		if (_Ptr != null)
		{
			uint capacity = *(uint*)((byte*)text + 20);
			ushort* start = ((capacity >= 8) ? (*(ushort**)text) : ((ushort*)text));
			if (_Ptr >= start)
			{
				ushort* buffer = ((capacity >= 8) ? (*(ushort**)text) : ((ushort*)text));
				if ((byte*)buffer + *(int*)((byte*)text + 16) * 2 > (byte*)_Ptr)
				{
					return true;
				}
			}
		}
		return false;
	}

	internal unsafe static uint* GetWideSizeRefConst(std.WideStringAlloc* alloc)
	{
		return (uint*)((byte*)alloc + 16);
	}

	internal unsafe static uint GetWideSize(std.WideString* text)
	{
		return *(uint*)((byte*)text + 16);
	}

	/// <summary>
	/// The byte count is N times 2, and memmove handles overlapping ranges.
	/// </summary>
	internal unsafe static ushort* wmemmove(ushort* _S1, ushort* _S2, uint _N)
	{
		return (ushort*)memmove(_S1, _S2, _N << 1);
	}

	internal unsafe static ushort* MoveWideChars(ushort* _First1, ushort* _First2, uint _Count)
	{
		if (_Count == 0)
		{
			return _First1;
		}
		return (ushort*)memmove(_First1, _First2, _Count << 1);
	}

	internal unsafe static uint GetWideMaxAlloc(std.WideAllocator* allocator)
	{
		return 2147483647u;
	}

	internal unsafe static uint GetWideMaxAllocStatic(std.WideAllocator* _Al)
	{
		return 2147483647u;
	}

	internal unsafe static uint GetWideMaxAlloc(std.WideWrapAllocator* allocator, std._Nil nil)
	{
		return 2147483647u;
	}

	internal unsafe static std.WideWrapAllocator* GetWideWrapAllocatorConst(std.WideStringPair* pair)
	{
		return (std.WideWrapAllocator*)pair;
	}

	internal unsafe static std.WideWrapAllocator* GetWideWrapAllocatorConst(std.WideStringAlloc* alloc)
	{
		return (std.WideWrapAllocator*)alloc;
	}

	/// <summary>
	/// The maximum size is one below the allocator limit of 2147483647 chars.
	/// </summary>
	internal unsafe static uint GetWideMaxSize(std.WideString* text)
	{
		return 2147483646u;
	}

	internal unsafe static ushort* AllocateWide(std.WideAllocator* allocator, uint _Count)
	{
		return (ushort*)AllocAligned(_Count, 2u, true);
	}

	internal unsafe static ushort* AllocateWide(std.WideWrapAllocator* allocator, uint _Count)
	{
		return (ushort*)AllocAligned(_Count, 2u, true);
	}

	internal unsafe static void ConstructWidePointer(std.WideAllocator* allocator, ushort** _Ptr, ushort** value)
	{
		if (_Ptr != null)
		{
			*_Ptr = *value;
		}
	}

	internal unsafe static void ConstructWidePointerStatic(std.WideAllocator* _Al, ushort** _Ptr, ushort** value)
	{
		if (_Ptr != null)
		{
			*_Ptr = *value;
		}
	}

	internal unsafe static ushort** ForwardWidePointer(ushort** _Arg)
	{
		return _Arg;
	}

	internal unsafe static void ConstructWidePointer(std.WideWrapAllocator* allocator, ushort** _Ptr, ushort** value)
	{
		if (_Ptr != null)
		{
			*_Ptr = *value;
		}
	}

	internal unsafe static std.WideString* InitWideString(std.WideString* text, ushort* _Ptr, uint _Count)
	{
		*(int*)((byte*)text + 16) = 0;
		*(int*)((byte*)text + 20) = 0;
		TidyWideString(text, false, 0u);
		AssignWideFrom(text, _Ptr, _Count);
		return text;
	}

	/// <summary>
	/// Allocates _Count elements of _Sz bytes, and a count of 0 returns null. With
	/// _Try_aligned_allocation set and 4096 bytes or more, extra space is taken, the returned
	/// pointer is rounded up to 32 bytes, and the raw address is saved just below it for
	/// FreeAlignedBlock. Smaller requests use a plain allocation.
	/// </summary>
	internal unsafe static void* AllocAligned(uint _Count, uint _Sz, [MarshalAs(UnmanagedType.U1)] bool _Try_aligned_allocation)
	{
		if (_Count == 0)
		{
			return null;
		}
		// A product that would exceed 32 bits raises bad_alloc rather than wrapping into a small
		// allocation.
		if (uint.MaxValue / _Sz < _Count)
		{
			ThrowBadAlloc();
		}
		void* result;
		uint size = _Count * _Sz;
		if (_Try_aligned_allocation && 4096u <= size)
		{
			// The 35 spare bytes cover the worst-case rounding of 31 plus the 4-byte slot; a sum
			// that wraps past uint.MaxValue is caught by the next test.
			uint paddedSize = size + 35;
			if (paddedSize <= size)
			{
				ThrowBadAlloc();
			}
			uint rawAddress = (uint)@new(paddedSize);
			if (rawAddress == 0)
			{
				_invalid_parameter_noinfo_noreturn();
			}
			// Adding 35 and then clearing the low five bits always leaves at least 4 bytes below
			// the result: raw address 0x2008 gives 0x2020, and the raw address is written at
			// 0x201C.
			result = (void*)((rawAddress + 35) & 0xFFFFFFE0u);
			*(uint*)((byte*)result - 4) = rawAddress;
		}
		else
		{
			result = @new(size);
			if (result == null)
			{
				_invalid_parameter_noinfo_noreturn();
			}
		}
		return result;
	}

	/// <summary>
	/// Placement form: no memory is allocated and the given address is returned.
	/// </summary>
	internal unsafe static void* @new(uint _Size, void* _Where)
	{
		return _Where;
	}

	[SpecialName]
	internal unsafe static std.NarrowAllocator* AssignNarrowAllocator(std.NarrowAllocator* allocator, std.NarrowAllocator* other)
	{
		return allocator;
	}

	internal unsafe static sbyte* PassThrough(sbyte* _Val, std.UncheckedTag tag)
	{
		return _Val;
	}

	internal unsafe static sbyte* PassThrough(sbyte* _Val)
	{
		return _Val;
	}

	internal unsafe static std.NarrowStringVal* GetNarrowStringVal(std.NarrowStringPair* pair)
	{
		return (std.NarrowStringVal*)pair;
	}

	internal unsafe static std.NarrowStringVal* GetNarrowStringVal(std.NarrowStringAlloc* alloc)
	{
		return (std.NarrowStringVal*)alloc;
	}

	/// <summary>
	/// Calls ThrowError with a fixed message when IsColourImageEmpty holds; CheckGreyImageNotEmpty
	/// and CheckImageNotEmpty do the same for their kinds.
	/// </summary>
	internal unsafe static void CheckColourImageNotEmpty(CIImageColour* image)
	{
		if (IsColourImageEmpty(image))
		{
			ThrowError("Empty image !");
		}
	}

	internal unsafe static void CheckGreyImageNotEmpty(CIImageGrey* image)
	{
		if (IsGreyImageEmpty(image))
		{
			ThrowError("Empty image !");
		}
	}

	/// <summary>
	/// A zero JPEG type maps to ImageGrey. JChannelCandidate becomes ImageType value 3 and any
	/// other value becomes 0, by numeric cast.
	/// </summary>
	internal static ImageType JpegTypeToImageType(CIJPegIO.EJPegType type)
	{
		if (type != 0)
		{
			return (ImageType)((type == CIJPegIO.EJPegType.JChannelCandidate) ? 3 : 0);
		}
		return ImageType.ImageGrey;
	}

	internal unsafe static CIImageColour* GetColourImageHandle(NativeColourRef* reference)
	{
		return *(CIImageColour**)((byte*)reference + 4);
	}

	internal unsafe static CIImageColour* GetColourImagePointer(NativeImageLink* link)
	{
		return *(CIImageColour**)((byte*)link + 20);
	}

	/// <summary>
	/// Accepts only the four binary B_ formats; grey formats fall to ThrowError, and
	/// BALIGN_1_LE_R2L is returned if it comes back. ToGreyAlignment below accepts only the three
	/// G_ formats.
	/// </summary>
	internal static CIPixelBufferIO.EBinaryAlignment ToBinaryAlignment(PixelArrayFormat format)
	{
		switch (format)
		{
		case PixelArrayFormat.B_ALIGN_4_LE_L2R:
			return CIPixelBufferIO.EBinaryAlignment.BALIGN_4_LE_L2R;
		case PixelArrayFormat.B_ALIGN_1_LE_R2L:
			return CIPixelBufferIO.EBinaryAlignment.BALIGN_1_LE_R2L;
		case PixelArrayFormat.B_ALIGN_1_LE_L2R:
			return CIPixelBufferIO.EBinaryAlignment.BALIGN_1_LE_L2R;
		case PixelArrayFormat.B_ALIGN_2_LE_L2R:
			return CIPixelBufferIO.EBinaryAlignment.BALIGN_2_LE_L2R;
		default:
			ThrowError("Unsupported pixel array format: " + format.ToString());
			return CIPixelBufferIO.EBinaryAlignment.BALIGN_1_LE_R2L;
		}
	}

	internal static CIPixelBufferIO.EGreyAlignment ToGreyAlignment(PixelArrayFormat format)
	{
		switch (format)
		{
		case PixelArrayFormat.G_ALIGN_4_LE_L2R:
			return CIPixelBufferIO.EGreyAlignment.GALIGN_4_LE_L2R;
		case PixelArrayFormat.G_ALIGN_1_LE_L2R:
			return CIPixelBufferIO.EGreyAlignment.GALIGN_1_LE_L2R;
		case PixelArrayFormat.G_ALIGN_2_LE_L2R:
			return CIPixelBufferIO.EGreyAlignment.GALIGN_2_LE_L2R;
		default:
			ThrowError("Unsupported pixel array format: " + format.ToString());
			return CIPixelBufferIO.EGreyAlignment.GALIGN_1_LE_L2R;
		}
	}

	internal static void InitialiseConstants()
	{
		// Four times the arctangent of 1 is pi, which is stored in PiConstant.
		PiConstant = System.Math.Atan(1.0) * 4.0;
	}

	[return: MarshalAs(UnmanagedType.U1)]
	internal static bool AnglesEqual(double angle1, double angle2)
	{
		// Treats angles within 0.01 of each other as equal: 45.0 and 45.005 match, while 45.0 and
		// 45.02 do not.
		return System.Math.Abs(angle1 - angle2) <= 0.01;
	}

	/// <summary>
	/// Brings an angle into the range from 0 inclusive to 360 exclusive by adding or subtracting
	/// whole turns: -30 becomes 330 and 725 becomes 5. NaN passes through unchanged because every
	/// comparison with it is false.
	/// </summary>
	internal static double NormaliseAngle(double angle)
	{
		if (angle < 0.0)
		{
			do
			{
				angle += 360.0;
			}
			while (angle < 0.0);
		}
		if (angle >= 360.0)
		{
			do
			{
				angle -= 360.0;
			}
			while (angle >= 360.0);
		}
		return angle;
	}

	/// <summary>
	/// Both default rotate modes are RotateInterpolate.
	/// </summary>
	internal static CIRotateScaleGrey.ERotateMode DefaultGreyRotateMode()
	{
		return CIRotateScaleGrey.ERotateMode.RotateInterpolate;
	}

	internal static CIRotateScale.ERotateMode DefaultRotateMode()
	{
		return CIRotateScale.ERotateMode.RotateInterpolate;
	}

	internal static double abs(double _Xx)
	{
		return System.Math.Abs(_Xx);
	}

	/// <summary>
	/// A zero count skips memmove and returns the destination unchanged.
	/// </summary>
	internal unsafe static sbyte* MoveChars(sbyte* _First1, sbyte* _First2, uint _Count)
	{
		if (_Count == 0)
		{
			return _First1;
		}
		return (sbyte*)memmove(_First1, _First2, _Count);
	}

	internal unsafe static void AssignChar(sbyte* _Left, sbyte* _Right)
	{
		*_Left = *_Right;
	}

	/// <summary>
	/// Assignment clears the target's first int instead of copying it from other.
	/// </summary>
	[SpecialName]
	internal unsafe static std._Container_base12* AssignContainerBase(std._Container_base12* container, std._Container_base12* other)
	{
		*(int*)container = 0;
		return container;
	}

	/// <summary>
	/// Copies the container's first int into the iterator when a parent is given; a null parent
	/// leaves the iterator untouched.
	/// </summary>
	internal unsafe static void AdoptContainer(std._Iterator_base12* iterator, std._Container_base12* _Parent)
	{
		if (_Parent != null)
		{
			*(int*)iterator = *(int*)_Parent;
		}
	}

	internal unsafe static void DestroyExceptionPtr(std.exception_ptr* exceptionPtr)
	{
		__ExceptionPtrDestroy(exceptionPtr);
	}

	[SpecialName]
	internal unsafe static std.exception_ptr* CopyExceptionPtr(std.exception_ptr* exceptionPtr, std.exception_ptr* _Rhs)
	{
		__ExceptionPtrCopy(exceptionPtr, _Rhs);
		return exceptionPtr;
	}

	[SpecialName]
	internal unsafe static std.StatelessA* AssignStateless(std.StatelessA* target, std.StatelessA* source)
	{
		return target;
	}

	[SpecialName]
	internal unsafe static std.StatelessB* AssignStateless(std.StatelessB* target, std.StatelessB* source)
	{
		return target;
	}

	/// <summary>
	/// A native range keeps its minimum double at offset 8 and its maximum at offset 16.
	/// </summary>
	internal unsafe static void GetRangeBounds(CECRangeBase* range, double* dMin, double* dMax)
	{
		*dMin = *(double*)((byte*)range + 8);
		*dMax = *(double*)((byte*)range + 16);
	}

	/// <summary>
	/// Negative HRESULTs are failures and go to _com_issue_error; zero and positive success codes
	/// pass through.
	/// </summary>
	internal static void ThrowIfHResultFailed(int hr)
	{
		if (hr < 0)
		{
			_com_issue_error(hr);
		}
	}

	/// <summary>
	/// Builds a BSTR wrapper around a new 12-byte data block. If InitBstrData throws, the finally
	/// block frees the block because constructed is still false. A failed allocation leaves a null
	/// result, which is stored and then reported through _com_issue_error.
	/// </summary>
	internal unsafe static _bstr_t* InitBstrWrapper(_bstr_t* wrapper, ushort* bstr, [MarshalAs(UnmanagedType.U1)] bool fCopy)
	{
		_bstr_t.Data_t* result;
		_bstr_t.Data_t* block = (_bstr_t.Data_t*)@new(12u);
		bool constructed = false;
		try
		{
			if (block != null)
			{
				result = InitBstrData(block, bstr, fCopy);
			}
			else
			{
				result = null;
			}
			constructed = true;
		}
		finally
		{
			if (!constructed)
			{
				delete(block, 12u);
			}
		}
		*(_bstr_t.Data_t**)wrapper = result;
		if (result == null)
		{
			_com_issue_error(-2147024882);
		}
		return wrapper;
	}

	/// <summary>
	/// Releases the data block through ReleaseBstrData and clears the wrapper, so a second call
	/// does nothing; FreeBstrWrapper below does the same.
	/// </summary>
	internal unsafe static void ReleaseBstr(_bstr_t* wrapper)
	{
		_bstr_t.Data_t* data = *(_bstr_t.Data_t**)wrapper;
		if (data != null)
		{
			ReleaseBstrData(data);
			*(_bstr_t.Data_t**)wrapper = null;
		}
	}

	internal unsafe static void FreeBstrWrapper(_bstr_t* wrapper)
	{
		_bstr_t.Data_t* data = *(_bstr_t.Data_t**)wrapper;
		if (data != null)
		{
			ReleaseBstrData(data);
			*(_bstr_t.Data_t**)wrapper = null;
		}
	}

	/// <summary>
	/// Data block layout: the wide BSTR at offset 0, a narrow copy at 4 that starts null, and a
	/// count at 8 that starts at 1.
	/// </summary>
	internal unsafe static _bstr_t.Data_t* InitBstrData(_bstr_t.Data_t* data, ushort* bstr, [MarshalAs(UnmanagedType.U1)] bool fCopy)
	{
		*(int*)((byte*)data + 4) = 0;
		*(int*)((byte*)data + 8) = 1;
		// With fCopy set and a non-null BSTR, an exact byte-length copy is made, keeping embedded
		// zeros; otherwise the caller's BSTR is stored as is and is later freed by FreeBstrData.
		if (fCopy && bstr != null)
		{
			ushort* copy = SysAllocStringByteLen((sbyte*)bstr, SysStringByteLen(bstr));
			*(ushort**)data = copy;
			if (copy != null)
			{
				return data;
			}
			_com_issue_error(-2147024882);
		}
		*(ushort**)data = bstr;
		return data;
	}

	/// <summary>
	/// Same deleting pattern as DestroyTiffWrapper: the contents are always freed, and bit 0 of
	/// flags decides whether the 12-byte block itself is freed.
	/// </summary>
	internal unsafe static void* DestroyBstrData(_bstr_t.Data_t* data, uint flags)
	{
		FreeBstrData(data);
		if ((flags & 1) != 0)
		{
			delete(data, 12u);
		}
		return data;
	}

	internal unsafe static ushort** GetBstrPointer(_bstr_t.Data_t* data)
	{
		return (ushort**)data;
	}

	internal unsafe static void* AllocBstrData(uint sz)
	{
		return @new(sz);
	}

	internal unsafe static void DisposeBstrData(_bstr_t.Data_t* data)
	{
		FreeBstrData(data);
	}

	/// <summary>
	/// Frees the BSTR with SysFreeString and the narrow copy with FreeMemory, nulling each slot so
	/// a repeated call finds nothing to free.
	/// </summary>
	internal unsafe static void FreeBstrData(_bstr_t.Data_t* data)
	{
		ushort* wide = *(ushort**)data;
		if (wide != null)
		{
			SysFreeString(wide);
			*(ushort**)data = null;
		}
		sbyte* narrow = *(sbyte**)((byte*)data + 4);
		if (narrow != null)
		{
			FreeMemory(narrow);
			*(sbyte**)((byte*)data + 4) = null;
		}
	}

	/// <summary>
	/// Initialises the destination first because VariantCopy clears its destination before copying
	/// and so needs a valid VARIANT there; a failing HRESULT goes to _com_issue_error.
	/// </summary>
	[SpecialName]
	internal unsafe static _variant_t* CopyVariant(_variant_t* variant, _variant_t* varSrc)
	{
		VariantInit((tagVARIANT*)variant);
		int hr = VariantCopy((tagVARIANT*)variant, (tagVARIANT*)varSrc);
		if (hr < 0)
		{
			_com_issue_error(hr);
		}
		return variant;
	}

	/// <summary>
	/// With fCopy the source is deep-copied and left as it is. Otherwise its 16 raw bytes are taken
	/// over and the source's type field is set to 0, so only the new variant owns the contents.
	/// </summary>
	internal unsafe static _variant_t* AssignVariant(_variant_t* variant, tagVARIANT* varSrc, [MarshalAs(UnmanagedType.U1)] bool fCopy)
	{
		if (fCopy)
		{
			VariantInit((tagVARIANT*)variant);
			int hr = VariantCopy((tagVARIANT*)variant, varSrc);
			if (hr >= 0)
			{
				return variant;
			}
			_com_issue_error(hr);
		}
		CopyMemorySafe(variant, 16u, varSrc, 16u);
		*(short*)varSrc = 0;
		return variant;
	}

	internal unsafe static void ClearVariant(_variant_t* variant)
	{
		VariantClear((tagVARIANT*)variant);
	}

	internal unsafe static void ClearNarrowString(std.NarrowString* text)
	{
		TidyNarrowString(text, true, 0u);
	}

	/// <summary>
	/// Same pattern as AssignString, for narrow strings: reset to an empty inline string, then copy
	/// all of _Right from offset 0.
	/// </summary>
	[SpecialName]
	internal unsafe static std.NarrowString* CopyNarrowString(std.NarrowString* text, std.NarrowString* _Right)
	{
		*(int*)((byte*)text + 16) = 0;
		*(int*)((byte*)text + 20) = 0;
		TidyNarrowString(text, false, 0u);
		AssignNarrowFrom(text, _Right, 0u, uint.MaxValue);
		return text;
	}

	internal unsafe static std.NarrowWrapAllocator* SelectNarrowAllocator(std.NarrowWrapAllocator* target, std.NarrowWrapAllocator* source, std._Nil nil)
	{
		return source;
	}

	internal unsafe static std.NarrowWrapAllocator* GetNarrowWrapAllocator(std.NarrowStringAlloc* alloc)
	{
		return (std.NarrowWrapAllocator*)alloc;
	}

	internal unsafe static std.NarrowWrapAllocator* GetNarrowWrapAllocatorConst(std.NarrowStringAlloc* alloc)
	{
		return (std.NarrowWrapAllocator*)alloc;
	}

	internal unsafe static std.NarrowStringAlloc* InitNarrowStringAlloc(std.NarrowStringAlloc* alloc, std.NarrowAllocator* _Al)
	{
		*(int*)((byte*)alloc + 16) = 0;
		*(int*)((byte*)alloc + 20) = 0;
		return alloc;
	}

	internal unsafe static uint GetNarrowSize(std.NarrowString* text)
	{
		return *(uint*)((byte*)text + 16);
	}

	internal unsafe static std.NarrowWrapAllocator* GetNarrowWrapAllocator(std.NarrowStringPair* pair)
	{
		return (std.NarrowWrapAllocator*)pair;
	}

	internal unsafe static std.NarrowWrapAllocator* GetNarrowWrapAllocatorConst(std.NarrowStringPair* pair)
	{
		return (std.NarrowWrapAllocator*)pair;
	}

	internal unsafe static std.NarrowAllocator* CopyNarrowAllocator(std.NarrowAllocator* allocator, std.NarrowAllocator* _Al)
	{
		return allocator;
	}

	internal unsafe static void FreeBytes(std.NarrowWrapAllocator* allocator, sbyte* _Ptr, uint _Count)
	{
		FreeAlignedBlock(_Ptr, _Count, 1u);
	}

	internal unsafe static std.NarrowWrapAllocator* AssignNarrowWrapAllocator(std.NarrowWrapAllocator* allocator, std.NarrowAllocator* _Right)
	{
		return allocator;
	}

	internal unsafe static uint* GetNarrowCapacityRef(std.NarrowStringAlloc* alloc)
	{
		return (uint*)((byte*)alloc + 20);
	}

	internal unsafe static uint* GetNarrowSizeRefConst(std.NarrowStringAlloc* alloc)
	{
		return (uint*)((byte*)alloc + 16);
	}

	internal unsafe static std.NarrowStringVal._Bxty* GetNarrowBuffer(std.NarrowStringAlloc* alloc)
	{
		return (std.NarrowStringVal._Bxty*)alloc;
	}

	internal unsafe static std.NarrowStringVal* GetNarrowStringValConst(std.NarrowStringAlloc* alloc)
	{
		return (std.NarrowStringVal*)alloc;
	}

	internal unsafe static std.NarrowStringVal* GetNarrowStringValConst(std.NarrowStringPair* pair)
	{
		return (std.NarrowStringVal*)pair;
	}

	/// <summary>
	/// One below uint.MaxValue, the narrow allocator's limit.
	/// </summary>
	internal unsafe static uint GetNarrowMaxSize(std.NarrowString* text)
	{
		return 4294967294u;
	}

	internal unsafe static void DeallocateNarrow(std.NarrowAllocator* allocator, sbyte* _Ptr, uint _Count)
	{
		FreeAlignedBlock(_Ptr, _Count, 1u);
	}

	internal unsafe static uint GetNarrowMaxAlloc(std.NarrowWrapAllocator* allocator, std._Nil nil)
	{
		return uint.MaxValue;
	}

	internal unsafe static sbyte* AllocateNarrow(std.NarrowWrapAllocator* allocator, uint _Count)
	{
		return (sbyte*)AllocAligned(_Count, 1u, true);
	}

	internal unsafe static uint GetNarrowMaxAlloc(std.NarrowAllocator* _Al)
	{
		return uint.MaxValue;
	}

	internal unsafe static sbyte* AllocateNarrow(std.NarrowAllocator* allocator, uint _Count)
	{
		return (sbyte*)AllocAligned(_Count, 1u, true);
	}

	internal unsafe static uint GetNarrowMaxAllocStatic(std.NarrowAllocator* allocator)
	{
		return uint.MaxValue;
	}

	internal unsafe static std.NarrowAllocator* ForwardNarrowAllocator(std.NarrowAllocator* _Arg)
	{
		return _Arg;
	}

	internal unsafe static std.NarrowStringPair* InitNarrowPair(std.NarrowStringPair* pair, std._One_then_variadic_args_t tag, std.NarrowAllocator* _Val1)
	{
		*(int*)((byte*)pair + 16) = 0;
		*(int*)((byte*)pair + 20) = 0;
		return pair;
	}

	internal unsafe static void DestroyNarrowChar(std.NarrowWrapAllocator* allocator, sbyte** _Ptr)
	{
	}

	internal unsafe static void ConstructNarrowPointer(std.NarrowWrapAllocator* allocator, sbyte** _Ptr, sbyte** value)
	{
		if (_Ptr != null)
		{
			*_Ptr = *value;
		}
	}

	internal unsafe static std.NarrowStringVal* InitNarrowStringVal(std.NarrowStringVal* value)
	{
		*(int*)((byte*)value + 16) = 0;
		*(int*)((byte*)value + 20) = 0;
		return value;
	}

	[SpecialName]
	internal unsafe static std.StatelessC* AssignStateless(std.StatelessC* target, std.StatelessC* source)
	{
		return target;
	}

	[SpecialName]
	internal unsafe static std.StatelessD* AssignStateless(std.StatelessD* target, std.StatelessD* source)
	{
		return target;
	}

	internal unsafe static std.NarrowAllocator* ForwardNarrowAllocatorAlt(std.NarrowAllocator* _Arg)
	{
		return _Arg;
	}

	internal unsafe static void DestroyNarrowChar(std.NarrowAllocator* _Al, sbyte** _Ptr)
	{
	}

	internal unsafe static sbyte** ForwardNarrowPointer(sbyte** _Arg)
	{
		return _Arg;
	}

	internal unsafe static void ConstructNarrowPointer(std.NarrowAllocator* _Al, sbyte** _Ptr, sbyte** value)
	{
		if (_Ptr != null)
		{
			*_Ptr = *value;
		}
	}

	[SpecialName]
	internal unsafe static std.StatelessE* AssignStateless(std.StatelessE* target, std.StatelessE* source)
	{
		return target;
	}

	internal unsafe static void DestroyNarrowCharAlt(std.NarrowAllocator* allocator, sbyte** _Ptr)
	{
	}

	internal unsafe static void ConstructNarrowPointerAlt(std.NarrowAllocator* allocator, sbyte** _Ptr, sbyte** value)
	{
		if (_Ptr != null)
		{
			*_Ptr = *value;
		}
	}

	/// <summary>
	/// A blank b returns a unchanged, even when a is blank or null; otherwise a blank a returns b.
	/// Only two non-blank parts are joined: ("a", "b", " ") gives "a b".
	/// </summary>
	internal static string JoinWithSeparator(string a, string b, string separator)
	{
		if (string.IsNullOrWhiteSpace(b))
		{
			return a;
		}
		if (string.IsNullOrWhiteSpace(a))
		{
			return b;
		}
		return $"{a}{separator}{b}";
	}

	internal static string NullToEmpty(string str)
	{
		return str ?? string.Empty;
	}

	/// <summary>
	/// Path.GetExtension includes the dot and returns null for null input, which becomes an empty
	/// string here.
	/// </summary>
	internal static string GetFileExtension(string str)
	{
		return NullToEmpty(Path.GetExtension(str));
	}

	internal static string GetLowerFileExtension(string str)
	{
		// ToLower uses the current culture.
		return GetFileExtension(str).ToLower();
	}

	[return: MarshalAs(UnmanagedType.U1)]
	internal unsafe static bool IsWStringEmpty(CECWString* str)
	{
		return GetWStringLength(str) <= 0;
	}

	[return: MarshalAs(UnmanagedType.U1)]
	internal static bool IsTiffFileName(string str)
	{
		// Lowering makes the test case-insensitive, so scan.TIF and scan.tiff both match; a name
		// without an extension gives an empty string and no match.
		string extension = GetFileExtension(str).ToLower();
		return extension == ".tif" || extension == ".tiff";
	}

	[return: MarshalAs(UnmanagedType.U1)]
	internal static bool IsJpegFileName(string str)
	{
		string extension = GetFileExtension(str).ToLower();
		// Accepts the .jpg, .jpeg and .jp2 extensions.
		return extension == ".jpg" || extension == ".jpeg" || extension == ".jp2";
	}

	/// <summary>
	/// These kind helpers ignore their argument and return a fixed ImageType for the pointer's
	/// static type.
	/// </summary>
	internal unsafe static ImageType GetImageKindOf(CIImage* image)
	{
		return ImageType.ImageBin;
	}

	internal unsafe static ImageType GetGreyKindOf(CIImageGrey* image)
	{
		return ImageType.ImageGrey;
	}

	internal unsafe static ImageType GetColourKindOf(CIImageColour* image)
	{
		return ImageType.ImageColor;
	}

	internal unsafe static ImageType GetImageVecKindOf(CIImageVec* images)
	{
		return ImageType.ImageBin;
	}

	internal unsafe static ImageType GetGreyVecKindOf(CIImageGreyVec* images)
	{
		return ImageType.ImageGrey;
	}

	internal unsafe static void CheckImageNotEmpty(CIImage* image)
	{
		if (IsImageEmpty(image))
		{
			ThrowError("Empty image !");
		}
	}

	/// <summary>
	/// Binary and grey map by name. A palette candidate becomes ImageType value 3 and other types
	/// become 0, the same split that ToFileFormat makes.
	/// </summary>
	internal static ImageType TiffTypeToImageType(CITiffIO.ETiffType type)
	{
		switch (type)
		{
		case CITiffIO.ETiffType.tvl_BINARY:
			return ImageType.ImageBin;
		case CITiffIO.ETiffType.tvl_GREY:
			return ImageType.ImageGrey;
		default:
			return (ImageType)((type == CITiffIO.ETiffType.tvl_PALETTECANDIDATE) ? 3 : 0);
		}
	}

	/// <summary>
	/// Used when cleanup after a failed load throws again; the new exception keeps both the
	/// original exception and the cleanup exception.
	/// </summary>
	internal static void ThrowNestedLoadException(System.Exception innerException, System.Exception nestedException)
	{
		throw new CrtDetails.ModuleLoadExceptionHandlerException("A nested exception occurred after the primary exception that caused the C++ module to fail to load.\n", innerException, nestedException);
	}

	internal static void ThrowModuleLoadException(string errorMessage)
	{
		throw new CrtDetails.ModuleLoadException(errorMessage);
	}

	internal static void ThrowModuleLoadExceptionWithInner(string errorMessage, System.Exception innerException)
	{
		throw new CrtDetails.ModuleLoadException(errorMessage, innerException);
	}

	/// <summary>
	/// Adds the handler to the module uninitializer; InitializeUninitializer uses this for
	/// OnDomainUnload.
	/// </summary>
	internal static void RegisterUnloadHandler(EventHandler handler)
	{
		CrtDetails.ModuleUninitializer._ModuleUninitializer.AddHandler(handler);
	}

	/// <summary>
	/// Reads a native GUID as one 4-byte field, two 2-byte fields and eight single bytes, in
	/// machine byte order, matching the parameter order of the Guid constructor.
	/// </summary>
	[SecuritySafeCritical]
	internal unsafe static Guid ToSystemGuid(_GUID* guid)
	{
		byte* bytes = (byte*)guid;
		return new Guid(*(uint*)bytes, *(ushort*)(bytes + 4), *(ushort*)(bytes + 6), bytes[8], bytes[9], bytes[10], bytes[11], bytes[12], bytes[13], bytes[14], bytes[15]);
	}

	[return: MarshalAs(UnmanagedType.U1)]
	internal static bool __scrt_is_safe_for_managed_code()
	{
		return __scrt_native_dllmain_reason > 1u;
	}

	[SecuritySafeCritical]
	internal unsafe static int NoOpDomainCallback(void* cookie)
	{
		GC.KeepAlive(int.MaxValue);
		return 0;
	}

	/// <summary>
	/// True when per-process data exists but is not yet initialised, or when native data exists, is
	/// not initialised and native startup has not begun.
	/// </summary>
	[SecuritySafeCritical]
	[return: MarshalAs(UnmanagedType.U1)]
	internal static bool NeedsDefaultDomainInit()
	{
		return (HasPerProcessData() && !PerProcessInitialized) || (HasNativeData() && !NativeInitialized && __scrt_current_native_startup_state == __scrt_native_startup_state.uninitialized);
	}

	[return: MarshalAs(UnmanagedType.U1)]
	internal static bool IsShuttingDown()
	{
		return ShutdownStarted;
	}

	/// <summary>
	/// The Reset helpers from here on return the shared flags and progress markers to zero, false
	/// or NotStarted.
	/// </summary>
	internal static void ResetHandlerRegistered()
	{
		HandlerRegistered = 0;
	}

	internal static void ResetUnloadGuard()
	{
		UnloadGuard = 0;
	}

	internal static void ResetIsInitialized()
	{
		IsInitialized = false;
	}

	internal static void ResetUnloadProgressState()
	{
		UnloadProgressState = CrtDetails.Progress.NotStarted;
	}

	internal static void ResetExitProgress()
	{
		ExitProgress = CrtDetails.Progress.NotStarted;
	}

	internal static void ResetStartupProgress()
	{
		StartupProgress = CrtDetails.Progress.NotStarted;
	}

	internal static void ResetShutdownProgress()
	{
		ShutdownProgress = CrtDetails.Progress.NotStarted;
	}

	/// <summary>
	/// The error message is set before the work starts, so if initialisation throws, the message
	/// that GetLoadErrorMessage returns names this step.
	/// </summary>
	[SecuritySafeCritical]
	internal unsafe static void InitializeDefaultDomain(CrtDetails.LanguageSupport* support)
	{
		SetLoadErrorMessage((ErrorMessageRoot*)support, "The C++ module failed to load while attempting to initialize the default appdomain.\n");
		InitializeDefaultAppDomainCore();
	}

	/// <summary>
	/// Records this step's message first, then registers OnDomainUnload with the module
	/// uninitializer.
	/// </summary>
	[SecurityCritical]
	[DebuggerStepThrough]
	internal unsafe static void InitializeUninitializer(CrtDetails.LanguageSupport* support)
	{
		SetLoadErrorMessage((ErrorMessageRoot*)support, "The C++ module failed to load during registration for the unload events.\n");
		RegisterUnloadHandler(OnDomainUnload);
	}

	[SecurityCritical]
	internal static void RunAppExitCallback()
	{
		_app_exit_callback();
	}

	/// <summary>
	/// Order matters: run the exit callback, mark per-process data uninitialised, then, only if
	/// native startup had completed, run _cexit and reset the native startup state, and finally
	/// clear NativeInitialized. Returns 0.
	/// </summary>
	[SecurityCritical]
	internal unsafe static int ExitCallbackCookie(void* cookie)
	{
		_exit_callback();
		PerProcessInitialized = false;
		if (NativeStartupCompleted)
		{
			_cexit();
			__scrt_current_native_startup_state = __scrt_native_startup_state.uninitialized;
			NativeStartupCompleted = false;
		}
		NativeInitialized = false;
		return 0;
	}

	/// <summary>
	/// Does nothing until HandlerRegistered is set, and the interlocked swap of UnloadGuard lets
	/// only the first caller through. That caller always runs the app exit callback, but
	/// UninitializeModule runs only when its decrement leaves ModuleCount at 0.
	/// </summary>
	[PrePrepareMethod]
	[SecurityCritical]
	[ReliabilityContract(Consistency.WillNotCorruptState, Cer.Success)]
	internal static void OnDomainUnload(object sender, EventArgs e)
	{
		if (HandlerRegistered != 0 && Interlocked.Exchange(ref UnloadGuard, 1) == 0)
		{
			bool lastModule = Interlocked.Decrement(ref ModuleCount) == 0;
			RunAppExitCallback();
			if (lastModule)
			{
				UninitializeModule();
			}
		}
	}

	/// <summary>
	/// Undoes the module count taken by LoadManagedModule after a failed load, with the same steps
	/// as OnDomainUnload but without its guards. Any exception during cleanup is wrapped together
	/// with the original load exception, and non-exception throws are wrapped with a null nested
	/// exception.
	/// </summary>
	[DebuggerStepThrough]
	[ReliabilityContract(Consistency.WillNotCorruptState, Cer.Success)]
	[SecurityCritical]
	internal unsafe static void CleanupAfterLoadFailure(CrtDetails.LanguageSupport* support, System.Exception innerException)
	{
		try
		{
			bool lastModule = Interlocked.Decrement(ref ModuleCount) == 0;
			RunAppExitCallback();
			if (lastModule)
			{
				UninitializeModule();
			}
		}
		catch (System.Exception nestedException)
		{
			ThrowNestedLoadException(innerException, nestedException);
		}
		catch
		{
			ThrowNestedLoadException(innerException, null);
		}
	}

	/// <summary>
	/// Allocates the GCHandle that holds load error messages and keeps its value in the first int
	/// of the support object. This must run before SetLoadErrorMessage or GetLoadErrorMessage, and
	/// DestroyLanguageSupport frees the handle.
	/// </summary>
	[SecurityCritical]
	internal unsafe static CrtDetails.LanguageSupport* ConstructLanguageSupport(CrtDetails.LanguageSupport* support)
	{
		AllocLoadErrorHandle((ErrorMessageRoot*)support);
		return support;
	}

	[SecurityCritical]
	internal unsafe static void DestroyLanguageSupport(CrtDetails.LanguageSupport* support)
	{
		FreeLoadErrorHandle((ErrorMessageRoot*)support);
	}

	/// <summary>
	/// Sets the generic failure message, increments ModuleCount and then initialises the module.
	/// Any failure, CLS-compliant or not, triggers cleanup and is rethrown as a ModuleLoadException
	/// carrying the latest recorded message.
	/// </summary>
	[SecurityCritical]
	[ReliabilityContract(Consistency.WillNotCorruptState, Cer.Success)]
	[DebuggerStepThrough]
	internal unsafe static void LoadManagedModule(CrtDetails.LanguageSupport* support)
	{
		bool counted = false;
		RuntimeHelpers.PrepareConstrainedRegions();
		try
		{
			SetLoadErrorMessage((ErrorMessageRoot*)support, "The C++ module failed to load.\n");
			RuntimeHelpers.PrepareConstrainedRegions();
			// The increment sits in the finally block of an empty try inside a constrained region,
			// so an asynchronous abort cannot cut it off midway; counted records that it happened.
			try
			{
			}
			finally
			{
				Interlocked.Increment(ref ModuleCount);
				counted = true;
			}
			InitializeModule(support);
		}
		catch (System.Exception ex)
		{
			// Cleanup runs only when the increment was taken, so a failure before it does not
			// decrement a count that was never added.
			if (counted)
			{
				CleanupAfterLoadFailure(support, ex);
			}
			ThrowModuleLoadExceptionWithInner(GetLoadErrorMessage((ErrorMessageRoot*)support), ex);
		}
		catch
		{
			if (counted)
			{
				CleanupAfterLoadFailure(support, null);
			}
			ThrowModuleLoadExceptionWithInner(GetLoadErrorMessage((ErrorMessageRoot*)support), null);
		}
	}

	/// <summary>
	/// The first int of root holds the GCHandle value written by AllocLoadErrorHandle, and the
	/// handle's target is the current message string.
	/// </summary>
	[SecuritySafeCritical]
	internal unsafe static string GetLoadErrorMessage(ErrorMessageRoot* root)
	{
		IntPtr pointer = new IntPtr(*(int*)root);
		GCHandle handle = (GCHandle)pointer;
		return (string)handle.Target;
	}

	[DebuggerStepThrough]
	[SecurityCritical]
	internal unsafe static ErrorMessageRoot* SetLoadErrorMessage(ErrorMessageRoot* root, string message)
	{
		// Replaces the target of the existing handle; the handle itself and the stored int stay
		// the same.
		IntPtr pointer = new IntPtr(*(int*)root);
		GCHandle handle = (GCHandle)pointer;
		handle.Target = message;
		return root;
	}

	[DebuggerStepThrough]
	[SecurityCritical]
	internal unsafe static void FreeLoadErrorHandle(ErrorMessageRoot* root)
	{
		// Frees the handle and zeroes the stored int, so the support object no longer refers to
		// it.
		IntPtr pointer = new IntPtr(*(int*)root);
		GCHandle handle = (GCHandle)pointer;
		handle.Free();
		*(int*)root = 0;
	}

	[DebuggerStepThrough]
	[SecuritySafeCritical]
	internal unsafe static ErrorMessageRoot* AllocLoadErrorHandle(ErrorMessageRoot* root)
	{
		// Allocates a normal handle with no target yet, which SetLoadErrorMessage fills later. The
		// handle value is truncated to an int, which holds it only in a 32-bit process.
		IntPtr pointer = (IntPtr)GCHandle.Alloc(null);
		*(int*)root = (int)pointer.ToPointer();
		return root;
	}

	/// <summary>
	/// Forwards to the uint overload; a negative count becomes a very large unsigned value.
	/// </summary>
	[ReliabilityContract(Consistency.WillNotCorruptState, Cer.Success)]
	[SecurityCritical]
	internal unsafe static void __ehvec_dtor(void* ptr, uint size, int count, delegate*<void*, void> destructor)
	{
		__ehvec_dtor(ptr, size, (uint)count, destructor);
	}

	/// <summary>
	/// A null ManagedHandle returns null; otherwise the stored value is turned back into a GCHandle
	/// and returned boxed.
	/// </summary>
	[DebuggerStepThrough]
	[SecurityCritical]
	internal unsafe static ValueType GetManagedValue()
	{
		if (ManagedHandle != null)
		{
			IntPtr pointer = new IntPtr(ManagedHandle);
			return (ValueType)GCHandle.FromIntPtr(pointer);
		}
		return null;
	}

	/// <summary>
	/// Clears the stored handle before StoreManagedValue saves the new value.
	/// </summary>
	[SecurityCritical]
	[DebuggerStepThrough]
	internal unsafe static void SetManagedValue(object value)
	{
		ManagedHandle = null;
		StoreManagedValue(value);
	}

	[DebuggerStepThrough]
	[return: MarshalAs(UnmanagedType.U1)]
	[SecurityCritical]
	internal static bool HasManagedLock()
	{
		return GetLockObject() != null;
	}

	/// <summary>
	/// The first acquisition, when no lock object exists yet, creates one and resets the depth to
	/// 0. Each call then adds one, so nested calls reach 1, 2 and so on.
	/// </summary>
	[SecurityCritical]
	[DebuggerStepThrough]
	internal static void AcquireLockDepth()
	{
		if (!HasManagedLock())
		{
			SetManagedValue(new object());
			LockDepth = 0;
		}
		LockDepth++;
	}

	/// <summary>
	/// Each release subtracts one, and the lock object is released only on the step down to 0. An
	/// unmatched release drives the depth below zero and releases nothing.
	/// </summary>
	[DebuggerStepThrough]
	[SecurityCritical]
	internal static void ReleaseLockDepth()
	{
		LockDepth--;
		if (LockDepth == 0)
		{
			ReleaseManagedValue();
		}
	}

	[DebuggerStepThrough]
	[SecurityCritical]
	internal static void EnterManagedLock()
	{
		Monitor.Enter(GetLockObject());
	}

	[SecurityCritical]
	[DebuggerStepThrough]
	internal static void ExitManagedLock()
	{
		Monitor.Exit(GetLockObject());
	}

	/// <summary>
	/// Locks only when a lock object exists and reports whether it did; TryExitManagedLock mirrors
	/// this so the calls stay paired.
	/// </summary>
	[return: MarshalAs(UnmanagedType.U1)]
	[DebuggerStepThrough]
	[SecurityCritical]
	internal static bool TryEnterManagedLock()
	{
		bool result = false;
		if (HasManagedLock())
		{
			EnterManagedLock();
			result = true;
		}
		return result;
	}

	[SecurityCritical]
	[return: MarshalAs(UnmanagedType.U1)]
	[DebuggerStepThrough]
	internal static bool TryExitManagedLock()
	{
		bool result = false;
		if (HasManagedLock())
		{
			ExitManagedLock();
			result = true;
		}
		return result;
	}

	/// <summary>
	/// Raises the depth, creating the lock object if needed, and reports whether a lock object is
	/// now present.
	/// </summary>
	[DebuggerStepThrough]
	[SecurityCritical]
	[return: MarshalAs(UnmanagedType.U1)]
	internal static bool BeginLockScope()
	{
		AcquireLockDepth();
		return HasManagedLock();
	}

	[DebuggerStepThrough]
	[SecurityCritical]
	internal static void EndLockScope()
	{
		ReleaseLockDepth();
	}

	/// <summary>
	/// Appends func to the exit list described by the three pointers, growing the list when it is
	/// full. Returns 0 on success, and -1 for a null func, when no lock object exists, or when
	/// growth runs out of memory.
	/// </summary>
	[SecurityCritical]
	internal unsafe static int _atexit_helper(delegate*<void> func, uint* __pexit_list_size, delegate*<void>** __ponexitend_e, delegate*<void>** __ponexitbegin_e)
	{
		delegate*<void> registered = null;
		if (func == null)
		{
			return -1;
		}
		if (TryEnterManagedLock())
		{
			try
			{
				try
				{
					delegate*<void>* begin = (delegate*<void>*)DecodePointer(*__ponexitbegin_e);
					delegate*<void>* end = (delegate*<void>*)DecodePointer(*__ponexitend_e);
					int usedBytes = (int)((byte*)end - (byte*)begin);
					// The test is true when the used entry count has reached the capacity: 32 used
					// out of 32 triggers growth, while 31 out of 32 still has room.
					if (*__pexit_list_size - 1 < (uint)usedBytes >> 2)
					{
						try
						{
							uint currentBytes = *__pexit_list_size * 4;
							// Growth adds as many bytes as are in use, capped at 2048: a 32-entry
							// list of 128 bytes grows to 256 bytes and 64 entries, and from 512
							// entries on the list grows by 512 entries at a time.
							uint extraBytes = (currentBytes < 2048u) ? currentBytes : 2048u;
							IntPtr grown = Marshal.ReAllocHGlobal(new IntPtr(begin), new IntPtr((int)(currentBytes + extraBytes)));
							end = (delegate*<void>*)((byte*)grown.ToPointer() + usedBytes);
							begin = (delegate*<void>*)grown.ToPointer();
							uint currentSize = *__pexit_list_size;
							uint increment = (512u < currentSize) ? 512u : currentSize;
							*__pexit_list_size = currentSize + increment;
						}
						catch (OutOfMemoryException)
						{
							// If the larger reallocation runs out of memory, a retry adds only 4
							// entries; if that also fails, the outer catch leaves registered null
							// and the stored pointers unchanged.
							IntPtr grown = Marshal.ReAllocHGlobal(new IntPtr(begin), new IntPtr((int)((*__pexit_list_size + 4) * 4)));
							end = (delegate*<void>*)((byte*)grown.ToPointer() + ((byte*)end - (byte*)begin));
							begin = (delegate*<void>*)grown.ToPointer();
							*__pexit_list_size += 4;
						}
					}
					*end = func;
					// Both pointers are encoded again only after the entry is in place, so a
					// failure earlier leaves the old list intact.
					end++;
					registered = func;
					*__ponexitbegin_e = (delegate*<void>*)EncodePointer(begin);
					*__ponexitend_e = (delegate*<void>*)EncodePointer(end);
				}
				catch (OutOfMemoryException)
				{
				}
			}
			finally
			{
				// The lock is released in finally, so an exception in the append path cannot leave
				// it held.
				TryExitManagedLock();
			}
			if (registered != null)
			{
				return 0;
			}
		}
		return -1;
	}

	/// <summary>
	/// Sets up an empty 32-entry, 128-byte exit list with begin equal to end. Returns 1 only when a
	/// lock scope could be begun, and 0 otherwise.
	/// </summary>
	[DebuggerStepThrough]
	[SecurityCritical]
	internal unsafe static int _initatexit_m()
	{
		int result = 0;
		if (BeginLockScope())
		{
			IntPtr block = Marshal.AllocHGlobal(128);
			OnExitBegin = (delegate*<void>*)EncodePointer(block.ToPointer());
			OnExitEnd = OnExitBegin;
			ExitListSize = 32u;
			result = 1;
		}
		return result;
	}

	/// <summary>
	/// App-domain form of the same setup; it reports 1 even when no lock scope was begun.
	/// </summary>
	[SecurityCritical]
	[DebuggerStepThrough]
	internal unsafe static int _initatexit_app_domain()
	{
		if (BeginLockScope())
		{
			IntPtr block = Marshal.AllocHGlobal(128);
			__onexitbegin_app_domain = (delegate*<void>*)EncodePointer(block.ToPointer());
			__onexitend_app_domain = __onexitbegin_app_domain;
			__exit_list_size_app_domain = 32u;
		}
		return 1;
	}

	/// <summary>
	/// Finds the module through a type defined in it, so tokens resolve against this module.
	/// </summary>
	[DebuggerStepThrough]
	internal static ModuleHandle GetThisModuleHandle()
	{
		return typeof(CrtDetails.ThisModule).Module.ModuleHandle;
	}

	/// <summary>
	/// Treats the pointer's value as a metadata method token, resolves it within this module and
	/// returns the method's native entry point; the value is truncated to int for the lookup.
	/// </summary>
	[SecurityCritical]
	[DebuggerStepThrough]
	internal unsafe static delegate*<void*> ResolveMethodPointer(delegate*<void*> methodToken)
	{
		ModuleHandle module = GetThisModuleHandle();
		RuntimeMethodHandle method = module.ResolveMethodHandle((int)(void*)methodToken);
		IntPtr pointer = method.GetFunctionPointer();
		return (delegate*<void*>)pointer.ToPointer();
	}
}
