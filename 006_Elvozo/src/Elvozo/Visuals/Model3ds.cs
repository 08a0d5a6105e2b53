using System;
using System.Windows;
using System.Windows.Media.Media3D;
using System.Windows.Navigation;
using System.Windows.Media;
using System.Windows.Markup;
using System.Windows.Threading;
using System.ComponentModel;
using System.IO;

using Elvozo.Common;
using Elvozo.Common.Visuals;

namespace Elvozo.Visuals
{
    ///
    /// Model3ds visual presents a BaseModel3dsVisual3D (3D Visual) that is controlled with Source dependency property and allows setting all basic 3D properties.
    /// <para>
    /// Model3ds is a simple UIElement3D object that can be directly added to a UIElement3D children collection.
    /// <para>
    /// Model3ds allows setting the position and the target size of the 3D model.
    /// <br/>
    /// The model can also be scaled proportionally to fit into a defined target size area.
    /// To enable this feature set the SizeX, SizeY and SizeZ properties so that they define the target size area that has positive values.
    /// If one of the SizeX, SizeY and SizeZ is set to zero (or less) then scaling in the specified axis will be disabled.
    /// <para>
    /// Model3ds also supports simple animation with FrameNumer property. Animation is defined in 3DS file.
    /// </para>
    /// 
    /// <example>
    /// Typical code:
    /// <code>
    /// Model3ds model3ds1 = new Model3ds();
    /// model3ds1.Source = new Uri("Object.3ds", UriKind.Relative); // cube.Source could also be set to specify an Uri to a local or remote 3DS file
    /// model3ds1.Position = new Point3D(100, 0, -50);
    /// model3ds1.SizeX = 300;
    /// model3ds1.SizeY = 300; // We do not set SizeZ property so the model will scale proportionally in all axis to fit into a box definded as: 100, 0, -50, 300, 300, 0
    /// model3ds1.AfterReading3dsFile += delegate(object sender, EventArgs e) { Console.WriteLine("3ds file loaded"); return; };
    /// myViewport3D.Children.Add(model3ds1);
    /// </code>
    /// </example>
    /// </para>
    /// </para>
    ///
    [DefaultProperty("Source")]
    public class Model3ds : BaseModel3dsVisual3D, IUriContext
    {
        /// <summary>
        /// Identifies the Source dependency property.
        /// </summary>
        public static readonly DependencyProperty SourceProperty = DependencyProperty.Register("Source", typeof(Uri), typeof(Model3ds),
                                                                                               new FrameworkPropertyMetadata((Uri)null, SourceChanged));

        /// <summary>
        ///  Identifies the TexturePath dependency property.
        /// </summary>
        public static readonly DependencyProperty TexturesPathProperty = DependencyProperty.Register("TexturesPath", typeof(string), typeof(Model3ds),
                                                                                       new FrameworkPropertyMetadata((string)null, TexturesPathChanged));

        /// <summary>
        ///  Identifies the IsReader3dsShared dependency property.
        /// </summary>
        public static readonly DependencyProperty IsReader3dsSharedProperty = DependencyProperty.Register("IsReader3dsShared", typeof(bool), typeof(Model3ds),
                                                                                                           new PropertyMetadata(true));

        /// <summary>
        ///  Identifies the IsModel3DCloned dependency property.
        /// </summary>
        public static readonly DependencyProperty IsModel3DClonedProperty = DependencyProperty.Register("IsModel3DCloned", typeof(bool), typeof(Model3ds),
                                                                                                           new PropertyMetadata(false));


        /// <summary>
        /// Identifies the ObjectName dependency property.
        /// </summary>
        public static readonly DependencyProperty ObjectNameProperty = DependencyProperty.Register("ObjectName", typeof(string), typeof (Model3ds),
                                                                                                   new PropertyMetadata(String.Empty, ObjectNameChanged));


        /// <summary>
        ///  Identifies the Position dependency property.
        /// </summary>
        public static readonly DependencyProperty PositionProperty = DependencyProperty.Register("Position", typeof(Point3D), typeof(Model3ds), 
                                                                                       new PropertyMetadata(new Point3D(0, 0, 0), TargetSizeChanged));

        /// <summary>
        /// Identifies the PositionType dependency property.
        /// </summary>
        public static readonly DependencyProperty PositionTypeProperty = DependencyProperty.Register("PositionType", typeof(VisualPositionType), typeof(Model3ds),
                                                                                                new PropertyMetadata(VisualPositionType.Center, TargetSizeChanged));

        /// <summary>
        ///  Identifies the SizeX dependency property.
        /// </summary>
        public static readonly DependencyProperty SizeXProperty = DependencyProperty.Register("SizeX", typeof(double), typeof(Model3ds), 
                                                                                           new PropertyMetadata(-1.0, TargetSizeChanged));

        /// <summary>
        ///  Identifies the SizeY dependency property.
        /// </summary>
        public static readonly DependencyProperty SizeYProperty = DependencyProperty.Register("SizeY", typeof(double), typeof(Model3ds), 
                                                                                           new PropertyMetadata(-1.0, TargetSizeChanged));

        /// <summary>
        ///  Identifies the SizeZ dependency property.
        /// </summary>
        public static readonly DependencyProperty SizeZProperty = DependencyProperty.Register("SizeZ", typeof(double), typeof(Model3ds), 
                                                                                           new PropertyMetadata(-1.0, TargetSizeChanged));

        /// <summary>
        ///  Identifies the PreserveScaleAspectRatio dependency property.
        /// </summary>
        public static readonly DependencyProperty PreserveScaleAspectRatioProperty = DependencyProperty.Register("PreserveScaleAspectRatio", typeof(bool), typeof(Model3ds), 
                                                                                       new PropertyMetadata(true, TargetSizeChanged));

        /// <summary>
        ///  Identifies the FrameNumber dependency property.
        /// </summary>
        public static readonly DependencyProperty FrameNumberProperty = DependencyProperty.Register("FrameNumber", typeof(double), typeof(Model3ds),
                                                                                                     new PropertyMetadata(0.0, FrameNumberChanged),
                                                                                                     IsFrameNumberValid);



        /// <summary>
        /// Builds the transform chain once; the same modelTransformGroup instance is later assigned
        /// to every result group, so changing Position or Size only updates modelTranslate and
        /// modelScale and never rebuilds the model. Translate is added before scale, so the model
        /// is first moved to Position and then scaled around Position.
        /// </summary>
        public Model3ds()
        {
            modelTranslate = new TranslateTransform3D();
            modelScale     = new ScaleTransform3D();

            modelTransformGroup = new Transform3DGroup();
            modelTransformGroup.Children.Add(modelTranslate);
            modelTransformGroup.Children.Add(modelScale);

            _is3dFileRead = false;
            _sourceModelIsNotReadYet = true;

            // The handler is stored once so the identical delegate can be detached from the
            // previous Reader3ds in ReadCompleteFile; a fresh method group each time would be a
            // different instance.
            _readingCompletedHandler = Reader3ds_ReadingComplete;
        }

        /// <summary>
        /// UsedReader3ds property holds Reader3ds object used for reading 3DS file.
        /// </summary>
        public Reader3ds UsedReader3ds
        {
            get { return _usedReader3ds; }
            protected set { _usedReader3ds = value; }
        }

        /// <summary>
        /// Source property specifies the Uri to a (remote) 3DS file.
        /// </summary>
        public Uri Source
        {
            get { return (Uri)GetValue(SourceProperty); }
            set { SetValue(SourceProperty, value); }
        }

        private static void SourceChanged(DependencyObject obj, DependencyPropertyChangedEventArgs e)
        {
            Model3ds model3ds = (Model3ds)obj;

            // The stream is opened before the flag is set, so the following refresh reads from the
            // new stream. When Source is null the stream becomes null and RefreshGeometry clears
            // the model.
            Uri newUri = (Uri)e.NewValue;
            model3ds.LoadFileStream(newUri);
            model3ds._sourceModelIsNotReadYet = true;
            model3ds._is3dFileRead = false;

            model3ds.UpdateContentIfNotInizializing();
        }



        /// <summary>
        /// TexturesPath property specifies the path to textures specified in the 3DS file.
        /// This Uri can also represent a remote path to an HTTP, FTP, ... server.
        /// </summary>
        public string TexturesPath
        {
            get { return (string)GetValue(TexturesPathProperty); }
            set { SetValue(TexturesPathProperty, value); }
        }

        private static void TexturesPathChanged(DependencyObject obj, DependencyPropertyChangedEventArgs e)
        {
            Model3ds model3ds = (Model3ds)obj;
            // During initialization the reload is skipped; the texture path is applied when the
            // file is first read, because ReadCompleteFile copies TexturesPath into the reader.
            if (!model3ds.isInitializing)
                model3ds.Reload();
        }


        /// <summary>
        /// Gets or sets the IsReader3dsShared indicatin whether the Reader3ds object is shared between all Model3ds objects with the same Source or each object has its own instance of Reader3ds.
        /// </summary>
        /// <remarks>
        /// The Source 3DS files are internally readed with Reader3ds object. If there are multiple (clones of) Model3ds object witht he same Source value then the Reader3ds object can also be shared.
        /// However, each copy can than contain other Position, Target, and Size values.
        /// </remarks>
        public bool IsReader3dsShared
        {
            get { return (bool)GetValue(IsReader3dsSharedProperty); }
            set { SetValue(IsReader3dsSharedProperty, value); }
        }

        /// <summary>
        /// Gets or sets the IsModel3DCloned indicating whether the Model3D object is cloned and not shared.
        /// </summary>
        public bool IsModel3DCloned
        {
            get { return (bool)GetValue(IsModel3DClonedProperty); }
            set { SetValue(IsModel3DClonedProperty, value); }
        }


        /// <summary>
        /// Gets or sets the ObjectName.
        /// If the 3DS file contains multiple objects (meshes) then only the mesh defined with ObjectName property will be visualized.
        /// </summary>
        public string ObjectName
        {
            get { return (string)GetValue(ObjectNameProperty); }
            set { SetValue(ObjectNameProperty, value); }
        }

        private static void ObjectNameChanged(DependencyObject obj, DependencyPropertyChangedEventArgs e)
        {
            var model3dsVisual = (Model3ds)obj;
            model3dsVisual.UpdateTargetAndSize();
        }


        /// <summary>
        /// Gets or sets the Position of the 3DS model.
        /// <para>
        /// The position is the point to which the model is translated after it was scaled with SizeX, SizeY and SizeZ.
        /// </para>
        /// The default Position is set to 0, 0, 0.
        /// </summary>
        public Point3D Position
        {
            get { return (Point3D)GetValue(PositionProperty); }
            set { SetValue(PositionProperty, value); }
        }

        private static void TargetSizeChanged(DependencyObject obj, DependencyPropertyChangedEventArgs e)
        {
            var model3dsVisual = (Model3ds)obj;
            model3dsVisual.OnTargetPositionSizeChanged();
        }

        /// <summary>
        /// Gets or sets the PositionType that defined how the Position property will be interpreted.
        /// </summary>
        public VisualPositionType PositionType
        {
            get { return (VisualPositionType)GetValue(PositionTypeProperty); }
            set { SetValue(PositionTypeProperty, value); }
        }


        /// <summary>
        /// Specifies the target object size along the X axis. if SizeX is set to zero or less then no scaling for this axis will be performed.
        /// </summary>
        public double SizeX
        {
            get { return (double)GetValue(SizeXProperty); }
            set { SetValue(SizeXProperty, value); }
        }

        /// <summary>
        /// Specifies the target object size along the Y axis. if SizeY is set to zero or less then no scaling for this axis will be performed.
        /// </summary>
        public double SizeY
        {
            get { return (double)GetValue(SizeYProperty); }
            set { SetValue(SizeYProperty, value); }
        }

        /// <summary>
        /// Specifies the target object size along the Z axis. if SizeZ is set to zero or less then no scaling for this axis will be performed.
        /// </summary>
        public double SizeZ
        {
            get { return (double)GetValue(SizeZProperty); }
            set { SetValue(SizeZProperty, value); }
        }

        /// <summary>
        /// Specifies whether the model will be scaled preserving its aspect ratio.
        /// Default value is true.
        /// </summary>
        public bool PreserveScaleAspectRatio
        {
            get { return (bool)GetValue(PreserveScaleAspectRatioProperty); }
            set { SetValue(PreserveScaleAspectRatioProperty, value); }
        }



        /// <summary>
        /// Gets or sets the FrameNumber property.
        /// <para>
        /// If we read a 3DS file that contains keyframes data then the FrameNumber property controls the frame number that should be displayed.
        /// </para>
        /// The default value is 0.0.
        /// </summary>
        public double FrameNumber
        {
            get { return (double)GetValue(FrameNumberProperty); }
            set { SetValue(FrameNumberProperty, value); }
        }

        private static void FrameNumberChanged(DependencyObject obj, DependencyPropertyChangedEventArgs e)
        {
            Model3ds model3ds = (Model3ds)obj;

            // Before the file is read there is no reader to sample, so frame changes are kept as
            // values only and applied by RefreshGeometry later.
            if (!model3ds.isInitializing && model3ds._is3dFileRead)
            {
                model3ds.RefreshFrameContent();
                model3ds.UpdateTargetAndSize();
            }
        }

        /// <summary>
        /// Rejects NaN, infinity and negative frames, so FrameNumber is always a finite value of at
        /// least zero; for example, setting -1 throws instead of reaching GetFrame.
        /// </summary>
        private static bool IsFrameNumberValid(object value)
        {
            double frame = (double)value;

            if (Double.IsNaN(frame) || Double.IsInfinity(frame) || frame < 0)
                return false;

            return true;
        }


        public event EventHandler BeforeReading3dsFile;

        public event EventHandler AfterReading3dsFile;


        Uri IUriContext.BaseUri
        {
            get { return (Uri)GetValue(BaseUriHelper.BaseUriProperty); }
            set { SetValue(BaseUriHelper.BaseUriProperty, value); }
        }


        /// <summary>
        /// Reload methods reloads the 3DS file specified in the Source property.
        /// </summary>
        public void Reload()
        {
            if (Source != null)
            {
                // Reload always opens the stream with relative Uris allowed, unlike
                // LoadFileStream, which turns them off in design mode.
                this._source3dsStream = StreamResolver.OpenModelStream(Source, this, true, out this._source3dsPath);

                if (this._source3dsStream != null)
                {
                    // forceReload makes the file be read again even when a shared cached reader
                    // already holds it, so other copies that share the reader also receive the new
                    // content.
                    ReadCompleteFile(forceReload: true);
                    RefreshGeometry();
                }
            }
            else
            {
                this._source3dsStream = null;
            }
        }

        protected override void RefreshGeometry()
        {
            if (this._source3dsStream != null)
            {
                // With forceReload false this only reads when the Source changed since the last
                // read; otherwise the existing reader and root group are reused.
                ReadCompleteFile(forceReload: false);
                RefreshFrameContent();
                UpdateTargetAndSize();
            }
            else
            {
                SetModel(null);
            }
        }

        protected override void UpdateContentIfNotInizializing()
        {
            if (this.isInitializing)
                return;

            RefreshGeometry();
        }


        private void RefreshFrameContent()
        {
            if (!this._is3dFileRead)
                return;

            // GetFrame is called only when the requested frame differs from the frame the reader
            // last produced, which avoids resampling the same frame on every refresh.
            if (UsedReader3ds.CurrentFrameNumber != FrameNumber)
            {
                this._currentRootModel3DGroup = UsedReader3ds.GetFrame(FrameNumber);
            }
        }

        private void UpdateTargetAndSize()
        {
            // Load model
            Model3D loadedModel = null;

            if (!this._is3dFileRead)
                return;

            // With an empty ObjectName the whole current frame is shown; with a name that is not
            // found, or whose object is not a Model3D, nothing is shown.
            if (string.IsNullOrEmpty(ObjectName))
            {
                loadedModel = _currentRootModel3DGroup;
            }
            else
            {
                object loadedObject;
                if (UsedReader3ds.NamedObjects.TryGetValue(ObjectName, out loadedObject))
                {
                    loadedModel = loadedObject as Model3D;
                }
                else
                {
                    // Set model to null => nothing will be visible
                    loadedModel = null;
                }
            }

            if (loadedModel != null)
            {
                // Bounds are taken from the selected object before any transform is applied, so
                // fitting and positioning use only that object's own extent and not the whole
                // file's.
                this._sourceModelBounds = loadedModel.Bounds;

                UpdateTransforms(loadedModel);

                Model3D resultModel;
                // Without cloning, copies that share a reader also share the same Model3D
                // instance, and each copy wraps it in its own group with its own transform.
                if (IsModel3DCloned)
                    resultModel = loadedModel.Clone();
                else
                    resultModel = loadedModel;

                // The loaded model is wrapped in a new group so the transform is set on the
                // wrapper; the shared loaded model's own Transform is never changed.
                Model3DGroup resultModelGroup = new Model3DGroup();
                resultModelGroup.Children.Add(resultModel);
                resultModelGroup.Transform = modelTransformGroup;

                SetModel(resultModelGroup);
            }
            else
            {
                SetModel(null);
            }
        }

        private void ReadCompleteFile(bool forceReload)
        {
            if (this._sourceModelIsNotReadYet || forceReload)
            {
                // Load resources content file if needed and use it
                if (IsReader3dsShared)
                {
                    UsedReader3ds = ReaderCache.Instance.GetReader(Source);

                    bool isNewReader = false;
                    if (UsedReader3ds == null)
                    {
                        UsedReader3ds = new Reader3ds();
                        isNewReader = true;
                    }

                    // Before subscribing, the handler is removed from the reader used previously,
                    // so a copy never listens to two readers and never gets the event twice.
                    if (this._usedReader3dsWithAttachedEvents != null)
                        this._usedReader3dsWithAttachedEvents.ReadingComplete -= _readingCompletedHandler;

                    UsedReader3ds.ReadingComplete += this._readingCompletedHandler;
                    this._usedReader3dsWithAttachedEvents = UsedReader3ds;

                    // A reader taken from the cache is reused without being read again unless a
                    // reload is forced; only a newly created reader parses the stream here.
                    if (isNewReader || forceReload)
                    {
                        // The stream may have been closed after an earlier read. It is reopened
                        // here, and if it still cannot be read the method returns before
                        // _is3dFileRead is set.
                        if (!this._source3dsStream.CanRead)
                        {
                            LoadFileStream(Source);
                            if (this._source3dsStream == null || !this._source3dsStream.CanRead)
                            {
                                return;
                            }
                        }


                        if (!string.IsNullOrEmpty(TexturesPath))
                            UsedReader3ds.TexturesPath = TexturesPath;
                        else
                            UsedReader3ds.TexturesPath = this._source3dsPath;

                        // A shared or reused stream may already have been read to its end, so it
                        // is rewound before parsing.
                        if (this._source3dsStream.Position != 0)
                            this._source3dsStream.Seek(0L, SeekOrigin.Begin);


                        if (BeforeReading3dsFile != null)
                            BeforeReading3dsFile(this, null);

                        // This flag makes Reader3ds_ReadingComplete ignore the ReadingComplete
                        // that ReadFile raises, since the caller refreshes the frame and bounds
                        // itself right after reading. The finally block clears it even if ReadFile
                        // throws.
                        this._loadingNewContent = true;

                        try
                        {
                            UsedReader3ds.ReadFile(this._source3dsStream);
                        }
                        finally
                        {
                            this._loadingNewContent = false;
                        }

                        if (AfterReading3dsFile != null)
                            AfterReading3dsFile(this, null);
                    }

                    // Only a newly created reader is cached, and it is stored after it has been
                    // read so that other copies never get an empty reader from the cache.
                    if (isNewReader)
                        ReaderCache.Instance.AddReader(Source, UsedReader3ds);
                }
                else
                {
                    // A reader that is not shared is reused and only reads the stream again; it is
                    // not attached to ReadingComplete events.
                    if (UsedReader3ds == null)
                        UsedReader3ds = new Reader3ds();

                    if (!string.IsNullOrEmpty(TexturesPath))
                        UsedReader3ds.TexturesPath = TexturesPath;
                    else
                        UsedReader3ds.TexturesPath = this._source3dsPath;

                    UsedReader3ds.ReadFile(this._source3dsStream);
                }

                this._currentRootModel3DGroup = UsedReader3ds.RootModel3DGroup;
            }

            // This is also reached when the read was skipped because the Source had not changed,
            // which keeps the flags set for later refreshes.
            this._is3dFileRead = true;
            this._sourceModelIsNotReadYet = false;
        }

        private void LoadFileStream(Uri uri)
        {
            bool canRelativeUriBeUsed;
            // In the designer relative Uris are refused and a pack Uri has to be given.
            if (DesignerProperties.GetIsInDesignMode(this))
                canRelativeUriBeUsed = false; // In design mode we need Pack Uri: pack://application:,,/xxx.3ds
            else
                canRelativeUriBeUsed = true;

            this._source3dsStream = StreamResolver.OpenModelStream(uri, this, canRelativeUriBeUsed, out this._source3dsPath);
        }

        void Reader3ds_ReadingComplete(object sender, EventArgs e)
        {
            // Handles ReadingComplete raised by the reader outside this copy's own ReadFile call,
            // for example when another copy sharing the reader reloads it.
            if (this._loadingNewContent)
                return; // When we are still loading new content, we can ignore this aggregated event

            this._currentRootModel3DGroup = UsedReader3ds.RootModel3DGroup;
            UpdateTargetAndSize();
        }


        private void OnTargetPositionSizeChanged() // called from DependencyPropertyChanged
        {
            // Content is the model already set, but UpdateTransforms only uses the saved
            // _sourceModelBounds, so a change of position or size does not recalculate the bounds.
            if (this._is3dFileRead && Content != null)
                UpdateTransforms(Content);
        }

        /// <summary>
        /// SetModelTranslate method sets the modelTranslate transform so that it corresponds to the Position and PositionType properties.
        /// </summary>
        protected virtual void SetModelTranslate()
        {
            // The model's bounds center is moved onto Position. For example, bounds X from 10 to
            // 30 give a center of 20, so Position.X of 100 gives OffsetX 80.
            var actualBoundsCenter = GetBoundsCenter(this._sourceModelBounds);
            double translateX = Position.X - actualBoundsCenter.X;
            double translateZ = Position.Z - actualBoundsCenter.Z;

            double translateY;
            // With BottomCenter the lowest Y of the bounds (bounds.Y) is placed at Position.Y,
            // while X and Z are still centered.
            if (PositionType == VisualPositionType.BottomCenter)
                translateY = Position.Y - this._sourceModelBounds.Y; // move bottom to Target pos
            else
                translateY = Position.Y - actualBoundsCenter.Y; // Move center (center of X, Y and Z) to Target pos


            // A value is written only when it changes, which avoids change notifications on the
            // shared transform when the value is the same.
            if (modelTranslate.OffsetX != translateX)
                modelTranslate.OffsetX = translateX;

            if (modelTranslate.OffsetY != translateY)
                modelTranslate.OffsetY = translateY;

            if (modelTranslate.OffsetZ != translateZ)
                modelTranslate.OffsetZ = translateZ;
        }

        /// <summary>
        /// SetModelScale method sets the modelScale transform so that it corresponds to the SizeX, SizeY and SizeZ and PreserveScaleAspectRatio properties.
        /// </summary>
        protected virtual void SetModelScale()
        {
            // With empty bounds the scale is left unchanged, since there is no size to divide by.
            if (!this._sourceModelBounds.IsEmpty)
            {
                // Sizes of zero or less count as not defined, so no scaling is performed on
                // that axis.
                bool isSizeXNotDefined = SizeX <= 0;
                bool isSizeYNotDefined = SizeY <= 0;
                bool isSizeZNotDefined = SizeZ <= 0;

                if (isSizeXNotDefined && isSizeYNotDefined && isSizeZNotDefined)
                {
                    // No scaling is defined
                    if (modelScale.ScaleX != 1)
                        modelScale.ScaleX = 1;

                    if (modelScale.ScaleY != 1)
                        modelScale.ScaleY = 1;

                    if (modelScale.ScaleZ != 1)
                        modelScale.ScaleZ = 1;
                }
                else
                {
                    // At least one of the Size properties are defined
                    double minScale = double.MaxValue;

                    double scaleX;
                    if (!isSizeXNotDefined)
                    {
                        // A model that is flat on this axis (size zero) makes this division
                        // produce infinity or NaN.
                        scaleX = SizeX / this._sourceModelBounds.SizeX;
                        minScale = Math.Min(minScale, scaleX);
                    }
                    else
                        scaleX = -1;

                    double scaleY;
                    if (!isSizeYNotDefined)
                    {
                        scaleY = SizeY / this._sourceModelBounds.SizeY;
                        minScale = Math.Min(minScale, scaleY);
                    }
                    else
                        scaleY = -1;

                    double scaleZ;
                    if (!isSizeZNotDefined)
                    {
                        scaleZ = SizeZ / this._sourceModelBounds.SizeZ;
                        minScale = Math.Min(minScale, scaleZ);
                    }
                    else
                        scaleZ = -1;

                    if (PreserveScaleAspectRatio)
                    {
                        // Undefined axes keep their -1 placeholder, but that value has no effect
                        // here because minScale only ever takes values from defined axes.
                        scaleZ = scaleY = scaleX = minScale;
                    }
                    else
                    {
                        if (isSizeXNotDefined)
                            scaleX = 1;

                        if (isSizeYNotDefined)
                            scaleY = 1;

                        if (isSizeZNotDefined)
                            scaleZ = 1;
                    }

                    if (modelScale.ScaleX != scaleX)
                        modelScale.ScaleX = scaleX;

                    if (modelScale.ScaleY != scaleY)
                        modelScale.ScaleY = scaleY;

                    if (modelScale.ScaleZ != scaleZ)
                        modelScale.ScaleZ = scaleZ;


                    // Move scaling center to target point
                    if (modelScale.CenterX != Position.X)
                        modelScale.CenterX = Position.X;
                    if (modelScale.CenterY != Position.Y)
                        modelScale.CenterY = Position.Y;
                    if (modelScale.CenterZ != Position.Z)
                        modelScale.CenterZ = Position.Z;
                }
            }
        }


        private void UpdateTransforms(Model3D loadedModel)
        {
            if (loadedModel == null)
                return;

            // Set these two methods in separate methods so they can be overridden by subclasses
            SetModelTranslate();
            SetModelScale();
        }

        private Point3D GetBoundsCenter(Rect3D bounds)
        {
            var center = new Point3D()
            {
                X = (bounds.X + bounds.SizeX / 2),
                Y = (bounds.Y + bounds.SizeY / 2),
                Z = (bounds.Z + bounds.SizeZ / 2)
            };

            return center;
        }

#region Private fields

        private bool _sourceModelIsNotReadYet;

        private Stream _source3dsStream;
        private bool _is3dFileRead;
        private string _source3dsPath;

        // Rect3D that encloses the complete 3DS model
        private Rect3D _sourceModelBounds;

        private Model3DGroup _currentRootModel3DGroup;


        protected Transform3DGroup modelTransformGroup;
        protected TranslateTransform3D modelTranslate;
        protected ScaleTransform3D modelScale;


        private Reader3ds _usedReader3ds;
        private Reader3ds _usedReader3dsWithAttachedEvents;


        private EventHandler _readingCompletedHandler; // Cached delegate so that the same instance is attached to and detached from the Reader3ds
        /// <summary>
        /// This is true only while this copy itself calls ReadFile.
        /// </summary>
        private bool _loadingNewContent; // this property is used to know why UpdateTargetAndSize method was call from readingComplete event handlees (new Stream is used or change of frame number)

#endregion
    }
}
