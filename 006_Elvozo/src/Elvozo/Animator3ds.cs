using System;
using System.Diagnostics;
using System.Windows.Controls;

namespace Elvozo
{
    /// <summary>
    /// Plays the keyframe animation of the file read by a Reader3ds. DoAnimate, called for each rendered frame,
    /// shows the frame that belongs to the time passed since the animation started (through Reader3ds.GetFrame):
    /// one pass from the first to the last frame takes AnimationDuration, AutoReverse plays the pass back again,
    /// and AutoRepeat starts over when the end is reached; otherwise the animation stays at its end.
    /// </summary>
    public class Animator3ds
    {
        private readonly Reader3ds _reader3ds;
        private readonly Stopwatch _clock = new Stopwatch();
        private double _startFrame;

        public Animator3ds(Reader3ds reader3ds)
        {
            _reader3ds = reader3ds;
            AnimationDuration = TimeSpan.FromSeconds(5);
        }

        public TimeSpan AnimationDuration { get; set; }

        public bool AutoRepeat { get; set; }

        public bool AutoReverse { get; set; }

        /// <summary>
        /// The frame number that was shown last.
        /// </summary>
        public double LastFrame { get; private set; }

        /// <summary>
        /// Shows the specified frame; a running animation goes on from there.
        /// </summary>
        public void GoToFrame(double frameNumber)
        {
            ShowFrame(frameNumber);
            _clock.Reset();
        }

        public void DoAnimate()
        {
            double lastFrameNumber = _reader3ds.FramesCount - 1;

            if (lastFrameNumber <= 0 || AnimationDuration <= TimeSpan.Zero)
                return;

            if (!_clock.IsRunning)
            {
                _startFrame = LastFrame;
                _clock.Start();
            }

            // Time in passes from the first to the last frame
            double passes = _startFrame / lastFrameNumber + _clock.Elapsed.TotalMilliseconds / AnimationDuration.TotalMilliseconds;
            double passesCount = AutoReverse ? 2 : 1;

            if (AutoRepeat)
                passes %= passesCount;
            else if (passes > passesCount)
                passes = passesCount;

            double frameNumber = (passes <= 1 ? passes : 2 - passes) * lastFrameNumber;

            if (frameNumber != LastFrame)
                ShowFrame(frameNumber);
        }

        private void ShowFrame(double frameNumber)
        {
            Viewport3D viewport = _reader3ds.TargetViewport;

            if (viewport == null)
                _reader3ds.GetFrame(frameNumber);
            else if (viewport is Controls.Viewport3ds)
                _reader3ds.GetFrame(frameNumber, viewport, ((Controls.Viewport3ds)viewport).CameraIndex);
            else
                _reader3ds.GetFrame(frameNumber, viewport);

            LastFrame = _reader3ds.CurrentFrameNumber;
        }
    }
}
