// Stand-in for the OpenWire pin library and the Vcl binary data type of the DirectShow video component
// set that 009, 014 and 016 use. Pins join the components: a source pin hands what it is sent (start
// command, frame, stop command, clock tick) to every sink pin connected to it; a sink pin has at most one
// source, so connecting it again replaces the old link. ConnectionData and VclBinaryData only hold what
// the designer sets.
using System;
using System.Collections.Generic;
using System.ComponentModel;

namespace OpenWire
{
    public interface IPin
    {
    }

    [Serializable]
    public class PinConnections
    {
    }

    /// <summary>A component with pins, created by the designer inside BeginInit/EndInit.</summary>
    public abstract class PinComponent : Component, ISupportInitialize
    {
        protected PinComponent()
        {
        }

        protected PinComponent(IContainer container)
        {
            container?.Add(this);
        }

        void ISupportInitialize.BeginInit()
        {
        }

        void ISupportInitialize.EndInit()
        {
        }

        internal static Proxy.SinkPin Attach(Proxy.SinkPin pin, Action<object> receiver)
        {
            if (pin != null) pin.Receiver = receiver;
            return pin;
        }
    }
}

namespace OpenWire.Proxy
{
    public class SourcePin : IPin
    {
        internal static readonly object Links = new object();
        internal readonly List<SinkPin> Sinks = new List<SinkPin>();

        public PinConnections ConnectionData { get; set; }

        public void Connect(IPin pin)
        {
            if (pin is SinkPin sink) sink.Connect(this);
        }

        public void Disconnect()
        {
            lock (Links)
            {
                foreach (SinkPin sink in Sinks) sink.Source = null;
                Sinks.Clear();
            }
        }

        /// <summary>Hands a message to every connected sink, in the caller's thread.</summary>
        internal void Send(object message)
        {
            SinkPin[] sinks;
            lock (Links) sinks = Sinks.ToArray();
            foreach (SinkPin sink in sinks) sink.Receiver?.Invoke(message);
        }
    }

    public class SinkPin : IPin
    {
        internal SourcePin Source;
        internal Action<object> Receiver;

        public PinConnections ConnectionData { get; set; }

        public void Connect(IPin pin)
        {
            if (!(pin is SourcePin source)) return;
            lock (SourcePin.Links)
            {
                if (Source == source) return;
                Source?.Sinks.Remove(this);
                Source = source;
                source.Sinks.Add(this);
            }
        }

        public void Disconnect()
        {
            lock (SourcePin.Links)
            {
                Source?.Sinks.Remove(this);
                Source = null;
            }
        }

        internal bool IsConnected
        {
            get { lock (SourcePin.Links) return Source != null; }
        }
    }

    public class StatePin : IPin
    {
        public PinConnections ConnectionData { get; set; }
    }
}

namespace Vcl
{
    [Serializable]
    public class VclBinaryData
    {
    }
}

namespace Mitov
{
    /// <summary>Opens a stream: frame size, frame period in 100 ns units and the pixel format asked for
    /// downstream (none: 32-bit BGRA as sent).</summary>
    internal sealed class StartCommand
    {
        public readonly uint Width, Height, Period;
        public readonly VideoLab.VideoFormat? Format;

        public StartCommand(uint width, uint height, uint period, VideoLab.VideoFormat? format)
        {
            Width = width;
            Height = height;
            Period = period;
            Format = format;
        }
    }

    internal sealed class StopCommand
    {
        public static readonly StopCommand Instance = new StopCommand();
    }

    internal sealed class ClockTick
    {
        public static readonly ClockTick Instance = new ClockTick();
    }
}
