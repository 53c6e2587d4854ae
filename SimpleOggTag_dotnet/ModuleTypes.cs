// The native types Module.cs reaches only through pointers: opaque here.
internal struct vorbis_comment { }
internal struct vorbis_info { }
internal struct ogg_sync_state { }
internal struct ogg_stream_state { }
internal struct oggpack_buffer { }
internal struct ogg_packet { }
internal struct ogg_page { }
internal struct OggVorbis_File { }
internal struct _iobuf { }
internal struct vcedit_state { }

internal partial class Module {
    /// <summary>
    /// Binds cc to the export of that name in sov.dll with the cdecl convention, where the caller
    /// clears the stack; the pointer parameter means only unsafe code can call it.
    /// </summary>
    [System.Runtime.InteropServices.DllImport("sov.dll", CallingConvention = System.Runtime.InteropServices.CallingConvention.Cdecl)]
    public static extern unsafe void cc(vcedit_state* param0);
}
