using System.Runtime.InteropServices;

// The native structures that Module points at. Module only passes them on by pointer or reads them
// at fixed byte offsets, so each is a plain block with the 32-bit layout that it reads.

/// <summary>
/// Root of a GC handle: the handle value is the int in the first four bytes.
/// </summary>
[StructLayout(LayoutKind.Sequential, Size = 4)]
internal struct m { }

/// <summary>
/// Points at its shared Data_t, or holds 0 for a null string.
/// </summary>
[StructLayout(LayoutKind.Sequential, Size = 4)]
internal struct _bstr_t
{
	/// <summary>
	/// The wide string, the narrow copy, then the reference count at byte 8.
	/// </summary>
	[StructLayout(LayoutKind.Sequential, Size = 12)]
	internal struct Data_t { }
}

[StructLayout(LayoutKind.Sequential, Size = 16)]
internal struct tagVARIANT { }

/// <summary>
/// Wraps a tagVARIANT and nothing else, so the two share one layout.
/// </summary>
[StructLayout(LayoutKind.Sequential, Size = 16)]
internal struct _variant_t { }

/// <summary>
/// Sixteen bytes, compared as a whole.
/// </summary>
[StructLayout(LayoutKind.Sequential, Size = 16)]
internal struct _GUID { }

// The COM interfaces hold their vtable pointer only.
[StructLayout(LayoutKind.Sequential, Size = 4)]
internal struct IUnknown { }

[StructLayout(LayoutKind.Sequential, Size = 4)]
internal struct IDispatch { }

[StructLayout(LayoutKind.Sequential, Size = 4)]
internal struct IOleControl { }

[StructLayout(LayoutKind.Sequential, Size = 4)]
internal struct IOleWindow { }

[StructLayout(LayoutKind.Sequential, Size = 4)]
internal struct IOleInPlaceActiveObject { }

[StructLayout(LayoutKind.Sequential, Size = 4)]
internal struct IOleInPlaceObject { }

[StructLayout(LayoutKind.Sequential, Size = 4)]
internal struct IOleObject { }

[StructLayout(LayoutKind.Sequential, Size = 4)]
internal struct IPersist { }

[StructLayout(LayoutKind.Sequential, Size = 4)]
internal struct IPersistStreamInit { }

[StructLayout(LayoutKind.Sequential, Size = 4)]
internal struct IQuickActivate { }

[StructLayout(LayoutKind.Sequential, Size = 4)]
internal struct IViewObject { }

[StructLayout(LayoutKind.Sequential, Size = 4)]
internal struct IViewObject2 { }

[StructLayout(LayoutKind.Sequential, Size = 4)]
internal struct IClassFactory { }

/// <summary>
/// The class factory: its IClassFactory vtable pointer.
/// </summary>
[StructLayout(LayoutKind.Sequential, Size = 4)]
internal struct CMyClassFactory { }

/// <summary>
/// The wrapper's interface pointers and state come first; the root (m) of the handle to its
/// managed target sits at byte 48.
/// </summary>
[StructLayout(LayoutKind.Sequential, Size = 52)]
internal struct CSmallWrapper { }
