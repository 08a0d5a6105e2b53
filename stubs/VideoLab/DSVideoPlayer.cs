// Stand-in for the DirectShow file player (DSVideoPlayer) of the video component set used by 009. ffmpeg,
// through FFMpegCore, reads the file's size, frame rate, frame count and codec, and decodes it; the frames
// leave OutputPin in order as 32-bit BGRA, one per tick of a clock on ClockPin or, with none, at the file's
// frame rate, in the thread that called Start (its synchronization context). Stopped is raised at the end.
using System;
using System.ComponentModel;
using System.IO;
using System.Text.Json;
using System.Threading;
using System.Threading.Tasks;
using FFMpegCore;
using FFMpegCore.Pipes;
using OpenWire;
using OpenWire.Proxy;

namespace Mitov.VideoLab
{
    /// <summary>
    /// Start takes a new run number under the lock and starts a background thread that runs Play
    /// with it. Stop, Dispose and the end of a playback raise that number, so any message from an
    /// older run fails the Current check in Deliver and is dropped rather than sent. Play sends the
    /// start command, then lets ffmpeg decode into a pipe that ReadFrames reads one whole frame of
    /// width × height × 4 bytes at a time. Each frame then waits for a clock tick, or for the
    /// stopwatch to reach its due time, which grows by the frame period each frame and stands still
    /// while paused.
    /// </summary>
    public class DSVideoPlayer : PinComponent
    {
        private readonly object _sync = new object();
        private readonly AutoResetEvent _tick = new AutoResetEvent(false);
        private SinkPin _clockPin;
        private CancellationTokenSource _cancel;
        private int _run;
        private bool _playing;
        private volatile bool _paused;

        public DSVideoPlayer()
        {
            _clockPin = Attach(new SinkPin(), Clock);
        }

        public DSVideoPlayer(IContainer container) : base(container)
        {
            _clockPin = Attach(new SinkPin(), Clock);
        }

        public event EventHandler Stopped;

        public string FileName { get; set; } = "";
        public bool Enabled { get; set; } = true;
        public int Width { get; private set; }
        public int Height { get; private set; }
        /// <summary>Time of one frame in 100 ns units.</summary>
        public long FramePeriod { get; private set; }
        public long FramesCount { get; private set; }
        public string VideoFilterName { get; private set; } = "";

        public SourcePin OutputPin { get; set; } = new SourcePin();
        public SinkPin ClockPin { get => _clockPin; set => _clockPin = Attach(value, Clock); }
        public SourcePin AudioOutputPin { get; set; }
        public SourcePin RawAudioOutputPin { get; set; }
        public SourcePin RawOutputPin { get; set; }
        public SourcePin TextOutputPin { get; set; }
        public SinkPin FileNamePin { get; set; }
        public StatePin EnablePin { get; set; }
        public StatePin PausePin { get; set; }
        public StatePin ProgressPin { get; set; }
        public DSAudioPreview AudioPreview { get; set; }
        public DSVideoPreview VideoPreview { get; set; }
        public AudioLab.DSGraph Graph { get; set; }
        public AudioLab.DSPlaybackPrefill PlaybackPrefill { get; set; }
        public AudioLab.DSPlaybackRate PlaybackRate { get; set; }
        public Vcl.VclBinaryData InternalData { get; set; }

        /// <summary>Reads the video stream's size, frame period, frame count and codec.</summary>
        public void Open()
        {
            IMediaAnalysis info = FFProbe.Analyse(FileName);
            VideoStream video = info.PrimaryVideoStream ?? throw new InvalidDataException("No video stream in " + FileName);
            double rate = video.AverageFrameRate > 0 ? video.AverageFrameRate : video.RealFrameRate;
            Width = video.Width ?? 0;
            Height = video.Height ?? 0;
            FramePeriod = rate > 0 ? (long)Math.Round(10000000 / rate) : 0;
            FramesCount = (long)Math.Round(info.Duration.TotalSeconds * rate);
            foreach (FFProbeStream stream in info.Raw.Streams)
            {
                if (stream.Index == video.Index && stream.ExtensionData != null &&
                    stream.ExtensionData.TryGetValue("nb_frames", out JsonElement frames) &&
                    long.TryParse(frames.ToString(), out long count))
                    FramesCount = count;
            }
            VideoFilterName = video.CodecLongName ?? "";
        }

        public void Close()
        {
            Stop();
            Width = 0;
            Height = 0;
            FramePeriod = 0;
            FramesCount = 0;
            VideoFilterName = "";
        }

        /// <summary>Plays from the first frame; a paused playback goes on instead.</summary>
        public void Start()
        {
            lock (_sync)
            {
                _paused = false;
                if (_playing) return;
            }
            if (Width == 0) Open();
            int run;
            CancellationTokenSource cancel;
            lock (_sync)
            {
                if (_playing) return;
                _playing = true;
                run = ++_run;
                cancel = _cancel = new CancellationTokenSource();
            }
            var caller = SynchronizationContext.Current;
            var player = new Thread(() => Play(run, FileName, Width, Height, (uint)FramePeriod, caller, cancel.Token)) { IsBackground = true };
            player.Start();
        }

        /// <summary>Ends the playback; the next Start begins at the first frame.</summary>
        public void Stop()
        {
            lock (_sync)
            {
                _paused = false;
                if (!_playing) return;
                _playing = false;
                _run++;
                _cancel.Cancel();
            }
            OutputPin.Send(StopCommand.Instance);
            Stopped?.Invoke(this, EventArgs.Empty);
        }

        public void Pause() => _paused = true;

        public void Resume() => _paused = false;

        private void Clock(object message)
        {
            if (message is ClockTick) _tick.Set();
        }

        private bool Current(int run)
        {
            lock (_sync) return _playing && run == _run;
        }

        private void Play(int run, string file, int width, int height, uint period, SynchronizationContext caller, CancellationToken cancel)
        {
            try
            {
                Deliver(run, caller, new StartCommand((uint)width, (uint)height, period, null));
                var sink = new StreamPipeSink((stream, token) => Task.Run(() => ReadFrames(stream, run, width, height, period, caller))) { Format = "rawvideo" };
                FFMpegArguments.FromFileInput(file)
                    .OutputToPipe(sink, o => o.WithCustomArgument("-map 0:v:0 -c:v rawvideo -pix_fmt bgra"))
                    .CancellableThrough(cancel)
                    .ProcessSynchronously(false);
            }
            catch (Exception)
            {
                // A file ffmpeg cannot read, or a stop during decoding, ends the playback.
            }
            Deliver(run, caller, StopCommand.Instance);
            OnCaller(caller, () =>
            {
                lock (_sync)
                {
                    if (!_playing || run != _run) return;
                    _playing = false;
                    _run++;
                }
                Stopped?.Invoke(this, EventArgs.Empty);
            });
        }

        private void ReadFrames(Stream stream, int run, int width, int height, uint period, SynchronizationContext caller)
        {
            var played = new System.Diagnostics.Stopwatch();
            long due = 0;
            while (true)
            {
                var frame = new byte[width * height * 4];
                for (int got = 0, read; got < frame.Length; got += read)
                {
                    read = stream.Read(frame, got, frame.Length - got);
                    if (read == 0) return;
                }
                // The frame's turn: the next clock tick or, with no clock, its time at the file's rate.
                while (true)
                {
                    if (!Current(run)) return;
                    if (_paused)
                    {
                        played.Stop();
                        Thread.Sleep(20);
                        continue;
                    }
                    played.Start();
                    if (ClockPin != null && ClockPin.IsConnected)
                    {
                        if (_tick.WaitOne(20)) break;
                        continue;
                    }
                    long wait = due / 10000 - played.ElapsedMilliseconds;
                    if (wait <= 0) break;
                    Thread.Sleep((int)Math.Min(wait, 20));
                }
                due += period;
                Deliver(run, caller, new VideoBuffer(width, height, frame));
            }
        }

        // Hands a message on in the caller's context and waits until it has been handled there.
        private void Deliver(int run, SynchronizationContext caller, object message)
        {
            using (var done = new ManualResetEventSlim())
            {
                OnCaller(caller, () =>
                {
                    try
                    {
                        if (Current(run)) OutputPin.Send(message);
                    }
                    finally
                    {
                        done.Set();
                    }
                });
                done.Wait();
            }
        }

        private static void OnCaller(SynchronizationContext caller, Action action)
        {
            if (caller == null) action();
            else caller.Post(_ => action(), null);
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing)
            {
                lock (_sync)
                {
                    _playing = false;
                    _run++;
                    _cancel?.Cancel();
                }
            }
            base.Dispose(disposing);
        }
    }
}
