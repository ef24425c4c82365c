/*
 * Helpers over native memory in which every reference, holder, iterator or handle keeps its
 * payload in its first 8 bytes, which are read and written as a long. Most helpers cast a wrapper
 * pointer to its inner holder type, which works only because the holder sits at offset 0.
 * Interface holders come in families: Clear zeroes the slot, Get...HolderValue reads it,
 * Get...Pointer exposes the slot's address, and Reset...Ref hands it to a release routine.
 * Profile, alignment and entity handles add Set, Move and Copy, which differ in whether an AddRef
 * is made. Tree iterators are built from a node and a head, compared by node address, and whole
 * trees are cleared by erasing from the root.
 */
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

internal partial class Module1
{
    /// <summary>
    /// Reinterprets both predicates as std.NativeHandle32 and lets AssignNativeString do the work,
    /// so a Pred must share that layout from offset 0. It returns self so it can be chained like an
    /// assignment operator.
    /// </summary>
    [SpecialName]
    internal static unsafe fb.__l2.Pred* AssignPredicate(fb.__l2.Pred* self, fb.__l2.Pred* other)
    {
        AssignNativeString((std.NativeHandle32*)self, (std.NativeHandle32*)other);
        return self;
    }

    /// <summary>
    /// Runs exactly the same call as AssignPredicate, so both give the same result. Whether
    /// characters are copied or shared is decided inside AssignNativeString, not here.
    /// </summary>
    internal static unsafe fb.__l2.Pred* CopyPredicate(fb.__l2.Pred* self, fb.__l2.Pred* other)
    {
        AssignNativeString((std.NativeHandle32*)self, (std.NativeHandle32*)other);
        return self;
    }

    /// <summary>
    /// Each Reset...Ref in this run casts the reference to its holder and calls the matching
    /// Release...Holder. The cast is valid only while the holder is the reference's first member.
    /// Whatever release semantics apply come from that routine.
    /// </summary>
    internal static unsafe void ResetSuperElevationRef(ATL.SuperElevationRef* self)
    {
        ReleaseSuperElevationHolder((ATL.SuperElevationHolder*)self);
    }

    /// <summary>
    /// Same pattern as ResetSuperElevationRef, applied to the corridor type holder.
    /// </summary>
    internal static unsafe void ResetCorridorTypeRef(ATL.CorridorTypeRef* self)
    {
        ReleaseCorridorTypeHolder((ATL.CorridorTypeHolder*)self);
    }

    /// <summary>
    /// Empties the whole map through ClearOrderedMap, which fetches the head node and erases every
    /// node reachable from the root.
    /// </summary>
    internal static unsafe void ResetOrderedMapRef(std.OrderedMapRef* self)
    {
        ClearOrderedMap((std.TreeBase*)self);
    }

    /// <summary>
    /// Counterpart of ResetOrderedMapRef for the set tree. It goes through ClearOrderedSet, so the
    /// head is looked up before the root is read.
    /// </summary>
    internal static unsafe void ResetOrderedSetRef(std.OrderedSetRef* self)
    {
        ClearOrderedSet((std.NodeAddressBase*)self);
    }

    /// <summary>
    /// Goes down two casts, CharPtrAllocator to TreeNodeCore to TreeNodeBase2. ResetTreeNodeBase at
    /// the bottom writes 0 into the first 8 bytes. The net effect is that the iterator's node
    /// pointer becomes 0 and no node is freed.
    /// </summary>
    internal static unsafe std.CharPtrAllocator* ResetTreeNodeRef(std.CharPtrAllocator* self)
    {
        ResetTreeNodeCore((std.TreeNodeCore*)self);
        return self;
    }

    /// <summary>
    /// Middle link of the chain. It only forwards to ResetTreeNodeBase and returns the same
    /// address.
    /// </summary>
    internal static unsafe std.TreeNodeCore* ResetTreeNodeCore(std.TreeNodeCore* self)
    {
        ResetTreeNodeBase((std.TreeNodeBase2*)self);
        return self;
    }

    /// <summary>
    /// Zeroes the iterator's node slot through ResetTreeIteratorHolder. Nothing the iterator
    /// pointed at is touched.
    /// </summary>
    internal static unsafe std.CharPtrHolder* ResetTreeIteratorRef(std.CharPtrHolder* self)
    {
        ResetTreeIteratorHolder((std.TreeIteratorHolder*)self);
        return self;
    }

    /// <summary>
    /// Returns true when dblVal1 exceeds dblVal2 by more than the tolerance, or when the two differ
    /// by less than it. Values within one millionth therefore count as equal. If either value is
    /// NaN, both comparisons are false and the result is false.
    /// </summary>
    [return: MarshalAs(UnmanagedType.U1)]
    internal static unsafe bool IsGreaterOrEqual(AeccRoadGmExportCMD* self, double dblVal1, double dblVal2)
    {
        bool result;
        // This is an absolute tolerance, not a relative one. A gap of 5E-07 counts as equal
        // whether the operands are near 1 or near 1E6.
        double tolerance = 1E-06;

        // Trace with dblVal2 = 1.0. For dblVal1 = 1.0000005 the difference is 5E-07, which is
        // below the tolerance, so the result is true. For 1.01 the difference 0.01 exceeds it, so
        // true. For 0.999 the difference is -0.001, which is neither above 1E-06 nor below it in
        // magnitude, so false. A difference of exactly 1E-06 fails both tests and also gives
        // false.
        if (!(dblVal1 - dblVal2 > tolerance) && !(fabs(dblVal1 - dblVal2) < tolerance))
        {
            result = false;
        }
        else
        {
            result = true;
        }

        bool value = result;
        return value;
    }

    /// <summary>
    /// Another two-step cast chain, IntHolder to TreeMapCore to TreeMapBase. It ends with
    /// ResetTreeMapBase zeroing the stored node pointer.
    /// </summary>
    internal static unsafe std.IntHolder* ResetTreeMap(std.IntHolder* self)
    {
        ResetTreeMapCore((std.TreeMapCore*)self);
        return self;
    }

    internal static unsafe std.TreeMapCore* ResetTreeMapCore(std.TreeMapCore* self)
    {
        ResetTreeMapBase((std.TreeMapBase*)self);
        return self;
    }

    /// <summary>
    /// One of eleven group Reset...Ref methods (SCS, STS, ST, TS, SC, CS, SSC, CSS, SCSCS, SCSSCS,
    /// SS). Each forwards to the Release...Holder of the same name, and each depends on the holder
    /// sitting at offset 0 of the reference.
    /// </summary>
    internal static unsafe void ResetSCSGroupRef(ATL.SCSGroupRef* self)
    {
        ReleaseSCSGroupHolder((ATL.SCSGroupHolder*)self);
    }

    internal static unsafe void ResetSTSGroupRef(ATL.STSGroupRef* self)
    {
        ReleaseSTSGroupHolder((ATL.STSGroupHolder*)self);
    }

    internal static unsafe void ResetSTGroupRef(ATL.STGroupRef* self)
    {
        ReleaseSTGroupHolder((ATL.STGroupHolder*)self);
    }

    internal static unsafe void ResetTSGroupRef(ATL.TSGroupRef* self)
    {
        ReleaseTSGroupHolder((ATL.TSGroupHolder*)self);
    }

    internal static unsafe void ResetSCGroupRef(ATL.SCGroupRef* self)
    {
        ReleaseSCGroupHolder((ATL.SCGroupHolder*)self);
    }

    internal static unsafe void ResetCSGroupRef(ATL.CSGroupRef* self)
    {
        ReleaseCSGroupHolder((ATL.CSGroupHolder*)self);
    }

    internal static unsafe void ResetSSCGroupRef(ATL.SSCGroupRef* self)
    {
        ReleaseSSCGroupHolder((ATL.SSCGroupHolder*)self);
    }

    internal static unsafe void ResetCSSGroupRef(ATL.CSSGroupRef* self)
    {
        ReleaseCSSGroupHolder((ATL.CSSGroupHolder*)self);
    }

    internal static unsafe void ResetSCSCSGroupRef(ATL.SCSCSGroupRef* self)
    {
        ReleaseSCSCSGroupHolder((ATL.SCSCSGroupHolder*)self);
    }

    internal static unsafe void ResetSCSSCSGroupRef(ATL.SCSSCSGroupRef* self)
    {
        ReleaseSCSSCSGroupHolder((ATL.SCSSCSGroupHolder*)self);
    }

    internal static unsafe void ResetSSGroupRef(ATL.SSGroupRef* self)
    {
        ReleaseSSGroupHolder((ATL.SSGroupHolder*)self);
    }

    /// <summary>
    /// Releases through ReleaseEntityHolder. The zero-only ClearEntityWrapper further down does not
    /// call a release routine.
    /// </summary>
    internal static unsafe void ResetEntityWrapper(ATL.EntityWrapper* self)
    {
        ReleaseEntityHolder((ATL.EntityHolder*)self);
    }

    internal static unsafe void ResetPVICurveRef(ATL.PVICurveRef* self)
    {
        ReleasePVICurveHolder((ATL.PVICurveHolder*)self);
    }

    /// <summary>
    /// Release path for the document reference. Compare ClearDocumentRef, which only zeroes the
    /// slot.
    /// </summary>
    internal static unsafe void ResetDocumentRef(ATL.DocumentRef* self)
    {
        ReleaseDocumentHolder((ATL.DocumentHolder*)self);
    }

    internal static unsafe void ResetDatabaseRef(ATL.DatabaseRef* self)
    {
        ReleaseDatabaseHolder((ATL.DatabaseHolder*)self);
    }

    /// <summary>
    /// ClearDatabaseHolder only writes 0 into the slot and calls no release. Whatever the slot held
    /// must already have been released or handed on before this runs.
    /// </summary>
    internal static unsafe ATL.DatabaseRef* ClearDatabaseRef(ATL.DatabaseRef* self)
    {
        ClearDatabaseHolder((ATL.DatabaseHolder*)self);
        return self;
    }

    /// <summary>
    /// Reads the stored pointer as a long and reinterprets it. No null check is made, so an empty
    /// holder yields a null pointer rather than an error.
    /// </summary>
    internal static unsafe ATL.DatabaseHandle* GetDatabaseHolderValue(ATL.DatabaseHolder* self)
    {
        ATL.DatabaseHandle* result = (ATL.DatabaseHandle*)*(long*)self;
        return result;
    }

    /// <summary>
    /// Returns the address of the slot itself, so a callee writing through it replaces the stored
    /// interface pointer directly. This method does not release a pointer already in the slot
    /// before handing out its address.
    /// </summary>
    internal static unsafe IAcadDatabase** GetDatabasePointer(ATL.DatabaseHolder* self)
    {
        IAcadDatabase** result = (IAcadDatabase**)self;
        return result;
    }

    /// <summary>
    /// Zero-only clear for the document reference, mirroring ClearDatabaseRef.
    /// </summary>
    internal static unsafe ATL.DocumentRef* ClearDocumentRef(ATL.DocumentRef* self)
    {
        ClearDocumentHolder((ATL.DocumentHolder*)self);
        return self;
    }

    /// <summary>
    /// Same raw read as GetDatabaseHolderValue, with no null check.
    /// </summary>
    internal static unsafe ATL.DocumentHandle* GetDocumentHolderValue(ATL.DocumentHolder* self)
    {
        ATL.DocumentHandle* result = (ATL.DocumentHandle*)*(long*)self;
        return result;
    }

    internal static unsafe IAcadDocument** GetDocumentPointer(ATL.DocumentHolder* self)
    {
        IAcadDocument** result = (IAcadDocument**)self;
        return result;
    }

    /// <summary>
    /// Zeroes the PVI curve holder through ClearPVICurveHolder. No release is made.
    /// </summary>
    internal static unsafe ATL.PVICurveRef* ClearPVICurveRef(ATL.PVICurveRef* self)
    {
        ClearPVICurveHolder((ATL.PVICurveHolder*)self);
        return self;
    }

    internal static unsafe ATL.PVICurveHandle* GetPVICurveHolderValue(ATL.PVICurveHolder* self)
    {
        ATL.PVICurveHandle* result = (ATL.PVICurveHandle*)*(long*)self;
        return result;
    }

    /// <summary>
    /// Exposes the slot address for an out-parameter style fill, like GetDatabasePointer.
    /// </summary>
    internal static unsafe IAeccProfilePVICurve** GetPVICurvePointer(ATL.PVICurveHolder* self)
    {
        IAeccProfilePVICurve** result = (IAeccProfilePVICurve**)self;
        return result;
    }

    /// <summary>
    /// The parameter is a ProfilePviHandle while the result is typed ProfileHandle2. Only the first
    /// 8 bytes are read, so nothing beyond the pointer value is checked.
    /// </summary>
    internal static unsafe ATL.ProfileHandle2* GetProfileHolderValue(ATL.ProfilePviHandle* self)
    {
        ATL.ProfileHandle2* result = (ATL.ProfileHandle2*)*(long*)self;
        return result;
    }

    /// <summary>
    /// Unlike the Get...HolderValue readers, this checks for an empty slot. When the slot is zero,
    /// the fixed error code is passed to _com_issue_error, and in that branch the result stays at
    /// its default null value.
    /// </summary>
    internal static unsafe IAeccProfile* GetProfile(NativeHandle8D* self)
    {
        IAeccProfile* result = default(IAeccProfile*);

        if (*(long*)self != 0L)
        {
            result = (IAeccProfile*)*(long*)self;
        }
        else
        {
            _com_issue_error(-2147467261);
        }

        return result;
    }

    /// <summary>
    /// Delegates entirely to ReleaseProfile, which receives the handle itself rather than the
    /// pointer value.
    /// </summary>
    internal static unsafe void ResetProfile(NativeHandle8D* self)
    {
        ReleaseProfile(self);
    }

    /// <summary>
    /// Stores the new pointer first and then calls AddRefProfile on the handle, so the count is
    /// raised on the pointer just written. The previous contents are overwritten without a release
    /// call here.
    /// </summary>
    internal static unsafe NativeHandle8D* SetProfile(NativeHandle8D* self, IAeccProfile* pInterface)
    {
        *(long*)self = (long)pInterface;
        AddRefProfile(self);
        return self;
    }

    /// <summary>
    /// Transfers ownership without touching the reference count. For example, if cp holds P and
    /// self holds 0, afterwards self holds P and cp holds 0. The source must be zeroed after the
    /// copy, not before, or the pointer would be lost.
    /// </summary>
    internal static unsafe NativeHandle8D* MoveProfile(NativeHandle8D* self, NativeHandle8D* cp)
    {
        *(long*)self = *(long*)cp;
        *(long*)cp = 0L;
        return self;
    }

    internal static unsafe ATL.EntityWrapper* ClearEntityWrapper(ATL.EntityWrapper* self)
    {
        ClearEntityHolder((ATL.EntityHolder*)self);
        return self;
    }

    internal static unsafe ATL.EntityHandle* GetEntityHolderValue(ATL.EntityHolder* self)
    {
        ATL.EntityHandle* result = (ATL.EntityHandle*)*(long*)self;
        return result;
    }

    internal static unsafe IAeccAlignmentEntity** GetEntityPointer(ATL.EntityHolder* self)
    {
        IAeccAlignmentEntity** result = (IAeccAlignmentEntity**)self;
        return result;
    }

    /// <summary>
    /// Raw read of the first 8 bytes of an AimHandle, typed as an AlignmentSlotHandle. No null
    /// check is made.
    /// </summary>
    internal static unsafe ATL.AlignmentSlotHandle* GetAlignmentSlotValue(ATL.AimHandle* self)
    {
        ATL.AlignmentSlotHandle* result = (ATL.AlignmentSlotHandle*)*(long*)self;
        return result;
    }

    /// <summary>
    /// Same raw read as GetAlignmentSlotValue for the B variant of the slot reference.
    /// </summary>
    internal static unsafe ATL.AlignmentSlotHandleB* GetAlignmentSlotValueB(ATL.AlignmentSlotRefB* self)
    {
        ATL.AlignmentSlotHandleB* result = (ATL.AlignmentSlotHandleB*)*(long*)self;
        return result;
    }

    /// <summary>
    /// Null-checked accessor with the same behaviour as GetProfile. A zero slot is reported through
    /// _com_issue_error with the same code, and the result stays null in that branch.
    /// </summary>
    internal static unsafe IAeccAlignment* GetAlignment(NativeHandle8C* self)
    {
        IAeccAlignment* result = default(IAeccAlignment*);

        if (*(long*)self != 0L)
        {
            result = (IAeccAlignment*)*(long*)self;
        }
        else
        {
            _com_issue_error(-2147467261);
        }

        return result;
    }

    /// <summary>
    /// Release is left entirely to ReleaseAlignment.
    /// </summary>
    internal static unsafe void ResetAlignment(NativeHandle8C* self)
    {
        ReleaseAlignment(self);
    }

    /// <summary>
    /// Stores the pointer, then AddRefs it, exactly like SetProfile. No release of the previous
    /// pointer happens here.
    /// </summary>
    internal static unsafe NativeHandle8C* SetAlignment(NativeHandle8C* self, IAeccAlignment* pInterface)
    {
        *(long*)self = (long)pInterface;
        AddRefAlignment(self);
        return self;
    }

    /// <summary>
    /// Ownership move. cp ends at 0 and no AddRef is made, so the total count of references is
    /// unchanged.
    /// </summary>
    internal static unsafe NativeHandle8C* MoveAlignment(NativeHandle8C* self, NativeHandle8C* cp)
    {
        *(long*)self = *(long*)cp;
        *(long*)cp = 0L;
        return self;
    }

    /// <summary>
    /// Copy, not move. cp keeps its pointer and AddRefAlignment raises the count, so afterwards
    /// both handles hold P and both are expected to release it.
    /// </summary>
    [SpecialName]
    internal static unsafe NativeHandle8C* CopyAlignment(NativeHandle8C* self, NativeHandle8C* cp)
    {
        *(long*)self = *(long*)cp;
        AddRefAlignment(self);
        return self;
    }

    /// <summary>
    /// Zero-only clear of the SS group, through ClearSSGroupHolder.
    /// </summary>
    internal static unsafe ATL.SSGroupRef* ClearSSGroupRef(ATL.SSGroupRef* self)
    {
        ClearSSGroupHolder((ATL.SSGroupHolder*)self);
        return self;
    }

    /// <summary>
    /// Returns true exactly when the 8-byte slot is 0. Each group family below has an identical
    /// Is...Null test on its own holder type.
    /// </summary>
    [return: MarshalAs(UnmanagedType.U1)]
    internal static unsafe bool IsSSGroupNull(ATL.SSGroupHolder* self)
    {
        int flag;

        if (*(long*)self == 0L)
        {
            flag = 1;
        }
        else
        {
            flag = 0;
        }

        bool result = flag != 0;
        return result;
    }

    /// <summary>
    /// Raw reader, returning null for an empty holder. Use IsSSGroupNull first when null must be
    /// told apart from a value.
    /// </summary>
    internal static unsafe ATL.SSGroupHandle* GetSSGroupHolderValue(ATL.SSGroupHolder* self)
    {
        ATL.SSGroupHandle* result = (ATL.SSGroupHandle*)*(long*)self;
        return result;
    }

    /// <summary>
    /// Slot address for out-parameter filling. Any pointer already stored is overwritten by the
    /// callee without being released here.
    /// </summary>
    internal static unsafe IAeccAlignmentSSGroup** GetSSGroupPointer(ATL.SSGroupHolder* self)
    {
        IAeccAlignmentSSGroup** result = (IAeccAlignmentSSGroup**)self;
        return result;
    }

    /// <summary>
    /// Clears the SCSSCS group slot to zero without a release. The Is/Get/Get...Pointer trio that
    /// follows works the same as for the SS group.
    /// </summary>
    internal static unsafe ATL.SCSSCSGroupRef* ClearSCSSCSGroupRef(ATL.SCSSCSGroupRef* self)
    {
        ClearSCSSCSGroupHolder((ATL.SCSSCSGroupHolder*)self);
        return self;
    }

    [return: MarshalAs(UnmanagedType.U1)]
    internal static unsafe bool IsSCSSCSGroupNull(ATL.SCSSCSGroupHolder* self)
    {
        int flag;

        if (*(long*)self == 0L)
        {
            flag = 1;
        }
        else
        {
            flag = 0;
        }

        bool result = flag != 0;
        return result;
    }

    internal static unsafe ATL.SCSSCSGroupHandle* GetSCSSCSGroupHolderValue(ATL.SCSSCSGroupHolder* self)
    {
        ATL.SCSSCSGroupHandle* result = (ATL.SCSSCSGroupHandle*)*(long*)self;
        return result;
    }

    internal static unsafe IAeccAlignmentSCSSCSGroup** GetSCSSCSGroupPointer(ATL.SCSSCSGroupHolder* self)
    {
        IAeccAlignmentSCSSCSGroup** result = (IAeccAlignmentSCSSCSGroup**)self;
        return result;
    }

    /// <summary>
    /// Zero-only clear for SCSCS. The following three methods mirror the SS group versions.
    /// </summary>
    internal static unsafe ATL.SCSCSGroupRef* ClearSCSCSGroupRef(ATL.SCSCSGroupRef* self)
    {
        ClearSCSCSGroupHolder((ATL.SCSCSGroupHolder*)self);
        return self;
    }

    [return: MarshalAs(UnmanagedType.U1)]
    internal static unsafe bool IsSCSCSGroupNull(ATL.SCSCSGroupHolder* self)
    {
        int flag;

        if (*(long*)self == 0L)
        {
            flag = 1;
        }
        else
        {
            flag = 0;
        }

        bool result = flag != 0;
        return result;
    }

    internal static unsafe ATL.SCSCSGroupHandle* GetSCSCSGroupHolderValue(ATL.SCSCSGroupHolder* self)
    {
        ATL.SCSCSGroupHandle* result = (ATL.SCSCSGroupHandle*)*(long*)self;
        return result;
    }

    internal static unsafe IAeccAlignmentSCSCSGroup** GetSCSCSGroupPointer(ATL.SCSCSGroupHolder* self)
    {
        IAeccAlignmentSCSCSGroup** result = (IAeccAlignmentSCSCSGroup**)self;
        return result;
    }

    /// <summary>
    /// Zero-only clear for CSS, followed by the same null test, raw read and slot-address
    /// accessors.
    /// </summary>
    internal static unsafe ATL.CSSGroupRef* ClearCSSGroupRef(ATL.CSSGroupRef* self)
    {
        ClearCSSGroupHolder((ATL.CSSGroupHolder*)self);
        return self;
    }

    [return: MarshalAs(UnmanagedType.U1)]
    internal static unsafe bool IsCSSGroupNull(ATL.CSSGroupHolder* self)
    {
        int flag;

        if (*(long*)self == 0L)
        {
            flag = 1;
        }
        else
        {
            flag = 0;
        }

        bool result = flag != 0;
        return result;
    }

    internal static unsafe ATL.CSSGroupHandle* GetCSSGroupHolderValue(ATL.CSSGroupHolder* self)
    {
        ATL.CSSGroupHandle* result = (ATL.CSSGroupHandle*)*(long*)self;
        return result;
    }

    internal static unsafe IAeccAlignmentCSSGroup** GetCSSGroupPointer(ATL.CSSGroupHolder* self)
    {
        IAeccAlignmentCSSGroup** result = (IAeccAlignmentCSSGroup**)self;
        return result;
    }

    /// <summary>
    /// Zero-only clear for SSC. Its companions follow the same pattern.
    /// </summary>
    internal static unsafe ATL.SSCGroupRef* ClearSSCGroupRef(ATL.SSCGroupRef* self)
    {
        ClearSSCGroupHolder((ATL.SSCGroupHolder*)self);
        return self;
    }

    [return: MarshalAs(UnmanagedType.U1)]
    internal static unsafe bool IsSSCGroupNull(ATL.SSCGroupHolder* self)
    {
        int flag;

        if (*(long*)self == 0L)
        {
            flag = 1;
        }
        else
        {
            flag = 0;
        }

        bool result = flag != 0;
        return result;
    }

    internal static unsafe ATL.SSCGroupHandle* GetSSCGroupHolderValue(ATL.SSCGroupHolder* self)
    {
        ATL.SSCGroupHandle* result = (ATL.SSCGroupHandle*)*(long*)self;
        return result;
    }

    internal static unsafe IAeccAlignmentSSCGroup** GetSSCGroupPointer(ATL.SSCGroupHolder* self)
    {
        IAeccAlignmentSSCGroup** result = (IAeccAlignmentSSCGroup**)self;
        return result;
    }

    /// <summary>
    /// Zero-only clear for CS.
    /// </summary>
    internal static unsafe ATL.CSGroupRef* ClearCSGroupRef(ATL.CSGroupRef* self)
    {
        ClearCSGroupHolder((ATL.CSGroupHolder*)self);
        return self;
    }

    [return: MarshalAs(UnmanagedType.U1)]
    internal static unsafe bool IsCSGroupNull(ATL.CSGroupHolder* self)
    {
        int flag;

        if (*(long*)self == 0L)
        {
            flag = 1;
        }
        else
        {
            flag = 0;
        }

        bool result = flag != 0;
        return result;
    }

    internal static unsafe ATL.CSGroupHandle* GetCSGroupHolderValue(ATL.CSGroupHolder* self)
    {
        ATL.CSGroupHandle* result = (ATL.CSGroupHandle*)*(long*)self;
        return result;
    }

    internal static unsafe IAeccAlignmentCSGroup** GetCSGroupPointer(ATL.CSGroupHolder* self)
    {
        IAeccAlignmentCSGroup** result = (IAeccAlignmentCSGroup**)self;
        return result;
    }

    /// <summary>
    /// Zero-only clear for SC.
    /// </summary>
    internal static unsafe ATL.SCGroupRef* ClearSCGroupRef(ATL.SCGroupRef* self)
    {
        ClearSCGroupHolder((ATL.SCGroupHolder*)self);
        return self;
    }

    [return: MarshalAs(UnmanagedType.U1)]
    internal static unsafe bool IsSCGroupNull(ATL.SCGroupHolder* self)
    {
        int flag;

        if (*(long*)self == 0L)
        {
            flag = 1;
        }
        else
        {
            flag = 0;
        }

        bool result = flag != 0;
        return result;
    }

    internal static unsafe ATL.SCGroupHandle* GetSCGroupHolderValue(ATL.SCGroupHolder* self)
    {
        ATL.SCGroupHandle* result = (ATL.SCGroupHandle*)*(long*)self;
        return result;
    }

    internal static unsafe IAeccAlignmentSCGroup** GetSCGroupPointer(ATL.SCGroupHolder* self)
    {
        IAeccAlignmentSCGroup** result = (IAeccAlignmentSCGroup**)self;
        return result;
    }

    /// <summary>
    /// Zero-only clear for TS.
    /// </summary>
    internal static unsafe ATL.TSGroupRef* ClearTSGroupRef(ATL.TSGroupRef* self)
    {
        ClearTSGroupHolder((ATL.TSGroupHolder*)self);
        return self;
    }

    [return: MarshalAs(UnmanagedType.U1)]
    internal static unsafe bool IsTSGroupNull(ATL.TSGroupHolder* self)
    {
        int flag;

        if (*(long*)self == 0L)
        {
            flag = 1;
        }
        else
        {
            flag = 0;
        }

        bool result = flag != 0;
        return result;
    }

    internal static unsafe ATL.TSGroupHandle* GetTSGroupHolderValue(ATL.TSGroupHolder* self)
    {
        ATL.TSGroupHandle* result = (ATL.TSGroupHandle*)*(long*)self;
        return result;
    }

    internal static unsafe IAeccAlignmentTSGroup** GetTSGroupPointer(ATL.TSGroupHolder* self)
    {
        IAeccAlignmentTSGroup** result = (IAeccAlignmentTSGroup**)self;
        return result;
    }

    /// <summary>
    /// Zero-only clear for ST.
    /// </summary>
    internal static unsafe ATL.STGroupRef* ClearSTGroupRef(ATL.STGroupRef* self)
    {
        ClearSTGroupHolder((ATL.STGroupHolder*)self);
        return self;
    }

    [return: MarshalAs(UnmanagedType.U1)]
    internal static unsafe bool IsSTGroupNull(ATL.STGroupHolder* self)
    {
        int flag;

        if (*(long*)self == 0L)
        {
            flag = 1;
        }
        else
        {
            flag = 0;
        }

        bool result = flag != 0;
        return result;
    }

    internal static unsafe ATL.STGroupHandle* GetSTGroupHolderValue(ATL.STGroupHolder* self)
    {
        ATL.STGroupHandle* result = (ATL.STGroupHandle*)*(long*)self;
        return result;
    }

    internal static unsafe IAeccAlignmentSTGroup** GetSTGroupPointer(ATL.STGroupHolder* self)
    {
        IAeccAlignmentSTGroup** result = (IAeccAlignmentSTGroup**)self;
        return result;
    }

    /// <summary>
    /// Zero-only clear for STS.
    /// </summary>
    internal static unsafe ATL.STSGroupRef* ClearSTSGroupRef(ATL.STSGroupRef* self)
    {
        ClearSTSGroupHolder((ATL.STSGroupHolder*)self);
        return self;
    }

    [return: MarshalAs(UnmanagedType.U1)]
    internal static unsafe bool IsSTSGroupNull(ATL.STSGroupHolder* self)
    {
        int flag;

        if (*(long*)self == 0L)
        {
            flag = 1;
        }
        else
        {
            flag = 0;
        }

        bool result = flag != 0;
        return result;
    }

    internal static unsafe ATL.STSGroupHandle* GetSTSGroupHolderValue(ATL.STSGroupHolder* self)
    {
        ATL.STSGroupHandle* result = (ATL.STSGroupHandle*)*(long*)self;
        return result;
    }

    internal static unsafe IAeccAlignmentSTSGroup** GetSTSGroupPointer(ATL.STSGroupHolder* self)
    {
        IAeccAlignmentSTSGroup** result = (IAeccAlignmentSTSGroup**)self;
        return result;
    }

    /// <summary>
    /// Zero-only clear for SCS, the last of the group families in this run.
    /// </summary>
    internal static unsafe ATL.SCSGroupRef* ClearSCSGroupRef(ATL.SCSGroupRef* self)
    {
        ClearSCSGroupHolder((ATL.SCSGroupHolder*)self);
        return self;
    }

    [return: MarshalAs(UnmanagedType.U1)]
    internal static unsafe bool IsSCSGroupNull(ATL.SCSGroupHolder* self)
    {
        int flag;

        if (*(long*)self == 0L)
        {
            flag = 1;
        }
        else
        {
            flag = 0;
        }

        bool result = flag != 0;
        return result;
    }

    internal static unsafe ATL.SCSGroupHandle* GetSCSGroupHolderValue(ATL.SCSGroupHolder* self)
    {
        ATL.SCSGroupHandle* result = (ATL.SCSGroupHandle*)*(long*)self;
        return result;
    }

    internal static unsafe IAeccAlignmentSCSGroup** GetSCSGroupPointer(ATL.SCSGroupHolder* self)
    {
        IAeccAlignmentSCSGroup** result = (IAeccAlignmentSCSGroup**)self;
        return result;
    }

    /// <summary>
    /// Casts the iterator to TreeMapCore and returns the address 32 bytes past the node it points
    /// at. See GetTreeMapHead for the arithmetic.
    /// </summary>
    internal static unsafe std.PointAllocator* GetTreeMapHeadPtr(std.IntHolder* self)
    {
        std.PointAllocator* result = GetTreeMapHead((std.TreeMapCore*)self);
        return result;
    }

    /// <summary>
    /// Plain negation of IsTreeMapEqual, so inequality also depends only on the node address.
    /// </summary>
    [return: MarshalAs(UnmanagedType.U1)]
    internal static unsafe bool IsTreeMapNotEqual(std.TreeMapCore* self, std.TreeMapCore* _Right)
    {
        int flag;

        if (!IsTreeMapEqual(self, _Right))
        {
            flag = 1;
        }
        else
        {
            flag = 0;
        }

        bool result = flag != 0;
        return result;
    }

    /// <summary>
    /// Writes 0 into the node slot and returns self. Nothing is freed, and anything stored after
    /// the first 8 bytes is left as it was.
    /// </summary>
    internal static unsafe std.TreeMapBase* ResetTreeMapBase(std.TreeMapBase* self)
    {
        *(long*)self = 0L;
        return self;
    }

    /// <summary>
    /// Null-checked accessor with the same behaviour as GetProfile and GetAlignment.
    /// </summary>
    internal static unsafe IAeccAlignmentEntity* GetEntity(NativeHandle8B* self)
    {
        IAeccAlignmentEntity* result = default(IAeccAlignmentEntity*);

        if (*(long*)self != 0L)
        {
            result = (IAeccAlignmentEntity*)*(long*)self;
        }
        else
        {
            _com_issue_error(-2147467261);
        }

        return result;
    }

    internal static unsafe void ResetEntity(NativeHandle8B* self)
    {
        ReleaseEntity(self);
    }

    /// <summary>
    /// Stores and then AddRefs. The order matters because AddRefEntity works on the handle, so it
    /// must see the new pointer.
    /// </summary>
    internal static unsafe NativeHandle8B* SetEntity(NativeHandle8B* self, IAeccAlignmentEntity* pInterface)
    {
        *(long*)self = (long)pInterface;
        AddRefEntity(self);
        return self;
    }

    /// <summary>
    /// Ownership move that zeroes the source and leaves the count unchanged.
    /// </summary>
    internal static unsafe NativeHandle8B* MoveEntity(NativeHandle8B* self, NativeHandle8B* cp)
    {
        *(long*)self = *(long*)cp;
        *(long*)cp = 0L;
        return self;
    }

    /// <summary>
    /// Negation of IsTreeIteratorEqual, whose comparison rule lives in that routine.
    /// </summary>
    [return: MarshalAs(UnmanagedType.U1)]
    internal static unsafe bool IsTreeIteratorNotEqual(std.CharPtrHolder* self, std.CharPtrHolder* _Right)
    {
        int flag;

        if (!IsTreeIteratorEqual(self, _Right))
        {
            flag = 1;
        }
        else
        {
            flag = 0;
        }

        bool result = flag != 0;
        return result;
    }

    internal static unsafe std.TreeIteratorHolder* ResetTreeIteratorHolder(std.TreeIteratorHolder* self)
    {
        *(long*)self = 0L;
        return self;
    }

    /// <summary>
    /// Forwards to GetTreeNodeHeadCore after the usual reinterpret cast.
    /// </summary>
    internal static unsafe std.IntBlockAllocator* GetTreeNodeHead(std.CharPtrAllocator* self)
    {
        std.IntBlockAllocator* result = GetTreeNodeHeadCore((std.TreeNodeCore*)self);
        return result;
    }

    /// <summary>
    /// Only the first 8 bytes, the node address, are compared. Two iterators on the same node are
    /// equal even if the bytes after that slot differ.
    /// </summary>
    [return: MarshalAs(UnmanagedType.U1)]
    internal static unsafe bool IsTreeNodeEqual(std.TreeNodeCore* self, std.TreeNodeCore* _Right)
    {
        int flag;

        if (*(long*)self == *(long*)_Right)
        {
            flag = 1;
        }
        else
        {
            flag = 0;
        }

        bool result = flag != 0;
        return result;
    }

    internal static unsafe std.TreeNodeBase2* ResetTreeNodeBase(std.TreeNodeBase2* self)
    {
        *(long*)self = 0L;
        return self;
    }

    /// <summary>
    /// Hands the holder to DestroySafeArray. The returned status is assigned but nothing is done
    /// with it.
    /// </summary>
    internal static unsafe void ClearSafeArrayHolder(ATL.SafeArrayHolder* self)
    {
        int hr = DestroySafeArray((SafeArrayHandle*)self);
    }

    internal static unsafe ATL.SafeArrayHolder* InitSafeArrayHolder(ATL.SafeArrayHolder* self, tagSAFEARRAY* psaSrc)
    {
        *(long*)self = 0L;

        // The slot is zeroed on the previous line before the copy, so the holder starts empty
        // whatever memory it was placed in. CopySafeArray then fills it from psaSrc.
        int hr = CopySafeArray(self, psaSrc);
        // Follows the HRESULT convention, where a negative value is a failure and zero or positive
        // codes pass. On failure ThrowHResult is called; otherwise the initialised holder is
        // returned.
        if (hr < 0)
        {
            ThrowHResult(hr);
        }

        ATL.SafeArrayHolder* result = self;
        return result;
    }

    /// <summary>
    /// Initialises the caller-supplied iterator with the node returned by FindSetNodeForKey and the
    /// set's head, then returns that same iterator. Nothing in this method inserts a node itself.
    /// </summary>
    internal static unsafe std.CharPtrHolder* FindOrInsertSetNode(std.NodeAddressBase* self, std.CharPtrHolder* iterator, std.NativeHandle32* _Keyval)
    {
        InitTreeIterator(iterator, FindSetNodeForKey(self, _Keyval), GetSetHead(self));
        std.CharPtrHolder* result = iterator;
        return result;
    }

    /// <summary>
    /// The first 8 bytes of the head node are read as the starting node, and the head itself is
    /// passed as the container link. For an empty tree that starting value comes from whatever the
    /// head stores.
    /// </summary>
    internal static unsafe std.CharPtrHolder* BeginOrderedSet(std.NodeAddressBase* self, std.CharPtrHolder* iterator)
    {
        std.SlotRef* head = GetSetHead(self);
        InitTreeIterator(iterator, (std.LinkHandle*)*(long*)head, head);
        std.CharPtrHolder* result = iterator;
        return result;
    }

    /// <summary>
    /// The head is fetched first and the erase then starts at the root. EraseSetNodes receives
    /// both, so it can walk the tree while knowing where it ends.
    /// </summary>
    internal static unsafe void ClearOrderedSet(std.NodeAddressBase* self)
    {
        std.SlotRef* head = GetSetHead(self);
        EraseSetNodes(head, GetSetRoot(self));
    }

    /// <summary>
    /// Map counterpart of FindOrInsertSetNode, keyed by an int and built with InitTreeNode.
    /// </summary>
    internal static unsafe std.CharPtrAllocator* FindOrInsertMapNode(std.TreeBase* self, std.CharPtrAllocator* iterator, int* _Keyval)
    {
        InitTreeNode(iterator, FindMapNodeForKey(self, _Keyval), GetMapHead(self));
        std.CharPtrAllocator* result = iterator;
        return result;
    }

    /// <summary>
    /// Same begin logic as BeginOrderedSet, reading the starting node from the map head's first
    /// slot.
    /// </summary>
    internal static unsafe std.CharPtrAllocator* BeginOrderedMap(std.TreeBase* self, std.CharPtrAllocator* iterator)
    {
        std.SlotIterator* head = GetMapHead(self);
        InitTreeNode(iterator, (std.SetHandle*)*(long*)head, head);
        std.CharPtrAllocator* result = iterator;
        return result;
    }

    /// <summary>
    /// Erases every map node from the root, with the head passed alongside, mirroring
    /// ClearOrderedSet.
    /// </summary>
    internal static unsafe void ClearOrderedMap(std.TreeBase* self)
    {
        std.SlotIterator* head = GetMapHead(self);
        EraseMapNodes(head, GetMapRoot(self));
    }

    /// <summary>
    /// Raw read with no null check, unlike GetProfile. An empty reference gives a null
    /// IAeccPointGroup pointer.
    /// </summary>
    internal static unsafe IAeccPointGroup* GetPointGroup(ATL.PointGroupRef* self)
    {
        IAeccPointGroup* result = (IAeccPointGroup*)*(long*)self;
        return result;
    }

    /// <summary>
    /// Forwards to ResetObjectCoreC through a cast that relies on that core being at offset 0.
    /// </summary>
    internal static unsafe ATL.ObjectRefC* ResetObjectRefC(ATL.ObjectRefC* self)
    {
        ResetObjectCoreC((ATL.ObjectCoreC*)self);
        return self;
    }

    /// <summary>
    /// Same as ResetObjectRefC, for the D variant.
    /// </summary>
    internal static unsafe ATL.ObjectRefD* ResetObjectRefD(ATL.ObjectRefD* self)
    {
        ResetObjectCoreD((ATL.ObjectCoreD*)self);
        return self;
    }

    /// <summary>
    /// Zero-only clear through ClearCorridorTypeHolder. The Reset variant above calls the release
    /// routine instead.
    /// </summary>
    internal static unsafe ATL.CorridorTypeRef* ClearCorridorTypeRef(ATL.CorridorTypeRef* self)
    {
        ClearCorridorTypeHolder((ATL.CorridorTypeHolder*)self);
        return self;
    }

    internal static unsafe ATL.CorridorTypeHandle* GetCorridorTypeHolderValue(ATL.CorridorTypeHolder* self)
    {
        ATL.CorridorTypeHandle* result = (ATL.CorridorTypeHandle*)*(long*)self;
        return result;
    }

    internal static unsafe IAeccPropertyEnumCorridorType** GetCorridorTypePointer(ATL.CorridorTypeHolder* self)
    {
        IAeccPropertyEnumCorridorType** result = (IAeccPropertyEnumCorridorType**)self;
        return result;
    }

    /// <summary>
    /// Zero-only clear of the superelevation settings holder.
    /// </summary>
    internal static unsafe ATL.SuperElevationRef* ClearSuperElevationRef(ATL.SuperElevationRef* self)
    {
        ClearSuperElevationHolder((ATL.SuperElevationHolder*)self);
        return self;
    }

    internal static unsafe ATL.SuperElevationHandle* GetSuperElevationHolderValue(ATL.SuperElevationHolder* self)
    {
        ATL.SuperElevationHandle* result = (ATL.SuperElevationHandle*)*(long*)self;
        return result;
    }

    internal static unsafe IAeccSettingsAlignmentSuperElevation** GetSuperElevationPointer(ATL.SuperElevationHolder* self)
    {
        IAeccSettingsAlignmentSuperElevation** result = (IAeccSettingsAlignmentSuperElevation**)self;
        return result;
    }

    /// <summary>
    /// Reads the character data through GetBlobData, treating the string reference as that blob
    /// layout.
    /// </summary>
    internal static unsafe char* GetStringData(std.StringRef* self)
    {
        char* result = GetBlobData((std.Blob8Bytes065*)self);
        return result;
    }

    /// <summary>
    /// Despite the Reset name, this calls ClearCoordinateSystemHolder and not a release routine.
    /// The same holds for the unit zone, drawing and summary info resets below.
    /// </summary>
    internal static unsafe ATL.CoordinateSystemRef* ResetCoordinateSystemRef(ATL.CoordinateSystemRef* self)
    {
        ClearCoordinateSystemHolder((ATL.CoordinateSystemHolder*)self);
        return self;
    }

    internal static unsafe ATL.CoordinateSystemHandle* GetCoordinateSystemHolderValue(ATL.CoordinateSystemHolder* self)
    {
        ATL.CoordinateSystemHandle* result = (ATL.CoordinateSystemHandle*)*(long*)self;
        return result;
    }

    internal static unsafe IAeccSettingsCoordinateSystem** GetCoordinateSystemPointer(ATL.CoordinateSystemHolder* self)
    {
        IAeccSettingsCoordinateSystem** result = (IAeccSettingsCoordinateSystem**)self;
        return result;
    }

    internal static unsafe ATL.UnitZoneRef* ResetUnitZoneRef(ATL.UnitZoneRef* self)
    {
        ClearUnitZoneHolder((ATL.UnitZoneHolder*)self);
        return self;
    }

    internal static unsafe ATL.UnitZoneHandle* GetUnitZoneHolderValue(ATL.UnitZoneHolder* self)
    {
        ATL.UnitZoneHandle* result = (ATL.UnitZoneHandle*)*(long*)self;
        return result;
    }

    internal static unsafe IAeccSettingsUnitZone** GetUnitZonePointer(ATL.UnitZoneHolder* self)
    {
        IAeccSettingsUnitZone** result = (IAeccSettingsUnitZone**)self;
        return result;
    }

    internal static unsafe ATL.DrawingRef* ResetDrawingRef(ATL.DrawingRef* self)
    {
        ClearDrawingHolder((ATL.DrawingHolder*)self);
        return self;
    }

    internal static unsafe ATL.DrawingHandle* GetDrawingHolderValue(ATL.DrawingHolder* self)
    {
        ATL.DrawingHandle* result = (ATL.DrawingHandle*)*(long*)self;
        return result;
    }

    internal static unsafe IAeccSettingsDrawing** GetDrawingPointer(ATL.DrawingHolder* self)
    {
        IAeccSettingsDrawing** result = (IAeccSettingsDrawing**)self;
        return result;
    }

    internal static unsafe ATL.SummaryInfoRef* ResetSummaryInfoRef(ATL.SummaryInfoRef* self)
    {
        ClearSummaryInfoHolder((ATL.SummaryInfoHolder*)self);
        return self;
    }

    internal static unsafe ATL.SummaryInfoHandle* GetSummaryInfoHolderValue(ATL.SummaryInfoHolder* self)
    {
        ATL.SummaryInfoHandle* result = (ATL.SummaryInfoHandle*)*(long*)self;
        return result;
    }

    internal static unsafe IAcadSummaryInfo** GetSummaryInfoPointer(ATL.SummaryInfoHolder* self)
    {
        IAcadSummaryInfo** result = (IAcadSummaryInfo**)self;
        return result;
    }

    internal static unsafe ATL.ObjectRefA* ResetObjectRefA(ATL.ObjectRefA* self)
    {
        ResetObjectCoreA((ATL.ObjectCoreA*)self);
        return self;
    }

    /// <summary>
    /// Unlike ResetObjectRefA, this goes through ResetAbsHandle rather than an object core.
    /// </summary>
    internal static unsafe ATL.ObjectRefB* ResetObjectRefB(ATL.ObjectRefB* self)
    {
        ResetAbsHandle((ATL.AbsHandle*)self);
        return self;
    }

    /// <summary>
    /// Builds the iterator from FindTreeMapNodeForKey, keyed by an AeccPoint, and the map's head
    /// node, then returns it. Nothing in this method inserts a node itself.
    /// </summary>
    internal static unsafe std.IntHolder* InsertTreeMapNode(std.MapBase* self, std.IntHolder* iterator, AeccPoint* _Keyval)
    {
        InitTreeMap(iterator, FindTreeMapNodeForKey(self, _Keyval), GetTreeMapHeadNode(self));
        std.IntHolder* result = iterator;
        return result;
    }

    /// <summary>
    /// Begin iterator for the point-keyed map. The start node is read from the head's first 8
    /// bytes.
    /// </summary>
    internal static unsafe std.IntHolder* BeginTreeMap(std.MapBase* self, std.IntHolder* iterator)
    {
        std.SlotCursor* head = GetTreeMapHeadNode(self);
        InitTreeMap(iterator, (std.RecordHandle*)*(long*)head, head);
        std.IntHolder* result = iterator;
        return result;
    }

    /// <summary>
    /// Erases the point-keyed map from its root, with the head looked up first.
    /// </summary>
    internal static unsafe void ClearTreeMap(std.MapBase* self)
    {
        std.SlotCursor* head = GetTreeMapHeadNode(self);
        EraseTreeMapNodes(head, GetTreeMapRoot(self));
    }

    internal static unsafe ATL.AeccDatabaseRef* ResetAeccDatabaseRef(ATL.AeccDatabaseRef* self)
    {
        ClearAeccDatabaseHolder((ATL.AeccDatabaseHolder*)self);
        return self;
    }

    /// <summary>
    /// Exposes the slot address. There is no paired HolderValue reader for this holder.
    /// </summary>
    internal static unsafe IAeccDatabase** GetAeccDatabasePointer(ATL.AeccDatabaseHolder* self)
    {
        IAeccDatabase** result = (IAeccDatabase**)self;
        return result;
    }

    internal static unsafe ATL.AeccDocumentRef* ResetAeccDocumentRef(ATL.AeccDocumentRef* self)
    {
        ClearAeccDocumentHolder((ATL.AeccDocumentHolder*)self);
        return self;
    }

    internal static unsafe IAeccDocument** GetAeccDocumentPointer(ATL.AeccDocumentHolder* self)
    {
        IAeccDocument** result = (IAeccDocument**)self;
        return result;
    }

    internal static unsafe ATL.AeccApplicationRef* ResetAeccApplicationRef(ATL.AeccApplicationRef* self)
    {
        ClearAeccApplicationHolder((ATL.AeccApplicationHolder*)self);
        return self;
    }

    internal static unsafe ATL.AeccApplicationHandle* GetAeccApplicationHolderValue(ATL.AeccApplicationHolder* self)
    {
        ATL.AeccApplicationHandle* result = (ATL.AeccApplicationHandle*)*(long*)self;
        return result;
    }

    internal static unsafe IAeccApplication** GetAeccApplicationPointer(ATL.AeccApplicationHolder* self)
    {
        IAeccApplication** result = (IAeccApplication**)self;
        return result;
    }

    internal static unsafe IAcadApplication** GetAcadApplicationPointer(Holder* self)
    {
        IAcadApplication** result = (IAcadApplication**)self;
        return result;
    }

    /// <summary>
    /// Null-checked accessor following the GetProfile pattern, reporting an empty slot through
    /// _com_issue_error.
    /// </summary>
    internal static unsafe IAcadApplication* GetAcadApplication(Holder* self)
    {
        IAcadApplication* result = default(IAcadApplication*);

        if (*(long*)self != 0L)
        {
            result = (IAcadApplication*)*(long*)self;
        }
        else
        {
            _com_issue_error(-2147467261);
        }

        return result;
    }

    /// <summary>
    /// Release goes through ReleaseAcadApplication with the holder itself.
    /// </summary>
    internal static unsafe void ResetAcadApplication(Holder* self)
    {
        ReleaseAcadApplication(self);
    }

    /// <summary>
    /// Same head-then-root erase as ClearOrderedSet, over a further tree type.
    /// </summary>
    internal static unsafe void ClearTreeHolderA(std.NodeBaseHandle* self)
    {
        std.NodeAllocator* head = GetNodeBaseHead(self);
        EraseNodeBaseNodes(head, GetNodeBaseRoot(self));
    }

    /// <summary>
    /// And again for the set-base tree.
    /// </summary>
    internal static unsafe void ClearTreeHolderB(std.SetBase* self)
    {
        std.IntNodeAllocator* head = GetSetBaseHead(self);
        EraseSetBaseNodes(head, GetSetBaseRoot(self));
    }

    /// <summary>
    /// Despite the Set name, this appends _Val through PushSiteInfo.
    /// </summary>
    internal static unsafe void SetSiteInfo(std.SiteInfoList* self, AeccExportSiteAlignment.AeccSiteInfo* _Val)
    {
        PushSiteInfo(self, _Val);
    }

    /// <summary>
    /// Frees the list's storage through ReleaseSiteInfoStorage.
    /// </summary>
    internal static unsafe void ClearSiteInfoList(std.SiteInfoList* self)
    {
        ReleaseSiteInfoStorage(self);
    }

    /// <summary>
    /// Appends through PushAlignmentInfo. ReleaseSlotC reaches the same storage release used by
    /// ClearAlignmentInfoList.
    /// </summary>
    internal static unsafe void SetAlignmentInfo(std.AlignmentInfoList* self, AeccExportSiteAlignment.AeccAilgnmentInfo* _Val)
    {
        PushAlignmentInfo(self, _Val);
    }

    internal static unsafe void ClearAlignmentInfoList(std.AlignmentInfoList* self)
    {
        ReleaseAlignmentInfoStorage(self);
    }

    /// <summary>
    /// The int is routed through ForwardInt before PushInt appends it.
    /// </summary>
    internal static unsafe void SetIntList(std.IntVector* self, int* _Val)
    {
        PushInt(self, ForwardInt(_Val));
    }

    internal static unsafe void ClearIntList(std.IntVector* self)
    {
        ReleaseIntListStorage(self);
    }

    /// <summary>
    /// The length is measured up to the terminator and passed through CheckedLength before the
    /// counted copy (AssignChars) copies. _Ptr must be non-null and terminated.
    /// </summary>
    internal static unsafe std.NativeHandle32* AssignFromCString(std.NativeHandle32* self, char* _Ptr)
    {
        std.NativeHandle32* result = AssignChars(self, _Ptr, CheckedLength(GetCStringLength(_Ptr)));
        return result;
    }

    /// <summary>
    /// Raw read of the dispatch pointer, with no null check.
    /// </summary>
    internal static unsafe ATL.DispatchHandle* GetDispatchHolderValue(ATL.DispatchRef* self)
    {
        ATL.DispatchHandle* result = (ATL.DispatchHandle*)*(long*)self;
        return result;
    }

    internal static unsafe IDispatch** GetDispatchPointer(ATL.DispatchRef* self)
    {
        IDispatch** result = (IDispatch**)self;
        return result;
    }

    /// <summary>
    /// Zeroes the dispatch slot with no Release call.
    /// </summary>
    internal static unsafe ATL.DispatchRef* ResetDispatchRef(ATL.DispatchRef* self)
    {
        *(long*)self = 0L;
        return self;
    }

    /// <summary>
    /// Forwards node and list to InitTreeIteratorHolder and returns the outer iterator for
    /// chaining.
    /// </summary>
    internal static unsafe std.CharPtrHolder* InitTreeIterator(std.CharPtrHolder* self, std.LinkHandle* node, std.SlotRef* list)
    {
        InitTreeIteratorHolder((std.TreeIteratorHolder*)self, node, list);
        return self;
    }

    /// <summary>
    /// Forwards through InitTreeNodeCore and then InitTreeNodeBase.
    /// </summary>
    internal static unsafe std.CharPtrAllocator* InitTreeNode(std.CharPtrAllocator* self, std.SetHandle* node, std.SlotIterator* list)
    {
        InitTreeNodeCore((std.TreeNodeCore*)self, node, list);
        return self;
    }

    /// <summary>
    /// Runs DestroyRoadExport first, then frees the object's 488-byte block only if bit 0 of flags
    /// is set. With flags = 1 the object is destroyed and freed; with flags = 0 or 2 it is only
    /// destroyed. Either way self is returned.
    /// </summary>
    internal static unsafe void* ReleaseRoadExport(AeccRoadGmExportCMD* self, uint flags)
    {
        DestroyRoadExport(self);

        if ((flags & 1u) != 0u)
        {
            // Memory is freed after destruction, never before, since DestroyRoadExport still uses
            // self.
            delete(self, 488UL);
        }

        void* result = self;
        return result;
    }

    /// <summary>
    /// Top of the map iterator init chain: IntHolder to TreeMapCore to TreeMapBase.
    /// </summary>
    internal static unsafe std.IntHolder* InitTreeMap(std.IntHolder* self, std.RecordHandle* node, std.SlotCursor* list)
    {
        InitTreeMapCore((std.TreeMapCore*)self, node, list);
        return self;
    }

    internal static unsafe std.TreeNodeCore* InitTreeNodeCore(std.TreeNodeCore* self, std.SetHandle* node, std.SlotIterator* list)
    {
        InitTreeNodeBase((std.TreeNodeBase2*)self, node, list);
        return self;
    }

    internal static unsafe std.TreeMapCore* InitTreeMapCore(std.TreeMapCore* self, std.RecordHandle* node, std.SlotCursor* list)
    {
        InitTreeMapBase((std.TreeMapBase*)self, node, list);
        return self;
    }

    /// <summary>
    /// Does nothing when the slot is 0. Otherwise the stored pointer value is passed to
    /// ReleaseSlotAStorage.
    /// </summary>
    internal static unsafe void ReleaseSlotA(std.TreeSlotA* self)
    {
        if (*(long*)self != 0L)
        {
            ReleaseSlotAStorage(*(long*)self);
        }
    }

    /// <summary>
    /// Reinterprets the stored pointer as an IntVector and frees that vector's storage. A zero slot
    /// is skipped.
    /// </summary>
    internal static unsafe void ReleaseSlotB(std.TreeSlotB* self)
    {
        if (*(long*)self != 0L)
        {
            ReleaseIntListStorage((std.IntVector*)*(long*)self);
        }
    }

    /// <summary>
    /// Same null-guarded release, for an alignment info list.
    /// </summary>
    internal static unsafe void ReleaseSlotC(std.TreeSlotC* self)
    {
        if (*(long*)self != 0L)
        {
            ReleaseAlignmentInfoStorage((std.AlignmentInfoList*)*(long*)self);
        }
    }

    /// <summary>
    /// Each Clear...Holder from here to ClearSCSGroupHolder only writes 0 and returns self, with no
    /// release.
    /// </summary>
    internal static unsafe ATL.DatabaseHolder* ClearDatabaseHolder(ATL.DatabaseHolder* self)
    {
        *(long*)self = 0L;
        return self;
    }

    internal static unsafe ATL.DocumentHolder* ClearDocumentHolder(ATL.DocumentHolder* self)
    {
        *(long*)self = 0L;
        return self;
    }

    internal static unsafe ATL.PVICurveHolder* ClearPVICurveHolder(ATL.PVICurveHolder* self)
    {
        *(long*)self = 0L;
        return self;
    }

    /// <summary>
    /// Passes the raw pointer value held by lp to AssignEntityHolder, which decides what happens to
    /// both holders' references.
    /// </summary>
    [SpecialName]
    internal static unsafe ATL.EntityWrapper* MoveEntityWrapper(ATL.EntityWrapper* self, ATL.EntityWrapper* lp)
    {
        AssignEntityHolder((ATL.EntityHolder*)self, *(long*)lp);
        return self;
    }

    /// <summary>
    /// Raw read, so an empty holder gives null. GetEntity is the checked variant.
    /// </summary>
    internal static unsafe IAeccAlignmentEntity* GetEntityValue(ATL.EntityHolder* self)
    {
        IAeccAlignmentEntity* result = (IAeccAlignmentEntity*)*(long*)self;
        return result;
    }

    /// <summary>
    /// Three-step swap through a saved copy. For example, self = A and other = B become self = B
    /// and other = A, with no AddRef or Release.
    /// </summary>
    internal static unsafe void SwapEntityHolders(ATL.EntityHolder* self, ATL.EntityHolder* other)
    {
        IAeccAlignmentEntity* saved = (IAeccAlignmentEntity*)*(long*)self;
        *(long*)self = *(long*)other;
        *(long*)other = (long)saved;
    }

    internal static unsafe ATL.EntityHolder* ClearEntityHolder(ATL.EntityHolder* self)
    {
        *(long*)self = 0L;
        return self;
    }

    internal static unsafe ATL.SSGroupHolder* ClearSSGroupHolder(ATL.SSGroupHolder* self)
    {
        *(long*)self = 0L;
        return self;
    }

    internal static unsafe ATL.SCSSCSGroupHolder* ClearSCSSCSGroupHolder(ATL.SCSSCSGroupHolder* self)
    {
        *(long*)self = 0L;
        return self;
    }

    internal static unsafe ATL.SCSCSGroupHolder* ClearSCSCSGroupHolder(ATL.SCSCSGroupHolder* self)
    {
        *(long*)self = 0L;
        return self;
    }

    internal static unsafe ATL.CSSGroupHolder* ClearCSSGroupHolder(ATL.CSSGroupHolder* self)
    {
        *(long*)self = 0L;
        return self;
    }

    internal static unsafe ATL.SSCGroupHolder* ClearSSCGroupHolder(ATL.SSCGroupHolder* self)
    {
        *(long*)self = 0L;
        return self;
    }

    internal static unsafe ATL.CSGroupHolder* ClearCSGroupHolder(ATL.CSGroupHolder* self)
    {
        *(long*)self = 0L;
        return self;
    }

    internal static unsafe ATL.SCGroupHolder* ClearSCGroupHolder(ATL.SCGroupHolder* self)
    {
        *(long*)self = 0L;
        return self;
    }

    internal static unsafe ATL.TSGroupHolder* ClearTSGroupHolder(ATL.TSGroupHolder* self)
    {
        *(long*)self = 0L;
        return self;
    }

    internal static unsafe ATL.STGroupHolder* ClearSTGroupHolder(ATL.STGroupHolder* self)
    {
        *(long*)self = 0L;
        return self;
    }

    internal static unsafe ATL.STSGroupHolder* ClearSTSGroupHolder(ATL.STSGroupHolder* self)
    {
        *(long*)self = 0L;
        return self;
    }

    internal static unsafe ATL.SCSGroupHolder* ClearSCSGroupHolder(ATL.SCSGroupHolder* self)
    {
        *(long*)self = 0L;
        return self;
    }

    /// <summary>
    /// Equal when the node addresses in the first 8 bytes match.
    /// </summary>
    [return: MarshalAs(UnmanagedType.U1)]
    internal static unsafe bool IsTreeMapEqual(std.TreeMapCore* self, std.TreeMapCore* _Right)
    {
        int flag;

        if (*(long*)self == *(long*)_Right)
        {
            flag = 1;
        }
        else
        {
            flag = 0;
        }

        bool result = flag != 0;
        return result;
    }

    /// <summary>
    /// Adds 32 bytes to the node address held in the slot. For example, a node at 0x1000 gives
    /// 0x1020. An empty iterator yields 32, which does not point at a node.
    /// </summary>
    internal static unsafe std.PointAllocator* GetTreeMapHead(std.TreeMapCore* self)
    {
        std.PointAllocator* result = (std.PointAllocator*)(*(long*)self + 32L);
        return result;
    }

    /// <summary>
    /// The node pointer is stored before AdoptIterator runs, so the iterator already refers to its
    /// node when it is attached to _Plist.
    /// </summary>
    internal static unsafe std.TreeMapBase* InitTreeMapBase(std.TreeMapBase* self, std.RecordHandle* _Pnode, std.SlotCursor* _Plist)
    {
        *(long*)self = (long)_Pnode;
        AdoptIterator((std._Iterator_base0*)self, _Plist);
        return self;
    }
}
