/*
 * Declares native entry points in the C runtime, kernel32 and sov.dll, the last carrying Ogg and
 * Vorbis routines, and adds a few pointer-level helpers around them. make_utf8_string converts a
 * zero-terminated UTF-16 string into a malloc'd UTF-8 buffer in two passes: it first sizes the
 * output, then encodes into it. The vcedit_* helpers and _blocksize read and write a vcedit_state
 * at fixed byte offsets, so they depend on the native struct layout. _blocksize also keeps the
 * previous packet's block size in that state between calls. _v_writestring feeds raw bytes one at
 * a time into an oggpack bit writer.
 */
using System;
using System.Runtime.InteropServices;
using System.Security;

internal partial class Module {
    /// <summary>
    /// Each import binds by exact export name with cdecl. SuppressUnmanagedCodeSecurity drops the
    /// runtime's permission stack walk on every call into native code.
    /// </summary>
    [SuppressUnmanagedCodeSecurity]
    [DllImport("msvcr90.dll", CallingConvention = CallingConvention.Cdecl, PreserveSig = true, CharSet = CharSet.Unicode, ExactSpelling = true)]
    public static extern unsafe void* @new(uint param0);

    [SuppressUnmanagedCodeSecurity]
    [DllImport("msvcr90.dll", CallingConvention = CallingConvention.Cdecl, PreserveSig = true, CharSet = CharSet.Unicode, ExactSpelling = true)]
    public static extern unsafe void free(void* param0);

    /// <summary>
    /// The sov.dll imports take raw pointers to native structs, so the caller allocates,
    /// initialises and clears those structs around each call.
    /// </summary>
    [SuppressUnmanagedCodeSecurity]
    [DllImport("sov.dll", CallingConvention = CallingConvention.Cdecl, PreserveSig = true, CharSet = CharSet.Unicode, ExactSpelling = true)]
    public static extern unsafe void vorbis_comment_add_tag(vorbis_comment* param0, sbyte* param1, sbyte* param2);

    [SuppressUnmanagedCodeSecurity]
    [DllImport("msvcr90.dll", CallingConvention = CallingConvention.Cdecl, PreserveSig = true, CharSet = CharSet.Unicode, ExactSpelling = true)]
    public static extern unsafe sbyte* strchr(sbyte* param0, int param1);

    [SuppressUnmanagedCodeSecurity]
    [DllImport("msvcr90.dll", CallingConvention = CallingConvention.Cdecl, PreserveSig = true, CharSet = CharSet.Unicode, ExactSpelling = true)]
    public static extern unsafe uint strlen(sbyte* param0);

    [SuppressUnmanagedCodeSecurity]
    [DllImport("msvcr90.dll", CallingConvention = CallingConvention.Cdecl, PreserveSig = true, CharSet = CharSet.Unicode, ExactSpelling = true)]
    public static extern unsafe void __CxxUnregisterExceptionObject(void* param0, int param1);

    [SuppressUnmanagedCodeSecurity]
    [DllImport("msvcr90.dll", CallingConvention = CallingConvention.Cdecl, PreserveSig = true, CharSet = CharSet.Unicode, ExactSpelling = true)]
    public static extern unsafe int __CxxRegisterExceptionObject(void* param0, void* param1);

    [SuppressUnmanagedCodeSecurity]
    [DllImport("msvcr90.dll", CallingConvention = CallingConvention.Cdecl, PreserveSig = true, CharSet = CharSet.Unicode, ExactSpelling = true)]
    public static extern int __CxxQueryExceptionSize();

    [SuppressUnmanagedCodeSecurity]
    [DllImport("msvcr90.dll", CallingConvention = CallingConvention.Cdecl, PreserveSig = true, CharSet = CharSet.Unicode, ExactSpelling = true)]
    public static extern unsafe int __CxxDetectRethrow(void* param0);

    [SuppressUnmanagedCodeSecurity]
    [DllImport("msvcr90.dll", CallingConvention = CallingConvention.Cdecl, PreserveSig = true, CharSet = CharSet.Unicode, ExactSpelling = true)]
    public static extern unsafe int __CxxExceptionFilter(void* param0, void* param1, int param2, void* param3);

    [SuppressUnmanagedCodeSecurity]
    [DllImport("msvcr90.dll", CallingConvention = CallingConvention.Cdecl, PreserveSig = true, CharSet = CharSet.Unicode, ExactSpelling = true)]
    public static extern unsafe void delete(void* param0);

    [SuppressUnmanagedCodeSecurity]
    [DllImport("msvcr90.dll", CallingConvention = CallingConvention.Cdecl, PreserveSig = true, CharSet = CharSet.Unicode, ExactSpelling = true)]
    public static extern unsafe int fclose(_iobuf* param0);

    [SuppressUnmanagedCodeSecurity]
    [DllImport("sov.dll", CallingConvention = CallingConvention.Cdecl, PreserveSig = true, CharSet = CharSet.Unicode, ExactSpelling = true)]
    public static extern unsafe int ov_clear(OggVorbis_File* param0);

    [SuppressUnmanagedCodeSecurity]
    [DllImport("sov.dll", CallingConvention = CallingConvention.Cdecl, PreserveSig = true, CharSet = CharSet.Unicode, ExactSpelling = true)]
    public static extern unsafe double ov_time_total(OggVorbis_File* param0, int param1);

    [SuppressUnmanagedCodeSecurity]
    [DllImport("sov.dll", CallingConvention = CallingConvention.Cdecl, PreserveSig = true, CharSet = CharSet.Unicode, ExactSpelling = true)]
    public static extern unsafe int ov_open(_iobuf* param0, OggVorbis_File* param1, sbyte* param2, int param3);

    [SuppressUnmanagedCodeSecurity]
    [DllImport("msvcr90.dll", CallingConvention = CallingConvention.Cdecl, PreserveSig = true, CharSet = CharSet.Unicode, ExactSpelling = true)]
    public static extern unsafe _iobuf* fopen(sbyte* param0, sbyte* param1);

    [SuppressUnmanagedCodeSecurity]
    [DllImport("msvcr90.dll", CallingConvention = CallingConvention.Cdecl, PreserveSig = true, CharSet = CharSet.Unicode, ExactSpelling = true)]
    public static extern unsafe int remove(sbyte* param0);

    [SuppressUnmanagedCodeSecurity]
    [DllImport("msvcr90.dll", CallingConvention = CallingConvention.Cdecl, PreserveSig = true, CharSet = CharSet.Unicode, ExactSpelling = true)]
    public static extern unsafe int rename(sbyte* param0, sbyte* param1);

    [SuppressUnmanagedCodeSecurity]
    [DllImport("sov.dll", CallingConvention = CallingConvention.Cdecl, PreserveSig = true, CharSet = CharSet.Unicode, ExactSpelling = true)]
    public static extern unsafe void vorbis_comment_init(vorbis_comment* param0);

    [SuppressUnmanagedCodeSecurity]
    [DllImport("sov.dll", CallingConvention = CallingConvention.Cdecl, PreserveSig = true, CharSet = CharSet.Unicode, ExactSpelling = true)]
    public static extern unsafe void vorbis_comment_clear(vorbis_comment* param0);

    [SuppressUnmanagedCodeSecurity]
    [DllImport("msvcr90.dll", CallingConvention = CallingConvention.Cdecl, PreserveSig = true, CharSet = CharSet.Unicode, ExactSpelling = true)]
    public static extern unsafe void* malloc(uint param0);

    [SuppressUnmanagedCodeSecurity]
    [DllImport("msvcr90.dll", CallingConvention = CallingConvention.Cdecl, PreserveSig = true, CharSet = CharSet.Unicode, ExactSpelling = true)]
    public static extern unsafe void* calloc(uint param0, uint param1);

    [SuppressUnmanagedCodeSecurity]
    [DllImport("kernel32.dll", CallingConvention = CallingConvention.Cdecl, PreserveSig = true, CharSet = CharSet.Unicode, ExactSpelling = true)]
    public static extern uint GetLastError();

    /// <summary>
    /// Follows the Win32 signature: code page, flags, source bytes, source length (-1 means
    /// zero-terminated), destination buffer and its size in wide characters.
    /// </summary>
    [SuppressUnmanagedCodeSecurity]
    [DllImport("kernel32.dll", CallingConvention = CallingConvention.StdCall, PreserveSig = true, CharSet = CharSet.Unicode, ExactSpelling = true)]
    public static extern unsafe int MultiByteToWideChar(uint param0, uint param1, sbyte* param2, int param3, ushort* param4, int param5);

    [SuppressUnmanagedCodeSecurity]
    [DllImport("kernel32.dll", CallingConvention = CallingConvention.Cdecl, PreserveSig = true, CharSet = CharSet.Unicode, ExactSpelling = true)]
    public static extern uint GetConsoleCP();

    /// <summary>
    /// Follows the Win32 signature: code page, flags, wide source and its length, destination
    /// buffer and its byte size, then the default-character pointer and a flag telling whether it
    /// was used.
    /// </summary>
    [SuppressUnmanagedCodeSecurity]
    [DllImport("kernel32.dll", CallingConvention = CallingConvention.StdCall, PreserveSig = true, CharSet = CharSet.Unicode, ExactSpelling = true)]
    public static extern unsafe int WideCharToMultiByte(uint param0, uint param1, ushort* param2, int param3, sbyte* param4, int param5, sbyte* param6, int* param7);

    [SuppressUnmanagedCodeSecurity]
    [DllImport("sov.dll", CallingConvention = CallingConvention.Cdecl, PreserveSig = true, CharSet = CharSet.Unicode, ExactSpelling = true)]
    public static extern unsafe void vorbis_info_clear(vorbis_info* param0);

    [SuppressUnmanagedCodeSecurity]
    [DllImport("sov.dll", CallingConvention = CallingConvention.Cdecl, PreserveSig = true, CharSet = CharSet.Unicode, ExactSpelling = true)]
    public static extern unsafe int ogg_sync_clear(ogg_sync_state* param0);

    [SuppressUnmanagedCodeSecurity]
    [DllImport("sov.dll", CallingConvention = CallingConvention.Cdecl, PreserveSig = true, CharSet = CharSet.Unicode, ExactSpelling = true)]
    public static extern unsafe int ogg_stream_clear(ogg_stream_state* param0);

    [SuppressUnmanagedCodeSecurity]
    [DllImport("sov.dll", CallingConvention = CallingConvention.Cdecl, PreserveSig = true, CharSet = CharSet.Unicode, ExactSpelling = true)]
    public static extern unsafe void oggpack_write(oggpack_buffer* param0, uint param1, int param2);

    [SuppressUnmanagedCodeSecurity]
    [DllImport("sov.dll", CallingConvention = CallingConvention.Cdecl, PreserveSig = true, CharSet = CharSet.Unicode, ExactSpelling = true)]
    public static extern unsafe void oggpack_writeclear(oggpack_buffer* param0);

    [SuppressUnmanagedCodeSecurity]
    [DllImport("sov.dll", CallingConvention = CallingConvention.Cdecl, PreserveSig = true, CharSet = CharSet.Unicode, ExactSpelling = true)]
    public static extern unsafe int oggpack_bytes(oggpack_buffer* param0);

    [SuppressUnmanagedCodeSecurity]
    [DllImport("sov.dll", CallingConvention = CallingConvention.Cdecl, PreserveSig = true, CharSet = CharSet.Unicode, ExactSpelling = true)]
    public static extern unsafe void oggpack_writeinit(oggpack_buffer* param0);

    [SuppressUnmanagedCodeSecurity]
    [DllImport("sov.dll", CallingConvention = CallingConvention.Cdecl, PreserveSig = true, CharSet = CharSet.Unicode, ExactSpelling = true)]
    public static extern unsafe int vorbis_packet_blocksize(vorbis_info* param0, ogg_packet* param1);

    [SuppressUnmanagedCodeSecurity]
    [DllImport("sov.dll", CallingConvention = CallingConvention.Cdecl, PreserveSig = true, CharSet = CharSet.Unicode, ExactSpelling = true)]
    public static extern unsafe int ogg_stream_pagein(ogg_stream_state* param0, ogg_page* param1);

    [SuppressUnmanagedCodeSecurity]
    [DllImport("sov.dll", CallingConvention = CallingConvention.Cdecl, PreserveSig = true, CharSet = CharSet.Unicode, ExactSpelling = true)]
    public static extern unsafe int ogg_page_serialno(ogg_page* param0);

    [SuppressUnmanagedCodeSecurity]
    [DllImport("sov.dll", CallingConvention = CallingConvention.Cdecl, PreserveSig = true, CharSet = CharSet.Unicode, ExactSpelling = true)]
    public static extern unsafe int ogg_page_eos(ogg_page* param0);

    [SuppressUnmanagedCodeSecurity]
    [DllImport("sov.dll", CallingConvention = CallingConvention.Cdecl, PreserveSig = true, CharSet = CharSet.Unicode, ExactSpelling = true)]
    public static extern unsafe int ogg_sync_wrote(ogg_sync_state* param0, int param1);

    [SuppressUnmanagedCodeSecurity]
    [DllImport("sov.dll", CallingConvention = CallingConvention.Cdecl, PreserveSig = true, CharSet = CharSet.Unicode, ExactSpelling = true)]
    public static extern unsafe sbyte* ogg_sync_buffer(ogg_sync_state* param0, int param1);

    [SuppressUnmanagedCodeSecurity]
    [DllImport("sov.dll", CallingConvention = CallingConvention.Cdecl, PreserveSig = true, CharSet = CharSet.Unicode, ExactSpelling = true)]
    public static extern unsafe int ogg_sync_pageout(ogg_sync_state* param0, ogg_page* param1);

    [SuppressUnmanagedCodeSecurity]
    [DllImport("sov.dll", CallingConvention = CallingConvention.Cdecl, PreserveSig = true, CharSet = CharSet.Unicode, ExactSpelling = true)]
    public static extern unsafe int ogg_stream_packetout(ogg_stream_state* param0, ogg_packet* param1);

    [SuppressUnmanagedCodeSecurity]
    [DllImport("sov.dll", CallingConvention = CallingConvention.Cdecl, PreserveSig = true, CharSet = CharSet.Unicode, ExactSpelling = true)]
    public static extern unsafe int vorbis_synthesis_headerin(vorbis_info* param0, vorbis_comment* param1, ogg_packet* param2);

    [SuppressUnmanagedCodeSecurity]
    [DllImport("sov.dll", CallingConvention = CallingConvention.Cdecl, PreserveSig = true, CharSet = CharSet.Unicode, ExactSpelling = true)]
    public static extern unsafe void vorbis_info_init(vorbis_info* param0);

    [SuppressUnmanagedCodeSecurity]
    [DllImport("sov.dll", CallingConvention = CallingConvention.Cdecl, PreserveSig = true, CharSet = CharSet.Unicode, ExactSpelling = true)]
    public static extern unsafe int ogg_stream_init(ogg_stream_state* param0, int param1);

    [SuppressUnmanagedCodeSecurity]
    [DllImport("sov.dll", CallingConvention = CallingConvention.Cdecl, PreserveSig = true, CharSet = CharSet.Unicode, ExactSpelling = true)]
    public static extern unsafe int ogg_sync_init(ogg_sync_state* param0);

    [SuppressUnmanagedCodeSecurity]
    [DllImport("sov.dll", CallingConvention = CallingConvention.Cdecl, PreserveSig = true, CharSet = CharSet.Unicode, ExactSpelling = true)]
    public static extern unsafe void ogg_packet_clear(ogg_packet* param0);

    [SuppressUnmanagedCodeSecurity]
    [DllImport("sov.dll", CallingConvention = CallingConvention.Cdecl, PreserveSig = true, CharSet = CharSet.Unicode, ExactSpelling = true)]
    public static extern unsafe int ogg_stream_pageout(ogg_stream_state* param0, ogg_page* param1);

    [SuppressUnmanagedCodeSecurity]
    [DllImport("sov.dll", CallingConvention = CallingConvention.Cdecl, PreserveSig = true, CharSet = CharSet.Unicode, ExactSpelling = true)]
    public static extern unsafe int ogg_stream_flush(ogg_stream_state* param0, ogg_page* param1);

    [SuppressUnmanagedCodeSecurity]
    [DllImport("sov.dll", CallingConvention = CallingConvention.Cdecl, PreserveSig = true, CharSet = CharSet.Unicode, ExactSpelling = true)]
    public static extern unsafe int ogg_stream_packetin(ogg_stream_state* param0, ogg_packet* param1);

    [SuppressUnmanagedCodeSecurity]
    [DllImport("sov.dll", CallingConvention = CallingConvention.Cdecl, PreserveSig = true, CharSet = CharSet.Unicode, ExactSpelling = true)]
    public static extern unsafe int ch(void* param0, uint param1, void* param2);

    /// <summary>
    /// Returns a new zero-terminated UTF-8 buffer for the zero-terminated UTF-16 input, or null if
    /// malloc fails. Each 16-bit unit is encoded on its own, and the caller releases the buffer
    /// with Module.free.
    /// </summary>
    public static unsafe byte* make_utf8_string(ushort* s) {
        int i = 0;

        {
            // The first pass only counts output bytes. A unit below 0x80 costs 1, below 0x800
            // costs 2, and anything else costs 3, so "Aé" counts 1 + 2 = 3.
            i = 0;
            if (*(s) != (UInt16)0) {
                // p runs one unit ahead, so each step reads *(p - 1) and then tests *p. The walk
                // stops right after the last non-zero unit. An empty input skips the loop and
                // leaves i at 0.
                ushort* p = s + 1;
                do {
                    int ch = (int)(*(p - 1));
                    if ((uint)ch < (uint)128) {
                        i++;
                    } else {
                        if ((uint)ch < (uint)0x800) {
                            i = i + 2;
                        } else {
                            i = i + 3;
                        }
                    }
                } while (*p++ != (UInt16)0);
            }
        }
        // One extra byte is reserved for the terminator, so an empty string still gets a 1-byte
        // buffer.
        byte* p2 = (byte*)Module.malloc((uint)(i + 1));
        if ((IntPtr)((void*)p2) == IntPtr.Zero) {
            return (byte*)(0);
        }
        {
            // The second pass makes the same walk and the same branch choices as the first, so it
            // writes exactly the counted number of bytes.
            i = 0;
            byte* pointer = p2;
            if (*(s) != (UInt16)0) {
                ushort* p = s + 1;
                do {
                    int ch = (int)(*(p - 1));
                    // Units below 0x80 are copied through unchanged as single ASCII bytes.
                    if ((uint)ch < (uint)128) {
                        *(pointer + i) = (byte)ch;
                        i++;
                    } else {
                        // Below 0x800 the code emits 110xxxxx 10xxxxxx, e.g. 0xE9 gives 0xC3 0xA9.
                        // Otherwise it emits 1110xxxx 10xxxxxx 10xxxxxx, e.g. 0x20AC gives 0xE2
                        // 0x82 0xAC.
                        if ((uint)ch < (uint)0x800) {
                            *(pointer + i) = (byte)(((uint)(ch) >> 6) | 192);
                            i++;
                            *(pointer + i) = (byte)(((uint)(ch) & 63) | 128);
                            i++;
                        } else {
                            *(pointer + i) = (byte)(((uint)(ch) >> 12) | 224);
                            i++;
                            *(pointer + i) = (byte)(((uint)((uint)(ch) >> 6) & 63) | 128);
                            i++;
                            *(pointer + i) = (byte)(((uint)(ch) & 63) | 128);
                            i++;
                        }
                    }
                } while (*p++ != (UInt16)0);
            }
        }
        *(p2 + i) = 0;
        // i now equals the total from the first pass, and the byte at that index holds the
        // terminator.
        return p2;
    }

    /// <summary>
    /// Reads the pointer-sized field at byte offset 48 of the state. The two pointer fields at
    /// offsets 8 and 12 sit four bytes apart, so these offsets match a layout with 4-byte pointers.
    /// </summary>
    public static unsafe sbyte* vcedit_error(vcedit_state* s) {
        return *((sbyte**)((byte*)s + 48));
    }

    /// <summary>
    /// Returns the comment pointer stored at offset 8 as it stands. It points into memory the state
    /// refers to and stays meaningful only until vcedit_clear.
    /// </summary>
    public static unsafe vorbis_comment* vcedit_comments(vcedit_state* s) {
        return *((vorbis_comment**)((byte*)s + 8));
    }

    /// <summary>
    /// A null state is ignored. Otherwise Module.cc gets the state first, and only then is the
    /// block itself freed, so cc never sees released memory.
    /// </summary>
    public static unsafe void vcedit_clear(vcedit_state* s) {
        if ((IntPtr)((void*)s) != IntPtr.Zero) {
            Module.cc(s);
            Module.free(s);
        }
    }

    /// <summary>
    /// Writes exactly bytes bytes and adds no terminator, so the length must be supplied. Passing 8
    /// as the bit count makes oggpack_write take only the low eight bits of the sign-extended
    /// value.
    /// </summary>
    public static unsafe void _v_writestring(oggpack_buffer* s, sbyte* p, int bytes) {
        {
            for (uint c = (uint)bytes; c > 0; c--) {
                uint ch = (uint)(*p++);
                Module.oggpack_write(s, ch, 8);
            }
        }
    }

    /// <summary>
    /// Uses the vorbis_info pointer at offset 12 to size the current packet, and keeps the previous
    /// size at offset 56. The result is the quarter of their sum, e.g. previous 256 and current
    /// 2048 give 2304 / 4 = 576.
    /// </summary>
    public static unsafe int _blocksize(vcedit_state* s, ogg_packet* p) {
        int blocksize = Module.vorbis_packet_blocksize(*((vorbis_info**)((byte*)s + 12)), p);
        int prevBlocksize = *((int*)((byte*)s + 56));
        int r = (prevBlocksize + blocksize) / 4;
        // A stored size of 0 marks the first packet of the stream. That packet only seeds the
        // stored value and contributes 0.
        if (prevBlocksize == 0) {
            *((int*)((byte*)s + 56)) = blocksize;
            return 0;
        }
        *((int*)((byte*)s + 56)) = blocksize;
        return r;
    }
}
