// Stand-in for DirectShow.NET (DShowNET) and the DirectShow filter graph with its CD+G filter.
// Plain: the graph renders nothing; it only keeps a clock (position and duration) for the file it renders.
using System;
using System.Diagnostics;
using System.Globalization;
using System.IO;

namespace DShowNET
{
    public interface IBaseFilter { }
    public interface IMediaSeeking { }
    public interface IGraphBuilder
    {
        int RenderFile(string file, string playList);
        int FindFilterByName(string name, out IBaseFilter filter);
        int RemoveFilter(IBaseFilter filter);
    }
    public interface IMediaControl { int Run(); int Pause(); int StopWhenReady(); }
    public interface IMediaEventEx { int SetNotifyWindow(IntPtr hwnd, int msg, IntPtr instanceData); }
    public interface IMediaPosition
    {
        int get_Duration(out double length);
        int get_CurrentPosition(out double time);
        int put_CurrentPosition(double time);
    }
    public interface IVideoWindow
    {
        int put_Owner(IntPtr owner);
        int put_WindowStyle(int style);
        int put_Visible(int visible);
        int get_Visible(out int visible);
        int SetWindowPosition(int left, int top, int width, int height);
    }
    public interface IBasicVideo2 { int GetVideoSize(out int width, out int height); }
    public interface IVideoFrameStep { int CanStep(int multiple, object stepObject); }
    public interface IBasicAudio { int put_Volume(int volume); int get_Volume(out int volume); }

    /// <summary>The filter graph: RenderFile reads the clip's length; Run, Pause and seeks drive a clock.</summary>
    public class FilterGraph : IGraphBuilder, IMediaControl, IMediaEventEx, IMediaSeeking, IMediaPosition,
        IVideoWindow, IBasicVideo2, IVideoFrameStep, IBasicAudio
    {
        const int S_OK = 0, S_FALSE = 1;
        const int E_FAIL = unchecked((int)0x80004005), E_FILE_NOT_FOUND = unchecked((int)0x80070002);
        const int VFW_E_NOT_FOUND = unchecked((int)0x80040216);
        readonly Stopwatch clock = new Stopwatch();
        double duration, start;
        int volume, visible = -1, width, height;

        public int RenderFile(string file, string playList)
        {
            if (!File.Exists(file)) return E_FILE_NOT_FOUND;
            string ext = Path.GetExtension(file).ToLowerInvariant();
            long bytes = new FileInfo(file).Length;
            width = 300; height = 216;                                    // the CD+G screen
            if (ext == ".cdg") duration = bytes / 7200.0;                 // 96 bytes of subcode per sector, 75 sectors/s
            else if (ext == ".bin") duration = bytes / 2448 / 75.0;       // 2448-byte raw blocks, one per sector
            else Probe(file);
            return duration > 0 ? S_OK : E_FAIL;
        }

        // Other clips: duration and picture size from ffprobe.
        void Probe(string file)
        {
            var psi = new ProcessStartInfo("ffprobe", "-v error -show_entries format=duration:stream=width,height -of default=nw=1 \"" + file + "\"")
            { UseShellExecute = false, RedirectStandardOutput = true };
            width = height = 0;
            using (var p = Process.Start(psi))
            {
                string line;
                while ((line = p.StandardOutput.ReadLine()) != null)
                {
                    string[] kv = line.Split('=');
                    double v;
                    if (kv.Length != 2 || !double.TryParse(kv[1], NumberStyles.Float, CultureInfo.InvariantCulture, out v)) continue;
                    if (kv[0] == "duration") duration = v;
                    else if (kv[0] == "width") width = (int)v;
                    else if (kv[0] == "height") height = (int)v;
                }
                p.WaitForExit();
            }
        }

        /// <summary>
        /// No filter is ever found, since this graph holds none; DirectShow returns the graph's
        /// filter of that name when there is one.
        /// </summary>
        public int FindFilterByName(string name, out IBaseFilter filter) { filter = null; return VFW_E_NOT_FOUND; }
        public int RemoveFilter(IBaseFilter filter) { return S_OK; }

        public int Run() { clock.Start(); return S_OK; }
        public int Pause() { clock.Stop(); return S_OK; }
        public int StopWhenReady() { clock.Stop(); return S_OK; }
        /// <summary>
        /// No event is ever posted, so the end of a clip is never signalled, unlike DirectShow,
        /// which posts EC_COMPLETE to this window.
        /// </summary>
        public int SetNotifyWindow(IntPtr hwnd, int msg, IntPtr instanceData) { return S_OK; }

        public int get_Duration(out double length) { length = duration; return S_OK; }
        public int get_CurrentPosition(out double time)
        {
            time = Math.Min(duration, start + clock.Elapsed.TotalSeconds);
            return S_OK;
        }
        public int put_CurrentPosition(double time)
        {
            start = Math.Max(0, Math.Min(duration, time));
            if (clock.IsRunning) clock.Restart(); else clock.Reset();
            return S_OK;
        }

        /// <summary>
        /// put_Owner, put_WindowStyle and SetWindowPosition only return S_OK, and no video window
        /// exists, unlike DirectShow's video renderer.
        /// </summary>
        public int put_Owner(IntPtr owner) { return S_OK; }
        public int put_WindowStyle(int style) { return S_OK; }
        public int put_Visible(int visible) { this.visible = visible; return S_OK; }
        public int get_Visible(out int visible) { visible = this.visible; return S_OK; }
        public int SetWindowPosition(int left, int top, int width, int height) { return S_OK; }
        public int GetVideoSize(out int width, out int height) { width = this.width; height = this.height; return S_OK; }
        /// <summary>
        /// Stepping is always reported as unsupported (S_FALSE); DirectShow gives S_OK when the
        /// rendered stream can step.
        /// </summary>
        public int CanStep(int multiple, object stepObject) { return S_FALSE; }
        public int put_Volume(int volume) { this.volume = volume; return S_OK; }
        public int get_Volume(out int volume) { volume = this.volume; return S_OK; }
    }
}
