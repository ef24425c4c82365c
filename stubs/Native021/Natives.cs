// Stand-in for the native functions 021_part's Module1 calls: the C runtime, oleaut32, user32, comsupp and the
// plug-in's own native code (the four-letter names). Module1 derives from NativeCode so that it calls them by
// their plain names. The C runtime pieces and the COM reference counting (through the interface's vtable) do
// their work here; what only Windows or the missing native code can do throws PlatformNotSupportedException.
using System;
using System.Runtime.InteropServices;

public unsafe class NativeCode
{
    protected static Exception Unavailable(string what) => new PlatformNotSupportedException(what + " is native code that is not available here");
    /// <summary>IUnknown::AddRef (slot 1) or Release (slot 2) of a COM interface pointer.</summary>
    protected static uint ComCall(void* unk, int slot) => ((delegate* unmanaged[Stdcall]<void*, uint>)(*(void***)unk)[slot])(unk);
    /// <summary>Stores an interface pointer into an 8-byte slot: AddRef the new one, Release the old one.</summary>
    protected static void ComAssign(void* slot, void* p) { if (p != null) ComCall(p, 1); var old = *(void**)slot; *(void**)slot = p; if (old != null) ComCall(old, 2); }
    static void ComStore(void* slot, void* p) { *(void**)slot = p; if (p != null) ComCall(p, 1); }
    protected static void ComRelease(void* slot) { var p = *(void**)slot; *(void**)slot = null; if (p != null) ComCall(p, 2); }

    // C runtime and the C++ allocation operator
    static readonly int* errno = (int*)Marshal.AllocHGlobal(sizeof(int));
    /// <summary>
    /// One errno cell shared by every thread in this stub, unlike the C runtime, where errno is per
    /// thread; a value set on one thread can be read or overwritten by another.
    /// </summary>
    public static int* _errno() => errno;
    /// <summary>Returns, as with an invalid-parameter handler installed, so the caller's error code comes back.</summary>
    public static void _invalid_parameter_noinfo() { }
    /// <summary>
    /// Buffer.MemoryCopy copies overlapping buffers as memmove would, while the C runtime's memcpy
    /// leaves overlap undefined, so code that copies within one buffer may work here but not
    /// against the real runtime.
    /// </summary>
    public static void* memcpy(void* d, void* s, ulong n) { Buffer.MemoryCopy(s, d, (long)n, (long)n); return d; }
    public static void* memset(void* d, int v, ulong n) { for (ulong i = 0; i < n; i++) ((byte*)d)[i] = (byte)v; return d; }
    public static double fabs(double x) => Math.Abs(x);
    public static void* @new(ulong size) => (void*)Marshal.AllocHGlobal((IntPtr)(long)size);

    // oleaut32, user32 (Windows only)
    public static tagSAFEARRAY* SafeArrayCreate(ushort vt, uint cDims, tagSAFEARRAYBOUND* b) => throw Unavailable("oleaut32 SafeArrayCreate");
    public static int SafeArrayDestroy(tagSAFEARRAY* p) => throw Unavailable("oleaut32 SafeArrayDestroy");
    public static int SafeArrayLock(tagSAFEARRAY* p) => throw Unavailable("oleaut32 SafeArrayLock");
    public static int SafeArrayUnlock(tagSAFEARRAY* p) => throw Unavailable("oleaut32 SafeArrayUnlock");
    public static int SafeArrayRedim(tagSAFEARRAY* p, tagSAFEARRAYBOUND* b) => throw Unavailable("oleaut32 SafeArrayRedim");
    public static char* SysAllocStringByteLen(sbyte* s, uint len) => throw Unavailable("oleaut32 SysAllocStringByteLen");
    public static uint SysStringByteLen(char* s) => throw Unavailable("oleaut32 SysStringByteLen");
    public static void SysFreeString(char* s) => throw Unavailable("oleaut32 SysFreeString");
    public static HICON__* GetCursor() => throw Unavailable("user32 GetCursor");
    public static HICON__* SetCursor(HICON__* c) => throw Unavailable("user32 SetCursor");
    public static HICON__* LoadCursorW(void* hInst, char* name) => throw Unavailable("user32 LoadCursorW");

    // comsupp and the plug-in's throw helpers: they never return
    public static void _com_issue_error(int hr) => throw new COMException("_com_issue_error", hr);
    public static void arue(int hr) => throw new COMException("HRESULT failure", hr);
    public static void arsu() => throw new OverflowException("bad array new length");

    // the plug-in's allocation, iterator and COM smart-pointer pieces
    public static void* ashd(ulong n) => (void*)Marshal.AllocHGlobal((IntPtr)(long)n);
    public static void asgf(void* p, ulong n) => Marshal.FreeHGlobal((IntPtr)p);
    public static ulong axrn(ulong n) => checked(n * 24);
    /// <summary>Iterator debugging hooks: nothing to do in a release build.</summary>
    public static void assy(std._Iterator_base0* it, void* owner) { }
    public static void arsy(std._Container_base0* c) { }
    public static bool aruw(ComBstr* s) => *(void**)s == null;
    public static void asoo(ObjectCoreA* slot, IAeccSite* p) => ComAssign(slot, p);
    public static void atfv(ProfileRefHandle* s, IAeccProfile* p) => ComStore(s, p);
    public static void atgd(SitelessAlignmentsRef* s, IAeccAlignmentsSiteless* p) => ComStore(s, p);
    public static void atge(ProfilesRef* s, IAeccProfiles* p) => ComStore(s, p);
    public static void atgf(ATL.AlignmentStyleSlot* s, IAeccAlignmentStyle* p) => ComStore(s, p);
    public static void atgg(ATL.AlignmentStylesSlot* s, IAeccAlignmentStyles* p) => ComStore(s, p);
    public static bool atgh(AlignmentRef* s, IAeccAlignment* p) => *(void**)s == p;
    public static void atgi(AlignmentRef* s, IAeccAlignment* p) => ComStore(s, p);
    public static void atgj(AlignmentsRef* s, IAeccAlignments* p) => ComStore(s, p);
    public static void atmi(AnnHandle* h) => ComRelease(h);
    public static void atml(AnoHandle* h) => ComRelease(h);

    // the plug-in's native code: strings, trees, lists and record destructors
    public static char* aruv(ComBstr* s) => throw Unavailable("BSTR copy");
    public static void asve(ATL.CComVariant* v, char* s) => throw Unavailable("VARIANT from a BSTR");
    public static bool atgp(SafeArrayHandle* s) => throw Unavailable("SAFEARRAY resize check");
    public static void atgv(RoadGmNode* t, IteratorResult* r, ValueRef* v) => throw Unavailable("RoadGm tree insert");
    public static ListNode* atmv(RoadGmNode* t, NativeHandle8A* key) => throw Unavailable("RoadGm tree lower bound");
    public static void athk(TreeHead* t) => throw Unavailable("tree head destructor");
    public static void atid(BufferPtr* p) => throw Unavailable("tree value destructor");
    public static void atiu(BufferPtr* p, ValueRef* v) => throw Unavailable("tree value constructor");
    public static void atlr(BstrWrapper.Data_t* d) => throw Unavailable("BSTR wrapper release");
    public static void atlw(BstrWrapper.Data_t* d) => throw Unavailable("BSTR wrapper destructor");
    public static char* bpqo(StrArg* s) => throw Unavailable("string key text");
    public static int bprr(NativeHandle8A* a, char* b) => throw Unavailable("string key compare");
    public static void bjsa(std.PviList* p) => throw Unavailable("PVI list constructor");
    public static void bjsz(std.PviNodeAllocator* a, long head) => throw Unavailable("PVI list node release");
    public static void bjta(std.PviNodeAllocator* a, long head) => throw Unavailable("PVI list head release");
    public static void bjth(std.Blob8Bytes014* p) => throw Unavailable("PVI list iterator destructor");
    public static void bjtj(std.Blob16Bytes039* p) => throw Unavailable("PVI list value constructor");
    public static GeometryInterop.Object.ValidityEnum bizi(GeometryInterop.GmPntsRecord* p, GeometryInterop.IValidationEventSink* s) => throw Unavailable("PI record validation");
    public static void biyk(GeometryInterop.NativeBlock22* p) => throw Unavailable("PI record destructor");
    public static void bjct(GeometryInterop.NativeBlock23* p) => throw Unavailable("PI collection destructor");
    public static void bjge(GeometryInterop.NativeBlock27* p) => throw Unavailable("ProjectInfo record destructor");
    public static void bjjy(GeometryInterop.NativeBlock28* p) => throw Unavailable("ProjectName record destructor");
    public static void bjkh(GeometryInterop.NativeBlock06* p) => throw Unavailable("ProjectName base destructor");
    public static void bjnw(GeometryInterop.NativeBlock29* p) => throw Unavailable("ProjectPhase record destructor");
    public static void bjoc(GeometryInterop.NativeBlock07* p) => throw Unavailable("ProjectPhase base destructor");
    public static void bjsf(GeometryInterop.NativeRecord172* p) => throw Unavailable("PVI collection destructor");
    public static void bjsn(GeometryInterop.NativeBlock01* p) => throw Unavailable("PVI collection base destructor");
    public static void bjyh(GeometryInterop.NativeBlock25* p) => throw Unavailable("PVI record destructor");
    public static void bkbx(GeometryInterop.NativeBlock24* p) => throw Unavailable("PVI point record destructor");
    public static void bkgf(GeometryInterop.NativeBlock30* p) => throw Unavailable("Remark record destructor");
    public static void bkgo(GeometryInterop.NativeBlock08* p) => throw Unavailable("Remark base destructor");
    public static void bkko(GeometryInterop.NativeRecord192* p) => throw Unavailable("RoadGm collection destructor");
    public static void bkkw(GeometryInterop.NativeBlock10* p) => throw Unavailable("RoadGm collection base destructor");
}
