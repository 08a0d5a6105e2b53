// Stand-in for the DirectShow AVI writer (DSVideoLogger) and video compressor (DSVideoCompressor with
// its compression items) of the video component set used by 009, 014 and 016. Both hand the frames they
// receive to ffmpeg through FFMpegCore: the logger writes an uncompressed AVI in the pixel format of the
// stream (see ChangeFormat), the compressor encodes with the ffmpeg encoder that stands for the named
// DirectShow one (the MPEG-2 encoder: mpeg2video) and sends the encoded stream out of its output pin.
using System;
using System.Collections.Concurrent;
using System.Collections.Generic;
using System.ComponentModel;
using System.IO;
using System.Threading;
using System.Threading.Tasks;
using FFMpegCore;
using FFMpegCore.Pipes;
using OpenWire;
using OpenWire.Proxy;

namespace Mitov.VideoLab
{
    public class LoggerProgressEventArgs : EventArgs
    {
    }

    /// <summary>Writes the frames it receives to the AVI file FileName, from the start command to the stop
    /// command or Close. Progress is raised for each frame taken.</summary>
    public class DSVideoLogger : PinComponent
    {
        private SinkPin _inputPin;
        private FrameEncoder _encoder;

        public DSVideoLogger()
        {
            _inputPin = Attach(new SinkPin(), Receive);
        }

        public DSVideoLogger(IContainer container) : base(container)
        {
            _inputPin = Attach(new SinkPin(), Receive);
        }

        public event EventHandler<LoggerProgressEventArgs> Progress;

        public string FileName { get; set; } = "";
        public SinkPin InputPin { get => _inputPin; set => _inputPin = Attach(value, Receive); }
        public SinkPin AudioInputPin { get; set; }
        public SinkPin EnablePin { get; set; }
        public SinkPin FileNamePin { get; set; }
        public SinkPin TextInputPin { get; set; }
        public AudioLab.DSGraph Graph { get; set; }
        public AudioLab.DSAudioCompression AudioCompression { get; set; }
        public DSVideoCompression VideoCompression { get; set; }
        public SignalLab.Threading Threading { get; set; }

        /// <summary>Ends the file: waits until ffmpeg has written every frame sent so far.</summary>
        public void Close()
        {
            FrameEncoder encoder = Interlocked.Exchange(ref _encoder, null);
            encoder?.Finish();
        }

        private void Receive(object message)
        {
            switch (message)
            {
                case StartCommand start:
                    Close();
                    _encoder = new FrameEncoder(start, input =>
                        input.OutputToFile(FileName, true, o => o.WithCustomArgument(AviArguments(start.Format))));
                    break;
                case VideoBuffer buffer:
                    FrameEncoder encoder = _encoder;
                    if (encoder == null) return;
                    encoder.Add(buffer);
                    Progress?.Invoke(this, new LoggerProgressEventArgs());
                    break;
                case StopCommand _:
                    Close();
                    break;
            }
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing) Close();
            base.Dispose(disposing);
        }

        // Uncompressed AVI; with no format asked for, the 32-bit frames are written as they come.
        private static string AviArguments(VideoFormat? format)
        {
            string pixels;
            switch (format)
            {
                case VideoFormat.RGB24: pixels = "-pix_fmt bgr24"; break;
                case VideoFormat.RGB555: pixels = "-pix_fmt rgb555le"; break;
                // 16-bit 5-6-5 is a BI_BITFIELDS bitmap, stored bottom-up.
                case VideoFormat.RGB565: pixels = "-pix_fmt rgb565le -tag:v 0x00000003 -vf vflip"; break;
                case VideoFormat.YUY2: pixels = "-pix_fmt yuyv422"; break;
                case VideoFormat.UYVY: pixels = "-pix_fmt uyvy422"; break;
                case VideoFormat.IYUV: pixels = "-pix_fmt yuv420p -tag:v IYUV"; break;
                default: pixels = "-pix_fmt bgra"; break;
            }
            return "-c:v rawvideo " + pixels + " -f avi";
        }
    }

    public class DSVideoCompressionItem
    {
        private static readonly ConcurrentDictionary<string, bool> Present = new ConcurrentDictionary<string, bool>();

        public string Compressor { get; set; } = "";
        public int KeyFrameRate { get; set; }
        public int PFramesPerKeyFrame { get; set; }
        public uint Quality { get; set; }
        public long WindowSize { get; set; }
        public AudioLab.DSCompressionItemParams Params { get; set; }
        public Vcl.VclBinaryData InternalData { get; set; }

        /// <summary>True when the named encoder is installed here (ffmpeg with its stand-in encoder).</summary>
        public bool HasDialog
        {
            get
            {
                string encoder = Encoder;
                return encoder != null && Present.GetOrAdd(encoder, name =>
                {
                    try
                    {
                        return FFMpeg.TryGetCodec(name, out var codec) && codec.EncodingSupported;
                    }
                    catch (Exception)
                    {
                        return false;
                    }
                });
            }
        }

        /// <summary>The ffmpeg encoder that stands for the named DirectShow encoder.</summary>
        internal string Encoder =>
            Compressor != null && Compressor.IndexOf("MPEG-2", StringComparison.OrdinalIgnoreCase) >= 0 ? "mpeg2video" : null;
    }

    /// <summary>Encodes the frames it receives with its first compression item and sends the encoded
    /// stream, block by block, out of OutputPin. The stop command returns once all of it is sent.</summary>
    public class DSVideoCompressor : PinComponent
    {
        private SinkPin _inputPin;
        private FrameEncoder _encoder;

        public DSVideoCompressor()
        {
            _inputPin = Attach(new SinkPin(), Receive);
        }

        public DSVideoCompressor(IContainer container) : base(container)
        {
            _inputPin = Attach(new SinkPin(), Receive);
        }

        public List<DSVideoCompressionItem> Compressions { get; } = new List<DSVideoCompressionItem>();
        public SinkPin InputPin { get => _inputPin; set => _inputPin = Attach(value, Receive); }
        public SourcePin OutputPin { get; set; } = new SourcePin();
        public SinkPin EnablePin { get; set; }
        public AudioLab.DSGraph Graph { get; set; }
        public SignalLab.Threading Threading { get; set; }

        private void Receive(object message)
        {
            switch (message)
            {
                case StartCommand start:
                    Finish();
                    string encoder = Compressions.Count > 0 ? Compressions[0].Encoder : null;
                    if (encoder == null) return;
                    var sink = new StreamPipeSink((stream, token) => Task.Run(() => SendOut(stream))) { Format = encoder };
                    _encoder = new FrameEncoder(start, input =>
                        input.OutputToPipe(sink, o => o.WithCustomArgument("-c:v " + encoder + " -q:v 2")));
                    break;
                case VideoBuffer buffer:
                    _encoder?.Add(buffer);
                    break;
                case StopCommand _:
                    Finish();
                    OutputPin.Send(message);
                    break;
            }
        }

        private void Finish()
        {
            FrameEncoder encoder = Interlocked.Exchange(ref _encoder, null);
            encoder?.Finish();
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing) Finish();
            base.Dispose(disposing);
        }

        private void SendOut(Stream stream)
        {
            var block = new byte[65536];
            int read;
            while ((read = stream.Read(block, 0, block.Length)) > 0)
            {
                var data = new byte[read];
                Buffer.BlockCopy(block, 0, data, 0, read);
                OutputPin.Send(new SignalLab.DataBuffer(data));
            }
        }
    }

    /// <summary>One ffmpeg run fed with frames through a pipe.</summary>
    internal sealed class FrameEncoder
    {
        private readonly FramePipe _pipe;
        private readonly Task _run;

        public FrameEncoder(StartCommand start, Func<FFMpegArguments, FFMpegArgumentProcessor> output)
        {
            _pipe = new FramePipe(start);
            FFMpegArgumentProcessor processor = output(FFMpegArguments.FromPipeInput(_pipe));
            // Run away from the caller's synchronization context, so that waiting for it cannot block.
            _run = Task.Run(() => processor.ProcessAsynchronously(false));
            _run.ContinueWith(_ => _pipe.Abort());
        }

        public void Add(VideoBuffer buffer)
        {
            _pipe.Add((byte[])buffer.Data.Clone());
        }

        public void Finish()
        {
            _pipe.Complete();
            try
            {
                _run.Wait();
            }
            catch (AggregateException)
            {
            }
        }
    }

    /// <summary>The raw 32-bit BGRA frames of one stream, as ffmpeg's pipe input. At most 15 frames
    /// wait; once ffmpeg has ended, further frames are dropped.</summary>
    internal sealed class FramePipe : IPipeSource
    {
        private readonly BlockingCollection<byte[]> _frames = new BlockingCollection<byte[]>(15);
        private readonly CancellationTokenSource _ended = new CancellationTokenSource();
        private readonly string _arguments;

        public FramePipe(StartCommand start)
        {
            _arguments = "-f rawvideo -pix_fmt bgra -s " + start.Width + "x" + start.Height + " -framerate 10000000/" + start.Period;
        }

        public string GetStreamArguments() => _arguments;

        public async Task WriteAsync(Stream outputStream, CancellationToken cancellationToken)
        {
            foreach (byte[] frame in _frames.GetConsumingEnumerable(cancellationToken))
                await outputStream.WriteAsync(frame, 0, frame.Length, cancellationToken).ConfigureAwait(false);
        }

        public void Add(byte[] frame)
        {
            try
            {
                _frames.TryAdd(frame, Timeout.Infinite, _ended.Token);
            }
            catch (Exception ex) when (ex is OperationCanceledException || ex is InvalidOperationException)
            {
            }
        }

        public void Complete() => _frames.CompleteAdding();

        public void Abort() => _ended.Cancel();
    }
}
