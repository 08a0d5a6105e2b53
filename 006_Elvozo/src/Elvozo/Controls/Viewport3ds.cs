using System;
using System.ComponentModel;
using System.Diagnostics;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Markup;
using System.Windows.Media;
using System.Windows.Media.Media3D;
using Elvozo.Common;

namespace Elvozo.Controls
{
    /// <summary>
    /// Viewport3ds can be used in XAML to display a 3D scene loaded from 3ds file
    /// </summary>
    /// <example>
    /// <code source="..\Reader3ds.Examples\VB.Net\Reader3ds.Examples\DisplayScene.xaml" lang="XAML" />
    /// </example>
    [ContentProperty("Children")]
    [DefaultProperty("Source")]
    public class Viewport3ds : Viewport3D
    {
        /// <summary>
        /// Gets or sets the source Uri of the 3ds that will be displayed.
        /// The source can be a physical path or an URL.
        /// </summary>
        public Uri Source
        {
            get { return (Uri)GetValue(SourceProperty); }
            set { SetValue(SourceProperty, value); }
        }

        /// <summary>
        /// Source SourceProperty definition
        /// </summary>
        public static readonly DependencyProperty SourceProperty =
            DependencyProperty.Register("Source", typeof(Uri), typeof(Viewport3ds), new FrameworkPropertyMetadata(null, SourcedChangedCallback));

        /// <summary>
        /// Runs when Source changes. The stream is opened straight away, but reading waits until
        /// any Begin-End Init block has ended.
        /// </summary>
        private static void SourcedChangedCallback(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            var viewport3ds = (Viewport3ds)d;
            var fileUri = (Uri) e.NewValue;

            viewport3ds.SetFileStreamFromSource(fileUri);

            // This flag lets EndInit know that a Source set during initialization still has to be
            // read.
            viewport3ds._needsReload = true;
            viewport3ds.SourcePropertyChanged();
        }

        /// <summary>
        /// Gets or sets the path of the directory where the textures  will be loaded from.
        /// If TexturesPath is not set, then the textures will be searched in the directory where the 3ds file is located.
        /// </summary>
        public string TexturesPath
        {
            get { return (string)GetValue(TexturesPathProperty); }
            set { SetValue(TexturesPathProperty, value); }
        }

        /// <summary>
        /// TexturesPath DependencyProperty definition
        /// </summary>
        public static readonly DependencyProperty TexturesPathProperty =
            DependencyProperty.Register("TexturesPath", typeof(string), typeof(Viewport3ds), new FrameworkPropertyMetadata(null, RealoadChangedCallback));

        /// <summary>
        /// Shared change handler for TexturesPath. Outside initialization it rereads the whole file
        /// so textures are resolved again from the new directory.
        /// </summary>
        private static void RealoadChangedCallback(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            var viewport3ds = (Viewport3ds)d;

            if (!viewport3ds.isInitializing)
                viewport3ds.Reload3dsFile();
        }

        /// <summary>
        /// Gets or sets the index of the camera that will be used.
        /// The cameras are defined in the 3ds file and can be animated in 3ds Max, Elvozo.Reader3ds will convert this into WPF key frame animation.
        /// </summary>
        public int CameraIndex
        {
            get { return (int)GetValue(CameraIndexProperty); }
            set { SetValue(CameraIndexProperty, value); }
        }

        /// <summary>
        /// CameraIndex DependencyProperty definition
        /// </summary>
        public static readonly DependencyProperty CameraIndexProperty =
            DependencyProperty.Register("CameraIndex", typeof(int), typeof(Viewport3ds), new FrameworkPropertyMetadata(0, CameraIndexPropertyChanged), CameraIndexPropertyValidate);

        /// <summary>
        /// Before a model is loaded, or during initialization, the value is only stored. ReadFile
        /// picks up CameraIndex itself when the file is read.
        /// </summary>
        private static void CameraIndexPropertyChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            var viewport3ds = (Viewport3ds)d;

            if (viewport3ds.isInitializing)
                return;

            if (!viewport3ds._isModelLoaded)
                return;

            var cameraIndex = (int)e.NewValue;
            if (cameraIndex < 0)
                cameraIndex = 0;

            // An index past the last stored camera falls back to the first camera. With no stored
            // cameras the current Camera is left unchanged.
            if (cameraIndex < viewport3ds.reader3ds.Cameras.Count)
                viewport3ds.Camera = viewport3ds.reader3ds.Cameras[cameraIndex];
            else if (viewport3ds.reader3ds.Cameras.Count > 0)
                viewport3ds.Camera = viewport3ds.reader3ds.Cameras[0];
        }

        /// <summary>
        /// Negative indexes are rejected here, so SetValue(-1) throws instead of being clamped.
        /// </summary>
        private static bool CameraIndexPropertyValidate(object value)
        {
            return (int)value >= 0;
        }

        /// <summary>
        /// Gets or sets the frame number (from 0 to the FramesCount of read file) that will be visible.
        /// Note: that the center of the rotation will also be the last one. If the center was defined at another frame number it will not used.
        /// </summary>
        public double FrameNumber
        {
            get { return (double)GetValue(FrameNumberProperty); }
            set { SetValue(FrameNumberProperty, value); }
        }

        /// <summary>
        /// FrameNumber DependencyProperty definition
        /// </summary>
        public static readonly DependencyProperty FrameNumberProperty =
            DependencyProperty.Register("FrameNumber", typeof(double), typeof(Viewport3ds), new PropertyMetadata(0.0, FrameNumberPropertyChanged), FrameNumberPropertyValidate);

        private static void FrameNumberPropertyChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            var viewport3ds = (Viewport3ds)d;

            // The animator's own frame updates in OnCompositionTargetRendering set FrameNumber. Without this
            // guard those updates would call GoToFrame again for the frame just produced.
            if (viewport3ds._settingFromAnimatior)
                return;

            if (viewport3ds.isInitializing)
                return;

            if (!viewport3ds._isModelLoaded)
                return;

            var frameNumber = (double)e.NewValue;
            viewport3ds.reader3ds.Animator.GoToFrame(frameNumber);
        }

        /// <summary>
        /// Accepts only finite, non-negative frame numbers. NaN, infinities and negatives make
        /// SetValue throw.
        /// </summary>
        private static bool FrameNumberPropertyValidate(object value)
        {
            var dValue = (double)value;
            return !double.IsNaN(dValue) && !double.IsInfinity(dValue) && dValue >= 0;
        }

        public bool IsAnimated
        {
            get { return (bool)GetValue(IsAnimatedProperty); }
            set { SetValue(IsAnimatedProperty, value); }
        }

        /// <summary>
        /// IsAnimated DependencyProperty definition
        /// </summary>
        public static readonly DependencyProperty IsAnimatedProperty =
            DependencyProperty.Register("IsAnimated", typeof(bool), typeof(Viewport3ds), new PropertyMetadata(false, IsAnimatedPropertyChanged));

        /// <summary>
        /// Starts or stops the per-frame callback. Attach and Detach also write IsAnimated back, so
        /// the flag and the callback subscription stay in step.
        /// </summary>
        private static void IsAnimatedPropertyChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            var viewport3ds = (Viewport3ds)d;

            if (viewport3ds.isInitializing)
                return;

            if (!viewport3ds._isModelLoaded)
                return;

            var isAnimated = (bool)e.NewValue;

            if (isAnimated)
            {
                if (!viewport3ds._attachedToCompositionTargetRendering)
                    viewport3ds.AttachToCompositionTargetRendering();
            }
            else
            {
                // Stop
                if (viewport3ds._attachedToCompositionTargetRendering)
                    viewport3ds.DetachFromCompositionTargetRendering();
            }
        }

        public TimeSpan AnimationDuration
        {
            get { return (TimeSpan)GetValue(AnimationDurationProperty); }
            set { SetValue(AnimationDurationProperty, value); }
        }

        /// <summary>
        /// AnimationDuration DependencyProperty definition
        /// </summary>
        public static readonly DependencyProperty AnimationDurationProperty =
            DependencyProperty.Register("AnimationDuration", typeof(TimeSpan), typeof(Viewport3ds), new PropertyMetadata(TimeSpan.FromSeconds(5), AnimationDurationPropertyChanged));

        /// <summary>
        /// While no model is loaded, the value is not lost: Reload3dsFile copies AnimationDuration,
        /// AutoRepeat and AutoReverse to the animator after reading.
        /// </summary>
        private static void AnimationDurationPropertyChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            var viewport3ds = (Viewport3ds)d;

            if (!viewport3ds._isModelLoaded)
                return;

            var animationDuration = (TimeSpan)e.NewValue;
            viewport3ds.reader3ds.Animator.AnimationDuration = animationDuration;
        }


        public bool AutoRepeat
        {
            get { return (bool)GetValue(AutoRepeatProperty); }
            set { SetValue(AutoRepeatProperty, value); }
        }

        /// <summary>
        /// AutoRepeat DependencyProperty definition
        /// </summary>
        public static readonly DependencyProperty AutoRepeatProperty =
            DependencyProperty.Register("AutoRepeat", typeof(bool), typeof(Viewport3ds), new PropertyMetadata(false, AutoRepeatPropertyChanged));

        private static void AutoRepeatPropertyChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            var viewport3ds = (Viewport3ds)d;

            if (!viewport3ds._isModelLoaded)
                return;

            var autoRepeat = (bool)e.NewValue;
            viewport3ds.reader3ds.Animator.AutoRepeat = autoRepeat;
        }


        public bool AutoReverse
        {
            get { return (bool)GetValue(AutoReverseProperty); }
            set { SetValue(AutoReverseProperty, value); }
        }

        /// <summary>
        /// AutoReverse DependencyProperty definition
        /// </summary>
        public static readonly DependencyProperty AutoReverseProperty =
            DependencyProperty.Register("AutoReverse", typeof(bool), typeof(Viewport3ds), new PropertyMetadata(false, AutoReversePropertyChanged));

        private static void AutoReversePropertyChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            var viewport3ds = (Viewport3ds)d;

            if (!viewport3ds._isModelLoaded)
                return;

            var autoReverse = (bool)e.NewValue;
            viewport3ds.reader3ds.Animator.AutoReverse = autoReverse;
        }

        /// <summary>
        /// Gets the Reader3ds that is used to read the 3ds file.
        /// </summary>
        public Reader3ds UsedReader3ds
        {
            get { return reader3ds; }
        }


        /// <summary>
        /// BeforeReading3dsFile event is raised before the file is read. This event can be used to set some Reader3ds properties before the file is read.
        /// </summary>
        public event EventHandler BeforeReading3dsFile;

        /// <summary>
        /// AfterReading3dsFile event is raised after the file is read.
        /// </summary>
        public event EventHandler AfterReading3dsFile;
        

        /// <summary>
        /// The camera held at construction is kept so a reload can tell whether the user or the
        /// file has since replaced it.
        /// </summary>
        public Viewport3ds()
        {
            _originalCamera = Camera;
            // A single delegate instance is stored so the same object can be removed from
            // CompositionTarget.Rendering later. A new delegate would not unsubscribe the old one.
            _renderingCompositionTargetEventAction = new EventHandler(OnCompositionTargetRendering);
        }

        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private bool _isModelLoaded;
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private EventHandler _renderingCompositionTargetEventAction;

        /// <summary>
        /// Reader3ds that is used to read the 3ds file and display it.
        /// </summary>
        protected Reader3ds reader3ds = null;

        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private Camera _originalCamera;
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private Camera _freeCamera;
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private bool _attachedToCompositionTargetRendering;
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private bool _settingFromAnimatior;
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private bool _needsReload;
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private string _sourceDirectory;

        internal bool isBeginInit;

        /// <summary>
        /// True while the control is inside the Begin-End Init block.
        /// </summary>
        protected bool isInitializing;
        
        #region Source and TexturesPath

        private void SourcePropertyChanged()
        {
            if (!isInitializing && _needsReload)
            {
                Reload3dsFile();
            }
        }

        /// <summary>
        /// File stream for the 3ds file
        /// </summary>
        protected System.IO.Stream fileStream = null;

        /// <summary>
        /// Methods reads the 3ds file and displays it.
        /// The method is called automatically when Source property or TexturesPath property is changed.
        /// </summary>
        protected void Reload3dsFile()
        {
            // A null stream means Source could not be resolved, so any previously shown scene is
            // cleared.
            if (fileStream == null)
            {
                SourceNotValid();
            }
            else
            {
                if (reader3ds == null)
                {
                    // The reader is created once and reused for every reload of this control.
                    LicenseGuard2.IsProVersion = false;

                    // Later create a new Reader3ds instance that can read one 3ds file at a time
                    reader3ds = new Reader3ds();

                    // Add a default light 
                    reader3ds.AddDefaultLight = true;

                    // Use transforms defined in 3ds file.
                    reader3ds.UseModelTransforms = true;
                }

                // If something has already read the stream, then rewind it ...
                if (!fileStream.CanRead)
                {
                    // Try to read the Uri again
                    SetFileStreamFromSource(Source);
                    
                    // If the stream still cannot be read after reopening Source, the old scene is
                    // removed and nothing is read.
                    if (fileStream == null || !fileStream.CanRead)
                    {
                        SourceNotValid();
                        return;
                    }
                }

                // Reading must start at offset 0. A stream left at another position by an earlier
                // read would otherwise be parsed from the middle.
                if (fileStream.Position != 0)
                    fileStream.Seek(0, System.IO.SeekOrigin.Begin);

                // The old scene is removed before ReadFile adds the new models to this viewport.
                Children.Clear();

                if (!string.IsNullOrEmpty(TexturesPath))
                    reader3ds.TexturesPath = TexturesPath;
                else
                    reader3ds.TexturesPath = _sourceDirectory; // Otherwise we use a directory where the model was loaded from

                // BeforeReading3dsFile runs after TexturesPath is assigned, so handlers can still
                // override reader settings before the read.
                if (BeforeReading3dsFile != null)
                    BeforeReading3dsFile(this, null);

                // Now read the stream
                reader3ds.ReadFile(fileStream, this, CameraIndex);

                if (AfterReading3dsFile != null)
                    AfterReading3dsFile(this, null);

                // If camera is not set then use 
                if ((Camera == _originalCamera || Camera == _freeCamera) && reader3ds.Cameras.Count == 0 && reader3ds.RootModel3DGroup != null)
                {
                    _freeCamera = CreateFreeCamera(reader3ds.RootModel3DGroup);
                    Camera = _freeCamera;
                }

                // A FrameNumber set before loading is applied only once the animation data exists.
                if (FrameNumber != 0)
                {
                    // Goto the last frame
                    reader3ds.Animator.GoToFrame(FrameNumber);
                }

                // This must be set before AttachToCompositionTargetRendering, which returns early
                // while no model is loaded.
                _isModelLoaded = true;

                // Handle after ReadFile !!
                reader3ds.Animator.AnimationDuration = AnimationDuration;
                reader3ds.Animator.AutoRepeat        = AutoRepeat;
                reader3ds.Animator.AutoReverse       = AutoReverse;

                if (IsAnimated)
                    AttachToCompositionTargetRendering();
            }

            // Make sure that the animation is detached - Restart methods will check what needs to be done
            if (_attachedToCompositionTargetRendering && (!IsAnimated))
                DetachFromCompositionTargetRendering();

            _needsReload = false;
        }

        private void SourceNotValid()
        {
            if (Children.Count > 0)
                Children.Clear();
        }

        private void AttachToCompositionTargetRendering()
        {
            // Attaching is refused during initialization, in design mode, and for scenes with one
            // frame or fewer. In those cases IsAnimated stays as set while no callback runs.
            if (isInitializing || !_isModelLoaded)
                return;

            if (DesignerProperties.GetIsInDesignMode(this) || // Do not animate in design mode
                reader3ds.FramesCount <= 1) // Do not animate object that has only 1 frame animations
                return;


            if (!_attachedToCompositionTargetRendering)
            {
                CompositionTarget.Rendering += _renderingCompositionTargetEventAction;
                _attachedToCompositionTargetRendering = true;

                if (!IsAnimated)
                    IsAnimated = true;
            }
        }

        private void DetachFromCompositionTargetRendering()
        {
            if (isInitializing || !_isModelLoaded)
                return;

            if (_attachedToCompositionTargetRendering)
            {
                CompositionTarget.Rendering -= _renderingCompositionTargetEventAction;
                _attachedToCompositionTargetRendering = false;

                if (IsAnimated)
                    IsAnimated = false;
            }
        }

        /// <summary>
        /// OnCompositionTargetRendering method is called for each frame when IsAnimated = true
        /// </summary>
        /// <param name="sender">The sender.</param>
        /// <param name="e">The <see cref="System.EventArgs"/> instance containing the event data.</param>
        void OnCompositionTargetRendering(object sender, EventArgs e)
        {
            // Runs once per rendered frame. It advances the animator and mirrors its frame into
            // FrameNumber under the _settingFromAnimatior guard.
            if (isInitializing || !_isModelLoaded)
                return;

            _settingFromAnimatior = true;

            reader3ds.Animator.DoAnimate();
            FrameNumber = reader3ds.Animator.LastFrame;

            _settingFromAnimatior = false;
        }
        #endregion
        


        /// <summary>
        /// Creates a PerspectiveCamera (free-camera) that is set above the modelGroup and looks at the modelGroup.
        /// </summary>
        /// <param name="modelGroup">The model group.</param>
        /// <returns>Camera</returns>
        protected virtual Camera CreateFreeCamera(Model3DGroup modelGroup)
        {
            PerspectiveCamera camera = new PerspectiveCamera();

            // With no reader or no models, a default PerspectiveCamera is returned.
            if (reader3ds == null || modelGroup == null)
                return camera;


            // Move camera up enought to see the whole scene
            var center = reader3ds.Transformer.GetObjectCenter(modelGroup);
            var sizeLength = reader3ds.Transformer.GetObjectSize(modelGroup);
            // The camera stands three object sizes above the center along +Z and looks down -Z.
            // For example, with a size of 10 the camera sits 30 units away and the far plane is at
            // 100, so the whole object stays inside the view.
            var newPosition = new Point3D(center.X, center.Y, center.Z + sizeLength*3);

            camera.Position = newPosition;
            camera.LookDirection = new Vector3D(0, 0, -1);
            camera.UpDirection = new Vector3D(0, 1, 0);
            camera.FarPlaneDistance = sizeLength*10;

            return camera;
        }


        private void SetFileStreamFromSource(Uri sourceUri)
        {
            // Try to distinguish between DesignMode and Runtime
            bool isInRuntimeMode;
            if (DesignerProperties.GetIsInDesignMode(this))
                isInRuntimeMode = false;
            else
                isInRuntimeMode = true;
            
            // In design mode missing sources return null instead of throwing. This also sets
            // _sourceDirectory, which is the default texture directory.
            fileStream = StreamResolver.OpenModelStream(sourceUri, this, isInRuntimeMode, out _sourceDirectory); // Get Uri directory
        }


        /// <summary>
        /// This method must be called on the beginning Begin-End Init block.
        /// </summary>
        public override void BeginInit()
        {
            isBeginInit = true;

            base.BeginInit();

            // If this is called while the animator is setting a value, isInitializing is left
            // unchanged.
            if (!_settingFromAnimatior)
                isInitializing = true;
        }


        /// <summary>
        /// This method must be called after the Begin-End Init block.
        /// </summary>
        public override void EndInit()
        {
            if (!_settingFromAnimatior)
            {
                isInitializing = false;

                // If Source is set in XAML, then it was not possible to set isInitializing to true when Source was set.
                // This is why You must call Load here.
                if (_needsReload)
                    Reload3dsFile();
            }

            base.EndInit();

            isBeginInit = false;
        }
    }
}
