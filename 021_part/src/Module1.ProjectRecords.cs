/*
 * Provides native-side lifecycle helpers for a family of geometry records: bounds-checked memory
 * copies, release and sized-delete routines, stream load/save hooks, null object accessors and
 * validators, and the node, allocator and iterator plumbing for a linked list of PVI pointers.
 * Record types repeat one pattern: a Release method reinterprets the typed pointer as a layout
 * block and hands it to a teardown routine, and the matching Delete method runs that same teardown
 * before optionally freeing a fixed byte count. The load, save and accessor hooks do no work, and
 * most validators report validity without reading the record. The list helpers treat the list, its
 * pair header and its node allocator as one address, moving between them with pointer casts.
 */
using System;
using System.Runtime.InteropServices;

internal partial class Module1
{
    /// <summary>
    /// Copies _SourceSize bytes into a buffer of _DestinationSize bytes. It returns 0 on success,
    /// or an error code that is also stored in errno (22 and 34, the C runtime's invalid-argument
    /// and out-of-range codes). A zero-length copy succeeds before either pointer is checked, so
    /// null pointers pass in that case. Example: with an 8-byte destination and a 16-byte source,
    /// the destination is zeroed and 34 is returned; with a 16-byte destination and an 8-byte
    /// source, 8 bytes are copied and 0 is returned.
    /// </summary>
    internal static unsafe int SafeMemoryCopy8(void* _Destination, ulong _DestinationSize, void* _Source, ulong _SourceSize)
    {
        if (_SourceSize == 0ul)
            return 0;

        // A null destination cannot be cleared, so it is reported with code 22 before the zeroing
        // step below can run.
        if (_Destination == null)
        {
            *_errno() = 22;
            _invalid_parameter_noinfo();
            return 22;
        }

        // Either failure zeroes the whole destination first, so a caller that ignores the return
        // code reads zeros rather than stale or partly copied bytes.
        if (_Source == null || _DestinationSize < _SourceSize)
        {
            memset(_Destination, 0, _DestinationSize);
            if (_Source == null)
            {
                *_errno() = 22;
                _invalid_parameter_noinfo();
                return 22;
            }

            // Code 34 means the destination is smaller than the source; no source bytes are copied
            // in this case.
            if (_DestinationSize < _SourceSize)
            {
                *_errno() = 34;
                _invalid_parameter_noinfo();
                return 34;
            }

            return 22;
        }

        // Reached only when both pointers are non-null and the destination holds at least
        // _SourceSize bytes.
        memcpy(_Destination, _Source, _SourceSize);
        return 0;
    }

    /// <summary>
    /// Tears down an interface record in place by viewing it as a NativeBlock22 and passing it to
    /// biyk; storage stays allocated, and freeing it is left to DeleteProjectInterface.
    /// </summary>
    internal static unsafe void ReleaseProjectInterface(GeometryInterop.PIImpl* b)
    {
        biyk((GeometryInterop.NativeBlock22*)b);
    }

    /// <summary>
    /// Hands validation to bizi with the block reinterpreted as a GmPntsRecord and returns its
    /// verdict unchanged; the initial EntireObjectIsValid value is always overwritten.
    /// </summary>
    internal static unsafe GeometryInterop.Object.ValidityEnum ValidateProjectInterface(GeometryInterop.NativeBlock22* b, GeometryInterop.IValidationEventSink* pEventSink)
    {
        GeometryInterop.Object.ValidityEnum validityEnum = GeometryInterop.Object.ValidityEnum.EntireObjectIsValid;
        validityEnum = bizi((GeometryInterop.GmPntsRecord*)b, pEventSink);
        GeometryInterop.Object.ValidityEnum objectValidity;
        return objectValidity = validityEnum;
    }

    /// <summary>
    /// Reads nothing from the stream. SaveInterfaceState is also empty, so a save/load round trip
    /// neither writes nor restores any of this record's data.
    /// </summary>
    internal static unsafe void LoadInterfaceState(GeometryInterop.NativeRecord123* b, GeometryInterop.IStream* stream)
    {
    }

    internal static unsafe void SaveInterfaceState(GeometryInterop.NativeRecord123* b, GeometryInterop.IStream* stream)
    {
    }

    /// <summary>
    /// Always returns null, whatever record is passed.
    /// </summary>
    internal static unsafe GeometryInterop.Object* GetInterfaceNull(GeometryInterop.NativeRecord123* b)
    {
        GeometryInterop.Object* result = (GeometryInterop.Object*)null;
        return result;
    }

    /// <summary>
    /// Always reports the whole object valid, without reading the record or raising events on the
    /// sink.
    /// </summary>
    internal static unsafe GeometryInterop.Object.ValidityEnum ValidateInterfaceSimple(GeometryInterop.NativeRecord123* b, GeometryInterop.IValidationEventSink* pEventSink)
    {
        GeometryInterop.Object.ValidityEnum result = GeometryInterop.Object.ValidityEnum.EntireObjectIsValid;
        return result;
    }

    /// <summary>
    /// Runs the biyk teardown, then frees the 160-byte block only when bit 0 of A_0 is set; the
    /// same pointer is returned either way. With A_0 = 1 the block is torn down and freed; with A_0
    /// = 0 or 2 it is only torn down, and its storage stays with the caller.
    /// </summary>
    internal static unsafe void* DeleteProjectInterface(GeometryInterop.NativeBlock22* b, uint A_0)
    {
        biyk(b);
        if ((A_0 & 1u) != 0u)
            delete((void*)b, 160ul);

        void* v4 = (void*)b;
        return v4;
    }

    /// <summary>
    /// Follows the same contract as SafeMemoryCopy8. Zero length returns 0, a null destination
    /// returns 22, a null source returns 22 after zeroing, and a short destination returns 34 after
    /// zeroing.
    /// </summary>
    internal static unsafe int SafeMemoryCopy22(void* _Destination, ulong _DestinationSize, void* _Source, ulong _SourceSize)
    {
        if (_SourceSize == 0ul)
            return 0;

        if (_Destination == null)
        {
            *_errno() = 22;
            _invalid_parameter_noinfo();
            return 22;
        }

        // Zeroing comes before the error code is chosen, so the destination is cleared for both
        // the null-source case and the too-small case.
        if (_Source == null || _DestinationSize < _SourceSize)
        {
            memset(_Destination, 0, _DestinationSize);
            if (_Source == null)
            {
                *_errno() = 22;
                _invalid_parameter_noinfo();
                return 22;
            }

            if (_DestinationSize < _SourceSize)
            {
                *_errno() = 34;
                _invalid_parameter_noinfo();
                return 34;
            }

            return 22;
        }

        memcpy(_Destination, _Source, _SourceSize);
        return 0;
    }

    /// <summary>
    /// Tears down the collection record through bjct on its NativeBlock23 view, without releasing
    /// its storage.
    /// </summary>
    internal static unsafe void ReleaseProjectInterfaces(GeometryInterop.PIsImpl* b)
    {
        bjct((GeometryInterop.NativeBlock23*)b);
    }

    /// <summary>
    /// Collection loading uses nothing from the stream, and the matching save method writes
    /// nothing.
    /// </summary>
    internal static unsafe void LoadCollectionState(GeometryInterop.NativeRecord125* b, GeometryInterop.IStream* stream)
    {
    }

    internal static unsafe void SaveCollectionState(GeometryInterop.NativeRecord125* b, GeometryInterop.IStream* stream)
    {
    }

    /// <summary>
    /// Always returns null for the collection record.
    /// </summary>
    internal static unsafe GeometryInterop.Object* GetCollectionNull(GeometryInterop.NativeRecord125* b)
    {
        GeometryInterop.Object* result = (GeometryInterop.Object*)null;
        return result;
    }

    /// <summary>
    /// Always reports the collection valid, without inspecting it.
    /// </summary>
    internal static unsafe GeometryInterop.Object.ValidityEnum ValidateCollection(GeometryInterop.NativeRecord125* b, GeometryInterop.IValidationEventSink* pEventSink)
    {
        GeometryInterop.Object.ValidityEnum result = GeometryInterop.Object.ValidityEnum.EntireObjectIsValid;
        return result;
    }

    /// <summary>
    /// Runs bjct, then frees the 40-byte block only if A_0 has bit 0 set; the input pointer is
    /// returned in both cases.
    /// </summary>
    internal static unsafe void* DeleteCollection(GeometryInterop.NativeBlock23* b, uint A_0)
    {
        bjct(b);
        if ((A_0 & 1u) != 0u)
            delete((void*)b, 40ul);

        void* v4 = (void*)b;
        return v4;
    }

    /// <summary>
    /// Same copy contract as the other SafeMemoryCopy variants: source bytes move only when both
    /// pointers are non-null and _DestinationSize is at least _SourceSize.
    /// </summary>
    internal static unsafe int SafeMemoryCopy32(void* _Destination, ulong _DestinationSize, void* _Source, ulong _SourceSize)
    {
        if (_SourceSize == 0ul)
            return 0;

        if (_Destination == null)
        {
            *_errno() = 22;
            _invalid_parameter_noinfo();
            return 22;
        }

        if (_Source == null || _DestinationSize < _SourceSize)
        {
            memset(_Destination, 0, _DestinationSize);
            if (_Source == null)
            {
                *_errno() = 22;
                _invalid_parameter_noinfo();
                return 22;
            }

            if (_DestinationSize < _SourceSize)
            {
                *_errno() = 34;
                _invalid_parameter_noinfo();
                return 34;
            }

            return 22;
        }

        memcpy(_Destination, _Source, _SourceSize);
        return 0;
    }

    /// <summary>
    /// Tears down the project-info record through bjge on its NativeBlock27 view; its storage stays
    /// allocated.
    /// </summary>
    internal static unsafe void ReleaseProjectInfo(GeometryInterop.ProjectInfoImpl* b)
    {
        bjge((GeometryInterop.NativeBlock27*)b);
    }

    /// <summary>
    /// Project info has no stream input here, and its save counterpart is also empty.
    /// </summary>
    internal static unsafe void LoadProjectInfoState(GeometryInterop.NativeBlock05* b, GeometryInterop.IStream* stream)
    {
    }

    internal static unsafe void SaveProjectInfoState(GeometryInterop.NativeBlock05* b, GeometryInterop.IStream* stream)
    {
    }

    /// <summary>
    /// Always returns null for project info.
    /// </summary>
    internal static unsafe GeometryInterop.Object* GetProjectInfoNull(GeometryInterop.NativeBlock05* b)
    {
        GeometryInterop.Object* result = (GeometryInterop.Object*)null;
        return result;
    }

    /// <summary>
    /// Always reports project info valid.
    /// </summary>
    internal static unsafe GeometryInterop.Object.ValidityEnum ValidateProjectInfo(GeometryInterop.NativeBlock05* b, GeometryInterop.IValidationEventSink* pEventSink)
    {
        GeometryInterop.Object.ValidityEnum result = GeometryInterop.Object.ValidityEnum.EntireObjectIsValid;
        return result;
    }

    /// <summary>
    /// Runs bjge, then frees 72 bytes when A_0 &amp; 1 is nonzero. For example, A_0 = 3 frees the
    /// block, and A_0 = 2 only tears it down.
    /// </summary>
    internal static unsafe void* DeleteProjectInfo(GeometryInterop.NativeBlock27* b, uint A_0)
    {
        bjge(b);
        if ((A_0 & 1u) != 0u)
            delete((void*)b, 72ul);

        void* v4 = (void*)b;
        return v4;
    }

    /// <summary>
    /// Same copy contract; a zero _SourceSize returns 0 even when both pointers are null.
    /// </summary>
    internal static unsafe int SafeMemoryCopy42(void* _Destination, ulong _DestinationSize, void* _Source, ulong _SourceSize)
    {
        if (_SourceSize == 0ul)
            return 0;

        if (_Destination == null)
        {
            *_errno() = 22;
            _invalid_parameter_noinfo();
            return 22;
        }

        if (_Source == null || _DestinationSize < _SourceSize)
        {
            memset(_Destination, 0, _DestinationSize);
            if (_Source == null)
            {
                *_errno() = 22;
                _invalid_parameter_noinfo();
                return 22;
            }

            if (_DestinationSize < _SourceSize)
            {
                *_errno() = 34;
                _invalid_parameter_noinfo();
                return 34;
            }

            return 22;
        }

        memcpy(_Destination, _Source, _SourceSize);
        return 0;
    }

    /// <summary>
    /// Tears down a project-name record through bjjy on its NativeBlock28 view, leaving its memory
    /// allocated.
    /// </summary>
    internal static unsafe void ReleaseProjectName(GeometryInterop.ProjectNameImpl* b)
    {
        bjjy((GeometryInterop.NativeBlock28*)b);
    }

    /// <summary>
    /// Passes the same address, viewed as NativeBlock06, to ValidateProjectNameFields and returns
    /// its result. That method always reports EntireObjectIsValid, so this chain does too, and any
    /// check added there flows through here unchanged.
    /// </summary>
    internal static unsafe GeometryInterop.Object.ValidityEnum ValidateProjectNameChain(GeometryInterop.NativeBlock28* b, GeometryInterop.IValidationEventSink* pEventSink)
    {
        GeometryInterop.Object.ValidityEnum validityEnum = GeometryInterop.Object.ValidityEnum.EntireObjectIsValid;
        validityEnum = ValidateProjectNameFields((GeometryInterop.NativeBlock06*)b, pEventSink);
        GeometryInterop.Object.ValidityEnum objectValidity;
        return objectValidity = validityEnum;
    }

    /// <summary>
    /// Always reports validity; it is separate from the chain above and calls nothing.
    /// </summary>
    internal static unsafe GeometryInterop.Object.ValidityEnum ValidateProjectNameSimple(GeometryInterop.NativeBlock37* b, GeometryInterop.IValidationEventSink* pEventSink)
    {
        GeometryInterop.Object.ValidityEnum result = GeometryInterop.Object.ValidityEnum.EntireObjectIsValid;
        return result;
    }

    /// <summary>
    /// No project-name data is read from the stream; the save method below likewise writes nothing.
    /// </summary>
    internal static unsafe void LoadProjectNameState(GeometryInterop.NativeBlock06* b, GeometryInterop.IStream* stream)
    {
    }

    internal static unsafe void SaveProjectNameState(GeometryInterop.NativeBlock06* b, GeometryInterop.IStream* stream)
    {
    }

    /// <summary>
    /// Always returns null for the project-name base block.
    /// </summary>
    internal static unsafe GeometryInterop.Object* GetProjectNameNull(GeometryInterop.NativeBlock06* b)
    {
        GeometryInterop.Object* result = (GeometryInterop.Object*)null;
        return result;
    }

    /// <summary>
    /// This is the field-level check that ValidateProjectNameChain relies on. It reports validity
    /// without reading the block or raising events.
    /// </summary>
    internal static unsafe GeometryInterop.Object.ValidityEnum ValidateProjectNameFields(GeometryInterop.NativeBlock06* b, GeometryInterop.IValidationEventSink* pEventSink)
    {
        GeometryInterop.Object.ValidityEnum result = GeometryInterop.Object.ValidityEnum.EntireObjectIsValid;
        return result;
    }

    /// <summary>
    /// Runs bjjy, then frees 72 bytes when bit 0 of A_0 is set, and returns b either way.
    /// </summary>
    internal static unsafe void* DeleteProjectName(GeometryInterop.NativeBlock28* b, uint A_0)
    {
        bjjy(b);
        if ((A_0 & 1u) != 0u)
            delete((void*)b, 72ul);

        void* v4 = (void*)b;
        return v4;
    }

    /// <summary>
    /// Releases the base part of a project name through bjkh on its NativeBlock06 view, the same
    /// layout that the field validator and state hooks take.
    /// </summary>
    internal static unsafe void ReleaseProjectNameBase(GeometryInterop.ProjectNameBaseLayout* b)
    {
        bjkh((GeometryInterop.NativeBlock06*)b);
    }

    /// <summary>
    /// Same copy contract and error codes as the other variants.
    /// </summary>
    internal static unsafe int SafeMemoryCopy52(void* _Destination, ulong _DestinationSize, void* _Source, ulong _SourceSize)
    {
        if (_SourceSize == 0ul)
            return 0;

        if (_Destination == null)
        {
            *_errno() = 22;
            _invalid_parameter_noinfo();
            return 22;
        }

        if (_Source == null || _DestinationSize < _SourceSize)
        {
            memset(_Destination, 0, _DestinationSize);
            if (_Source == null)
            {
                *_errno() = 22;
                _invalid_parameter_noinfo();
                return 22;
            }

            if (_DestinationSize < _SourceSize)
            {
                *_errno() = 34;
                _invalid_parameter_noinfo();
                return 34;
            }

            return 22;
        }

        memcpy(_Destination, _Source, _SourceSize);
        return 0;
    }

    /// <summary>
    /// Tears down a project-phase record through bjnw on its NativeBlock29 view, without freeing
    /// it.
    /// </summary>
    internal static unsafe void ReleaseProjectPhase(GeometryInterop.ProjectPhaseImpl* b)
    {
        bjnw((GeometryInterop.NativeBlock29*)b);
    }

    /// <summary>
    /// Passes the address, viewed as NativeBlock07, to ValidateProjectPhaseFields; that method
    /// always reports EntireObjectIsValid, so this does as well.
    /// </summary>
    internal static unsafe GeometryInterop.Object.ValidityEnum ValidateProjectPhaseChain(GeometryInterop.NativeBlock29* b, GeometryInterop.IValidationEventSink* pEventSink)
    {
        GeometryInterop.Object.ValidityEnum validityEnum = GeometryInterop.Object.ValidityEnum.EntireObjectIsValid;
        validityEnum = ValidateProjectPhaseFields((GeometryInterop.NativeBlock07*)b, pEventSink);
        GeometryInterop.Object.ValidityEnum objectValidity;
        return objectValidity = validityEnum;
    }

    /// <summary>
    /// No project-phase state is read from the stream, and none is written by the save method.
    /// </summary>
    internal static unsafe void LoadProjectPhaseState(GeometryInterop.NativeBlock07* b, GeometryInterop.IStream* stream)
    {
    }

    internal static unsafe void SaveProjectPhaseState(GeometryInterop.NativeBlock07* b, GeometryInterop.IStream* stream)
    {
    }

    /// <summary>
    /// Always returns null for the phase record.
    /// </summary>
    internal static unsafe GeometryInterop.Object* GetProjectPhaseNull(GeometryInterop.NativeBlock07* b)
    {
        GeometryInterop.Object* result = (GeometryInterop.Object*)null;
        return result;
    }

    /// <summary>
    /// Reports the phase fields valid without inspecting them.
    /// </summary>
    internal static unsafe GeometryInterop.Object.ValidityEnum ValidateProjectPhaseFields(GeometryInterop.NativeBlock07* b, GeometryInterop.IValidationEventSink* pEventSink)
    {
        GeometryInterop.Object.ValidityEnum result = GeometryInterop.Object.ValidityEnum.EntireObjectIsValid;
        return result;
    }

    /// <summary>
    /// Runs bjnw, then frees 48 bytes only when bit 0 of A_0 is set; returns b.
    /// </summary>
    internal static unsafe void* DeleteProjectPhase(GeometryInterop.NativeBlock29* b, uint A_0)
    {
        bjnw(b);
        if ((A_0 & 1u) != 0u)
            delete((void*)b, 48ul);

        void* v4 = (void*)b;
        return v4;
    }

    /// <summary>
    /// Starts a three-step cast chain, GmCurveBuffer to GridCell to ProjectPhaseRootLayout to
    /// NativeBlock07, that ends in bjoc. Every step keeps the same address, so all four views must
    /// begin with the same layout.
    /// </summary>
    internal static unsafe void ReleaseProjectPhaseBase(GeometryInterop.GmCurveBuffer* b)
    {
        ReleaseProjectPhaseCore((GeometryInterop.GridCell*)b);
    }

    /// <summary>
    /// Middle link of the chain: reinterprets the grid cell as the phase root layout, with no other
    /// work.
    /// </summary>
    internal static unsafe void ReleaseProjectPhaseCore(GeometryInterop.GridCell* b)
    {
        ReleaseProjectPhaseRoot((GeometryInterop.ProjectPhaseRootLayout*)b);
    }

    /// <summary>
    /// Last link: hands the root layout to bjoc as a NativeBlock07, the same view the phase field
    /// validator takes.
    /// </summary>
    internal static unsafe void ReleaseProjectPhaseRoot(GeometryInterop.ProjectPhaseRootLayout* b)
    {
        bjoc((GeometryInterop.NativeBlock07*)b);
    }

    /// <summary>
    /// Same copy contract; both failure paths after the null-destination check zero the destination
    /// before returning.
    /// </summary>
    internal static unsafe int SafeMemoryCopy62(void* _Destination, ulong _DestinationSize, void* _Source, ulong _SourceSize)
    {
        if (_SourceSize == 0ul)
            return 0;

        if (_Destination == null)
        {
            *_errno() = 22;
            _invalid_parameter_noinfo();
            return 22;
        }

        if (_Source == null || _DestinationSize < _SourceSize)
        {
            memset(_Destination, 0, _DestinationSize);
            if (_Source == null)
            {
                *_errno() = 22;
                _invalid_parameter_noinfo();
                return 22;
            }

            if (_DestinationSize < _SourceSize)
            {
                *_errno() = 34;
                _invalid_parameter_noinfo();
                return 34;
            }

            return 22;
        }

        memcpy(_Destination, _Source, _SourceSize);
        return 0;
    }

    /// <summary>
    /// Releases a PVI collection through bjsf on its NativeRecord172 view.
    /// </summary>
    internal static unsafe void ReleasePviCollection(GeometryInterop.PVICollectionImpl* b)
    {
        bjsf((GeometryInterop.NativeRecord172*)b);
    }

    /// <summary>
    /// Releases the list base through bjsn on its NativeBlock01 view. NativeBlock01 is also the
    /// type taken by the collection's state, accessor and validator hooks.
    /// </summary>
    internal static unsafe void ReleasePviListBase(GeometryInterop.NativeRecord652* b)
    {
        bjsn((GeometryInterop.NativeBlock01*)b);
    }

    /// <summary>
    /// Clearing and destroying are the same operation here: ClearPviList forwards straight to
    /// DestroyPviList.
    /// </summary>
    internal static unsafe void ClearPviList(std.PviList* b)
    {
        DestroyPviList(b);
    }

    /// <summary>
    /// Builds a list in memory the caller provides. InitializePviListHead sets up the head pair
    /// first, then bjsa runs on the list, and the same pointer is returned. The default
    /// _Zero_then_variadic_args_t value carries no data and is passed only as a tag.
    /// </summary>
    internal static unsafe std.PviList* InitializePviList(std.PviList* b)
    {
        std._Zero_then_variadic_args_t a = default(std._Zero_then_variadic_args_t);
        InitializePviListHead((std.PviListPair*)b, a);
        bjsa(b);
        return b;
    }

    /// <summary>
    /// Tears the list down. The allocator is the list's own address; arsy runs on the container
    /// base at that address, and then bjsz and bjta each receive the allocator and the 8-byte value
    /// at the start of the list. That value is read again for bjta, so any change bjsz makes there
    /// is what bjta sees.
    /// </summary>
    internal static unsafe void DestroyPviList(std.PviList* b)
    {
        std.PviNodeAllocator* allocator = GetPviListAllocator(b);
        std.Blob16Bytes039* list;
        arsy((std._Container_base0*)(list = (std.Blob16Bytes039*)b));
        bjsz(allocator, *(long*)list);
        bjta(allocator, *(long*)list);
    }

    /// <summary>
    /// The allocator is not a separate object: it is the list address viewed as a PviNodeAllocator
    /// through the pair layout.
    /// </summary>
    internal static unsafe std.PviNodeAllocator* GetPviListAllocator(std.PviList* b)
    {
        std.PviNodeAllocator* allocator = GetPviListAllocatorBase((std.PviListPair*)b);
        return allocator;
    }

    /// <summary>
    /// Gets storage for _Count nodes by passing _Count to axrn and its result to ashd, then returns
    /// it typed as 24-byte nodes. Any overflow or size handling happens in those routines.
    /// </summary>
    internal static unsafe std.Blob24Bytes017* AllocatePviNodes(std.PviNodeAllocator* b, ulong _Count)
    {
        std.Blob24Bytes017* result = (std.Blob24Bytes017*)ashd(axrn(_Count));
        return result;
    }

    /// <summary>
    /// Pure cast; the allocator occupies offset 0 of the pair.
    /// </summary>
    internal static unsafe std.PviNodeAllocator* GetPviListAllocatorBase(std.PviListPair* b)
    {
        std.PviNodeAllocator* result = (std.PviNodeAllocator*)b;
        return result;
    }

    /// <summary>
    /// The PVI collection keeps nothing in the stream, either on load or on save.
    /// </summary>
    internal static unsafe void LoadPviCollectionState(GeometryInterop.NativeBlock01* b, GeometryInterop.IStream* stream)
    {
    }

    internal static unsafe void SavePviCollectionState(GeometryInterop.NativeBlock01* b, GeometryInterop.IStream* stream)
    {
    }

    /// <summary>
    /// Always returns null for the PVI collection.
    /// </summary>
    internal static unsafe GeometryInterop.Object* GetPviCollectionNull(GeometryInterop.NativeBlock01* b)
    {
        GeometryInterop.Object* result = (GeometryInterop.Object*)null;
        return result;
    }

    /// <summary>
    /// Always reports the PVI collection valid.
    /// </summary>
    internal static unsafe GeometryInterop.Object.ValidityEnum ValidatePviCollection(GeometryInterop.NativeBlock01* b, GeometryInterop.IValidationEventSink* pEventSink)
    {
        GeometryInterop.Object.ValidityEnum result = GeometryInterop.Object.ValidityEnum.EntireObjectIsValid;
        return result;
    }

    /// <summary>
    /// Sets up the head pair. The allocator step only returns b, and then bjtj initialises the
    /// 16-byte list body at that same address.
    /// </summary>
    internal static unsafe std.PviListPair* InitializePviListHead(std.PviListPair* b, std._Zero_then_variadic_args_t A_0)
    {
        GetPviNodeAllocator((std.PviNodeAllocator*)b);
        bjtj((std.Blob16Bytes039*)b);
        return b;
    }

    internal static unsafe void AssignPviNodeLink(std.Blob24Bytes017** _Obj, std.Blob24Bytes017** a)
    {
        *(long*)@new(8ul, ToVoidPviNodeIter(GetPviNodeLinkRef(_Obj))) = *(long*)GetPviNodeLinkArg(a);
    }

    /// <summary>
    /// Runs bjth on the iterator, viewed as a Blob8Bytes014, and returns the same pointer so calls
    /// can chain.
    /// </summary>
    internal static unsafe std.Blob8Bytes036* ReleasePviIteratorBase(std.Blob8Bytes036* b)
    {
        bjth((std.Blob8Bytes014*)b);
        std.Blob8Bytes036* result = b;
        return result;
    }

    /// <summary>
    /// Gives the value slot of the alternate iterator type by reusing GetPviIteratorTarget on the
    /// same 8 bytes.
    /// </summary>
    internal static unsafe GeometryInterop.PVI** GetPviIteratorValue(std.Blob8Bytes036* b)
    {
        GeometryInterop.PVI** result = GetPviIteratorTarget((std.Blob8Bytes014*)b);
        return result;
    }

    /// <summary>
    /// Negates ArePviIteratorsEqual. The U1 marshalling makes the bool cross the native boundary as
    /// a single byte.
    /// </summary>
    [return: MarshalAs(UnmanagedType.U1)]
    internal static unsafe bool ArePviIteratorsNotEqual(std.Blob8Bytes014* b, std.Blob8Bytes014* _Right)
    {
        bool v3 = !ArePviIteratorsEqual(b, _Right);
        bool result;
        return result = v3;
    }

    /// <summary>
    /// The iterator's first 8 bytes hold a node address, and the PVI pointer sits 16 bytes into
    /// that 24-byte node. Example: a node at 0x1000 gives a value slot at 0x1010.
    /// </summary>
    internal static unsafe GeometryInterop.PVI** GetPviIteratorTarget(std.Blob8Bytes014* b)
    {
        return (GeometryInterop.PVI**)(*(long*)b + 16L);
    }

    /// <summary>
    /// Fills _Result with an iterator on the node whose address is stored in the list's first 8
    /// bytes, tagged with the list body, and returns _Result.
    /// </summary>
    internal static unsafe std.Blob8Bytes014* GetPviListBegin(std.PviList* b, std.Blob8Bytes014* _Result)
    {
        InitPviIterator(_Result, (std.Blob24Bytes017*)*(long*)b, GetPviListHeadA((std.Blob16Bytes039*)b));

        std.Blob8Bytes014* result = _Result;
        return result;
    }

    /// <summary>
    /// Same as GetPviListBegin, but for the Blob8Bytes036 iterator type, through
    /// InitPviIteratorAlt.
    /// </summary>
    internal static unsafe std.Blob8Bytes036* GetPviListBeginAlt(std.PviList* b, std.Blob8Bytes036* _Result)
    {
        InitPviIteratorAlt(_Result, (std.Blob24Bytes017*)*(long*)b, GetPviListHeadB((std.Blob16Bytes039*)b));

        std.Blob8Bytes036* result = _Result;
        return result;
    }

    /// <summary>
    /// Passes _Ptr and a byte count of _Count × 24 to asgf; _Al is never used. Example: _Count = 4
    /// releases 96 bytes.
    /// </summary>
    internal static unsafe void DeallocatePviNodes(std.PviNodeAllocator* _Al, std.Blob24Bytes017* _Ptr, ulong _Count)
    {
        asgf((void*)_Ptr, _Count * 24ul);
    }

    /// <summary>
    /// Identity: the allocator needs no setup, so the head constructor's call to this method does
    /// nothing.
    /// </summary>
    internal static unsafe std.PviNodeAllocator* GetPviNodeAllocator(std.PviNodeAllocator* b)
    {
        return b;
    }

    /// <summary>
    /// Thin wrapper; InitPviIteratorNode does the work on the same 8-byte object.
    /// </summary>
    internal static unsafe std.Blob8Bytes014* InitPviIterator(std.Blob8Bytes014* b, std.Blob24Bytes017* A_0, std.Blob16Bytes039* A_1)
    {
        InitPviIteratorNode((std.Blob8Bytes058*)b, A_0, A_1);
        return b;
    }

    /// <summary>
    /// Reuses InitPviIterator because both iterator types share the same 8-byte layout.
    /// </summary>
    internal static unsafe std.Blob8Bytes036* InitPviIteratorAlt(std.Blob8Bytes036* b, std.Blob24Bytes017* A_0, std.Blob16Bytes039* A_1)
    {
        InitPviIterator((std.Blob8Bytes014*)b, A_0, A_1);
        return b;
    }

    /// <summary>
    /// Compares node pointers only. The list recorded by assy plays no part, so two iterators on
    /// the same node are equal whatever list each was tagged with.
    /// </summary>
    [return: MarshalAs(UnmanagedType.U1)]
    internal static unsafe bool ArePviIteratorsEqual(std.Blob8Bytes014* b, std.Blob8Bytes014* _Right)
    {
        return *(long*)b == *(long*)_Right;
    }

    /// <summary>
    /// Stores the node pointer in the iterator's first 8 bytes, then assy records _Plist against
    /// the iterator base.
    /// </summary>
    internal static unsafe std.Blob8Bytes058* InitPviIteratorNode(std.Blob8Bytes058* b, std.Blob24Bytes017* _Pnode, std.Blob16Bytes039* _Plist)
    {
        *(long*)b = (long)_Pnode;
        assy((std._Iterator_base0*)b, (void*)_Plist);

        return b;
    }

    /// <summary>
    /// Frees a 32-byte block directly, with no teardown call beforehand.
    /// </summary>
    internal static unsafe void DeleteSizedPviNodeA(GeometryInterop.NativeRecord572* b)
    {
        delete((void*)b, 32ul);
    }

    /// <summary>
    /// Frees a 24-byte block directly, the same size as one list node, with no teardown first.
    /// </summary>
    internal static unsafe void DeleteSizedPviNodeB(GeometryInterop.NativeRecord372* b)
    {
        delete((void*)b, 24ul);
    }

    /// <summary>
    /// Identity helper; it only fixes the pointer type used by the placement store in
    /// AssignPviNodeLink.
    /// </summary>
    internal static unsafe std.Blob24Bytes017** GetPviNodeLinkRef(std.Blob24Bytes017** _Val)
    {
        std.Blob24Bytes017** result = _Val;
        return result;
    }

    internal static unsafe void* ToVoidPviNodeIter(std.Blob24Bytes017** _It)
    {
        void* result = _It;
        return result;
    }

    /// <summary>
    /// Identity helper that supplies the source link for AssignPviNodeLink.
    /// </summary>
    internal static unsafe std.Blob24Bytes017** GetPviNodeLinkArg(std.Blob24Bytes017** _Arg)
    {
        std.Blob24Bytes017** result = _Arg;
        return result;
    }

    /// <summary>
    /// Does nothing: a node link is a raw pointer and needs no destruction.
    /// </summary>
    internal static unsafe void DestroyPviNodeLink(std.Blob24Bytes017** _Obj)
    {
    }

    /// <summary>
    /// Identity; it returns the list body used to tag iterators in GetPviListBegin and
    /// InsertPviNodeBefore.
    /// </summary>
    internal static unsafe std.Blob16Bytes039* GetPviListHeadA(std.Blob16Bytes039* _Val)
    {
        std.Blob16Bytes039* result = _Val;
        return result;
    }

    /// <summary>
    /// Identity counterpart used by GetPviListBeginAlt.
    /// </summary>
    internal static unsafe std.Blob16Bytes039* GetPviListHeadB(std.Blob16Bytes039* _Val)
    {
        std.Blob16Bytes039* result = _Val;
        return result;
    }

    /// <summary>
    /// Writes to _Result an iterator on _Where, tagged with this list's body through
    /// InitPviIteratorAlt, and returns _Result.
    /// </summary>
    internal static unsafe std.Blob8Bytes036* InsertPviNodeBefore(std.PviList* b, std.Blob8Bytes036* _Result, std.Blob24Bytes017* _Where)
    {
        InitPviIteratorAlt(_Result, _Where, GetPviListHeadA((std.Blob16Bytes039*)b));

        std.Blob8Bytes036* result = _Result;
        return result;
    }

    /// <summary>
    /// Does nothing with the head or with _Ptr.
    /// </summary>
    internal static unsafe void ReleasePviNodeHead(std.Blob16Bytes039* b, std.Blob24Bytes017* _Ptr)
    {
    }

    /// <summary>
    /// Identity accessor for a PVI pointer slot.
    /// </summary>
    internal static unsafe GeometryInterop.PVI** GetPviValueRef(GeometryInterop.PVI** _Val)
    {
        GeometryInterop.PVI** result = _Val;
        return result;
    }

    /// <summary>
    /// Does nothing: the slot holds a raw PVI pointer, so the PVI it points to is not destroyed
    /// here.
    /// </summary>
    internal static unsafe void DestroyPviValueSlot(std.PviNodeAllocator* __unnamed000, GeometryInterop.PVI** _Ptr)
    {
    }

    /// <summary>
    /// Reaches the allocator through GetPviListAllocatorCore, which again yields the list address
    /// itself.
    /// </summary>
    internal static unsafe std.PviNodeAllocator* GetPviListAllocatorPublic(std.PviList* b)
    {
        std.PviNodeAllocator* result = GetPviListAllocatorCore((std.PviListPair*)b);
        return result;
    }

    /// <summary>
    /// Returns a fixed node-count limit and ignores its argument.
    /// </summary>
    internal static unsafe ulong GetPviMaxNodeCount(std.PviNodeAllocator* _Unused)
    {
        ulong result = 768614336404564650ul;
        return result;
    }

    /// <summary>
    /// Pure cast, identical in effect to GetPviListAllocatorBase.
    /// </summary>
    internal static unsafe std.PviNodeAllocator* GetPviListAllocatorCore(std.PviListPair* b)
    {
        std.PviNodeAllocator* result = (std.PviNodeAllocator*)b;
        return result;
    }

    /// <summary>
    /// Same as DeallocatePviNodes: asgf receives _Count × 24 bytes, and b is not used.
    /// </summary>
    internal static unsafe void DeallocatePviNodesChecked(std.PviNodeAllocator* b, std.Blob24Bytes017* _Ptr, ulong _Count)
    {
        asgf((void*)_Ptr, _Count * 24ul);
    }

    /// <summary>
    /// Identity; it supplies the source pointer for ConstructPviValueAt.
    /// </summary>
    internal static unsafe GeometryInterop.PVI** GetPviValueArg(GeometryInterop.PVI** _Arg)
    {
        GeometryInterop.PVI** result = _Arg;
        return result;
    }

    /// <summary>
    /// Same placement store as AssignPviNodeLink, but it reads the source through
    /// GetPviNodeLinkArgB.
    /// </summary>
    internal static unsafe void AssignPviNodeLinkFrom(std.Blob24Bytes017** _Obj, std.Blob24Bytes017** a)
    {
        *(long*)@new(8ul, ToVoidPviNodeIter(GetPviNodeLinkRef(_Obj))) = *(long*)GetPviNodeLinkArgB(a);
    }

    internal static unsafe void ConstructPviValueAt(std.PviNodeAllocator* __unnamed000, GeometryInterop.PVI** _Ptr, GeometryInterop.PVI** b)
    {
        *(long*)@new(8ul, ToVoidPviValueIter(_Ptr)) = *(long*)GetPviValueArg(b);
    }

    /// <summary>
    /// Identity source helper for AssignPviNodeLinkFrom.
    /// </summary>
    internal static unsafe std.Blob24Bytes017** GetPviNodeLinkArgB(std.Blob24Bytes017** _Arg)
    {
        std.Blob24Bytes017** result = _Arg;
        return result;
    }

    /// <summary>
    /// Converts a PVI slot address to void* for placement construction.
    /// </summary>
    internal static unsafe void* ToVoidPviValueIter(GeometryInterop.PVI** _It)
    {
        void* result = _It;
        return result;
    }

    /// <summary>
    /// Same copy contract; a destination smaller than the source ends with zeroed bytes and code
    /// 34.
    /// </summary>
    internal static unsafe int SafeMemoryCopy72(void* _Destination, ulong _DestinationSize, void* _Source, ulong _SourceSize)
    {
        if (_SourceSize == 0ul)
            return 0;

        if (_Destination == null)
        {
            *_errno() = 22;
            _invalid_parameter_noinfo();
            return 22;
        }

        if (_Source == null || _DestinationSize < _SourceSize)
        {
            memset(_Destination, 0, _DestinationSize);
            if (_Source == null)
            {
                *_errno() = 22;
                _invalid_parameter_noinfo();
                return 22;
            }

            if (_DestinationSize < _SourceSize)
            {
                *_errno() = 34;
                _invalid_parameter_noinfo();
                return 34;
            }

            return 22;
        }

        memcpy(_Destination, _Source, _SourceSize);
        return 0;
    }

    /// <summary>
    /// Tears down a PVI record through bjyh on its NativeBlock25 view; its storage remains
    /// allocated.
    /// </summary>
    internal static unsafe void ReleasePvi(GeometryInterop.PVIImpl* b)
    {
        bjyh((GeometryInterop.NativeBlock25*)b);
    }

    /// <summary>
    /// No PVI data is read from the stream here, and the save method writes none.
    /// </summary>
    internal static unsafe void LoadPviState(GeometryInterop.NativeRecord126* b, GeometryInterop.IStream* stream)
    {
    }

    internal static unsafe void SavePviState(GeometryInterop.NativeRecord126* b, GeometryInterop.IStream* stream)
    {
    }

    /// <summary>
    /// Always returns null for a PVI record.
    /// </summary>
    internal static unsafe GeometryInterop.Object* GetPviNull(GeometryInterop.NativeRecord126* b)
    {
        GeometryInterop.Object* result = (GeometryInterop.Object*)null;
        return result;
    }

    /// <summary>
    /// Always reports a PVI valid.
    /// </summary>
    internal static unsafe GeometryInterop.Object.ValidityEnum ValidatePvi(GeometryInterop.NativeRecord126* b, GeometryInterop.IValidationEventSink* pEventSink)
    {
        GeometryInterop.Object.ValidityEnum result = GeometryInterop.Object.ValidityEnum.EntireObjectIsValid;
        return result;
    }

    /// <summary>
    /// Runs bjyh, then frees 48 bytes if bit 0 of A_0 is set, and returns b.
    /// </summary>
    internal static unsafe void* DeletePvi(GeometryInterop.NativeBlock25* b, uint A_0)
    {
        bjyh(b);
        if ((A_0 & 1u) != 0u)
            delete((void*)b, 48ul);

        void* v4 = (void*)b;
        return v4;
    }

    /// <summary>
    /// Same copy contract and error codes as the other SafeMemoryCopy methods.
    /// </summary>
    internal static unsafe int SafeMemoryCopy82(void* _Destination, ulong _DestinationSize, void* _Source, ulong _SourceSize)
    {
        if (_SourceSize == 0ul)
            return 0;

        if (_Destination == null)
        {
            *_errno() = 22;
            _invalid_parameter_noinfo();
            return 22;
        }

        if (_Source == null || _DestinationSize < _SourceSize)
        {
            memset(_Destination, 0, _DestinationSize);
            if (_Source == null)
            {
                *_errno() = 22;
                _invalid_parameter_noinfo();
                return 22;
            }

            if (_DestinationSize < _SourceSize)
            {
                *_errno() = 34;
                _invalid_parameter_noinfo();
                return 34;
            }

            return 22;
        }

        memcpy(_Destination, _Source, _SourceSize);
        return 0;
    }

    /// <summary>
    /// Tears down a PVI point through bkbx on its NativeBlock24 view, without freeing it.
    /// </summary>
    internal static unsafe void ReleasePviPoint(GeometryInterop.PVIPntImpl* b)
    {
        bkbx((GeometryInterop.NativeBlock24*)b);
    }

    /// <summary>
    /// No PVI point state is read from the stream; the save method writes none.
    /// </summary>
    internal static unsafe void LoadPviPointState(GeometryInterop.NativeBlock02* b, GeometryInterop.IStream* stream)
    {
    }

    internal static unsafe void SavePviPointState(GeometryInterop.NativeBlock02* b, GeometryInterop.IStream* stream)
    {
    }

    /// <summary>
    /// Always returns null for the point block.
    /// </summary>
    internal static unsafe GeometryInterop.Object* GetPviPointNull(GeometryInterop.NativeBlock02* b)
    {
        GeometryInterop.Object* result = (GeometryInterop.Object*)null;
        return result;
    }

    /// <summary>
    /// Always reports the point valid.
    /// </summary>
    internal static unsafe GeometryInterop.Object.ValidityEnum ValidatePviPoint(GeometryInterop.NativeBlock02* b, GeometryInterop.IValidationEventSink* pEventSink)
    {
        GeometryInterop.Object.ValidityEnum result = GeometryInterop.Object.ValidityEnum.EntireObjectIsValid;
        return result;
    }

    /// <summary>
    /// Runs bkbx, then frees 120 bytes when bit 0 of A_0 is set, and returns b.
    /// </summary>
    internal static unsafe void* DeletePviPoint(GeometryInterop.NativeBlock24* b, uint A_0)
    {
        bkbx(b);
        if ((A_0 & 1u) != 0u)
            delete((void*)b, 120ul);

        void* v4 = (void*)b;
        return v4;
    }

    /// <summary>
    /// Same copy contract; zero length returns 0 before any pointer check.
    /// </summary>
    internal static unsafe int SafeMemoryCopy9(void* _Destination, ulong _DestinationSize, void* _Source, ulong _SourceSize)
    {
        if (_SourceSize == 0ul)
            return 0;

        if (_Destination == null)
        {
            *_errno() = 22;
            _invalid_parameter_noinfo();
            return 22;
        }

        if (_Source == null || _DestinationSize < _SourceSize)
        {
            memset(_Destination, 0, _DestinationSize);
            if (_Source == null)
            {
                *_errno() = 22;
                _invalid_parameter_noinfo();
                return 22;
            }

            if (_DestinationSize < _SourceSize)
            {
                *_errno() = 34;
                _invalid_parameter_noinfo();
                return 34;
            }

            return 22;
        }

        memcpy(_Destination, _Source, _SourceSize);
        return 0;
    }

    /// <summary>
    /// Tears down a remark through bkgf on its NativeBlock30 view.
    /// </summary>
    internal static unsafe void ReleaseRemark(GeometryInterop.RemarkImpl* b)
    {
        bkgf((GeometryInterop.NativeBlock30*)b);
    }

    /// <summary>
    /// Validates the same address, viewed as NativeBlock08, through ValidateRemarkFields; since
    /// that method always reports EntireObjectIsValid, this does too.
    /// </summary>
    internal static unsafe GeometryInterop.Object.ValidityEnum ValidateRemarkChain(GeometryInterop.NativeBlock30* b, GeometryInterop.IValidationEventSink* pEventSink)
    {
        GeometryInterop.Object.ValidityEnum validityEnum = GeometryInterop.Object.ValidityEnum.EntireObjectIsValid;
        validityEnum = ValidateRemarkFields((GeometryInterop.NativeBlock08*)b, pEventSink);
        GeometryInterop.Object.ValidityEnum objectValidity;
        return objectValidity = validityEnum;
    }

    /// <summary>
    /// Always reports validity, independent of the remark chain.
    /// </summary>
    internal static unsafe GeometryInterop.Object.ValidityEnum ValidateRemarkSimple(GeometryInterop.NativeBlock38* b, GeometryInterop.IValidationEventSink* pEventSink)
    {
        GeometryInterop.Object.ValidityEnum result = GeometryInterop.Object.ValidityEnum.EntireObjectIsValid;
        return result;
    }

    /// <summary>
    /// Remark state is neither read from nor written to the stream.
    /// </summary>
    internal static unsafe void LoadRemarkState(GeometryInterop.NativeBlock08* b, GeometryInterop.IStream* stream)
    {
    }

    internal static unsafe void SaveRemarkState(GeometryInterop.NativeBlock08* b, GeometryInterop.IStream* stream)
    {
    }

    /// <summary>
    /// Always returns null for the remark block.
    /// </summary>
    internal static unsafe GeometryInterop.Object* GetRemarkNull(GeometryInterop.NativeBlock08* b)
    {
        GeometryInterop.Object* result = (GeometryInterop.Object*)null;
        return result;
    }

    /// <summary>
    /// Field check for remarks; it reports validity without reading the block.
    /// </summary>
    internal static unsafe GeometryInterop.Object.ValidityEnum ValidateRemarkFields(GeometryInterop.NativeBlock08* b, GeometryInterop.IValidationEventSink* pEventSink)
    {
        GeometryInterop.Object.ValidityEnum result = GeometryInterop.Object.ValidityEnum.EntireObjectIsValid;
        return result;
    }

    /// <summary>
    /// Runs bkgf, then frees 72 bytes only when bit 0 of A_0 is set; returns b.
    /// </summary>
    internal static unsafe void* DeleteRemark(GeometryInterop.NativeBlock30* b, uint A_0)
    {
        bkgf(b);
        if ((A_0 & 1u) != 0u)
            delete((void*)b, 72ul);

        void* v4 = (void*)b;
        return v4;
    }

    /// <summary>
    /// Releases the remark base through bkgo on its NativeBlock08 view, the layout shared with the
    /// remark hooks above.
    /// </summary>
    internal static unsafe void ReleaseRemarkBase(GeometryInterop.RemarkBaseLayout* b)
    {
        bkgo((GeometryInterop.NativeBlock08*)b);
    }

    /// <summary>
    /// Same copy contract; failure after the destination check always leaves the destination
    /// zeroed.
    /// </summary>
    internal static unsafe int SafeMemoryCopy10(void* _Destination, ulong _DestinationSize, void* _Source, ulong _SourceSize)
    {
        if (_SourceSize == 0ul)
            return 0;

        if (_Destination == null)
        {
            *_errno() = 22;
            _invalid_parameter_noinfo();
            return 22;
        }

        if (_Source == null || _DestinationSize < _SourceSize)
        {
            memset(_Destination, 0, _DestinationSize);
            if (_Source == null)
            {
                *_errno() = 22;
                _invalid_parameter_noinfo();
                return 22;
            }

            if (_DestinationSize < _SourceSize)
            {
                *_errno() = 34;
                _invalid_parameter_noinfo();
                return 34;
            }

            return 22;
        }

        memcpy(_Destination, _Source, _SourceSize);
        return 0;
    }

    /// <summary>
    /// Releases a road geometry collection through bkko on its NativeRecord192 view.
    /// </summary>
    internal static unsafe void ReleaseRoadGmCollection(GeometryInterop.RoadGmCollectionImpl* b)
    {
        bkko((GeometryInterop.NativeRecord192*)b);
    }

    /// <summary>
    /// Releases the collection base through bkkw on its NativeBlock10 view.
    /// </summary>
    internal static unsafe void ReleaseRoadGmCollectionBase(GeometryInterop.NativeRecord672* b)
    {
        bkkw((GeometryInterop.NativeBlock10*)b);
    }

    /// <summary>
    /// Hands the road geometry list to DestroyContainer for teardown.
    /// </summary>
    internal static unsafe void ReleaseRoadGmList(std.RoadGmList* b)
    {
        DestroyContainer(b);
    }
}
