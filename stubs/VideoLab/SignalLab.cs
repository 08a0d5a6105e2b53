// Stand-in for the SignalLab part of the DirectShow video component set used by 009, 014 and 016: the
// generic filter that taps a stream of data blocks (ProcessData), and the threading settings that the
// designer gives every filter.
using System;
using System.ComponentModel;
using OpenWire;
using OpenWire.Proxy;

namespace Mitov.SignalLab
{
    /// <summary>One block of data, e.g. a piece of an encoded video stream.</summary>
    public class DataBuffer
    {
        private readonly byte[] _data;

        internal DataBuffer(byte[] data)
        {
            _data = data;
        }

        public byte[] ToArray() => (byte[])_data.Clone();
    }

    public class ProcessBlockNotifyArgs : EventArgs
    {
        public ProcessBlockNotifyArgs(DataBuffer inBuffer)
        {
            InBuffer = inBuffer;
        }

        public DataBuffer InBuffer { get; }
    }

    /// <summary>Raises ProcessData for each block that reaches its input, then passes it on.</summary>
    public class GenericFilter : PinComponent
    {
        private SinkPin _inputPin;

        public GenericFilter()
        {
            _inputPin = Attach(new SinkPin(), Receive);
        }

        public GenericFilter(IContainer container) : base(container)
        {
            _inputPin = Attach(new SinkPin(), Receive);
        }

        public event EventHandler<ProcessBlockNotifyArgs> ProcessData;

        public SinkPin InputPin { get => _inputPin; set => _inputPin = Attach(value, Receive); }
        public SourcePin OutputPin { get; set; } = new SourcePin();
        public SinkPin EnablePin { get; set; }
        public Threading Threading { get; set; }

        private void Receive(object message)
        {
            if (message is DataBuffer block) ProcessData?.Invoke(this, new ProcessBlockNotifyArgs(block));
            OutputPin.Send(message);
        }
    }

    // Designer-only settings.
    public class Threading
    {
        public ThreadingQueue Queue { get; set; }
    }

    public class ThreadingQueue
    {
        public uint Size { get; set; }
    }
}
