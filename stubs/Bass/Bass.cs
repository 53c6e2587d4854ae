// Stand-in for the BASS audio library and its add-ons as seen through their .NET wrapper
// (namespace Un4seen.BassLib21: Bass, BassFX, BassWMA, BassCD, BassFlac, BassEnc, OggTag), holding
// only the members this project calls. Files are decoded by ffmpeg to 44.1 kHz 16-bit stereo PCM;
// lengths, positions, levels, sample data, FFT and BPM come from that PCM. BassEnc pipes a WAV
// header and the PCM read from a channel into lame/oggenc. The sound device is plain: a playing
// channel advances by a clock and makes no sound. CD drives are the folders listed in the
// BASSCD_DRIVES environment variable; a .cda file there holds raw 2448-byte frames.
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Runtime.InteropServices;
using System.Text;

namespace Un4seen.BassLib21
{
    [Serializable]
    public class Bass
    {
        public enum BassBool { FALSE = 0, TRUE = 1 }
        public enum Bass_DeviceFlags { BASS_DEVICE_DEFAULT = 0 }
        public enum Bass_ErrorCodes { BASS_OK = 0, BASS_ERROR_FILEOPEN = 2, BASS_ERROR_HANDLE = 5, BASS_ERROR_DEVICE = 23, BASS_ERROR_NOPLAY = 24, BASS_ERROR_DECODE = 38, BASS_ERROR_FILEFORM = 41, BASS_ERROR_ENDED = 45, BASS_ERROR_UNKNOWN = -1 }
        public enum BASS_ACTIVE { BASS_ACTIVE_STOPPED = 0, BASS_ACTIVE_PLAYING = 1, BASS_ACTIVE_PAUSED = 3 }
        public const BASS_ACTIVE BASS_ACTIVE_PLAYING = BASS_ACTIVE.BASS_ACTIVE_PLAYING;
        [Flags] public enum StreamCreateFile { BASS_SAMPLE_SOFTWARE = 0x10, BASS_STREAM_DECODE = 0x200000 }
        public enum FXType { BASS_FX_COMPRESSOR = 1, BASS_FX_PARAMEQ = 2 }
        [Serializable, StructLayout(LayoutKind.Sequential)] public struct BASS_FXCOMPRESSOR { }
        [Serializable, StructLayout(LayoutKind.Sequential)] public struct BASS_FXPARAMEQ { public float fCenter, fBandwidth, fGain; }

        // One channel. A tempo channel shares its source's PCM and clock (T); attributes are its own.
        internal class Chan
        {
            public byte[] Pcm; public int Rate = 176400; public Chan T; public bool Decode;
            public long Pos, PosAtStart; public DateTime Since; public BASS_ACTIVE State;
            public int Freq = 44100, Pan; public float Vol = 100, VolFrom, VolTo; public DateTime SlideStart; public int SlideMs; public bool SlideStop;
            public float Tempo, TempoRate, Pitch; public Process Enc;
        }
        internal class Fx { public int Chan; public FXType Type; public int Prio; public object Par; }
        static readonly Dictionary<int, Chan> chans = new Dictionary<int, Chan>();
        static readonly Dictionary<int, Fx> fxs = new Dictionary<int, Fx>();
        static int next = 0x10000;
        [ThreadStatic] static int err;

        internal static int Err(Bass_ErrorCodes e) { err = (int)e; return 0; }
        internal static BassBool Ok() { err = 0; return BassBool.TRUE; }
        internal static BassBool Fail(Bass_ErrorCodes e) { err = (int)e; return BassBool.FALSE; }
        internal static Chan Get(int h) { lock (chans) { Chan c; if (chans.TryGetValue(h, out c)) { err = 0; return c; } } err = (int)Bass_ErrorCodes.BASS_ERROR_HANDLE; return null; }
        internal static int Add(Chan c) { if (c.T == null) c.T = c; lock (chans) { chans[++next] = c; err = 0; return next; } }

        // Moves the clock of a playing channel and any volume slide forward to now.
        internal static void Tick(Chan c)
        {
            if (c.SlideMs > 0)
            {
                double t = (DateTime.Now - c.SlideStart).TotalMilliseconds / c.SlideMs;
                if (t >= 1) { c.Vol = c.VolTo; c.SlideMs = 0; if (c.SlideStop) { Tick(c.T); c.T.State = BASS_ACTIVE.BASS_ACTIVE_STOPPED; } }
                else c.Vol = (float)(c.VolFrom + (c.VolTo - c.VolFrom) * t);
            }
            var r = c.T;
            if (r.State != BASS_ACTIVE.BASS_ACTIVE_PLAYING) return;
            r.Pos = Math.Min(r.Pcm.Length, r.PosAtStart + ((long)((DateTime.Now - r.Since).TotalSeconds * r.Rate) & ~3L));
            if (r.Pos >= r.Pcm.Length) r.State = BASS_ACTIVE.BASS_ACTIVE_STOPPED;
        }

        // A path as a native tool can open it: '\\' turned to '/', each part matched without case (as MONO_IOMAP does).
        internal static string Native(string p)
        {
            if (Path.DirectorySeparatorChar != '/') return p;
            p = p.Replace('\\', '/');
            if (File.Exists(p) || Directory.Exists(p)) return p;
            string cur = p.StartsWith("/") ? "/" : ".";
            foreach (var part in p.Split(new[] { '/' }, StringSplitOptions.RemoveEmptyEntries))
                cur = (Directory.Exists(cur) ? Directory.GetFileSystemEntries(cur).FirstOrDefault(e => string.Equals(Path.GetFileName(e), part, StringComparison.OrdinalIgnoreCase)) : null) ?? Path.Combine(cur, part);
            return cur;
        }
        internal static string Quote(string a) { return "\"" + a.Replace("\\", "\\\\").Replace("\"", "\\\"") + "\""; }

        // Decodes any file ffmpeg reads to 44.1 kHz 16-bit stereo PCM; a .raw/.pcm file is taken as that PCM.
        internal static int Decode(string file, int flags)
        {
            if (file == null || !File.Exists(file = Native(file))) return Err(Bass_ErrorCodes.BASS_ERROR_FILEOPEN);
            string ext = Path.GetExtension(file).ToLowerInvariant();
            string raw = ext == ".raw" || ext == ".pcm" ? "-f s16le -ar 44100 -ac 2 " : "";
            var psi = new ProcessStartInfo("ffmpeg", "-nostdin -v error " + raw + "-i " + Quote(file) + " -f s16le -ac 2 -ar 44100 -")
            { UseShellExecute = false, RedirectStandardOutput = true, RedirectStandardError = true };
            var ms = new MemoryStream();
            int code;
            Process started;
            try { started = Process.Start(psi); } catch (Exception) { return Err(Bass_ErrorCodes.BASS_ERROR_FILEFORM); }
            using (var p = started)
            {
                p.ErrorDataReceived += (s, e) => { };
                p.BeginErrorReadLine();
                p.StandardOutput.BaseStream.CopyTo(ms);
                p.WaitForExit();
                code = p.ExitCode;
            }
            if (code != 0 || ms.Length < 4) return Err(Bass_ErrorCodes.BASS_ERROR_FILEFORM);
            return Add(new Chan { Pcm = ms.ToArray(), Decode = (flags & 0x200000) != 0 });
        }

        /// <summary>
        /// Every argument is ignored and no sound device is opened in this stub, so the call always
        /// succeeds. BASS itself initializes the given output device and fails on an invalid device
        /// number.
        /// </summary>
        public static BassBool BASS_Init(int device, int freq, Bass_DeviceFlags flags, int win, int clsid) { return Ok(); }
        public static BassBool BASS_Start() { return Ok(); }
        /// <summary>
        /// The channel clocks keep running here; in BASS, BASS_Stop stops the output and pauses
        /// every playing channel.
        /// </summary>
        public static BassBool BASS_Stop() { return Ok(); }
        /// <summary>
        /// Channels and effects stay registered in this stub, whereas BASS_Free in BASS frees all
        /// streams and other resources of the device.
        /// </summary>
        public static BassBool BASS_Free() { return Ok(); }
        public static int BASS_ErrorGetCode() { return err; }
        public static string BASS_GetErrorDescription(Bass_ErrorCodes code)
        {
            switch (code)
            {
                case Bass_ErrorCodes.BASS_OK: return "All is OK";
                case Bass_ErrorCodes.BASS_ERROR_FILEOPEN: return "Can't open the file";
                case Bass_ErrorCodes.BASS_ERROR_HANDLE: return "Invalid handle";
                case Bass_ErrorCodes.BASS_ERROR_DEVICE: return "Illegal device number";
                case Bass_ErrorCodes.BASS_ERROR_NOPLAY: return "Not playing";
                case Bass_ErrorCodes.BASS_ERROR_DECODE: return "The channel is a decoding channel";
                case Bass_ErrorCodes.BASS_ERROR_FILEFORM: return "Unsupported file format";
                case Bass_ErrorCodes.BASS_ERROR_ENDED: return "The channel has reached the end";
                default: return "Unknown error";
            }
        }

        /// <summary>
        /// mem, offset and length are ignored, so a memory stream or a section of a file cannot be
        /// opened here as in BASS; the whole named file is decoded, and only the decode flag is
        /// used.
        /// </summary>
        public static int BASS_StreamCreateFile(BassBool mem, string file, long offset, long length, StreamCreateFile flags) { return Decode(file, (int)flags); }
        public static void BASS_StreamFree(int handle)
        {
            var c = Get(handle);
            if (c == null) return;
            BassEnc.BASS_Encode_Stop(handle);
            lock (chans) { chans.Remove(handle); foreach (var k in fxs.Where(f => f.Value.Chan == handle).Select(f => f.Key).ToList()) fxs.Remove(k); }
            err = 0;
        }
        public static long BASS_StreamGetLength(int handle) { var c = Get(handle); return c == null ? -1 : c.T.Pcm.Length; }
        public static long BASS_ChannelGetPosition(int handle) { var c = Get(handle); if (c == null) return -1; Tick(c); return c.T.Pos; }
        public static BassBool BASS_ChannelSetPosition(int handle, long pos)
        {
            var c = Get(handle); if (c == null) return BassBool.FALSE;
            var r = c.T; Tick(c);
            if (pos < 0 || pos > r.Pcm.Length) return Fail(Bass_ErrorCodes.BASS_ERROR_UNKNOWN);
            r.Pos = r.PosAtStart = pos & ~3L; r.Since = DateTime.Now;
            return Ok();
        }
        public static float BASS_ChannelBytes2Seconds(int handle, long pos) { var c = Get(handle); return c == null ? -1 : (float)pos / c.T.Rate; }
        public static long BASS_ChannelSeconds2Bytes(int handle, float pos) { var c = Get(handle); return c == null ? -1 : (long)(pos * c.T.Rate) & ~3L; }

        public static BASS_ACTIVE BASS_ChannelIsActive(int handle)
        {
            var c = Get(handle); if (c == null) return BASS_ACTIVE.BASS_ACTIVE_STOPPED;
            Tick(c);
            if (c.Decode) return c.T.Pos < c.T.Pcm.Length ? BASS_ACTIVE.BASS_ACTIVE_PLAYING : BASS_ACTIVE.BASS_ACTIVE_STOPPED;
            return c.T.State;
        }
        public static BassBool BASS_ChannelPlay(int handle, bool restart)
        {
            var c = Get(handle); if (c == null) return BassBool.FALSE;
            if (c.Decode) return Fail(Bass_ErrorCodes.BASS_ERROR_DECODE);
            var r = c.T; Tick(c);
            if (restart) r.Pos = 0;
            r.PosAtStart = r.Pos; r.Since = DateTime.Now; r.State = BASS_ACTIVE.BASS_ACTIVE_PLAYING;
            return Ok();
        }
        public static BassBool BASS_ChannelPause(int handle)
        {
            var c = Get(handle); if (c == null) return BassBool.FALSE;
            Tick(c);
            if (c.T.State != BASS_ACTIVE.BASS_ACTIVE_PLAYING) return Fail(Bass_ErrorCodes.BASS_ERROR_NOPLAY);
            c.T.State = BASS_ACTIVE.BASS_ACTIVE_PAUSED;
            return Ok();
        }
        public static BassBool BASS_ChannelStop(int handle)
        {
            var c = Get(handle); if (c == null) return BassBool.FALSE;
            Tick(c); c.T.State = BASS_ACTIVE.BASS_ACTIVE_STOPPED; c.SlideMs = 0;
            return Ok();
        }

        // freq -1, volume -1 and pan -101 leave that attribute as it is.
        public static BassBool BASS_ChannelSetAttributes(int handle, int freq, int volume, int pan)
        {
            var c = Get(handle); if (c == null) return BassBool.FALSE;
            Tick(c);
            // The frequency is only stored, and data and clock keep the fixed 44.1 kHz byte rate.
            // In BASS a new frequency changes the playback speed. The pan is stored as well but
            // affects neither levels nor data.
            if (freq > 0) c.Freq = freq;
            if (volume >= 0) { c.Vol = Math.Min(volume, 100); c.SlideMs = 0; }
            if (pan >= -100 && pan <= 100) c.Pan = pan;
            return Ok();
        }
        public static BassBool BASS_ChannelGetAttributes(int handle, ref int freq, ref int volume, ref int pan)
        {
            var c = Get(handle); if (c == null) return BassBool.FALSE;
            Tick(c); freq = c.Freq; volume = (int)Math.Round(c.Vol); pan = c.Pan;
            return Ok();
        }
        // The volume slides over time ms; a target volume of -2 fades out and then stops the channel.
        public static BassBool BASS_ChannelSlideAttributes(int handle, int freq, int volume, int pan, int time)
        {
            var c = Get(handle); if (c == null) return BassBool.FALSE;
            Tick(c);
            if (freq > 0) c.Freq = freq;
            if (pan >= -100 && pan <= 100) c.Pan = pan;
            if (volume >= 0 || volume == -2)
            {
                c.VolFrom = c.Vol; c.VolTo = volume == -2 ? 0 : Math.Min(volume, 100); c.SlideStop = volume == -2;
                c.SlideStart = DateTime.Now; c.SlideMs = Math.Max(time, 1);
            }
            return Ok();
        }

        /// <summary>
        /// The effect is only recorded with its type and priority, and it is never applied to
        /// levels or data. In BASS the effect processes the channel's sound.
        /// </summary>
        public static int BASS_ChannelSetFX(int handle, FXType type, int priority)
        {
            if (Get(handle) == null) return 0;
            lock (chans) { fxs[++next] = new Fx { Chan = handle, Type = type, Prio = priority }; return next; }
        }
        public static BassBool BASS_ChannelRemoveFX(int handle, int fx)
        {
            lock (chans) { Fx f; if (!fxs.TryGetValue(fx, out f) || f.Chan != handle) return Fail(Bass_ErrorCodes.BASS_ERROR_HANDLE); fxs.Remove(fx); }
            return Ok();
        }
        public static BassBool BASS_FXSetParameters(int fx, object par)
        {
            lock (chans) { Fx f; if (!fxs.TryGetValue(fx, out f)) return Fail(Bass_ErrorCodes.BASS_ERROR_HANDLE); f.Par = par; }
            return Ok();
        }

        public static int GetLoWord(int value) { return value & 0xFFFF; }
        public static int GetHiWord(int value) { return (value >> 16) & 0xFFFF; }

        // Peak of each side over the 20 ms at the position, scaled by the volume: left in the low word;
        // -1 (BASS_ERROR_NOPLAY) when the channel is not playing.
        public static int BASS_ChannelGetLevel(int handle)
        {
            var c = Get(handle); if (c == null) return -1;
            if (BASS_ChannelIsActive(handle) != BASS_ACTIVE.BASS_ACTIVE_PLAYING) { err = (int)Bass_ErrorCodes.BASS_ERROR_NOPLAY; return -1; }
            var r = c.T; int l = 0, rt = 0;
            for (long i = r.Pos; i + 3 < r.Pcm.Length && i < r.Pos + 882 * 4; i += 4)
            {
                l = Math.Max(l, Math.Abs((int)BitConverter.ToInt16(r.Pcm, (int)i)));
                rt = Math.Max(rt, Math.Abs((int)BitConverter.ToInt16(r.Pcm, (int)i + 2)));
            }
            l = Math.Min(32768, (int)(l * c.Vol / 100)); rt = Math.Min(32768, (int)(rt * c.Vol / 100));
            return l | (rt << 16);
        }

        // Sample data (length in bytes) or, with the flag 0x80000000, FFT magnitudes: 0x80000000+n
        // takes 512 << n samples and gives half as many floats. A decoding channel moves on by what
        // is read and hands sample data to its encoder; a playing channel is read at its clock.
        public static unsafe int BASS_ChannelGetData(int handle, ref byte buffer, int length) { fixed (byte* p = &buffer) return GetData(handle, p, length); }
        public static unsafe int BASS_ChannelGetData(int handle, ref short buffer, int length) { fixed (short* p = &buffer) return GetData(handle, (byte*)p, length); }
        public static unsafe int BASS_ChannelGetData(int handle, ref float buffer, int length) { fixed (float* p = &buffer) return GetData(handle, (byte*)p, length); }

        static unsafe int GetData(int handle, byte* p, int length)
        {
            var c = Get(handle); if (c == null) return -1;
            Tick(c);
            var r = c.T; bool fft = (length & 0x80000000) != 0;
            int n = fft ? (512 << (length & 0xF)) * 4 : length & ~3;
            if (r.Pos >= r.Pcm.Length) { Err(Bass_ErrorCodes.BASS_ERROR_ENDED); return -1; }
            int count = (int)Math.Min(n, r.Pcm.Length - r.Pos);
            var data = new byte[count];
            Buffer.BlockCopy(r.Pcm, (int)r.Pos, data, 0, count);
            if (c.Vol < 100)
                for (int i = 0; i + 1 < count; i += 2) { short s = (short)(BitConverter.ToInt16(data, i) * c.Vol / 100); data[i] = (byte)s; data[i + 1] = (byte)(s >> 8); }
            if (c.Decode) { r.Pos += count; if (!fft && c.Enc != null) try { c.Enc.StandardInput.BaseStream.Write(data, 0, count); } catch (IOException) { } }
            if (!fft) { Marshal.Copy(data, 0, (IntPtr)p, count); return count; }
            int m = n / 4; var re = new float[m]; var im = new float[m];
            for (int i = 0; i < m && i * 4 + 3 < count; i++)
                re[i] = (BitConverter.ToInt16(data, i * 4) + BitConverter.ToInt16(data, i * 4 + 2)) / 65536f * (float)(0.5 - 0.5 * Math.Cos(2 * Math.PI * i / m));
            Fft(re, im);
            float* o = (float*)p;
            for (int k = 0; k < m / 2; k++) o[k] = (float)Math.Sqrt(re[k] * re[k] + im[k] * im[k]) * 4 / m;
            return count;
        }

        internal static void Fft(float[] re, float[] im)
        {
            int n = re.Length;
            for (int i = 1, j = 0; i < n; i++)
            {
                int bit = n >> 1;
                for (; (j & bit) != 0; bit >>= 1) j ^= bit;
                j |= bit;
                if (i < j) { float t = re[i]; re[i] = re[j]; re[j] = t; t = im[i]; im[i] = im[j]; im[j] = t; }
            }
            for (int len = 2; len <= n; len <<= 1)
                for (int k = 0; k < len / 2; k++)
                {
                    double a = -2 * Math.PI * k / len, cs = Math.Cos(a), sn = Math.Sin(a);
                    for (int i = k; i < n; i += len)
                    {
                        int j = i + len / 2;
                        float vr = (float)(re[j] * cs - im[j] * sn), vi = (float)(re[j] * sn + im[j] * cs);
                        re[j] = re[i] - vr; im[j] = im[i] - vi; re[i] += vr; im[i] += vi;
                    }
                }
        }
    }

    [Serializable]
    public class BassFX
    {
        public delegate void BPMPROCESSPROC(int chan, float percent);

        public static int BASS_FX_TempoCreate(int chan, int flags)
        {
            var c = Bass.Get(chan); if (c == null) return 0;
            return Bass.Add(new Bass.Chan { T = c.T, Decode = (flags & 0x200000) != 0 });
        }
        public static Bass.BassBool BASS_FX_TempoSet(int chan, float tempo, int rate, float pitch)
        {
            var c = Bass.Get(chan); if (c == null) return Bass.BassBool.FALSE;
            // Tempo, rate and pitch are only stored, and the channel's data and clock stay those
            // of its source. In BASS_FX these values change the tempo, playback rate and pitch of
            // the output.
            c.Tempo = tempo; c.TempoRate = rate; c.Pitch = pitch;
            return Bass.Ok();
        }

        // Tempo from the audio between startSec and endSec: the rise in energy per 1/300 s is
        // autocorrelated over the beat periods of minMaxBPM (low word min, high word max; 0 = 60..180).
        public static float BASS_FX_BPM_DecodeGet(int chan, float startSec, float endSec, int minMaxBPM, int flags, BPMPROCESSPROC proc)
        {
            var c = Bass.Get(chan); if (c == null) return 0;
            var pcm = c.T.Pcm; const int hop = 147, fps = 300;
            int from = (int)Math.Max(0, startSec * 44100), to = (int)Math.Min(pcm.Length / 4, endSec * 44100);
            int frames = (to - from) / hop; if (frames < 2) return 0;
            var env = new double[frames]; double last = 0;
            for (int f = 0; f < frames; f++)
            {
                double e = 0;
                for (int i = from + f * hop; i < from + (f + 1) * hop; i++) { double s = BitConverter.ToInt16(pcm, i * 4) + BitConverter.ToInt16(pcm, i * 4 + 2); e += s * s; }
                e = Math.Log(1 + e); env[f] = Math.Max(0, e - last); last = e;
                if (proc != null && f % (frames / 10 + 1) == 0) proc(chan, 100f * f / frames);
            }
            int min = minMaxBPM & 0xFFFF, max = (minMaxBPM >> 16) & 0xFFFF;
            if (min == 0 || max <= min) { min = 60; max = 180; }
            int lo = fps * 60 / max, hi = Math.Min(frames - 1, fps * 60 / min);
            var ac = new double[hi + 2]; int best = -1;
            for (int lag = lo; lag <= hi + 1 && lag < frames; lag++)
            {
                for (int f = lag; f < frames; f++) ac[lag] += env[f] * env[f - lag];
                ac[lag] /= frames - lag;
            }
            for (int lag = lo; lag <= hi; lag++) if (ac[lag] > 0 && (best < 0 || ac[lag] > ac[best])) best = lag;
            if (proc != null) proc(chan, 100);
            if (best < 0) return 0;
            double d = 0, a = ac[best - 1 < lo ? best : best - 1], b = ac[best + 1];
            if (best > lo && a + b - 2 * ac[best] != 0) d = 0.5 * (a - b) / (a + b - 2 * ac[best]);
            return (float)(fps * 60 / (best + d));
        }
        /// <summary>
        /// Only looks up the handle, which sets the error code; nothing is freed, unlike BASS_FX,
        /// which releases the BPM resources of the channel.
        /// </summary>
        public static void BASS_FX_BPM_Free(int chan) { Bass.Get(chan); }
    }

    [Serializable]
    public class BassWMA
    {
        [Flags] public enum WMACreateFile { BASS_SAMPLE_SOFTWARE = 0x10, BASS_STREAM_DECODE = 0x200000 }
        public static int BASS_WMA_StreamCreateFile(Bass.BassBool mem, string file, long offset, long length, WMACreateFile flags) { return Bass.Decode(file, (int)flags); }
    }

    [Serializable]
    public class BassFlac
    {
        public static int BASS_FLAC_StreamCreateFile(Bass.BassBool mem, string file, long offset, long length, Bass.StreamCreateFile flags) { return Bass.Decode(file, (int)flags); }
    }

    // CD drives are the folders in BASSCD_DRIVES (separated by the path separator, ':' on Linux).
    // The drive "letter" of drive n is n; GetDriveLetter turns it into the folder.
    [Serializable]
    public class BassCD
    {
        [Flags] public enum CDStreamCreate { BASS_SAMPLE_SOFTWARE = 0x10, BASS_STREAM_DECODE = 0x200000 }
        [StructLayout(LayoutKind.Sequential)] public struct BASS_CD_INFO { public int size; public int rwflags; }
        static readonly Dictionary<string, IntPtr> names = new Dictionary<string, IntPtr>();

        static string[] Drives() { return (Environment.GetEnvironmentVariable("BASSCD_DRIVES") ?? "").Split(new[] { Path.PathSeparator }, StringSplitOptions.RemoveEmptyEntries); }
        static string Drive(int drive) { var d = Drives(); if (drive >= 0 && drive < d.Length) { Bass.Ok(); return d[drive]; } Bass.Fail(Bass.Bass_ErrorCodes.BASS_ERROR_DEVICE); return null; }

        public static int BASS_CD_GetDriveLetter(int drive) { return Drive(drive) == null ? -1 : drive; }
        public static string GetDriveLetter(int letter) { return Drive(letter) ?? ""; }
        public static IntPtr BASS_CD_GetDriveDescription(int drive)
        {
            var d = Drive(drive); if (d == null) return IntPtr.Zero;
            string s = "CD folder " + Path.GetFileName(d.TrimEnd('/', '\\'));
            lock (names) { IntPtr p; if (!names.TryGetValue(s, out p)) names[s] = p = Marshal.StringToHGlobalAnsi(s); return p; }
        }
        // Every folder drive reads CD+G subcode (0x4000000).
        public static Bass.BassBool BASS_CD_GetInfo(int drive, ref BASS_CD_INFO info)
        {
            if (Drive(drive) == null) return Bass.BassBool.FALSE;
            info.rwflags = 0x4000000;
            return Bass.Ok();
        }
        // A .cda file holds 2448-byte frames (2352 bytes of audio, 96 of subcode). With the flag
        // 0x20000 the frames are read whole (75 a second), otherwise only their audio.
        public static int BASS_CD_StreamCreateFile(string file, CDStreamCreate flags)
        {
            if (file == null || !File.Exists(file = Bass.Native(file))) return Bass.Err(Bass.Bass_ErrorCodes.BASS_ERROR_FILEOPEN);
            var raw = File.ReadAllBytes(file); int n = raw.Length / 2448;
            if (n == 0) return Bass.Err(Bass.Bass_ErrorCodes.BASS_ERROR_FILEFORM);
            var c = new Bass.Chan { Decode = ((int)flags & 0x200000) != 0 };
            if (((int)flags & 0x20000) != 0) { c.Pcm = new byte[n * 2448]; Buffer.BlockCopy(raw, 0, c.Pcm, 0, c.Pcm.Length); c.Rate = 2448 * 75; }
            else { c.Pcm = new byte[n * 2352]; for (int i = 0; i < n; i++) Buffer.BlockCopy(raw, i * 2448, c.Pcm, i * 2352, 2352); }
            return Bass.Add(c);
        }
    }

    [Serializable]
    public class BassEnc
    {
        public enum BASS_ENCODE_STARTFLAGS { }

        // Runs the encoder named first on the command line (lame.exe -> lame) with the rest of its
        // arguments (paths made native), writes a WAV header for the PCM left on the channel to its
        // standard input, and from then on every block BASS_ChannelGetData reads from the channel.
        public static int BASS_Encode_Start(int chan, string cmdline, BASS_ENCODE_STARTFLAGS flags, object proc, int user)
        {
            // flags, proc and user are ignored, and the WAV header is always written. In BASSenc
            // the header can be left out with the BASS_ENCODE_NOHEAD flag, and a callback can
            // receive the encoder's output.
            var c = Bass.Get(chan); if (c == null) return 0;
            var args = new List<string>(); var sb = new StringBuilder(); bool q = false, any = false;
            foreach (char ch in cmdline + " ")
            {
                if (ch == '"') { q = !q; any = true; }
                else if (ch == ' ' && !q) { if (any) args.Add(sb.ToString()); sb.Clear(); any = false; }
                else { sb.Append(ch); any = true; }
            }
            if (args.Count == 0) return Bass.Err(Bass.Bass_ErrorCodes.BASS_ERROR_FILEOPEN);
            var psi = new ProcessStartInfo(Path.GetFileNameWithoutExtension(args[0].Replace('\\', '/')), string.Join(" ", args.Skip(1).Select(a => Bass.Quote(a.IndexOfAny(new[] { '/', '\\' }) < 0 ? a : Bass.Native(a)))))
            { UseShellExecute = false, RedirectStandardInput = true, RedirectStandardOutput = true, RedirectStandardError = true };
            Process p;
            try { p = Process.Start(psi); } catch (Exception) { return Bass.Err(Bass.Bass_ErrorCodes.BASS_ERROR_FILEOPEN); }
            p.OutputDataReceived += (s, e) => { }; p.ErrorDataReceived += (s, e) => { };
            p.BeginOutputReadLine(); p.BeginErrorReadLine();
            int len = (int)(c.T.Pcm.Length - c.T.Pos);
            var h = new BinaryWriter(new MemoryStream());
            h.Write(Encoding.ASCII.GetBytes("RIFF")); h.Write(36 + len); h.Write(Encoding.ASCII.GetBytes("WAVEfmt ")); h.Write(16);
            h.Write((short)1); h.Write((short)2); h.Write(44100); h.Write(176400); h.Write((short)4); h.Write((short)16);
            h.Write(Encoding.ASCII.GetBytes("data")); h.Write(len);
            p.StandardInput.BaseStream.Write(((MemoryStream)h.BaseStream).ToArray(), 0, 44);
            c.Enc = p;
            Bass.Ok();
            return chan;
        }
        public static Bass.BassBool BASS_Encode_Stop(int chan)
        {
            var c = Bass.Get(chan); if (c == null) return Bass.BassBool.FALSE;
            if (c.Enc == null) return Bass.Ok();
            var p = c.Enc; c.Enc = null;
            try { p.StandardInput.Close(); } catch (IOException) { }
            p.WaitForExit(); p.Dispose();
            return Bass.Ok();
        }
    }

    // Vorbis comments and length of an Ogg file, read by TagLibSharp.
    [Serializable]
    public class OggTag
    {
        public string Filename, Album, Artist, Comment, Genre, Title, Track, Year;
        public int TrackLength;
        public OggTag(string filename) { Filename = filename; }

        public void LoadOggTag()
        {
            try
            {
                using (var f = TagLib.File.Create(Filename))
                {
                    var x = f.GetTag(TagLib.TagTypes.Xiph) as TagLib.Ogg.XiphComment;
                    if (x != null)
                    {
                        Album = x.GetFirstField("ALBUM"); Artist = x.GetFirstField("ARTIST"); Comment = x.GetFirstField("COMMENT") ?? x.GetFirstField("DESCRIPTION");
                        Genre = x.GetFirstField("GENRE"); Title = x.GetFirstField("TITLE"); Track = x.GetFirstField("TRACKNUMBER"); Year = x.GetFirstField("DATE");
                    }
                    TrackLength = (int)Math.Round(f.Properties.Duration.TotalSeconds);
                }
            }
            catch (Exception) { TrackLength = 0; }
        }
    }
}
