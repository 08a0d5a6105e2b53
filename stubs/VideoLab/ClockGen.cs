// Stand-in for the TimingLab clock generator of the DirectShow video component set used by 009: while
// enabled it sends Rate ticks a second out of OutputPin (a player on the other end shows one frame a tick).
using System;
using System.ComponentModel;
using System.Threading;
using OpenWire;
using OpenWire.Proxy;

namespace Mitov.TimingLab
{
    public class ClockGen : PinComponent
    {
        private readonly object _sync = new object();
        private Timer _timer;
        private bool _enabled;
        private float _rate = 10;

        public ClockGen()
        {
        }

        public ClockGen(IContainer container) : base(container)
        {
        }

        public SourcePin OutputPin { get; set; } = new SourcePin();
        public SinkPin ClockPin { get; set; }
        public StatePin EnablePin { get; set; }
        public Vcl.VclBinaryData InternalData { get; set; }

        public float Rate
        {
            get => _rate;
            set { _rate = value; Restart(); }
        }

        public bool Enabled
        {
            get => _enabled;
            set { _enabled = value; Restart(); }
        }

        public void Start() => Enabled = true;

        public void Stop() => Enabled = false;

        private void Restart()
        {
            lock (_sync)
            {
                _timer?.Dispose();
                _timer = null;
                if (!_enabled || _rate <= 0) return;
                var period = TimeSpan.FromMilliseconds(1000.0 / _rate);
                _timer = new Timer(_ => OutputPin.Send(ClockTick.Instance), null, TimeSpan.Zero, period);
            }
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing) Enabled = false;
            base.Dispose(disposing);
        }
    }
}
