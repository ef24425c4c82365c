/*
 * Emulates, on raw memory, the native containers and COM holders that the rest of Module1 works
 * through, using the offsets the class summary gives. Vector growth runs from VecEmplace into
 * VecReallocate, and string growth runs from AssignChars or AppendChars into StrReserve. Both
 * allocate through AllocateBytes and free through DeallocateBytes, using the same byte count the
 * block was sized from, so a buffer's recorded capacity must stay in step with its real size. Tree
 * lookups share one LowerBound walk, varied only by the key test passed in. COM holders are a
 * single pointer word that these helpers zero, AddRef or hand to ComRelease.
 */
using System;

/// <summary>
/// Module1's own helpers that the four pieces call and none holds, written from their callers: COM slots,
/// std::vector (first, last, end at offset 0), std::wstring (MSVC layout: 16-byte buffer or pointer, size at
/// 16, capacity at 24) and std tree nodes (left, parent, right at 0/8/16, is-nil byte at 25, value at 32).
/// Native records of the plug-in, whose code is not here, throw PlatformNotSupportedException.
/// </summary>
internal unsafe partial class Module1 : NativeCode
{
    // placement new, as the calls name the PlacementNew the pieces define
    internal static void* @new(ulong size, void* where) => where;
    /// <summary>
    /// Passes the byte count on to delete. In this file that count is always derived from the
    /// recorded capacity, so it matches what AllocateBytes was asked for.
    /// </summary>
    internal static void DeallocateBytes(void* p, ulong n) => delete(p, n);
    internal static std.NativeHandle32* ForwardLsArg(std.NativeHandle32* p) => p;
    internal static void* VoidifyHandle(std.NativeHandle32* p) => p;
    internal static void* VoidifyInt(int* p) => p;
    /// <summary>
    /// Byte counts for node-pointer and int arrays, e.g. 3 pointers give 24 bytes. Because of
    /// checked, a product past ulong range throws OverflowException instead of wrapping.
    /// </summary>
    internal static ulong NodePointerBytes(ulong n) => checked(n * 8);
    internal static ulong IntElementBytes(ulong n) => checked(n * 4);
    /// <summary>
    /// The HRESULT becomes the exception's ErrorCode, so a caller that catches COMException can
    /// still read the original failure code.
    /// </summary>
    internal static void ThrowHResult(int hr) => throw new System.Runtime.InteropServices.COMException("HRESULT failure", hr);
    internal static void ThrowDoubleVectorLength() => throw new ArgumentOutOfRangeException("vector too long");
    internal static void ThrowIntVectorLength() => throw new ArgumentOutOfRangeException("vector too long");
    internal static void ThrowStringVectorLength() => throw new ArgumentOutOfRangeException("vector too long");
    internal static void ThrowUIntVectorLength() => throw new ArgumentOutOfRangeException("vector too long");

    // COM slots: AddRef/Release through the interface, zeroing
    static T* Zero<T>(T* p) where T : unmanaged { *(long*)p = 0; return p; }
    /// <summary>
    /// Calls vtable index 1, which is AddRef in IUnknown's layout. An empty holder is skipped, so
    /// adding a reference to a zeroed slot does nothing.
    /// </summary>
    static void AddRefSlot(void* p) { if (*(void**)p != null) ComCall(*(void**)p, 1); }
    internal static void AddRefAlignment(NativeHandle8C* p) => AddRefSlot(p);
    internal static void AddRefEntity(NativeHandle8B* p) => AddRefSlot(p);
    internal static void AddRefProfile(NativeHandle8D* p) => AddRefSlot(p);
    internal static void ReleaseAlignment(NativeHandle8C* p) => ComRelease(p);
    internal static void ReleaseEntity(NativeHandle8B* p) => ComRelease(p);
    internal static void ReleaseProfile(NativeHandle8D* p) => ComRelease(p);
    internal static void ReleaseAcadApplication(Holder* p) => ComRelease(p);
    internal static void AssignEntityHolder(ATL.EntityHolder* p, long raw) => ComAssign(p, (void*)raw);
    internal static void ReleaseCorridorTypeHolder(ATL.CorridorTypeHolder* p) => ComRelease(p);
    internal static void ReleaseSuperElevationHolder(ATL.SuperElevationHolder* p) => ComRelease(p);
    internal static void ReleaseDatabaseHolder(ATL.DatabaseHolder* p) => ComRelease(p);
    internal static void ReleaseDocumentHolder(ATL.DocumentHolder* p) => ComRelease(p);
    internal static void ReleaseEntityHolder(ATL.EntityHolder* p) => ComRelease(p);
    internal static void ReleasePVICurveHolder(ATL.PVICurveHolder* p) => ComRelease(p);
    internal static void ReleaseCSGroupHolder(ATL.CSGroupHolder* p) => ComRelease(p);
    internal static void ReleaseCSSGroupHolder(ATL.CSSGroupHolder* p) => ComRelease(p);
    internal static void ReleaseSCGroupHolder(ATL.SCGroupHolder* p) => ComRelease(p);
    internal static void ReleaseSCSCSGroupHolder(ATL.SCSCSGroupHolder* p) => ComRelease(p);
    internal static void ReleaseSCSGroupHolder(ATL.SCSGroupHolder* p) => ComRelease(p);
    internal static void ReleaseSCSSCSGroupHolder(ATL.SCSSCSGroupHolder* p) => ComRelease(p);
    internal static void ReleaseSSCGroupHolder(ATL.SSCGroupHolder* p) => ComRelease(p);
    internal static void ReleaseSSGroupHolder(ATL.SSGroupHolder* p) => ComRelease(p);
    internal static void ReleaseSTGroupHolder(ATL.STGroupHolder* p) => ComRelease(p);
    internal static void ReleaseSTSGroupHolder(ATL.STSGroupHolder* p) => ComRelease(p);
    internal static void ReleaseTSGroupHolder(ATL.TSGroupHolder* p) => ComRelease(p);
    internal static ATL.AeccApplicationHolder* ClearAeccApplicationHolder(ATL.AeccApplicationHolder* p) => Zero(p);
    internal static ATL.AeccDatabaseHolder* ClearAeccDatabaseHolder(ATL.AeccDatabaseHolder* p) => Zero(p);
    internal static ATL.AeccDocumentHolder* ClearAeccDocumentHolder(ATL.AeccDocumentHolder* p) => Zero(p);
    internal static ATL.CoordinateSystemHolder* ClearCoordinateSystemHolder(ATL.CoordinateSystemHolder* p) => Zero(p);
    internal static ATL.CorridorTypeHolder* ClearCorridorTypeHolder(ATL.CorridorTypeHolder* p) => Zero(p);
    internal static ATL.DrawingHolder* ClearDrawingHolder(ATL.DrawingHolder* p) => Zero(p);
    internal static ATL.SummaryInfoHolder* ClearSummaryInfoHolder(ATL.SummaryInfoHolder* p) => Zero(p);
    internal static ATL.SuperElevationHolder* ClearSuperElevationHolder(ATL.SuperElevationHolder* p) => Zero(p);
    internal static ATL.UnitZoneHolder* ClearUnitZoneHolder(ATL.UnitZoneHolder* p) => Zero(p);
    internal static AlignmentRef* ClearAkdHandle(AlignmentRef* p) => Zero(p);
    internal static AlignmentsRef* ClearAkfHandle(AlignmentsRef* p) => Zero(p);
    internal static ATL.AbsHandle* ResetAbsHandle(ATL.AbsHandle* p) => Zero(p);
    internal static ATL.ObjectCoreA* ResetObjectCoreA(ATL.ObjectCoreA* p) => Zero(p);
    internal static ATL.ObjectCoreC* ResetObjectCoreC(ATL.ObjectCoreC* p) => Zero(p);
    internal static ATL.ObjectCoreD* ResetObjectCoreD(ATL.ObjectCoreD* p) => Zero(p);
    internal static int CopySafeArray(ATL.SafeArrayHolder* p, tagSAFEARRAY* src) => throw Unavailable("oleaut32 SafeArrayCopy");

    // std::vector: element size e
    static ulong VecSize(void* v, int e) => (ulong)(((long*)v)[1] - ((long*)v)[0]) / (ulong)e;
    /// <summary>
    /// Sizes and capacities are byte distances between the three words, divided by the element
    /// size. For example, first at 0x1000, last at 0x1018 and end at 0x1020 with e = 8 give size 3
    /// and capacity 4.
    /// </summary>
    static ulong VecCapacity(void* v, int e) => (ulong)(((long*)v)[2] - ((long*)v)[0]) / (ulong)e;
    static void VecReallocate(void* v, ulong n, int e)
    {
        // The new block holds n elements. Size is read here, before any of the three words
        // changes.
        long* w = (long*)v; ulong size = VecSize(v, e); byte* f = (byte*)AllocateBytes(n * (ulong)e);
        // Only the size live elements are copied; the spare tail of the new block is left as
        // allocated.
        if (size > 0) Buffer.MemoryCopy((void*)w[0], f, (long)n * e, (long)size * e);
        // The old block is freed with its old capacity in bytes, which is read before the next
        // line rewrites the words. An empty vector, whose first word is zero, has nothing to free.
        if (w[0] != 0) DeallocateBytes((void*)w[0], VecCapacity(v, e) * (ulong)e);
        // Last keeps the same element count and end marks the new capacity. For size 3 and n = 6
        // with e = 4, the words become f, f+12 and f+24.
        w[0] = (long)f; w[1] = (long)(f + (long)size * e); w[2] = (long)(f + (long)n * e);
    }
    /// <summary>Room for one more element at the end (growing by half the capacity when full).</summary>
    static void* VecEmplace(void* v, int e)
    {
        long* w = (long*)v;
        // When last has reached end, capacity grows by half, or to size plus one when that is
        // larger. So capacity 4 becomes 6, capacity 1 becomes 2, and capacity 0 becomes 1.
        if (w[1] == w[2]) { ulong c = VecCapacity(v, e); VecReallocate(v, Math.Max(c + c / 2, VecSize(v, e) + 1), e); }
        // The returned slot is the old last. Last advances by one element before the caller writes
        // the value, so the slot already counts as filled.
        void* at = (void*)w[1]; w[1] += e; return at;
    }
    /// <summary>
    /// Frees the block with its capacity in bytes and zeroes all three words, leaving an empty
    /// vector that a second call only rezeroes.
    /// </summary>
    static void VecTidy(void* v, int e) { long* w = (long*)v; if (w[0] != 0) DeallocateBytes((void*)w[0], VecCapacity(v, e) * (ulong)e); w[0] = w[1] = w[2] = 0; }
    /// <summary>
    /// Copies (l - f) elements as bytes and returns the destination's end; e.g. three doubles copy
    /// 24 bytes and return d + 3.
    /// </summary>
    static T* Move<T>(T* f, T* l, T* d) where T : unmanaged { long n = (l - f) * sizeof(T); Buffer.MemoryCopy(f, d, n, n); return d + (l - f); }
    /// <summary>
    /// Writes default (zero) into n elements and returns the end pointer, so n = 0 writes nothing
    /// and returns d.
    /// </summary>
    static T* ValueConstruct<T>(T* d, ulong n) where T : unmanaged { for (ulong i = 0; i < n; i++) d[i] = default; return d + n; }
    internal static ulong DoubleVectorCapacity(std.DoubleVector* v) => VecCapacity(v, 8);
    /// <summary>
    /// Maximum sizes are long.MaxValue divided by the element size, which keeps any byte count
    /// within the signed range the copies use.
    /// </summary>
    internal static ulong DoubleVectorMaxSize(std.DoubleVector* v) => (ulong)long.MaxValue / 8;
    internal static void DoubleVectorEmplaceBack(std.DoubleVector* v, double* x) => *(double*)VecEmplace(v, 8) = *x;
    internal static void DoubleVectorReallocateExactly(std.DoubleVector* v, ulong n) => VecReallocate(v, n, 8);
    /// <summary>
    /// Storage construction zeroes first, last and end, the same state VecTidy leaves behind.
    /// </summary>
    internal static void DoubleVectorStorageConstruct(std.DoubleVectorStorage* p) => ((long*)p)[0] = ((long*)p)[1] = ((long*)p)[2] = 0;
    internal static void DoubleVectorTidy(std.DoubleVector* v) => VecTidy(v, 8);
    internal static ulong IntVectorCapacity(std.IntVector* v) => VecCapacity(v, 4);
    internal static ulong IntVectorMaxSize(std.IntVector* v) => (ulong)long.MaxValue / 4;
    internal static void IntVectorEmplaceBack(std.IntVector* v, int* x) => *(int*)VecEmplace(v, 4) = *x;
    internal static void IntVectorReallocateExactly(std.IntVector* v, ulong n) => VecReallocate(v, n, 4);
    internal static std.IntAllocator* IntVectorGetAllocatorConst(std.IntVector* v) => (std.IntAllocator*)v;
    internal static void PushInt(std.IntVector* v, int* x) => *(int*)VecEmplace(v, 4) = *x;
    internal static void ReleaseIntListStorage(std.IntVector* v) => VecTidy(v, 4);
    internal static ulong UIntVectorCapacity(std.UIntVector* v) => VecCapacity(v, 4);
    internal static ulong UIntVectorMaxSize(std.UIntVector* v) => (ulong)long.MaxValue / 4;
    internal static void UIntVectorEmplaceBack(std.UIntVector* v, uint* x) => *(uint*)VecEmplace(v, 4) = *x;
    internal static void UIntVectorReallocateExactly(std.UIntVector* v, ulong n) => VecReallocate(v, n, 4);
    internal static void UIntVectorStorageConstruct(std.UIntVectorStorage* p) => ((long*)p)[0] = ((long*)p)[1] = ((long*)p)[2] = 0;
    internal static void UIntVectorTidy(std.UIntVector* v) => VecTidy(v, 4);
    internal static ulong StringVectorCapacity(std.StringVector* v) => VecCapacity(v, 32);
    internal static ulong StringVectorMaxSize(std.StringVector* v) => (ulong)long.MaxValue / 32;
    /// <summary>
    /// String elements are 32 bytes, the wstring size. Each appended element is built empty in
    /// place and then given its own copy of x's characters, not x's buffer.
    /// </summary>
    internal static void StringVectorEmplaceBack(std.StringVector* v, std.NativeHandle32* x) => ConstructHandle((std.NativeHandle32*)VecEmplace(v, 32), x);
    internal static void StringVectorReallocateExactly(std.StringVector* v, ulong n) => VecReallocate(v, n, 32);
    internal static std.LsAllocator* StringVectorGetAllocatorConst(std.StringVector* v) => (std.LsAllocator*)v;
    internal static double* MemmoveDoubles(double* f, double* l, double* d) => Move(f, l, d);
    internal static int* MemmoveInts(int* f, int* l, int* d) => Move(f, l, d);
    internal static uint* MemmoveUInts(uint* f, uint* l, uint* d) => Move(f, l, d);
    internal static double* UninitializedCopyDoubles(double* f, double* l, double* d, std.DoubleAllocator* a) => Move(f, l, d);
    internal static double* UninitializedMoveDoubles(double* f, double* l, double* d, std.DoubleAllocator* a) => Move(f, l, d);
    internal static uint* UninitializedCopyUInts(uint* f, uint* l, uint* d, std.UIntAllocator* a) => Move(f, l, d);
    internal static uint* UninitializedMoveUInts(uint* f, uint* l, uint* d, std.UIntAllocator* a) => Move(f, l, d);
    internal static double* UninitializedValueConstructDoubles(double* d, ulong n, std.DoubleAllocator* a) => ValueConstruct(d, n);
    internal static int* UninitializedValueConstructInts(int* d, ulong n, std.IntAllocator* a) => ValueConstruct(d, n);
    internal static uint* UninitializedValueConstructUInts(uint* d, ulong n, std.UIntAllocator* a) => ValueConstruct(d, n);
    internal static std.NativeHandle32* UninitializedValueConstructHandles(std.NativeHandle32* d, ulong n, std.LsAllocator* a)
    {
        // Each new string element is set up as an empty inline string before the end pointer is
        // returned.
        for (ulong i = 0; i < n; i++) ConstructHandle(d + i);
        return d + n;
    }

    // std::wstring
    static char* StrData(std.NativeHandle32* s) => ((ulong*)s)[3] > 7 ? *(char**)s : (char*)s;
    /// <summary>
    /// StrData, just above, follows the heap pointer at offset 0 only when capacity exceeds 7, the
    /// inline buffer's character room. Otherwise the characters sit in the holder itself.
    /// </summary>
    static ulong StrSize(std.NativeHandle32* s) => ((ulong*)s)[2];
    /// <summary>
    /// Builds an empty string: size 0, capacity 7 (inline) and a terminator in the first character,
    /// so StrData reads from the holder itself.
    /// </summary>
    internal static std.NativeHandle32* ConstructHandle(std.NativeHandle32* p) { ((ulong*)p)[2] = 0; ((ulong*)p)[3] = 7; *(char*)p = '\0'; return p; }
    internal static std.NativeHandle32* ConstructHandle(std.NativeHandle32* p, std.NativeHandle32* s) => AssignNativeString(ConstructHandle(p), s);
    internal static ulong GetCStringLength(char* s) { ulong n = 0; while (s[n] != '\0') n++; return n; }
    /// <summary>
    /// Accepts lengths up to long.MaxValue / 2 - 1, so n + 1 two-byte characters still fit a signed
    /// byte count.
    /// </summary>
    internal static ulong CheckedLength(ulong n) => n <= (ulong)long.MaxValue / 2 - 1 ? n : throw new ArgumentOutOfRangeException("string too long");
    /// <summary>Makes room for n characters, keeping the first keep ones.</summary>
    static char* StrReserve(std.NativeHandle32* d, ulong n, ulong keep)
    {
        // Capacity counts characters without the terminator. A request that already fits returns
        // the current buffer without moving it.
        ulong cap = ((ulong*)d)[3];
        if (n <= cap) return StrData(d);
        // n + 1 characters leave room for the terminator; e.g. n = 9 allocates 20 bytes.
        char* f = (char*)AllocateBytes((n + 1) * 2);
        // Only the first keep characters carry over: 0 for an assignment, the current size for an
        // append.
        Buffer.MemoryCopy(StrData(d), f, (long)(n + 1) * 2, (long)keep * 2);
        // A heap buffer is freed with the same (capacity + 1) * 2 bytes it was allocated with. An
        // inline buffer has nothing to free, and the pointer overwrites its bytes only after the
        // copy above.
        if (cap > 7) DeallocateBytes(*(char**)d, (cap + 1) * 2);
        *(char**)d = f; ((ulong*)d)[3] = n;
        return f;
    }
    internal static std.NativeHandle32* AssignChars(std.NativeHandle32* d, char* s, ulong n)
    {
        // Reserving with keep 0 skips copying old text that is about to be overwritten.
        char* t = StrReserve(d, n, 0);
        Buffer.MemoryCopy(s, t, (long)n * 2, (long)n * 2);
        t[n] = '\0'; ((ulong*)d)[2] = n;
        return d;
    }
    static std.NativeHandle32* AppendChars(std.NativeHandle32* d, char* s, ulong n)
    {
        // Example: with size 5 and capacity 7, appending 4 characters asks for 9. The text moves
        // to a 20-byte heap block that keeps the 5 existing characters, and the new capacity is
        // exactly 9.
        ulong size = StrSize(d); char* t = StrReserve(d, size + n, size);
        Buffer.MemoryCopy(s, t + size, (long)n * 2, (long)n * 2);
        // The terminator goes after the combined text, and the size word is updated here because
        // StrReserve never changes it.
        t[size + n] = '\0'; ((ulong*)d)[2] = size + n;
        return d;
    }
    /// <summary>
    /// Assigning a string to itself returns at once without reading or reallocating.
    /// </summary>
    internal static std.NativeHandle32* AssignNativeString(std.NativeHandle32* d, std.NativeHandle32* s) => d == s ? d : AssignChars(d, StrData(s), StrSize(s));
    /// <summary>
    /// The raw overload counts up to the terminator first, so s must be terminated. The holder
    /// overload uses the stored size instead.
    /// </summary>
    internal static std.NativeHandle32* AppendRaw(std.NativeHandle32* d, char* s) => AppendChars(d, s, GetCStringLength(s));
    internal static std.NativeHandle32* AppendRaw(std.NativeHandle32* d, std.NativeHandle32* s) => AppendChars(d, StrData(s), StrSize(s));
    internal static char* GetBlobData(std.Blob8Bytes065* p) => throw Unavailable("string reference data");

    // std tree (map/set) nodes
    static byte* Left(byte* n) => *(byte**)n;
    static byte* Right(byte* n) => *(byte**)(n + 16);
    /// <summary>
    /// A descent ends at a node whose byte 25 is nonzero, not at a null pointer.
    /// </summary>
    static bool IsNil(byte* n) => n[25] != 0;
    /// <summary>Lower bound: the first node whose key is not less than the key (the head when none is).</summary>
    static byte* LowerBound(byte* head, Func<IntPtr, bool> keyLess)
    {
        // The walk starts at the root, which the head node keeps in its word at offset 8. The head
        // stays the answer if no node qualifies.
        byte* result = head, n = *(byte**)(head + 8);
        // keyLess receives the address of the node's value at offset 32. A smaller key sends the
        // walk right; otherwise the node becomes the candidate and the walk goes left. With keys
        // 10, 20 and 30 and 20 at the root, a search for 25 goes right to 30, records it, goes
        // left to nil and returns 30. A search for 35 returns the head.
        while (!IsNil(n)) if (keyLess((IntPtr)(n + 32))) n = Right(n); else { result = n; n = Left(n); }
        return result;
    }
    static int Compare(std.NativeHandle32* a, std.NativeHandle32* b)
    {
        // Compares ordinally by UTF-16 code unit, with no culture rules. On a shared prefix the
        // shorter string is less, so ab sorts before abc.
        ulong na = StrSize(a), nb = StrSize(b); char* x = StrData(a); char* y = StrData(b);
        for (ulong i = 0; i < Math.Min(na, nb); i++) if (x[i] != y[i]) return x[i] < y[i] ? -1 : 1;
        return na.CompareTo(nb);
    }
    internal static std.SlotIterator* GetMapHead(std.TreeBase* t) => *(std.SlotIterator**)t;
    /// <summary>
    /// Each tree container's first word points to its head node, and the root is read from the
    /// head's word at offset 8, as LowerBound does.
    /// </summary>
    internal static std.SetHandle* GetMapRoot(std.TreeBase* t) => *(std.SetHandle**)((byte*)GetMapHead(t) + 8);
    internal static std.NodeAllocator* GetNodeBaseHead(std.NodeBaseHandle* t) => *(std.NodeAllocator**)t;
    internal static void* GetNodeBaseRoot(std.NodeBaseHandle* t) => *(void**)((byte*)GetNodeBaseHead(t) + 8);
    internal static std.IntNodeAllocator* GetSetBaseHead(std.SetBase* t) => *(std.IntNodeAllocator**)t;
    internal static void* GetSetBaseRoot(std.SetBase* t) => *(void**)((byte*)GetSetBaseHead(t) + 8);
    internal static std.SlotRef* GetSetHead(std.NodeAddressBase* t) => *(std.SlotRef**)t;
    internal static std.LinkHandle* GetSetRoot(std.NodeAddressBase* t) => *(std.LinkHandle**)((byte*)GetSetHead(t) + 8);
    internal static std.SlotCursor* GetTreeMapHeadNode(std.MapBase* t) => *(std.SlotCursor**)t;
    internal static std.RecordHandle* GetTreeMapRoot(std.MapBase* t) => *(std.RecordHandle**)((byte*)GetTreeMapHeadNode(t) + 8);
    /// <summary>
    /// Both return the address of the value in the iterator's node, 32 bytes past the node's start.
    /// </summary>
    internal static std.IntBlockAllocator* GetTreeNodeHeadCore(std.TreeNodeCore* it) => (std.IntBlockAllocator*)(*(byte**)it + 32);
    internal static BufferPtr* GetBufferDataOffset(NodeIterator* it) => (BufferPtr*)(*(byte**)it + 32);
    /// <summary>
    /// Iterators compare by node address alone.
    /// </summary>
    internal static bool IsTreeIteratorEqual(std.CharPtrHolder* a, std.CharPtrHolder* b) => *(long*)a == *(long*)b;
    /// <summary>
    /// Only the node address is written, into the iterator's first word.
    /// </summary>
    internal static std.TreeIteratorHolder* InitTreeIteratorHolder(std.TreeIteratorHolder* it, std.LinkHandle* node, std.SlotRef* list) { *(std.LinkHandle**)it = node; return it; }
    internal static std.TreeNodeBase2* InitTreeNodeBase(std.TreeNodeBase2* it, std.SetHandle* node, std.SlotIterator* list) { *(std.SetHandle**)it = node; return it; }
    internal static void AdoptIterator(std._Iterator_base0* it, void* owner) => assy(it, owner);
    /// <summary>
    /// Int keys are compared with &lt;. A match returns the node holding that key; a miss returns
    /// the node with the next larger key, or the head.
    /// </summary>
    internal static std.SetHandle* FindMapNodeForKey(std.TreeBase* t, int* key) { int k = *key; return (std.SetHandle*)LowerBound((byte*)GetMapHead(t), n => *(int*)n < k); }
    /// <summary>
    /// Set keys use the ordinal Compare above, so the result is the first stored string that is not
    /// less than key.
    /// </summary>
    internal static std.LinkHandle* FindSetNodeForKey(std.NodeAddressBase* t, std.NativeHandle32* key) =>
        (std.LinkHandle*)LowerBound((byte*)GetSetHead(t), n => Compare((std.NativeHandle32*)n, key) < 0);
    internal static std.RecordHandle* FindTreeMapNodeForKey(std.MapBase* t, AeccPoint* key) => throw Unavailable("AeccPoint ordering");
    internal static void EraseMapNodes(std.SlotIterator* head, std.SetHandle* root) => throw Unavailable("tree node release");
    internal static void EraseNodeBaseNodes(std.NodeAllocator* head, void* root) => throw Unavailable("tree node release");
    internal static void EraseSetBaseNodes(std.IntNodeAllocator* head, void* root) => throw Unavailable("tree node release");
    internal static void EraseSetNodes(std.SlotRef* head, std.LinkHandle* root) => throw Unavailable("tree node release");
    internal static void EraseTreeMapNodes(std.SlotCursor* head, std.RecordHandle* root) => throw Unavailable("tree node release");

    // the plug-in's native records
    internal static void PushAlignmentInfo(std.AlignmentInfoList* v, AeccExportSiteAlignment.AeccAilgnmentInfo* x) => throw Unavailable("alignment record copy");
    internal static void PushSiteInfo(std.SiteInfoList* v, AeccExportSiteAlignment.AeccSiteInfo* x) => throw Unavailable("site record copy");
    internal static void ReleaseAlignmentInfoStorage(std.AlignmentInfoList* v) => throw Unavailable("alignment record list destructor");
    internal static void ReleaseSiteInfoStorage(std.SiteInfoList* v) => throw Unavailable("site record list destructor");
    internal static void ReleaseSlotAStorage(long p) => throw Unavailable("slot A destructor");
    internal static void DestroyContainer(std.RoadGmList* p) => throw Unavailable("RoadGm list destructor");
    internal static void DestroyRoadExport(AeccRoadGmExportCMD* p) => throw Unavailable("road export command destructor");
    internal static void ExceptionDestroy(GeometryInterop.Exception* p) => throw Unavailable("exception destructor");
    internal static void ForwardCkaToCkk(GeometryInterop.CurveCollectionImpl* p) => throw Unavailable("curve collection destructor");
    internal static void ForwardCkbToCkj(GeometryInterop.NativeRecord14* p) => throw Unavailable("record destructor");
    internal static void NativeBlock17Destroy(GeometryInterop.NativeBlock17* p) => throw Unavailable("record destructor");
    internal static void NativeBlock39Destroy(GeometryInterop.NativeBlock39* p) => throw Unavailable("record destructor");
    internal static void NativeRecord111Destroy(GeometryInterop.NativeRecord111* p) => throw Unavailable("record destructor");
    internal static void NativeRecord113Destroy(GeometryInterop.NativeRecord113* p) => throw Unavailable("record destructor");
    internal static void NativeRecord114Destroy(GeometryInterop.NativeRecord114* p) => throw Unavailable("record destructor");
    internal static void NativeRecord127Destroy(GeometryInterop.NativeRecord127* p) => throw Unavailable("record destructor");
    internal static void NativeRecord132Destroy(GeometryInterop.NativeRecord132* p) => throw Unavailable("record destructor");
    internal static void NativeRecord662Destroy(GeometryInterop.NativeRecord662* p) => throw Unavailable("record destructor");
    internal static void NativeRecord082Serialize(GeometryInterop.NativeRecord082* p, GeometryInterop.IStream* s) => throw Unavailable("record save");
    internal static void NativeRecord092Serialize(GeometryInterop.NativeRecord092* p, GeometryInterop.IStream* s) => throw Unavailable("record save");
}
