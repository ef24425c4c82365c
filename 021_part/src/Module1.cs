/*
 * Unsafe static helpers over raw native memory. Most handle types are treated as one 8-byte
 * pointer slot at offset 0: Construct or ClearHandle zeroes it, IsNull tests it, GetTarget reads
 * it, and GetInterfaceAddress exposes the slot itself. The SAFEARRAY helpers keep a created array
 * locked while the handle holds it. Resize unlocks, redimensions and relocks it, and Destroy
 * unlocks before destroying. Tree and list helpers forward pointers and read fields at offset 0,
 * allocating 48-byte nodes. Further helpers copy BSTRs, copy memory errno-style, and swap the
 * cursor, which RestoreCursor puts back from the same storage.
 */
using System;
using System.Runtime;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

internal partial class Module1
{
	/// <summary>
	/// Returns the handle's own address retyped, not the pointer stored in it, so it can be passed
	/// where a pointer to an interface pointer is expected and writes land in the handle's slot.
	/// </summary>
	internal unsafe static IAeccLabelMinorStationSetItem** GetInterfaceAddress(AlignmentSlotRefB* b)
	{
		IAeccLabelMinorStationSetItem** result = (IAeccLabelMinorStationSetItem**)b;
		return result;
	}

	/// <summary>
	/// Zeroes the 8-byte slot through the ClearHandle overload for the matching reference type,
	/// then returns b unchanged so the call can be chained.
	/// </summary>
	internal unsafe static AhdHandle* Construct(AhdHandle* b)
	{
		ClearHandle(b: (AlignmentSetHandle*)b);
		return b;
	}

	/// <summary>
	/// Reads the first 8 bytes as a long and reports true only when they are zero; the int flag and
	/// byte cast just produce that bool, which is marshalled as a single byte.
	/// </summary>
	[return: MarshalAs(UnmanagedType.U1)]
	internal unsafe static bool IsNull(AlignmentSetHandle* b)
	{
		int result;
		if (*(long*)b == 0L)
		{
			result = 1;
		}
		else
		{
			result = 0;
		}
		return (byte)result != 0;
	}

	/// <summary>
	/// Dereferences the slot with no null check, so a cleared handle yields a null target rather
	/// than an error.
	/// </summary>
	internal unsafe static AlignmentSetTarget* GetTarget(AlignmentSetHandle* b)
	{
		AlignmentSetTarget* result = *(AlignmentSetTarget**)b;
		return result;
	}

	internal unsafe static IAeccLabelMinorStationSet** GetInterfaceAddress(AlignmentSetHandle* b)
	{
		IAeccLabelMinorStationSet** result = (IAeccLabelMinorStationSet**)b;
		return result;
	}

	internal unsafe static AhcHandle* Construct(AhcHandle* b)
	{
		ClearHandle(b: (AlignmentEntitiesHandle*)b);
		return b;
	}

	[return: MarshalAs(UnmanagedType.U1)]
	internal unsafe static bool IsNull(AlignmentEntitiesHandle* b)
	{
		int result;
		if (*(long*)b == 0L)
		{
			result = 1;
		}
		else
		{
			result = 0;
		}
		return (byte)result != 0;
	}

	internal unsafe static AlignmentEntitiesTarget* GetTarget(AlignmentEntitiesHandle* b)
	{
		AlignmentEntitiesTarget* result = *(AlignmentEntitiesTarget**)b;
		return result;
	}

	internal unsafe static IAeccAlignmentEntities** GetInterfaceAddress(AlignmentEntitiesHandle* b)
	{
		IAeccAlignmentEntities** result = (IAeccAlignmentEntities**)b;
		return result;
	}

	internal unsafe static AhbHandle* Construct(AhbHandle* b)
	{
		ClearHandle(b: (ProfilePviHandle*)b);
		return b;
	}

	internal unsafe static IAeccProfilePVI** GetInterfaceAddress(ProfilePviHandle* b)
	{
		IAeccProfilePVI** result = (IAeccProfilePVI**)b;
		return result;
	}

	internal unsafe static AhaHandle* Construct(AhaHandle* b)
	{
		ClearHandle(b: (ProfilePvisHandle*)b);
		return b;
	}

	[return: MarshalAs(UnmanagedType.U1)]
	internal unsafe static bool IsNull(ProfilePvisHandle* b)
	{
		int result;
		if (*(long*)b == 0L)
		{
			result = 1;
		}
		else
		{
			result = 0;
		}
		return (byte)result != 0;
	}

	internal unsafe static ProfilePvisTarget* GetTarget(ProfilePvisHandle* b)
	{
		ProfilePvisTarget* result = *(ProfilePvisTarget**)b;
		return result;
	}

	internal unsafe static IAeccProfilePVIs** GetInterfaceAddress(ProfilePvisHandle* b)
	{
		IAeccProfilePVIs** result = (IAeccProfilePVIs**)b;
		return result;
	}

	/// <summary>
	/// Unlike the parameterless overload, this does not zero the slot itself; initialisation from
	/// lp is left entirely to atfv.
	/// </summary>
	internal unsafe static ProfileHandle* Construct(ProfileHandle* b, IAeccProfile* lp)
	{
		atfv((ProfileRefHandle*)b, lp);
		return b;
	}

	[return: MarshalAs(UnmanagedType.U1)]
	internal unsafe static bool IsNull(ProfileRefHandle* b)
	{
		int result;
		if (*(long*)b == 0L)
		{
			result = 1;
		}
		else
		{
			result = 0;
		}
		return (byte)result != 0;
	}

	internal unsafe static ProfileTarget* GetTarget(ProfileRefHandle* b)
	{
		ProfileTarget* result = *(ProfileTarget**)b;
		return result;
	}

	internal unsafe static IAeccProfile** GetInterfaceAddress(ProfileRefHandle* b)
	{
		IAeccProfile** result = (IAeccProfile**)b;
		return result;
	}

	internal unsafe static ProfileStylesHandle* Construct(ProfileStylesHandle* b)
	{
		ClearHandle(b: (ProfileStylesRef*)b);
		return b;
	}

	[return: MarshalAs(UnmanagedType.U1)]
	internal unsafe static bool IsNull(ProfileStylesRef* b)
	{
		int result;
		if (*(long*)b == 0L)
		{
			result = 1;
		}
		else
		{
			result = 0;
		}
		return (byte)result != 0;
	}

	internal unsafe static ProfileStylesTarget* GetTarget(ProfileStylesRef* b)
	{
		ProfileStylesTarget* result = *(ProfileStylesTarget**)b;
		return result;
	}

	internal unsafe static IAeccSettingsProfileStyles** GetInterfaceAddress(ProfileStylesRef* b)
	{
		IAeccSettingsProfileStyles** result = (IAeccSettingsProfileStyles**)b;
		return result;
	}

	internal unsafe static SettingsProfileHandle* Construct(SettingsProfileHandle* b)
	{
		ClearHandle(b: (SettingsProfileRef*)b);
		return b;
	}

	[return: MarshalAs(UnmanagedType.U1)]
	internal unsafe static bool IsNull(SettingsProfileRef* b)
	{
		int result;
		if (*(long*)b == 0L)
		{
			result = 1;
		}
		else
		{
			result = 0;
		}
		return (byte)result != 0;
	}

	internal unsafe static SettingsProfileTarget* GetTarget(SettingsProfileRef* b)
	{
		SettingsProfileTarget* result = *(SettingsProfileTarget**)b;
		return result;
	}

	internal unsafe static IAeccSettingsProfile** GetInterfaceAddress(SettingsProfileRef* b)
	{
		IAeccSettingsProfile** result = (IAeccSettingsProfile**)b;
		return result;
	}

	internal unsafe static LayerHandle* Construct(LayerHandle* b)
	{
		ClearHandle(b: (LayerRef*)b);
		return b;
	}

	[return: MarshalAs(UnmanagedType.U1)]
	internal unsafe static bool IsNull(LayerRef* b)
	{
		int result;
		if (*(long*)b == 0L)
		{
			result = 1;
		}
		else
		{
			result = 0;
		}
		return (byte)result != 0;
	}

	internal unsafe static LayerTarget* GetTarget(LayerRef* b)
	{
		LayerTarget* result = *(LayerTarget**)b;
		return result;
	}

	internal unsafe static IAcadLayer** GetInterfaceAddress(LayerRef* b)
	{
		IAcadLayer** result = (IAcadLayer**)b;
		return result;
	}

	internal unsafe static PropertyStringHandle* Construct(PropertyStringHandle* b)
	{
		ClearHandle(b: (PropertyStringRef*)b);
		return b;
	}

	[return: MarshalAs(UnmanagedType.U1)]
	internal unsafe static bool IsNull(PropertyStringRef* b)
	{
		int result;
		if (*(long*)b == 0L)
		{
			result = 1;
		}
		else
		{
			result = 0;
		}
		return (byte)result != 0;
	}

	internal unsafe static PropertyStringTarget* GetTarget(PropertyStringRef* b)
	{
		PropertyStringTarget* result = *(PropertyStringTarget**)b;
		return result;
	}

	internal unsafe static IAeccPropertyString** GetInterfaceAddress(PropertyStringRef* b)
	{
		IAeccPropertyString** result = (IAeccPropertyString**)b;
		return result;
	}

	internal unsafe static AlignmentStylesHandle* Construct(AlignmentStylesHandle* b)
	{
		ClearHandle(b: (AlignmentStylesRef*)b);
		return b;
	}

	[return: MarshalAs(UnmanagedType.U1)]
	internal unsafe static bool IsNull(AlignmentStylesRef* b)
	{
		int result;
		if (*(long*)b == 0L)
		{
			result = 1;
		}
		else
		{
			result = 0;
		}
		return (byte)result != 0;
	}

	internal unsafe static AlignmentStylesTarget* GetTarget(AlignmentStylesRef* b)
	{
		AlignmentStylesTarget* result = *(AlignmentStylesTarget**)b;
		return result;
	}

	internal unsafe static IAeccSettingsAlignmentStyles** GetInterfaceAddress(AlignmentStylesRef* b)
	{
		IAeccSettingsAlignmentStyles** result = (IAeccSettingsAlignmentStyles**)b;
		return result;
	}

	internal unsafe static SettingsAlignmentHandle* Construct(SettingsAlignmentHandle* b)
	{
		ClearHandle(b: (SettingsAlignmentRef*)b);
		return b;
	}

	[return: MarshalAs(UnmanagedType.U1)]
	internal unsafe static bool IsNull(SettingsAlignmentRef* b)
	{
		int result;
		if (*(long*)b == 0L)
		{
			result = 1;
		}
		else
		{
			result = 0;
		}
		return (byte)result != 0;
	}

	internal unsafe static SettingsAlignmentTarget* GetTarget(SettingsAlignmentRef* b)
	{
		SettingsAlignmentTarget* result = *(SettingsAlignmentTarget**)b;
		return result;
	}

	internal unsafe static IAeccSettingsAlignment** GetInterfaceAddress(SettingsAlignmentRef* b)
	{
		IAeccSettingsAlignment** result = (IAeccSettingsAlignment**)b;
		return result;
	}

	internal unsafe static SettingsRootHandle* Construct(SettingsRootHandle* b)
	{
		ClearHandle(b: (SettingsRootRef*)b);
		return b;
	}

	[return: MarshalAs(UnmanagedType.U1)]
	internal unsafe static bool IsNull(SettingsRootRef* b)
	{
		int result;
		if (*(long*)b == 0L)
		{
			result = 1;
		}
		else
		{
			result = 0;
		}
		return (byte)result != 0;
	}

	internal unsafe static SettingsRootTarget* GetTarget(SettingsRootRef* b)
	{
		SettingsRootTarget* result = *(SettingsRootTarget**)b;
		return result;
	}

	internal unsafe static IAeccSettingsRoot** GetInterfaceAddress(SettingsRootRef* b)
	{
		IAeccSettingsRoot** result = (IAeccSettingsRoot**)b;
		return result;
	}

	internal unsafe static SitelessAlignmentsHandle* Construct(SitelessAlignmentsHandle* b, IAeccAlignmentsSiteless* lp)
	{
		atgd((SitelessAlignmentsRef*)b, lp);
		return b;
	}

	[return: MarshalAs(UnmanagedType.U1)]
	internal unsafe static bool IsNull(SitelessAlignmentsRef* b)
	{
		int result;
		if (*(long*)b == 0L)
		{
			result = 1;
		}
		else
		{
			result = 0;
		}
		return (byte)result != 0;
	}

	internal unsafe static SitelessAlignmentsTarget* GetTarget(SitelessAlignmentsRef* b)
	{
		SitelessAlignmentsTarget* result = *(SitelessAlignmentsTarget**)b;
		return result;
	}

	internal unsafe static IAeccAlignmentsSiteless** GetInterfaceAddress(SitelessAlignmentsRef* b)
	{
		IAeccAlignmentsSiteless** result = (IAeccAlignmentsSiteless**)b;
		return result;
	}

	internal unsafe static ProfilesHandle* Construct(ProfilesHandle* b, IAeccProfiles* lp)
	{
		atge((ProfilesRef*)b, lp);
		return b;
	}

	[return: MarshalAs(UnmanagedType.U1)]
	internal unsafe static bool IsNull(ProfilesRef* b)
	{
		int result;
		if (*(long*)b == 0L)
		{
			result = 1;
		}
		else
		{
			result = 0;
		}
		return (byte)result != 0;
	}

	internal unsafe static ProfilesTarget* GetTarget(ProfilesRef* b)
	{
		ProfilesTarget* result = *(ProfilesTarget**)b;
		return result;
	}

	internal unsafe static IAeccProfiles** GetInterfaceAddress(ProfilesRef* b)
	{
		IAeccProfiles** result = (IAeccProfiles**)b;
		return result;
	}

	internal unsafe static AlignmentStyleHandle* Construct(AlignmentStyleHandle* b, IAeccAlignmentStyle* lp)
	{
		atgf((ATL.AlignmentStyleSlot*)b, lp);
		return b;
	}

	internal unsafe static AlignmentStylesCollectionHandle* Construct(AlignmentStylesCollectionHandle* b, IAeccAlignmentStyles* lp)
	{
		atgg((ATL.AlignmentStylesSlot*)b, lp);
		return b;
	}

	internal unsafe static AlignmentHandle* Construct(AlignmentHandle* b, IAeccAlignment* lp)
	{
		atgi((AlignmentRef*)b, lp);
		return b;
	}

	/// <summary>
	/// Result is simply the negation of atgh for the same handle and pointer.
	/// </summary>
	[return: MarshalAs(UnmanagedType.U1)]
	internal unsafe static bool NotEquals(AlignmentRef* b, IAeccAlignment* pT)
	{
		return !atgh(b, pT);
	}

	[return: MarshalAs(UnmanagedType.U1)]
	internal unsafe static bool IsNull(AlignmentRef* b)
	{
		int result;
		if (*(long*)b == 0L)
		{
			result = 1;
		}
		else
		{
			result = 0;
		}
		return (byte)result != 0;
	}

	internal unsafe static AlignmentTarget* GetTarget(AlignmentRef* b)
	{
		AlignmentTarget* result = *(AlignmentTarget**)b;
		return result;
	}

	internal unsafe static IAeccAlignment** GetInterfaceAddress(AlignmentRef* b)
	{
		IAeccAlignment** result = (IAeccAlignment**)b;
		return result;
	}

	internal unsafe static AlignmentsHandle* Construct(AlignmentsHandle* b, IAeccAlignments* lp)
	{
		atgj((AlignmentsRef*)b, lp);
		return b;
	}

	[return: MarshalAs(UnmanagedType.U1)]
	internal unsafe static bool IsNull(AlignmentsRef* b)
	{
		int result;
		if (*(long*)b == 0L)
		{
			result = 1;
		}
		else
		{
			result = 0;
		}
		return (byte)result != 0;
	}

	internal unsafe static AlignmentsTarget* GetTarget(AlignmentsRef* b)
	{
		AlignmentsTarget* result = *(AlignmentsTarget**)b;
		return result;
	}

	internal unsafe static IAeccAlignments** GetInterfaceAddress(AlignmentsRef* b)
	{
		IAeccAlignments** result = (IAeccAlignments**)b;
		return result;
	}

	/// <summary>
	/// Same zero test on the first 8 bytes as the other IsNull overloads.
	/// </summary>
	[return: MarshalAs(UnmanagedType.U1)]
	internal unsafe static bool IsNull(AbsHandle* b)
	{
		int result;
		if (*(long*)b == 0L)
		{
			result = 1;
		}
		else
		{
			result = 0;
		}
		return (byte)result != 0;
	}

	[return: MarshalAs(UnmanagedType.U1)]
	internal unsafe static bool IsNull(ObjectCoreA* b)
	{
		int result;
		if (*(long*)b == 0L)
		{
			result = 1;
		}
		else
		{
			result = 0;
		}
		return (byte)result != 0;
	}

	/// <summary>
	/// Reads the pointer stored at offset 0 of the holder.
	/// </summary>
	internal unsafe static AklTarget* GetTarget(AeccDocumentHolder* b)
	{
		AklTarget* result = *(AklTarget**)b;
		return result;
	}

	/// <summary>
	/// Returns 0 without any call when the handle is already zero, so calling it twice is harmless.
	/// </summary>
	internal unsafe static int DestroySafeArray(SafeArrayHandle* b)
	{
		int num = 0;
		if (*(long*)b != 0L)
		{
			// The array is held locked while owned, and SafeArrayDestroy fails on a locked array,
			// so the lock is released first.
			num = UnlockSafeArray(b: b);
			if (num >= 0)
			{
				// The slot is zeroed only when destruction succeeds; on failure the handle keeps
				// its pointer and the negative code is returned.
				num = SafeArrayDestroy(*(tagSAFEARRAY**)b);
				if (num >= 0)
				{
					*(long*)b = 0L;
				}
			}
		}
		return num;
	}

	/// <summary>
	/// Writes zero into the 8-byte slot without releasing whatever it pointed to; this same body
	/// repeats for every ClearHandle overload below.
	/// </summary>
	internal unsafe static AhwHandle* ClearHandle(AhwHandle* b)
	{
		*(long*)b = 0L;
		return b;
	}

	internal unsafe static AhyHandle* ClearHandle(AhyHandle* b)
	{
		*(long*)b = 0L;
		return b;
	}

	internal unsafe static AiaHandle* ClearHandle(AiaHandle* b)
	{
		*(long*)b = 0L;
		return b;
	}

	internal unsafe static AigHandle* ClearHandle(AigHandle* b)
	{
		*(long*)b = 0L;
		return b;
	}

	internal unsafe static AiiHandle* ClearHandle(AiiHandle* b)
	{
		*(long*)b = 0L;
		return b;
	}

	internal unsafe static AikHandle* ClearHandle(AikHandle* b)
	{
		*(long*)b = 0L;
		return b;
	}

	internal unsafe static AimHandle* ClearHandle(AimHandle* b)
	{
		*(long*)b = 0L;
		return b;
	}

	internal unsafe static AinHandle* ClearHandle(AinHandle* b)
	{
		*(long*)b = 0L;
		return b;
	}

	internal unsafe static AipHandle* ClearHandle(AipHandle* b)
	{
		*(long*)b = 0L;
		return b;
	}

	internal unsafe static AiqHandle* ClearHandle(AiqHandle* b)
	{
		*(long*)b = 0L;
		return b;
	}

	internal unsafe static AisHandle* ClearHandle(AisHandle* b)
	{
		*(long*)b = 0L;
		return b;
	}

	internal unsafe static AiuHandle* ClearHandle(AiuHandle* b)
	{
		*(long*)b = 0L;
		return b;
	}

	internal unsafe static AiwHandle* ClearHandle(AiwHandle* b)
	{
		*(long*)b = 0L;
		return b;
	}

	internal unsafe static AixHandle* ClearHandle(AixHandle* b)
	{
		*(long*)b = 0L;
		return b;
	}

	internal unsafe static AlignmentSlotRefB* ClearHandle(AlignmentSlotRefB* b)
	{
		*(long*)b = 0L;
		return b;
	}

	internal unsafe static AlignmentSetHandle* ClearHandle(AlignmentSetHandle* b)
	{
		*(long*)b = 0L;
		return b;
	}

	internal unsafe static AlignmentEntitiesHandle* ClearHandle(AlignmentEntitiesHandle* b)
	{
		*(long*)b = 0L;
		return b;
	}

	internal unsafe static ProfilePviHandle* ClearHandle(ProfilePviHandle* b)
	{
		*(long*)b = 0L;
		return b;
	}

	internal unsafe static ProfilePvisHandle* ClearHandle(ProfilePvisHandle* b)
	{
		*(long*)b = 0L;
		return b;
	}

	internal unsafe static ProfileStylesRef* ClearHandle(ProfileStylesRef* b)
	{
		*(long*)b = 0L;
		return b;
	}

	internal unsafe static SettingsProfileRef* ClearHandle(SettingsProfileRef* b)
	{
		*(long*)b = 0L;
		return b;
	}

	internal unsafe static LayerRef* ClearHandle(LayerRef* b)
	{
		*(long*)b = 0L;
		return b;
	}

	internal unsafe static PropertyStringRef* ClearHandle(PropertyStringRef* b)
	{
		*(long*)b = 0L;
		return b;
	}

	internal unsafe static AlignmentStylesRef* ClearHandle(AlignmentStylesRef* b)
	{
		*(long*)b = 0L;
		return b;
	}

	internal unsafe static SettingsAlignmentRef* ClearHandle(SettingsAlignmentRef* b)
	{
		*(long*)b = 0L;
		return b;
	}

	internal unsafe static SettingsRootRef* ClearHandle(SettingsRootRef* b)
	{
		*(long*)b = 0L;
		return b;
	}

	/// <summary>
	/// Reads the site pointer stored at offset 0 of lp and passes it to asoo for b; returns b for
	/// chaining.
	/// </summary>
	[SpecialName]
	internal unsafe static ObjectRefA* ResetObjectRefA(ObjectRefA* b, ObjectRefA* lp)
	{
		asoo((ObjectCoreA*)b, *(IAeccSite**)lp);
		return b;
	}

	/// <summary>
	/// Plain read of the pointer at offset 0, with no reference counting in this code.
	/// </summary>
	internal unsafe static IAeccSite* GetSite(ObjectCoreA* b)
	{
		IAeccSite* result = *(IAeccSite**)b;
		return result;
	}

	/// <summary>
	/// Exchanges the raw 8-byte values of the two slots; nothing is released or added, so ownership
	/// simply moves with the value.
	/// </summary>
	internal unsafe static void Swap(ObjectCoreA* b, ObjectCoreA* other)
	{
		IAeccSite* ptr = *(IAeccSite**)b;
		*(long*)b = *(long*)other;
		*(long*)other = (long)ptr;
	}

	internal unsafe static int UnlockSafeArray(SafeArrayHandle* b)
	{
		int result = SafeArrayUnlock(*(tagSAFEARRAY**)b);
		return result;
	}

	/// <summary>
	/// Creates a new array into an empty handle and leaves it locked on success; the caller must
	/// later go through DestroySafeArray or ResizeSafeArray, which expect that lock.
	/// </summary>
	internal unsafe static int CreateSafeArray(SafeArrayHandle* b, tagSAFEARRAYBOUND* pBound, uint uDims)
	{
		// Refuses to overwrite a handle that already holds an array, returning a negative failure
		// code without touching it.
		if (*(long*)b != 0L)
		{
			return -2147467259;
		}
		// A null bounds pointer or zero dimensions is rejected before any allocation.
		if (pBound == null || uDims == 0)
		{
			return -2147024809;
		}
		// The element type comes from the first argument to SafeArrayCreate; its result, possibly
		// null, is written straight into the slot.
		int num = 0;
		*(tagSAFEARRAY**)b = SafeArrayCreate(5, uDims, pBound);
		// A null result leaves the handle zero and returns a failure code, so IsNull-style checks
		// still see it as empty.
		if (0L == *(long*)b)
		{
			num = -2147024882;
		}
		else
		{
			// A successful create's result is the lock's result.
			num = LockSafeArray(b: b);
		}
		return num;
	}

	/// <summary>
	/// Resizes an existing array by briefly dropping the lock, since SafeArrayRedim fails on locked
	/// arrays.
	/// </summary>
	internal unsafe static int ResizeSafeArray(SafeArrayHandle* b, tagSAFEARRAYBOUND* pBound)
	{
		// When atgp reports false, nothing is unlocked or changed and a failure code is returned.
		bool flag = atgp(b);
		if (!flag)
		{
			int result = -2147467259;
			return result;
		}
		// If unlocking fails, the redim is skipped and the unlock error is returned.
		int num = UnlockSafeArray(b: b);
		if (num >= 0)
		{
			num = SafeArrayRedim(*(tagSAFEARRAY**)b, pBound);
			// The array is relocked even when redim failed, so the held-locked rule is restored
			// either way.
			int num2 = LockSafeArray(b: b);
			// A redim error takes priority; the relock's code is reported only when redim
			// succeeded.
			if (num >= 0)
			{
				num = num2;
			}
		}
		int result2 = num;
		return result2;
	}

	/// <summary>
	/// Returns the raw SafeArrayLock code; negative means failure.
	/// </summary>
	internal unsafe static int LockSafeArray(SafeArrayHandle* b)
	{
		int result = SafeArrayLock(*(tagSAFEARRAY**)b);
		return result;
	}

	/// <summary>
	/// The value pointer passes through ForwardValue unchanged; the function returns the same h it
	/// was given.
	/// </summary>
	internal unsafe static IteratorResult* InsertValue(RoadGmBase* b, IteratorResult* h, ValueRef* _Val)
	{
		atgv((RoadGmNode*)b, h, ForwardValue(_Val));
		IteratorResult* result = h;
		return result;
	}

	/// <summary>
	/// Identity function: returns its argument unchanged, like the other Forward and Move helpers
	/// below.
	/// </summary>
	internal unsafe static NativeHandle8A* ForwardKey(NativeHandle8A* _Arg)
	{
		NativeHandle8A* result = _Arg;
		return result;
	}

	internal unsafe static ValueRef* ForwardValue(ValueRef* _Arg)
	{
		ValueRef* result = _Arg;
		return result;
	}

	/// <summary>
	/// Each overload reinterprets b as the next base type, so all three end in the same write at
	/// offset 0.
	/// </summary>
	internal unsafe static ListIterator* InitIterator(ListIterator* b, ListNode* node, RoadGmHandle* list)
	{
		InitIterator((NodeIterator*)b, node, list);
		return b;
	}

	internal unsafe static NodeIterator* InitIterator(NodeIterator* b, ListNode* node, RoadGmHandle* list)
	{
		InitIterator((IteratorBase*)b, node, list);
		return b;
	}

	/// <summary>
	/// The node pointer is stored at offset 0 before assy is called with the list, so the
	/// iterator's position is set whatever assy does.
	/// </summary>
	internal unsafe static IteratorBase* InitIterator(IteratorBase* b, ListNode* _Pnode, RoadGmHandle* _Plist)
	{
		*(ListNode**)b = _Pnode;
		assy((std._Iterator_base0*)b, (void*)_Plist);
		return b;
	}

	/// <summary>
	/// The list handle sits at offset 0 of the node object, so this is a retyped copy of b.
	/// </summary>
	internal unsafe static RoadGmHandle* GetListHandle(RoadGmNode* b)
	{
		RoadGmHandle* result = ForwardListHandle((RoadGmHandle*)b);
		return result;
	}

	internal unsafe static RoadGmHandle* ForwardListHandle(RoadGmHandle* _Val)
	{
		RoadGmHandle* result = _Val;
		return result;
	}

	/// <summary>
	/// The key is assumed to sit at offset 0 of the value, so no offset is added.
	/// </summary>
	internal unsafe static NativeHandle8A* KeyOf(ValueRef* _Val)
	{
		NativeHandle8A* ptr = (NativeHandle8A*)_Val;
		return ptr;
	}

	/// <summary>
	/// The allocator also sits at offset 0, so this and the const variant return b retyped.
	/// </summary>
	internal unsafe static NodeAllocator5* GetAllocator(RoadGmNode* b)
	{
		NodeAllocator5* result = GetAllocator((TreeRoot*)b);
		return result;
	}

	internal unsafe static void DestroyTreeHead(TreeHeadRef* b)
	{
		athk((TreeHead*)b);
	}

	internal unsafe static NodeAllocator5* GetAllocator(TreeRoot* b)
	{
		NodeAllocator5* result = (NodeAllocator5*)b;
		return result;
	}

	internal unsafe static NodeAllocator5* GetAllocatorConst(RoadGmNode* b)
	{
		NodeAllocator5* result = GetAllocatorConst((TreeRoot*)b);
		return result;
	}

	/// <summary>
	/// Ignores the allocator; 384307168202282325 × 48 = 18446744073709551600, the largest 48-byte
	/// multiple that fits in 64 bits.
	/// </summary>
	internal unsafe static ulong MaxSize(NodeAllocator5* allocator)
	{
		ulong result = 384307168202282325uL;
		return result;
	}

	/// <summary>
	/// Frees exactly _Count × 48 bytes, matching Allocate; for 3 nodes that is 144 bytes.
	/// </summary>
	internal unsafe static void Deallocate(NodeAllocator5* b, ListNode* _Ptr, ulong _Count)
	{
		asgf((void*)_Ptr, _Count * 48);
	}

	internal unsafe static NodeAllocator5* GetAllocatorConst(TreeRoot* b)
	{
		NodeAllocator5* result = (NodeAllocator5*)b;
		return result;
	}

	internal unsafe static ListIterator* ForwardIterator(ListIterator* _Arg)
	{
		ListIterator* result = _Arg;
		return result;
	}

	internal unsafe static bool* ForwardFlag(bool* _Arg)
	{
		bool* result = _Arg;
		return result;
	}

	internal unsafe static void DestroyNode(ListNode** _Obj)
	{
	}

	internal unsafe static BufferPtr* ForwardBuffer(BufferPtr* _Val)
	{
		BufferPtr* result = _Val;
		return result;
	}

	/// <summary>
	/// Passes flags 0, so DeleteBuffer runs atid but does not free the 16-byte block.
	/// </summary>
	internal unsafe static void DestroyBuffer(NodeAllocator5* allocator, BufferPtr* _Ptr)
	{
		DeleteBuffer(_Ptr, 0u);
	}

	/// <summary>
	/// Stores the new pointer into *_Val and returns the previous one; for example, old node A
	/// replaced by B returns A.
	/// </summary>
	internal unsafe static ListNode* Exchange(ListNode** _Val, void** _New_val)
	{
		ListNode* old = *_Val;
		*(long*)_Val = *(long*)_New_val;
		ListNode* result = old;
		return result;
	}

	/// <summary>
	/// atid always runs; memory is freed only when the low flag bit is set, and b is returned in
	/// both cases.
	/// </summary>
	internal unsafe static void* DeleteBuffer(BufferPtr* b, uint flags)
	{
		atid(b);
		// flags 1 frees 16 bytes after atid; flags 0 leaves the block allocated.
		if ((flags & 1) != 0)
		{
			delete((void*)b, 16uL);
		}
		void* result = (void*)b;
		return result;
	}

	/// <summary>
	/// The comparer object is not consulted; ordering comes entirely from LessThan.
	/// </summary>
	[return: MarshalAs(UnmanagedType.U1)]
	internal unsafe static bool Compare(StringComparer* b, NativeHandle8A* _Left, NativeHandle8A* _Right)
	{
		return LessThan(str1: _Left, str2: _Right);
	}

	internal unsafe static RoadGmHandle* GetListHandleConst(RoadGmNode* b)
	{
		RoadGmHandle* result = MoveListHandle((RoadGmHandle*)b);
		return result;
	}

	internal unsafe static StringComparer* GetComparer(RoadGmNode* b)
	{
		StringComparer* result = GetComparer((ComparerRef*)b);
		return result;
	}

	internal unsafe static StringComparer* GetComparer(ComparerRef* b)
	{
		StringComparer* result = (StringComparer*)b;
		return result;
	}

	/// <summary>
	/// True only when bprr returns a negative value for the first key against the converted second
	/// key, giving a strict ordering.
	/// </summary>
	[return: MarshalAs(UnmanagedType.U1)]
	internal unsafe static bool LessThan(NativeHandle8A* str1, NativeHandle8A* str2)
	{
		return bprr(str1, bpqo((StrArg*)str2)) < 0;
	}

	/// <summary>
	/// Size goes through GetAllocationSize, so counts above the MaxSize limit reach arsu before any
	/// allocation.
	/// </summary>
	internal unsafe static ListNode* Allocate(NodeAllocator5* b, ulong _Count)
	{
		ListNode* result = (ListNode*)ashd(GetAllocationSize(_Count: _Count));
		return result;
	}

	internal unsafe static NativeHandle8A* KeyOf(BufferPtr* _Val)
	{
		NativeHandle8A* ptr = (NativeHandle8A*)_Val;
		return ptr;
	}

	internal unsafe static ListNode** ForwardNode(ListNode** _Arg)
	{
		ListNode** result = _Arg;
		return result;
	}

	internal unsafe static bool* MoveFlag(bool* _Arg)
	{
		bool* result = _Arg;
		return result;
	}

	internal unsafe static void ConstructValue(NodeAllocator5* allocator, BufferPtr* _Ptr, ValueRef* _Val)
	{
		atiu((BufferPtr*)@new(16uL, VoidifyBuffer(_It: _Ptr)), ForwardValue(_Arg: _Val));
	}

	internal unsafe static void ConstructNode(ListNode** _Obj, ListNode** _Val)
	{
		*(long*)@new(8uL, VoidifyNode(_It: AddressOfNode(_Val: _Obj))) = *(long*)ForwardNode(_Arg: _Val);
	}

	internal unsafe static ListNode** MoveNode(ListNode** _Arg)
	{
		ListNode** result = _Arg;
		return result;
	}

	internal unsafe static RoadGmHandle* MoveListHandle(RoadGmHandle* _Val)
	{
		RoadGmHandle* result = _Val;
		return result;
	}

	/// <summary>
	/// Computes the node block size as _Count × 48; 10 nodes give 480 bytes.
	/// </summary>
	internal static ulong GetAllocationSize(ulong _Count)
	{
		// Above this count the product would pass 2^64, so arsu is called instead of trusting a
		// wrapped size.
		if (_Count > 384307168202282325uL)
		{
			arsu();
		}
		ulong result = _Count * 48;
		return result;
	}

	internal unsafe static void* VoidifyBuffer(BufferPtr* _It)
	{
		void* result = _It;
		return result;
	}

	internal unsafe static ListNode** AddressOfNode(ListNode** _Val)
	{
		ListNode** result = _Val;
		return result;
	}

	internal unsafe static void* VoidifyNode(ListNode** _It)
	{
		void* result = _It;
		return result;
	}

	/// <summary>
	/// Returns _Where unchanged; size and tag are ignored.
	/// </summary>
	internal unsafe static void* PlacementNew(ulong size, void* _Where, e.__clr_placement_new_t tag)
	{
		void* result = _Where;
		return result;
	}

	internal unsafe static void delete(void* pointer, void* place, e.__clr_placement_new_t tag)
	{
	}

	/// <summary>
	/// Copies with size checks and returns 0 or the errno value it also sets.
	/// </summary>
	internal unsafe static int CopyMemorySafe(void* _Destination, ulong _DestinationSize, void* _Source, ulong _SourceSize)
	{
		// A zero-length copy succeeds immediately, even with null pointers.
		if (_SourceSize == 0)
		{
			return 0;
		}
		// A null destination cannot be cleared, so it is reported before the source is looked at.
		if (_Destination == null)
		{
			*_errno() = 22;
			_invalid_parameter_noinfo();
			return 22;
		}
		if (_Source == null || _DestinationSize < _SourceSize)
		{
			// The whole destination is zeroed before reporting, so a failed copy never leaves
			// partial data; destination 8 and source 16 bytes end zeroed with 34 returned.
			memset(_Destination, 0, _DestinationSize);
			if (_Source == null)
			{
				*_errno() = 22;
				_invalid_parameter_noinfo();
				return 22;
			}
			// Reached only with a non-null source, so the null-source code wins when both problems
			// occur.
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
	/// Assigning a BSTR wrapper to itself, or to one holding the same pointer, changes nothing.
	/// </summary>
	internal unsafe static ComBstr* AssignBstr(ComBstr* b, ComBstr* src)
	{
		if (*(long*)b != *(long*)src)
		{
			// The current string is freed before the replacement from aruv is stored, so b never
			// holds both.
			SysFreeString(*(char**)b);
			*(char**)b = aruv(src);
			// arue is reached only when aruw reports false for src but true for b after the
			// assignment.
			if (!aruw(src))
			{
				if (aruw(b))
				{
					arue(-2147024882);
				}
			}
		}
		return b;
	}

	/// <summary>
	/// Zeroes the 16-bit field at the start of the variant before asve runs, so it starts from a
	/// zero type tag rather than leftover memory.
	/// </summary>
	internal unsafe static ATL.CComVariant* ConstructVariant(ATL.CComVariant* b, char* lpszSrc)
	{
		*(short*)b = 0;
		asve(b, lpszSrc);
		return b;
	}

	internal unsafe static void DestroyBstr(BstrWrapper* b)
	{
		ReleaseBstr(b: b);
	}

	/// <summary>
	/// atlr runs only on a non-zero pointer, and the slot is then zeroed, so a second call does
	/// nothing.
	/// </summary>
	internal unsafe static void ReleaseBstr(BstrWrapper* b)
	{
		if (*(long*)b != 0L)
		{
			atlr(*(BstrWrapper.Data_t**)b);
			*(long*)b = 0L;
		}
	}

	internal unsafe static char** GetStringAddress(BstrWrapper.Data_t* b)
	{
		char** result = (char**)b;
		return result;
	}

	/// <summary>
	/// A null string yields null; otherwise a new BSTR of identical byte length is returned and the
	/// caller owns it.
	/// </summary>
	internal unsafe static char* CopyString(BstrWrapper.Data_t* b)
	{
		char* result;
		if (*(long*)b != 0L)
		{
			// Copies by byte length rather than character count, so odd byte lengths are kept
			// exactly.
			char* ptr = SysAllocStringByteLen(*(sbyte**)b, SysStringByteLen(*(char**)b));
			// An allocation failure goes to _com_issue_error instead of returning null, so null
			// means only a null source.
			if (ptr == null)
			{
				_com_issue_error(-2147024882);
			}
			result = ptr;
		}
		else
		{
			result = null;
		}
		return result;
	}

	internal unsafe static void* AllocateBytes(ulong sz)
	{
		void* result = @new(sz);
		return result;
	}

	internal unsafe static void DestroyData(BstrWrapper.Data_t* b)
	{
		atlw(b);
	}

	/// <summary>
	/// Same pattern as DeleteBuffer but for a 24-byte block: DestroyData always runs, freeing only
	/// with the low flag bit set.
	/// </summary>
	internal unsafe static void* DeleteData(BstrWrapper.Data_t* b, uint flags)
	{
		DestroyData(b: b);
		if ((flags & 1) != 0)
		{
			delete((void*)b, 24uL);
		}
		void* result = (void*)b;
		return result;
	}

	/// <summary>
	/// Saves the current cursor into b before replacing it, so RestoreCursor on the same b can put
	/// it back; calling this twice on one b loses the first saved cursor.
	/// </summary>
	internal unsafe static AeccCursor* ConstructWaitCursor(AeccCursor* b)
	{
		HICON__* oldCursor = GetCursor();
		*(HICON__**)b = oldCursor;
		// LoadCursorW with a null instance loads a predefined system cursor from the integer
		// identifier cast to a pointer.
		SetCursor(LoadCursorW(null, (char*)32514));
		return b;
	}

	/// <summary>
	/// Sets whatever cursor ConstructWaitCursor stored in b; it must follow that call on the same
	/// storage.
	/// </summary>
	internal unsafe static void RestoreCursor(AeccCursor* b)
	{
		SetCursor(*(HICON__**)b);
	}

	internal unsafe static void DestroyHandle(AnlHandle* b)
	{
		atml((AnoHandle*)b);
	}

	internal unsafe static void DestroyHandle(AnmHandle* b)
	{
		atmi((AnnHandle*)b);
	}

	/// <summary>
	/// Finds the buffer through GetBufferDataOffset on the node iterator; UnwrapBuffer then returns
	/// it unchanged.
	/// </summary>
	internal unsafe static BufferPtr* Dereference(ListIterator* b)
	{
		BufferPtr* result = UnwrapBuffer(_Val: GetBuffer(b: b));
		return result;
	}

	/// <summary>
	/// Compares only the node pointers at offset 0, so iterators from different lists on the same
	/// node compare equal.
	/// </summary>
	[return: MarshalAs(UnmanagedType.U1)]
	internal unsafe static bool IteratorsEqual(NodeIterator* b, NodeIterator* _Right)
	{
		return *(long*)b == *(long*)_Right;
	}

	internal unsafe static AnmHandle* Construct(AnmHandle* b)
	{
		ClearHandle(b: (AnnHandle*)b);
		return b;
	}

	internal unsafe static SitelessAlignmentsHandle* Construct(SitelessAlignmentsHandle* b)
	{
		ClearHandle(b: (SitelessAlignmentsRef*)b);
		return b;
	}

	internal unsafe static AnlHandle* Construct(AnlHandle* b)
	{
		ClearHandle(b: (AnoHandle*)b);
		return b;
	}

	internal unsafe static ProfileHandle* Construct(ProfileHandle* b)
	{
		ClearHandle(b: (ProfileRefHandle*)b);
		return b;
	}

	internal unsafe static IAeccProfile* GetProfile(ProfileRefHandle* b)
	{
		IAeccProfile* result = *(IAeccProfile**)b;
		return result;
	}

	internal unsafe static ProfilesHandle* Construct(ProfilesHandle* b)
	{
		ClearHandle(b: (ProfilesRef*)b);
		return b;
	}

	/// <summary>
	/// Clears through ClearAkdHandle rather than a ClearHandle overload; the alignments overload
	/// below follows the same pattern.
	/// </summary>
	internal unsafe static AlignmentHandle* Construct(AlignmentHandle* b)
	{
		ClearAkdHandle((AlignmentRef*)b);
		return b;
	}

	internal unsafe static AlignmentsHandle* Construct(AlignmentsHandle* b)
	{
		ClearAkfHandle((AlignmentsRef*)b);
		return b;
	}

	/// <summary>
	/// Takes the node atmv finds for the key and builds the iterator at h with the owning list,
	/// returning h.
	/// </summary>
	internal unsafe static ListIterator* LowerBound(RoadGmNode* b, ListIterator* h, NativeHandle8A* _Keyval)
	{
		InitIterator(h, atmv(b, _Keyval), GetListHandle(b));
		ListIterator* result = h;
		return result;
	}

	/// <summary>
	/// The end position is the node pointer stored in the list handle's first slot.
	/// </summary>
	internal unsafe static ListIterator* End(RoadGmNode* b, ListIterator* h)
	{
		RoadGmHandle* list = GetListHandle(b);
		// The end iterator carries the same list handle as LowerBound results, so IteratorsEqual
		// can compare them by node alone.
		InitIterator(h, *(ListNode**)list, list);
		ListIterator* result = h;
		return result;
	}

	internal unsafe static BufferPtr* UnwrapBuffer(BufferPtr* _Val)
	{
		BufferPtr* result = ForwardBuffer(_Val: _Val);
		return result;
	}

	internal unsafe static BufferPtr* GetBuffer(ListIterator* b)
	{
		BufferPtr* result = GetBufferDataOffset((NodeIterator*)b);
		return result;
	}

	/// <summary>
	/// Same zeroing as the other ClearHandle overloads; the slot's former pointer is not released
	/// here.
	/// </summary>
	internal unsafe static AnnHandle* ClearHandle(AnnHandle* b)
	{
		*(long*)b = 0L;
		return b;
	}

	internal unsafe static SitelessAlignmentsRef* ClearHandle(SitelessAlignmentsRef* b)
	{
		*(long*)b = 0L;
		return b;
	}

	internal unsafe static AnoHandle* ClearHandle(AnoHandle* b)
	{
		*(long*)b = 0L;
		return b;
	}

	internal unsafe static ProfileRefHandle* ClearHandle(ProfileRefHandle* b)
	{
		*(long*)b = 0L;
		return b;
	}

	internal unsafe static ProfilesRef* ClearHandle(ProfilesRef* b)
	{
		*(long*)b = 0L;
		return b;
	}
}
