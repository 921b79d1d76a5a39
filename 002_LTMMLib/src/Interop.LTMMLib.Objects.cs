namespace LTMMLib {
    /// <summary>
    /// Base of the target-format chain. IltmmTargetFormat2 and IltmmTargetFormat redeclare
    /// IsValidCompressor with new, so it first occupies its slot here.
    /// </summary>
    [System.Runtime.InteropServices.ComImport()]
    [System.Runtime.InteropServices.Guid("00161092-B1BA-11CE-ABC6-F5B2E79D9E3F")]
    [System.Runtime.InteropServices.TypeLibType(((short)(4160)))]
    public interface IltmmTargetFormat1 {
        [System.Runtime.InteropServices.DispId(11)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        int IsValidCompressor(
                    [System.Runtime.InteropServices.In()] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)] string Name);
    }

    /// <summary>
    /// The objects the collection and sample interfaces hand out, declared like a type library's
    /// coclass interfaces: they add no members. ltmmProcessor and ltmmTargetFormat derive from their
    /// default interface and carry its GUID; the default interfaces of the others are not declared
    /// in this library.
    /// </summary>
    [System.Runtime.InteropServices.ComImport()]
    [System.Runtime.InteropServices.Guid("00161007-B1BA-11CE-ABC6-F5B2E79D9E3F")]
    public interface ltmmProcessor : IltmmProcessor1 {
    }

    [System.Runtime.InteropServices.ComImport()]
    [System.Runtime.InteropServices.Guid("0016109B-B1BA-11CE-ABC6-F5B2E79D9E3F")]
    public interface ltmmTargetFormat : IltmmTargetFormat {
    }

    [System.Runtime.InteropServices.ComImport()]
    [System.Runtime.InteropServices.Guid("00161009-B1BA-11CE-ABC6-F5B2E79D9E3F")]
    public interface ltmmRenderer {
    }

    [System.Runtime.InteropServices.ComImport()]
    [System.Runtime.InteropServices.Guid("0016100B-B1BA-11CE-ABC6-F5B2E79D9E3F")]
    public interface ltmmMediaType {
    }

    [System.Runtime.InteropServices.ComImport()]
    [System.Runtime.InteropServices.Guid("0016100C-B1BA-11CE-ABC6-F5B2E79D9E3F")]
    public interface ltmmMediaSample {
    }

    [System.Runtime.InteropServices.ComImport()]
    [System.Runtime.InteropServices.Guid("00161045-B1BA-11CE-ABC6-F5B2E79D9E3F")]
    public interface ltmmTargetDevice {
    }

    [System.Runtime.InteropServices.ComImport()]
    [System.Runtime.InteropServices.Guid("00161051-B1BA-11CE-ABC6-F5B2E79D9E3F")]
    public interface ltmmVideoFormat {
    }
}
