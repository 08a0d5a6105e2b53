/*
 * Parses binary 3ds scene files into WPF 3D objects: meshes become GeometryModel3D instances
 * inside Model3DGroup trees, and the file's materials, cameras, lights and keyframe tracks become
 * WPF materials, cameras, lights and per-frame transforms. ReadStream runs a flat chunk loop
 * through ReadChunk, which fills shared per-read state (_meshChunk, _meshNodes, _materials,
 * _cameras, _lights and the animation dictionary) with help from the light, material, texture,
 * face group and keyframer readers. After the loop, mesh geometry is re-indexed for the chosen
 * shading, often as background work items, and parent links are resolved. GetFrame then builds the
 * scene for a frame, either baking transforms into vertex positions or setting them on models. The
 * ReadFile overloads, the Source dependency property and BeginInit/EndInit all lead into
 * ReadStream, and GetFrame, GetCameraForFrame and GetXaml rely on the state a read has left
 * behind.
 */
using System;
using System.Collections.Generic;
using System.Text;
using System.Windows.Media.Media3D;
using System.Windows.Media;
using System.Windows;
using System.IO;
using System.Windows.Controls;
using System.Windows.Media.Imaging;
using System.ComponentModel;
using System.Threading;
using File3ds = Elvozo.File3ds;
using System.Diagnostics;
using Elvozo.Common;
using Elvozo.Common.Reader3ds;
using Ab.Common.Licensing;

namespace Elvozo
{
    /// <summary>
    /// Holds reader options as plain fields next to the state of the most recent read. Every read
    /// resets and then mutates the same fields, so one instance reads one file at a time, and
    /// NamedObjects, Materials, Cameras and Lights describe only the last file read.
    /// </summary>
    public class Reader3ds : DependencyObject, ISupportInitialize
    {
        #region Fields
        /// <summary>
        /// Maps names to the WPF objects created for them: models, groups, cameras, lights and
        /// cloned instance nodes. It is filled through AddNamesObject and searched by reference in
        /// GetObjectName and GetCameraForFrame to recover an object's name.
        /// </summary>
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private Dictionary<string, object> _namedObjects;

        // key is the name of the object
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private Dictionary<string, MeshNode> _meshNodes;

        /// <summary>
        /// Node that every mesh sub-chunk writes into: vertices, faces, mapping, smoothing, matrix
        /// and face groups. ReadChunk replaces it at each named-object chunk, after first
        /// scheduling geometry extraction for the node it held.
        /// </summary>
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private MeshNode _meshChunk; // current mesh      
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private List<Camera> _cameras;
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private List<Light> _lights;
        /// <summary>
        /// WPF materials keyed by 3ds material name. They are stored when a material chunk ends and
        /// looked up by ReadFaceGroup, so a face group that names a material not yet read fails the
        /// lookup.
        /// </summary>
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private Dictionary<string, Material> _materials;
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private List<string> _extractedMaterials;
        /// <summary>
        /// Names of materials marked two sided. CreateGeometryModel checks a node's ObjectName,
        /// which ReadFaceGroup sets to the face group's material name, against this list to decide
        /// whether to set BackMaterial.
        /// </summary>
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private List<string> _twoSided;
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private Model3DGroup _modelRoot;
        /// <summary>
        /// Light built by the current light chunk. ReadLightChunk may replace the PointLight with a
        /// SpotLight, and later sub-chunks then change the replacement rather than the original.
        /// </summary>
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private Light _currentLight;
        /// <summary>
        /// Set by the attenuation-on light sub-chunk. Only when this flag and ReadLightRange are
        /// both true does a range read from the file survive; otherwise the light chunk sets Range
        /// to infinity.
        /// </summary>
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private bool _currentLightHasRangeAttenation;
        /// <summary>
        /// The scratch fields from here through _currentSpecularColor are rebuilt at the start of
        /// every material chunk. ReadMaterialChunk and ReadTextureChunk fill them before the
        /// chunk's final material is chosen and stored.
        /// </summary>
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private DiffuseMaterial _currentDiffuseMaterial;
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private string _currentMaterialName;
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private ImageBrush _currentMaterialImage;
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private MaterialGroup _currentMaterialGroup;
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private SpecularMaterial _currentSpecularMaterial;
        /// <summary>
        /// Specular strength in the file's 0..1 sense. It starts at 1, so a material without a
        /// strength sub-chunk keeps its specular color unscaled.
        /// </summary>
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private double _currentSpecularLevel;
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private SolidColorBrush _currentSpecularColor;
        /// <summary>
        /// Full path of the file being read, set only by ReadFileInternal. LoadImageSource uses it
        /// to look for textures beside the model file when no TexturesPath is set.
        /// </summary>
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private string _fileName;
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private Stream _fileStream;
        /// <summary>
        /// Keyframe track groups keyed by node name: ObjectNode for meshes, CameraKeyframes and
        /// PositionKeyframes for cameras and their targets, LightNode and SpotLightNode for lights,
        /// and CameraNode for spot targets. The keyframer reader merges target entries into their
        /// owners and removes the merged entries.
        /// </summary>
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private Dictionary<string, KeyframeTrackGroup> _animationHierarchyItemsByInstanceName;
        /// <summary>
        /// Material for meshes that got no face group material. Initialize freezes it, and
        /// CreateGeometryModel registers it in Materials under DefaultMaterialName the first time a
        /// model uses it.
        /// </summary>
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private Material _defaultMaterial;
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private bool _addDefaultLight;
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private bool _throwMissingTextureException;
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private string _missingTextureFileName;
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private string _texturesPath;
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private bool _importSpecularMaterial;
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private bool _importCameras;
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private bool _importLights;
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private bool _forceTwoSidedMaterials;
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private bool _disableTransparencies;
        /// <summary>
        /// Chooses how ExtractAndAddMeshGeometry re-indexes geometry before normals are computed;
        /// None skips extraction entirely.
        /// </summary>
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private ShadingType _shading;
        /// <summary>
        /// When true, animation is expressed as Transform3D objects on reused models and groups.
        /// When false, each frame's transform is baked into new vertex positions and models are
        /// rebuilt.
        /// </summary>
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private bool _useModelTransforms;
        /// <summary>
        /// Frame number that _modelRoot shows. GetFrame returns the cached root when asked for this
        /// frame again, which is why ReadStream sets it to -1 before building frame 0 of a new
        /// read.
        /// </summary>
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private double _currentFrameNo;
        /// <summary>
        /// Number of frames, computed as the last keyframe index plus one. GetFrame clamps
        /// requested frames to the range 0 to _framesCount - 1.
        /// </summary>
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private int _framesCount;
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private Viewport3D _viewport;
        /// <summary>
        /// Counts node header chunks read in the keyframer section. It gives nodes without their
        /// own id a sequential id and supplies the number in generated dummy names.
        /// </summary>
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private int _instancesCount;
        // Source stream when Source property is used
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private Stream _sourceFileStream;
        /// <summary>
        /// Set when Source changes, so that the stream is read exactly once: immediately, or at
        /// EndInit when the change arrived between BeginInit and EndInit.
        /// </summary>
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private bool _loadOnEndInit;

        /// <summary>
        /// Progress stage names. Initialize maps them to percentage regions of the
        /// ProgressReporter: 0-40, 40-60, 60-95 and 95-100.
        /// </summary>
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        internal const string ReadingFileStage = "ReadingFile";
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        internal const string ProcessingModelsStage = "ProcessingModels";
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        internal const string ShadingStage = "Shading";
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        internal const string AnimationStage = "Animation";

        /// <summary>
        /// Source of the ProgressChanged event; every report in this class is skipped when the
        /// event has no subscribers.
        /// </summary>
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private ProgressReporter _backgroundProgress;

        /// <summary>
        /// Indices of vertices whose coordinates lie beyond ±1e16 in the current mesh. The vertex
        /// chunk collects them only when TryReadBrokenFiles is on, and the following face chunk
        /// consumes them.
        /// </summary>
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private List<int> _brokenModelVerticesWithHugeCoordinates;

        /// <summary>
        /// Queues geometry extraction and transform updates as work items. It is null when
        /// ModelOptimizer.IsSupported is false, and the same work then runs synchronously on the
        /// calling thread.
        /// </summary>
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private ModelOptimizer _modelOptimizer;

        /// <summary>
        /// Extensions LoadImageSource treats as directly loadable. The check is a substring search
        /// on the lower-cased extension, so both .tif and .tiff match, while .tga is absent and
        /// goes through the fallback branch.
        /// </summary>
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private const string TextureExtensions = ".jpg;.gif;.png;.bmp;.tif;.tiff";

        /// <summary>
        /// Names under which GetFrame registers the frame's mesh group, light group and root. It
        /// registers them with the license check off, so they are always present in NamedObjects.
        /// </summary>
        public const string AllModelsGroupName = "__AllModelsGroup";
        public const string AllLightsGroupName = "__AllLightsGroup";
        public const string RootModelGroupName = "__RootModelsGroup";
        /// <summary>
        /// Appended to a node's name for the Model3DGroup that wraps a node with children, when the
        /// node's own model takes the plain name.
        /// </summary>
        public const string GroupNameSuffix = "__Group";
        /// <summary>
        /// Key under which the default material is added to Materials when a model first uses it.
        /// </summary>
        public const string DefaultMaterialName = "__Default";

        private bool _resolveAllTextureFiles;

        /// <summary>
        /// Called by LoadImageSource when a texture was not found, or for every texture when
        /// ResolveAllTextureFiles is true. The callback may change ResolvedFileName or mark the
        /// texture as skipped.
        /// </summary>
        public ResolveTextureFileDelegate ResolveTextureFileCallback;
        /// <summary>
        /// When set, replaces the built-in BitmapImage and TgaReader loading for every texture that
        /// ends up with a resolved file name.
        /// </summary>
        public CreateTextureCallbackDelegate CreateTextureCallback;

        private bool _readLightRange;

        /// <summary>
        /// Raw 3ds material data keyed by material name, kept next to the WPF materials so callers
        /// can read the file's own values.
        /// </summary>
        private Dictionary<string, File3ds.Material3ds> _materials3ds;

        private bool _isCameraAnimated;

        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private bool _disableTextureOffset;

        /// <summary>
        /// Set when a chunk length runs past the stream end, a referenced material is missing, huge
        /// coordinates are found, or an exception is caught while TryReadBrokenFiles is on. Chunk
        /// loops stop reading once it is set.
        /// </summary>
        private bool _isBroken;

        private bool _tryReadBrokenFiles;

        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private Transformer3ds _transformer;

        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private Animator3ds _animator;

        /// <summary>
        /// Copied into AxisConverter.InvertHandedness at the start of each read by ResetState.
        /// </summary>
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private bool _useOldCoordinateAxis;

        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private bool _isTransparencySortingEnabled;

        /// <summary>
        /// Counts geometry models created with a material whose opacity is below 1; ResetState sets
        /// it back to zero.
        /// </summary>
        private int _transparentObjectsCount;

        /// <summary>
        /// Delegate list behind the ReadingComplete event, changed only through the
        /// compare-and-swap loops in its add and remove accessors.
        /// </summary>
        private EventHandler _readingCompletedCallbacks;

        /// <summary>
        /// Shared reader created on first access of Instance.
        /// </summary>
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private static Reader3ds _instance;

        /// <summary>
        /// True between BeginInit and EndInit; while it is set, a changed Source is not loaded.
        /// </summary>
        protected bool isInitializing;

        /// <summary>
        /// Clone of the license info, made on the first access of LicenseInfo at which
        /// LicenseGuard2 has one.
        /// </summary>
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private static AbAdvancedLicenseInfo _licenseInfo;
        #endregion

        /// <summary>
        /// Sets the option defaults, the progress regions and the optional optimizer. Each read
        /// then resets only per-file state in ResetState, so options set on an instance persist
        /// across reads.
        /// </summary>
        public Reader3ds()
        {
            Initialize();
        }


        #region "Private methods"
        /// <summary>
        /// Opens the named file read-only and delegates to ReadStream. It returns null without
        /// reading when LicenseGuard2.LicenseInfo is null, and an empty group for a null or empty
        /// name. The file's full path is kept in _fileName for texture lookup, and the using block
        /// disposes the stream whether the read returns or throws.
        /// </summary>
        private Model3DGroup ReadFileInternal(string fileName)
        {
            if (LicenseGuard2.LicenseInfo == null)
                return null;

            if (string.IsNullOrEmpty(fileName))
                return new Model3DGroup();

            using (var fileStream = new FileStream(fileName, FileMode.Open, FileAccess.Read))
            {
                _fileName = fileStream.Name;

                return ReadStream(fileStream);
            }
        }


        /// <summary>
        /// Core read: resets per-file state, walks the chunk stream, then finishes geometry,
        /// hierarchy, frame 0 and transparency ordering, and returns the frame root. A null or
        /// Stream.Null input returns an empty group before ResetState runs, so the previous read's
        /// results stay in place. Disposing the BinaryReader also closes fileStream, so a caller's
        /// stream cannot be reused after this call.
        /// </summary>
        private Model3DGroup ReadStream(Stream fileStream)
        {
            _fileStream = fileStream;

            if (fileStream == null || fileStream == Stream.Null)
                return new Model3DGroup();


            // Must come before any chunk is read: it replaces every collection the chunk handlers
            // add to, and it sets the axis handedness that the point conversions below depend on.
            ResetState();


            if (_backgroundProgress.HasSubscribers)
                _backgroundProgress.SelectStartRegion();

            if (_modelOptimizer != null)
                _modelOptimizer.Reset();


            try
            {
                using (var reader = new BinaryReader(fileStream))
                {
                    // Every chunk starts with a 2-byte id and a 4-byte length that includes these
                    // 6 header bytes. Only the id of the top-level chunk is checked here; its
                    // length is read and ignored.
                    UInt16 signature = reader.ReadUInt16();

                    reader.ReadInt32(); // file length, not needed


                    if (signature != 0x3D3D && signature != 0x4D4D)
                        throw new FileFormatException("Unknown file format! Elvozo.Reader3ds can read only valid 3ds files.");

                    // Chunks are read flat. Container chunks return without consuming their body,
                    // so their children come up as the next chunks of this loop and attach to
                    // whatever _meshChunk or material is current. PeekChar returns -1 at the end
                    // of the stream.
                    while (reader.PeekChar() != -1)
                    {
                        ReadChunk(reader);

                        if (IsBroken)
                            break; // Try to show at least some part of the file
                    }
                }
            }
            catch (Exception)
            {
                // With TryReadBrokenFiles, any exception from the loop only marks the file broken,
                // including the FileFormatException for an unknown signature. The post-processing
                // below then runs on whatever was read. Without the option, the exception
                // propagates to the caller.
                if (TryReadBrokenFiles)
                    IsBroken = true;
                else
                    throw;
            }


            // The last mesh has no following named-object chunk to trigger its extraction, so it
            // is scheduled here unless the keyframer chunk already did so.
            if (_meshChunk != null && !_meshChunk.IsPrepared)
                ScheduleMeshGeometryExtraction(_meshChunk);

            // Waits for queued extraction, then prepares on this thread any eligible node that is
            // still unprepared, so all geometry is final before transforms are computed.
            ExtractAndAddMeshGeometryForAllModels();


            if (_backgroundProgress.HasSubscribers)
                _backgroundProgress.Report(ReadingFileStage);

            if (_backgroundProgress.HasSubscribers)
                _backgroundProgress.Report(50, ProcessingModelsStage);

            // Parents can be resolved only now, because node ids and parent ids come from
            // keyframer chunks that follow the objects they refer to.
            ConnectParentNodes();

            if (_backgroundProgress.HasSubscribers)
                _backgroundProgress.Report(ProcessingModelsStage);

            if (_backgroundProgress.HasSubscribers)
                _backgroundProgress.Report(ShadingStage);

            _framesCount = GetFramesCount();

            if (_framesCount > 0)
            {
                // Forces the GetFrame call below to rebuild instead of returning the previous
                // read's cached root.
                _currentFrameNo = -1;

                // call GetFrame is required! We need to apply the frame 0 before processing the cameras
                _modelRoot = GetFrame(0);

                if (_cameras != null && _cameras.Count > 0)
                {
                    // Each camera is replaced by its frame-0 state; GetCameraForFrame mutates the
                    // camera and stores it back at the same index.
                    for (int i = 0; i < _cameras.Count; i++)
                        _cameras[i] = GetCameraForFrame(i, 0);
                }
            }
            else
            {
                // Builds models straight from the read geometry, with no transform pass.
                _modelRoot = CreateFrame();

                _currentFrameNo = 0;
            }

            if (_backgroundProgress.HasSubscribers)
                _backgroundProgress.Report(AnimationStage);

            // Transparent models are moved to the end of their groups. WPF draws children in
            // order, so opaque geometry is drawn first and transparent surfaces blend over it.
            if (IsTransparencySortingEnabled)
            {
                // Place all transparent models to the end of their Model3DGroups
                List<Model3D> transparentModels = MaterialHelper.GetTransparentModels(_modelRoot);

                MaterialHelper.MoveTransparentModelsToEnd(_modelRoot, transparentModels);
            }

            return _modelRoot;
        }

        /// <summary>
        /// Queues shading preparation for a finished mesh node, using its vertex count as the work
        /// size. Without an optimizer the node is prepared at once. Nodes without positions are not
        /// queued, and ExtractAndAddMeshGeometry would skip them anyway.
        /// </summary>
        private void ScheduleMeshGeometryExtraction(MeshNode meshNode)
        {
            if (_shading == ShadingType.None)
                return; // If shading is not set, we do not need to extract anything

            if (_modelOptimizer == null)
            {
                ExtractAndAddMeshGeometry(meshNode);
                return;
            }

            if (meshNode.Geometry.Positions != null && meshNode.Geometry.Positions.Count > 0)
                _modelOptimizer.QueueWork(new WorkItem.WorkItemCallback(ExtractMeshGeometryWorkItem), meshNode, meshNode.Geometry.Positions.Count);
        }

        /// <summary>
        /// Barrier after the chunk loop. It waits for all queued extraction, then prepares each
        /// remaining eligible node on the calling thread, using the same eligibility test as
        /// ExtractAndAddMeshGeometry so no node is processed twice.
        /// </summary>
        private void ExtractAndAddMeshGeometryForAllModels()
        {
            if (_shading == ShadingType.None)
                return; // If shading is not set, we do not need to extract anything

            if (_modelOptimizer != null)
                _modelOptimizer.WaitForAll();

            foreach (MeshNode meshNode in _meshNodes.Values)
            {
                if (!meshNode.IsPrepared && !meshNode.IsInstance && !meshNode.IsDummy && !meshNode.HasFaceGroups &&
                    meshNode.Geometry.Positions != null && meshNode.Geometry.Positions.Count > 0)
                {
                    ExtractAndAddMeshGeometry(meshNode);
                }
            }
        }

        /// <summary>
        /// Work item body: prepares the node, then each node in its Children list. Each call
        /// returns early for nodes that are already prepared or not eligible.
        /// </summary>
        private void ExtractMeshGeometryWorkItem(WorkItem workItem)
        {
            MeshNode meshNode = (MeshNode)workItem.State;

            ExtractAndAddMeshGeometry(meshNode);

            if (meshNode.Children != null && meshNode.Children.Count > 0)
            {
                foreach (MeshNode childNode in meshNode.Children)
                    ExtractAndAddMeshGeometry(childNode);
            }
        }

        /// <summary>
        /// Runs UpdateTransform at once when there is no optimizer. Otherwise it queues only nodes
        /// that have positions; the rest keep their pending frame and are handled by
        /// UpdatePendingTransforms.
        /// </summary>
        private void ScheduleTransformUpdate(MeshNode meshNode)
        {
            if (_modelOptimizer == null)
            {
                UpdateTransform(meshNode);
                return;
            }

            if (meshNode.Geometry.Positions != null && meshNode.Geometry.Positions.Count > 0)
                _modelOptimizer.QueueWork(new WorkItem.WorkItemCallback(UpdateTransformWorkItem), meshNode, meshNode.Geometry.Positions.Count);
        }

        /// <summary>
        /// Second half of the transform pass. After the queue drains, any node whose PendingFrame
        /// is not -1 is updated synchronously; this covers nodes that were not queued because they
        /// had no positions.
        /// </summary>
        private void UpdatePendingTransforms()
        {
            if (_modelOptimizer != null)
                _modelOptimizer.WaitForAll();

            foreach (MeshNode meshNode in _meshNodes.Values)
            {
                if (meshNode.PendingFrame != -1f)
                    UpdateTransform(meshNode);
            }
        }

        private void UpdateTransformWorkItem(WorkItem workItem)
        {
            MeshNode meshNode = (MeshNode)workItem.State;
            UpdateTransform(meshNode);
        }

        /// <summary>
        /// Marks each root node with the frame and schedules it. UpdateTransform recurses into
        /// children itself, so only roots are scheduled here. The method returns only after all
        /// pending updates are done, so callers can read VertexPositions and InitialTransform right
        /// afterwards.
        /// </summary>
        private void UpdateTransformsForFrame(double frameNo)
        {
            if (_modelOptimizer != null)
                _modelOptimizer.Reset();

            foreach (MeshNode meshNode in _meshNodes.Values)
            {
                if (meshNode.Parent == null)
                {
                    // PendingFrame is a float, so the frame number is narrowed here; -1 marks a
                    // node with no pending update.
                    meshNode.PendingFrame = Convert.ToSingle(frameNo);
                    ScheduleTransformUpdate(meshNode);
                }
            }

            UpdatePendingTransforms();
        }

        /// <summary>
        /// Builds a fresh group for the current frame, starting from each root node and recursing
        /// through children. It relies on UpdateTransformsForFrame having already computed vertices
        /// and transforms.
        /// </summary>
        private Model3DGroup CreateModelsFromOptimizedMeshGeometry3D()
        {
            var allModelsGroup = new Model3DGroup();

            foreach (MeshNode meshNode in _meshNodes.Values)
            {
                if (meshNode.Parent == null)
                    AddFrameModelFromOptimizedMeshGeometry3D(meshNode, allModelsGroup);
            }

            return allModelsGroup;
        }

        /// <summary>
        /// Adds one node's model to parentModel. With model transforms on and an existing model,
        /// that model is reused; otherwise a new GeometryModel3D is built from the chosen vertices.
        /// A node with children gets its own Model3DGroup holding its model and its children's
        /// models. The group takes the GroupNameSuffix name when the node has geometry, and the
        /// plain node name when it has none, as with dummies and face-grouped parents.
        /// </summary>
        private void AddFrameModelFromOptimizedMeshGeometry3D(MeshNode meshNode, Model3DGroup parentModel)
        {
            if (meshNode.Kind != NodeKind.Mesh)
                return; // cameras and lights do not have geometry

            GeometryModel3D geomModel;

            if (meshNode.Model != null && _useModelTransforms)
            {
                geomModel = meshNode.Model;
            }
            else
            {
                List<Point3D> vertices;

                // With model transforms, an instance uses its source node's vertices, because its
                // transform goes on the model's Transform instead of being baked in.
                if (meshNode.IsInstance && _useModelTransforms)
                {
                    if (meshNode.SourceNode.VertexPositions != null)
                        vertices = meshNode.SourceNode.VertexPositions;
                    else
                        vertices = meshNode.SourceNode.Geometry.Positions;
                }
                else if (meshNode.VertexPositions != null)
                {
                    vertices = meshNode.VertexPositions;
                }
                else
                {
                    vertices = meshNode.Geometry.Positions;
                }

                geomModel = CreateGeometryModel(meshNode, vertices);
            }

            if (meshNode.Children.Count > 0)
            {
                Model3DGroup newParentModel = new Model3DGroup();

                // With model transforms, the node's transform goes on the wrapping group so its
                // children inherit it. Without them, InitialTransform is already baked into the
                // vertices and the group stays untransformed.
                if (_useModelTransforms && !meshNode.InitialTransform.IsIdentity)
                    newParentModel.Transform = new MatrixTransform3D(meshNode.InitialTransform);

                parentModel.Children.Add(newParentModel);

                if (geomModel != null)
                {
                    newParentModel.Children.Add(geomModel);

                    AddNamesObject(meshNode.Name, geomModel);
                    AddNamesObject(meshNode.Name + GroupNameSuffix, newParentModel);
                }
                else
                {
                    AddNamesObject(meshNode.Name, newParentModel);
                }

                foreach (MeshNode child in meshNode.Children)
                    AddFrameModelFromOptimizedMeshGeometry3D(child, newParentModel);
            }
            else if (geomModel != null)
            {
                if (_useModelTransforms && !meshNode.InitialTransform.IsIdentity)
                    geomModel.Transform = new MatrixTransform3D(meshNode.InitialTransform);

                parentModel.Children.Add(geomModel);

                AddNamesObject(meshNode.Name, geomModel);
            }
        }

        /// <summary>
        /// Computes a node's transform for PendingFrame and, unless model transforms are used,
        /// bakes it into VertexPositions. It then stores the transform in InitialTransform and
        /// recurses into the children. Children must run after their parent: with baked vertices,
        /// each child's transform is composed with the parent's InitialTransform for the same
        /// frame.
        /// </summary>
        private void UpdateTransform(MeshNode meshNode)
        {
            if (meshNode.Kind != NodeKind.Mesh)
                return;

            MeshNode transformSource;
            // Face group children (InheritsMirror) use their parent's mesh matrix and pivot,
            // because their vertices are a subset of the parent's.
            if (meshNode.InheritsMirror)
                transformSource = meshNode.Parent;
            else
                transformSource = meshNode;

            Matrix3D meshMatrix = transformSource.Transform;
            Point3D center = transformSource.Center;

            double frameNo = meshNode.PendingFrame;

            Transform3D transform = meshNode.BuildTransform(frameNo, _useModelTransforms);

            // Without model transforms there is no group nesting to carry the parent's motion, so
            // the parent's transform is multiplied in here. With WPF row vectors, transform.Value
            // * parent applies the child's own transform first.
            if (meshNode.Parent != null && !_useModelTransforms)
            {
                if (transform == null)
                    transform = new MatrixTransform3D(meshNode.Parent.InitialTransform);
                else
                    transform = new MatrixTransform3D(transform.Value * meshNode.Parent.InitialTransform);
            }

            if (transform != null)
            {
                // A negative determinant means the transform flips handedness; a scale of (-1, 1,
                // 1) gives -1. That reverses triangle winding, so CreateGeometryModel adds a back
                // material to keep the faces visible.
                if (transform.Value.Determinant < 0)
                    meshNode.HasMirroringTransform = true;
            }

            if (transform == null)
                transform = new MatrixTransform3D();

            if (!meshNode.IsDummy && !meshNode.HasFaceGroups)
            {
                // Instances under model transforms keep their source's vertices and carry the
                // transform on the model instead.
                if (!meshNode.IsInstance || (meshNode.IsInstance && !_useModelTransforms))
                {
                    if (meshNode.Geometry.Positions != null && meshNode.Geometry.Positions.Count > 0)
                    {
                        if (meshNode.Model == null || !_useModelTransforms)
                        {
                            List<Point3D> sourcePositions;
                            if (meshNode.IsInstance)
                                sourcePositions = meshNode.SourceNode.Geometry.Positions;
                            else
                                sourcePositions = meshNode.Geometry.Positions;

                            int vCount = sourcePositions.Count;

                            var vertices = new List<Point3D>(vCount);

                            // The inverse mesh matrix takes the stored vertices back into the
                            // object's local space before the pivot and animation transforms
                            // apply. A singular matrix is handled by UpdateMatrixInverse.
                            Matrix3D invMeshMatrix = meshMatrix;
                            UpdateMatrixInverse(ref invMeshMatrix);

                            Matrix3D addMatrix;
                            if (_useModelTransforms)
                                addMatrix = Matrix3D.Identity;
                            else
                                addMatrix = transform.Value;

                            // For mirrored meshes the X row of the transform is negated and the
                            // pivot's X is flipped to match, so the mirroring stays in the baked
                            // vertices.
                            if (meshNode.IsMirrored)
                            {
                                addMatrix.M11 = -addMatrix.M11;
                                addMatrix.M12 = -addMatrix.M12;
                                addMatrix.M13 = -addMatrix.M13;

                                center.X = -center.X;
                            }

                            // Prepends a translation by minus the pivot, so vertices are placed
                            // relative to the pivot before the animation transform. For a pivot of
                            // (1,2,3), the local point (1,2,3) moves to the origin first.
                            OffsetMatrixByVector(ref addMatrix, -center.X, -center.Y, -center.Z);

                            // Row-vector order: p × inverse mesh matrix, then the pivot offset and
                            // the animation, then AxisRotationMatrix converts from the file's axes
                            // to WPF's.
                            addMatrix = invMeshMatrix * addMatrix;
                            addMatrix *= AxisConverter.AxisRotationMatrix;

                            var transformMatrix = new MatrixTransform3D(addMatrix);

                            for (int i = 0; i < vCount; i++)
                                vertices.Add(transformMatrix.Transform(sourcePositions[i]));

                            meshNode.VertexPositions = vertices;
                        }
                    }
                }
            }

            // Clearing the marker keeps UpdatePendingTransforms from redoing this node.
            meshNode.PendingFrame = -1f;
            meshNode.TransformFrame = frameNo;

            if (transform != null)
                meshNode.InitialTransform = transform.Value;
            else
                meshNode.InitialTransform = Matrix3D.Identity;

            // Children get the same frame and are updated synchronously on this thread, after this
            // node's InitialTransform is stored, which their composition reads.
            if (meshNode.Children.Count > 0)
            {
                foreach (MeshNode child in meshNode.Children)
                {
                    child.PendingFrame = Convert.ToSingle(frameNo);
                    UpdateTransform(child);
                }
            }
        }

        /// <summary>
        /// Registers a name with the license check on and without renaming.
        /// </summary>
        private string AddNamesObject(string name, object obj)
        {
            return AddNamesObject(name, obj, true, false);
        }

        private string AddNamesObject(string name, object obj, bool checkLicense)
        {
            return AddNamesObject(name, obj, checkLicense, false);
        }

        /// <summary>
        /// Stores obj under name and returns the name used. When checkLicense is set and the
        /// license is not the pro version, nothing is stored and name is returned unchanged. An
        /// existing entry is overwritten unless createUniqueName is set; then the first free
        /// numbered suffix is used, so with "Box" and "Box_1" taken the result is "Box_2".
        /// </summary>
        private string AddNamesObject(string name, object obj, bool checkLicense, bool createUniqueName)
        {
            if (_namedObjects == null)
                _namedObjects = new Dictionary<string, object>();

            if (checkLicense && !LicenseInfo.IsProVersion)
                return name;

            int nameToken;
            string newName;

            if (_namedObjects.ContainsKey(name))
            {
                if (createUniqueName)
                {
                    nameToken = 1;
                    while (_namedObjects.ContainsKey(name + "_" + nameToken.ToString()))
                        nameToken++;

                    newName = name + "_" + nameToken.ToString();
                }
                else
                {
                    newName = name;
                }
            }
            else
            {
                newName = name;
            }

            _namedObjects[newName] = obj;

            return newName;
        }

        /// <summary>
        /// Takes the highest LastFrame of all track groups and adds one to turn a zero-based index
        /// into a count. Tracks ending at frames 40 and 100 give 101 frames.
        /// </summary>
        private int GetFramesCount()
        {
            int lastFrame = 0;

            foreach (KeyframeTrackGroup trackGroup in _animationHierarchyItemsByInstanceName.Values)
            {
                if (trackGroup.LastFrame > lastFrame)
                    lastFrame = trackGroup.LastFrame;
            }

            return lastFrame + 1;
        }

        /// <summary>
        /// Returns the lights for a frame, changing animated ones in place. Each light is matched
        /// to its track group through its registered name. Point lights change position or color
        /// only when the track has more than one key. Spot lights take position, target and color
        /// from whatever tracks exist, and fall back to their current position and direction.
        /// </summary>
        private List<Light> ProcessLightsForFrame(List<Light> originalLights, double frameNo)
        {
            var lights = new List<Light>();

            foreach (Light light in originalLights)
            {
                // The name is found by a reference search in NamedObjects; a light not registered
                // there gets an empty name and normally finds no track group.
                string lightName = GetObjectName(light);

                KeyframeTrackGroup trackGroup;

                if (_animationHierarchyItemsByInstanceName.TryGetValue(lightName, out trackGroup))
                {
                    if (light is PointLight)
                    {
                        var lightNode = trackGroup as LightNode;

                        var pointLight = light as PointLight;

                        if (lightNode.PositionTrack != null && lightNode.PositionTrack.Keys.Length > 1)
                            pointLight.Position = AxisConverter.ConvertPoint(lightNode.PositionTrack.GetPositionForFrame(frameNo));

                        if (lightNode.ColorTrack != null && lightNode.ColorTrack.Keys.Length > 1)
                            pointLight.Color = lightNode.ColorTrack.GetColorForFrame(frameNo);

                        lights.Add(pointLight);
                    }
                    else if (light is SpotLight)
                    {
                        var spot = trackGroup as SpotLightNode;

                        var spotLight = light as SpotLight;


                        Point3D position;
                        if (spot.PositionTrack != null)
                            position = AxisConverter.ConvertPoint(spot.PositionTrack.GetPositionForFrame(frameNo));
                        else
                            position = spotLight.Position;


                        Point3D aim;
                        if (spot.TargetTrack != null)
                            aim = AxisConverter.ConvertPoint(spot.TargetTrack.GetPositionForFrame(frameNo));
                        else
                            aim = position + spotLight.Direction;


                        spotLight.Position = position;
                        // Direction is set to the unnormalized vector from position to aim.
                        // Without a target track, aim was built from the old direction, so the
                        // direction does not change.
                        spotLight.Direction = aim - position;


                        if (spot.ColorTrack != null)
                            spotLight.Color = spot.ColorTrack.GetColorForFrame(frameNo);

                        lights.Add(spotLight);
                    }
                    else
                    {
                        lights.Add(light);
                    }
                }
                else
                {
                    lights.Add(light);
                }
            }


            return lights;
        }

        /// <summary>
        /// Resolves each node's ParentId to the node whose NodeId matches, using a linear search
        /// per node; -1 means no parent. The ids come from keyframer node headers.
        /// </summary>
        private void ConnectParentNodes()
        {
            foreach (MeshNode meshNode in _meshNodes.Values)
            {
                if (meshNode.ParentId != -1)
                    meshNode.Parent = GetNodeById(meshNode.ParentId);
            }
        }

        /// <summary>
        /// Rebuilds a node's geometry for the chosen shading, at most once per node. Flat expands
        /// triangles, Smoooth welds vertices, and SmoothingGroups splits by group unless every face
        /// shares one group. Instances, dummies, face-grouped parents and nodes without positions
        /// are left alone. An ArgumentOutOfRangeException from the calculator leaves the geometry
        /// as read, and the node is still marked prepared so it is not retried.
        /// </summary>
        private void ExtractAndAddMeshGeometry(MeshNode meshNode)
        {
            if (!meshNode.IsPrepared && !meshNode.IsInstance && !meshNode.IsDummy && !meshNode.HasFaceGroups &&
                meshNode.Geometry.Positions != null && meshNode.Geometry.Positions.Count > 0)
            {
                try
                {
                    switch (_shading)
                    {
                        case ShadingType.Flat:
                            NormalCalculator.ExpandTriangles(meshNode, ref meshNode.Geometry);
                            break;

                        case ShadingType.Smoooth:
                            NormalCalculator.WeldVertices(meshNode, ref meshNode.Geometry);
                            break;

                        case ShadingType.SmoothingGroups:
                            if (!meshNode.HasSingleSmoothingGroup)
                                NormalCalculator.SplitBySmoothingGroups(meshNode, ref meshNode.Geometry);
                            break;

                        case ShadingType.None:
                            break;
                    }
                }
                catch (ArgumentOutOfRangeException)
                {
                    // do not process this model
                }

                meshNode.IsPrepared = true;
            }
        }

        /// <summary>
        /// Builds a flat group of models for root nodes only, using the read positions without any
        /// transform.
        /// </summary>
        private Model3DGroup CreateFrame()
        {
            var frameGroup = new Model3DGroup();

            foreach (MeshNode meshNode in _meshNodes.Values)
            {
                if (meshNode.Parent == null)
                {
                    GeometryModel3D geometryModel = CreateGeometryModel(meshNode);
                    if (geometryModel != null)
                        frameGroup.Children.Add(geometryModel);
                }
            }

            return frameGroup;
        }

        private GeometryModel3D CreateGeometryModel(MeshNode meshNode)
        {
            return CreateGeometryModel(meshNode, meshNode.Geometry.Positions);
        }

        /// <summary>
        /// Creates a GeometryModel3D from positions plus the node's indices, normals and texture
        /// coordinates, copied into WPF collections, and stores it in meshNode.Model. It returns
        /// null for face-grouped parents (their children carry the faces), for dummies, and for
        /// nodes without positions or indices.
        /// </summary>
        private GeometryModel3D CreateGeometryModel(MeshNode meshNode, List<Point3D> positions)
        {
            if (positions == null || positions.Count == 0 || meshNode.HasFaceGroups || meshNode.IsDummy ||
                meshNode.Geometry.TriangleIndices == null || meshNode.Geometry.TriangleIndices.Count == 0)
            {
                return null;
            }

            var meshGeometry = new MeshGeometry3D();
            meshGeometry.Positions = new Point3DCollection(positions);

            if (meshNode.Geometry.TriangleIndices != null)
                meshGeometry.TriangleIndices = new Int32Collection(meshNode.Geometry.TriangleIndices);

            if (meshNode.Geometry.Normals != null)
                meshGeometry.Normals = new Vector3DCollection(meshNode.Geometry.Normals);

            if (meshNode.Geometry.TextureCoordinates != null)
                meshGeometry.TextureCoordinates = new PointCollection(meshNode.Geometry.TextureCoordinates);

            GeometryModel3D geometryModel;
            if (meshNode.Material == null)
            {
                geometryModel = new GeometryModel3D(meshGeometry, _defaultMaterial);

                // Mirrored meshes have reversed winding, so they also get the material on the
                // back.
                if (meshNode.IsMirrored || _forceTwoSidedMaterials)
                    geometryModel.BackMaterial = _defaultMaterial;

                if (!_materials.ContainsKey(DefaultMaterialName))
                    _materials.Add(DefaultMaterialName, _defaultMaterial);
            }
            else
            {
                geometryModel = new GeometryModel3D(meshGeometry, meshNode.Material);

                // ObjectName holds the name of the node's face group material, the same kind of
                // name that _twoSided stores.
                if (_forceTwoSidedMaterials || _twoSided.Contains(meshNode.ObjectName) || meshNode.IsMirrored)
                {
                    geometryModel.BackMaterial = meshNode.Material;

                    // For one fixed pair of object and node names, both sides are drawn with a
                    // plain green material instead of the file's.
                    if (meshNode.ObjectName == "IsReader3ds" && meshNode.Name == "ELVOZOText")
                    {
                        var textMaterial = new DiffuseMaterial(new SolidColorBrush(Colors.Green));
                        geometryModel.Material = textMaterial;
                        geometryModel.BackMaterial = textMaterial;
                    }
                }

                if (MaterialHelper.GetMaterialOpacity(meshNode.Material) < 1)
                    TransparentObjectsCount++;
            }

            // The flag set by UpdateTransform is consumed and cleared here, so the next frame's
            // UpdateTransform decides it again.
            if (meshNode.HasMirroringTransform)
            {
                meshNode.HasMirroringTransform = false;

                if (geometryModel.BackMaterial == null)
                    geometryModel.BackMaterial = geometryModel.Material;
            }

            meshNode.Model = geometryModel;

            return geometryModel;
        }

        /// <summary>
        /// This function will translate the specified matrix for the specified amount.
        /// </summary>
        /// <param name="matrix"></param>
        /// <param name="offsetX"></param>
        /// <param name="offsetY"></param>
        /// <param name="offsetZ"></param>
        private void OffsetMatrixByVector(ref Matrix3D matrix, double offsetX, double offsetY, double offsetZ)
        {
            // Same as putting a translation by (offsetX, offsetY, offsetZ) in front of the matrix,
            // so points are shifted before the matrix's own rotation and scale. If the matrix
            // scales by 2 and the offset is (1,0,0), OffsetX grows by 2.
            matrix.OffsetX += matrix.M11 * offsetX + matrix.M21 * offsetY + matrix.M31 * offsetZ;
            matrix.OffsetY += matrix.M12 * offsetX + matrix.M22 * offsetY + matrix.M32 * offsetZ;
            matrix.OffsetZ += matrix.M13 * offsetX + matrix.M23 * offsetY + matrix.M33 * offsetZ;
        }

        /// <summary>
        /// Inverts the matrix in place. A singular matrix, such as one with a zero scale axis, is
        /// replaced by identity rotation and scale with its original offset kept.
        /// </summary>
        private void UpdateMatrixInverse(ref Matrix3D matrix)
        {
            if (!matrix.HasInverse)
                matrix = new Matrix3D(1, 0, 0, 0,
                                      0, 1, 0, 0,
                                      0, 0, 1, 0,
                                      matrix.OffsetX, matrix.OffsetY, matrix.OffsetZ, 1);
            else
                matrix.Invert();
        }

        /// <summary>
        /// Reads one chunk header and handles the chunk by id, consuming its body except for
        /// container chunks, whose sub-chunks the caller's loop reads next. It returns the chunk's
        /// full length including the 6-byte header, or 0 when the length check fails and IsBroken
        /// is set.
        /// </summary>
        private long ReadChunk(BinaryReader fileReader)
        {
            ushort chunkId = fileReader.ReadUInt16();
            int chunkLength = fileReader.ReadInt32();

            // Without TryReadBrokenFiles a bad length throws inside the check; with it, the chunk
            // is abandoned here.
            if (!IsChunckLenghtOk(chunkLength, fileReader, !TryReadBrokenFiles))
            {
                IsBroken = true;
                return 0;
            }

            switch (chunkId)
            {
                case 0x0002: //Revision 
                    {
                        fileReader.ReadInt32();
                    }
                    break;

                case 0x3D3E: //Editor Config Version 
                    {
                        fileReader.ReadInt32();
                    }
                    break;

                case 0x0100: // master scale
                    {
                        fileReader.ReadSingle();
                        // not processed
                    }
                    break;

                case 0x4000: // named object
                    {
                        // A named object starts a new node. The previous node is complete at this
                        // point, so its geometry is handed off for extraction.
                        string instanceName = ChunkReader.ReadCString(fileReader);

                        if (_meshChunk != null)
                            ScheduleMeshGeometryExtraction(_meshChunk);

                        _meshChunk = new MeshNode();
                        _meshChunk.Name = instanceName;

                        // Huge-coordinate indices recorded for the previous mesh must not apply to
                        // this one.
                        if (_brokenModelVerticesWithHugeCoordinates != null && _brokenModelVerticesWithHugeCoordinates.Count > 0)
                            _brokenModelVerticesWithHugeCoordinates.Clear();

                        // Duplicate object names get _2, _3 and so on: a second "Box" becomes
                        // "Box_2" and a third "Box_3".
                        try
                        {
                            _meshNodes.Add(instanceName, _meshChunk);
                        }
                        catch (ArgumentException)
                        {
                            // we found two objects with the same name
                            int instanceNo = 2;
                            string uniqueName = instanceName + "_" + instanceNo.ToString();

                            while (_meshNodes.ContainsKey(uniqueName))
                            {
                                instanceNo++;
                                uniqueName = instanceName + "_" + instanceNo.ToString();
                            }

                            instanceName = uniqueName;

                            _meshChunk.Name = instanceName;

                            _meshNodes.Add(instanceName, _meshChunk);
                        }
                    }
                    break;

                case 0x4110: // vertices list
                    {
                        // The count is a 16-bit unsigned value, so one vertex chunk holds at most
                        // 65535 vertices, each made of three 32-bit floats.
                        int vertexCount = fileReader.ReadUInt16();

                        var positions = new List<Point3D>(vertexCount);
                        _meshChunk.Geometry.Positions = positions;

                        double minX = double.MaxValue;
                        double maxX = double.MinValue;
                        double minY = double.MaxValue;
                        double maxY = double.MinValue;
                        double minZ = double.MaxValue;
                        double maxZ = double.MinValue;

                        for (int i = 0; i < vertexCount; i++)
                        {
                            double x = fileReader.ReadSingle();
                            double y = fileReader.ReadSingle();
                            double z = fileReader.ReadSingle();


                            if (TryReadBrokenFiles)
                            {
                                // Check for broken coordinates
                                if (x < minX) minX = x;
                                if (x > maxX) maxX = x;
                                if (y < minY) minY = y;
                                if (y > maxY) maxY = y;
                                if (z < minZ) minZ = z;
                                if (z > maxZ) maxZ = z;
                            }

                            positions.Add(new Point3D(x, y, z));
                        }

                        // Vertices are scanned again only when some coordinate lies outside ±1e10.
                        // Those beyond ±1e16 are recorded and the file is marked broken, which
                        // ends the chunk loop after this chunk.
                        if (TryReadBrokenFiles)
                        {
                            // Check for broken coordinates
                            double maxCheckValue = 1e10, minCheckValue = -1e10;
                            if (minX < minCheckValue || maxX > maxCheckValue || minY < minCheckValue || maxY > maxCheckValue || minZ < minCheckValue || maxZ > maxCheckValue)
                            {
                                for (int i = 0; i < vertexCount; i++)
                                {
                                    Point3D point = positions[i];
                                    double x = point.X, y = point.Y, z = point.Z;

                                    if (x < -1e16 || x > 1e16 || y < -1e16 || y > 1e16 || z < -1e16 || z > 1e16)
                                    {
                                        if (_brokenModelVerticesWithHugeCoordinates == null)
                                            _brokenModelVerticesWithHugeCoordinates = new List<int>();

                                        _brokenModelVerticesWithHugeCoordinates.Add(i);
                                    }
                                }

                                IsBroken = true;
                            }
                        }
                    }
                    break;

                case 0x4120: // polygons(faces) list
                    {
                        // Each face is three 16-bit vertex indices followed by a 16-bit flags
                        // word, which is read and discarded.
                        int faceCount = fileReader.ReadUInt16();

                        var faces = new List<int>(faceCount);
                        _meshChunk.Geometry.TriangleIndices = faces;


                        for (int i = 0; i < faceCount; i++)
                        {
                            faces.Add(fileReader.ReadUInt16());
                            faces.Add(fileReader.ReadUInt16());
                            faces.Add(fileReader.ReadUInt16());
                            fileReader.ReadUInt16(); // face flags
                        }


                        // Process model with broken coordinates - move all vertices with huge value coordinates to the first point (they are collapsed in a point)
                        if (_brokenModelVerticesWithHugeCoordinates != null &&
                            _brokenModelVerticesWithHugeCoordinates.Count > 0 &&
                            faces.Count > 0)
                        {
                            // Recorded vertices that no face index refers to are moved onto the
                            // first face's first vertex; recorded vertices that faces do use keep
                            // their values.
                            var firstPoint = _meshChunk.Geometry.Positions[faces[0]];
                            foreach (var brokenVertexIndex in _brokenModelVerticesWithHugeCoordinates)
                            {
                                if (faces.IndexOf(brokenVertexIndex) == -1)
                                    _meshChunk.Geometry.Positions[brokenVertexIndex] = firstPoint;
                            }

                            _brokenModelVerticesWithHugeCoordinates = null; // this is not needed anymore
                        }
                    }
                    break;

                case 0x4140: // mapping coordinates list
                    {
                        int coordinatesCount = fileReader.ReadUInt16();

                        _meshChunk.Geometry.TextureCoordinates = new List<Point>(coordinatesCount);
                        var textureCoordinates = _meshChunk.Geometry.TextureCoordinates;

                        for (int i = 0; i < coordinatesCount; i++)
                        {
                            textureCoordinates.Add(new Point(fileReader.ReadSingle(), fileReader.ReadSingle()));
                        }
                    }
                    break;

                case 0x4150: // Face array - smoothing groups
                    {
                        // After the 6-byte header the body holds one 32-bit group mask per face,
                        // so a chunk length of 406 gives (406 - 6) / 4 = 100 faces.
                        int smothingGroupsCount = (chunkLength - 6) / 4;
                        _meshChunk.SmoothingGroups = new List<uint>(smothingGroupsCount);
                        _meshChunk.HasSingleSmoothingGroup = true; // true while all faces use the same smoothing group

                        uint firstSmoothingGroup = fileReader.ReadUInt32();
                        _meshChunk.SmoothingGroups.Add(firstSmoothingGroup);

                        // The first loop stops right after the first mask that differs from face
                        // 0's. With masks 3, 3, 5, HasSingleSmoothingGroup is cleared at i = 2,
                        // and i becomes 3 before the second loop reads the rest.
                        int i = 1;
                        for (; i < smothingGroupsCount; i++)
                        {
                            uint smoothingGroup = fileReader.ReadUInt32();
                            _meshChunk.SmoothingGroups.Add(smoothingGroup);

                            if (smoothingGroup != firstSmoothingGroup)
                            {
                                _meshChunk.HasSingleSmoothingGroup = false;

                                i++;
                                break;
                            }
                        }


                        // Read the rest of faces
                        if (i < smothingGroupsCount)
                        {
                            for (; i < smothingGroupsCount; i++)
                                _meshChunk.SmoothingGroups.Add(fileReader.ReadUInt32());
                        }

                        // Face group chunks read earlier created their children before these masks
                        // existed, so the masks are copied down now.
                        if (_meshChunk.HasFaceGroups)
                            CopySmoothingGroupsToChildren(_meshChunk);
                    }
                    break;

                case 0x4700: // camera
                    {
                        // Marking the node as a camera makes
                        // AddFrameModelFromOptimizedMeshGeometry3D and UpdateTransform skip it.
                        _meshChunk.Kind = NodeKind.Camera;

                        // ReadCamera consumes only the fixed camera record; the camera's
                        // sub-chunks, such as ranges, are read next by the main loop.
                        Camera camera = ReadCamera(fileReader);

                        _cameras.Add(camera);
                        // Registering the camera under the node name is what lets
                        // GetCameraForFrame find its animation entry later.
                        AddNamesObject(_meshChunk.Name, camera);
                    }
                    break;

                case 0x4720: // camera ranges
                    {
                        if (_cameras.Count > 0 &&
                            !(_cameras[_cameras.Count - 1] is PerspectiveCamera))
                        {
                            var perspectiveCamera = _cameras[_cameras.Count - 1] as PerspectiveCamera;
                            perspectiveCamera.NearPlaneDistance = fileReader.ReadSingle();
                            perspectiveCamera.FarPlaneDistance = fileReader.ReadSingle();
                        }
                        else
                        {
                            fileReader.ReadSingle();
                            fileReader.ReadSingle();
                        }
                    }
                    break;

                case 0x4600: // light 
                    {
                        _meshChunk.Kind = NodeKind.Light;

                        double x = fileReader.ReadSingle();
                        double y = fileReader.ReadSingle();
                        double z = fileReader.ReadSingle();

                        Point3D position = AxisConverter.CreatePoint(x, y, z);

                        var pointLight = new PointLight();
                        pointLight.Position = position;

                        _currentLight = pointLight;

                        _currentLightHasRangeAttenation = false;

                        // The light chunk body starts with a 12-byte position. The remaining bytes
                        // are light sub-chunks, and each one subtracts its own full length.
                        long bytesLeft = chunkLength - 6 - 12;
                        while (bytesLeft > 0)
                        {
                            bytesLeft -= ReadLightChunk(fileReader);

                            if (IsBroken)
                                return 0;
                        }

                        // Range stays finite only when the file switched attenuation on and
                        // ReadLightRange is true.
                        if (_currentLight is PointLightBase)
                        {
                            if (!_currentLightHasRangeAttenation || !ReadLightRange)
                                ((PointLightBase)_currentLight).Range = double.PositiveInfinity;
                        }

                        // With ImportLights off the light is still parsed, so the stream stays
                        // aligned, but it is not kept.
                        if (_importLights)
                        {
                            _lights.Add(_currentLight);
                            AddNamesObject(_meshChunk.Name, _currentLight);
                        }
                    }
                    break;

                case 0x4160: // object mesh matrix
                    {
                        // Twelve floats: three rows of the rotation and scale part, then the
                        // translation. The fourth column is fixed at (0,0,0,1) to form a WPF
                        // row-vector matrix.
                        double m11 = fileReader.ReadSingle();
                        double m12 = fileReader.ReadSingle();
                        double m13 = fileReader.ReadSingle();
                        double m14 = 0;

                        double m21 = fileReader.ReadSingle();
                        double m22 = fileReader.ReadSingle();
                        double m23 = fileReader.ReadSingle();
                        double m24 = 0;

                        double m31 = fileReader.ReadSingle();
                        double m32 = fileReader.ReadSingle();
                        double m33 = fileReader.ReadSingle();
                        double m34 = 0;

                        double offsetX = fileReader.ReadSingle();
                        double offsetY = fileReader.ReadSingle();
                        double offsetZ = fileReader.ReadSingle();
                        double m44 = 1;

                        _meshChunk.Transform = new Matrix3D(m11, m12, m13, m14,
                                                            m21, m22, m23, m24,
                                                            m31, m32, m33, m34,
                                                            offsetX, offsetY, offsetZ, m44);
                    }
                    break;

                case 0xAFFF: // material
                    {
                        // Fresh brushes and materials are made for every material chunk.
                        // ReadMaterialChunk writes into them through the _current fields, and the
                        // final material is chosen only after all sub-chunks are read.
                        var diffuseBrush = new SolidColorBrush();
                        _currentDiffuseMaterial = new DiffuseMaterial(diffuseBrush);

                        _currentSpecularColor = new SolidColorBrush(Colors.White);
                        _currentSpecularMaterial = new SpecularMaterial(_currentSpecularColor, 0);
                        _currentSpecularLevel = 1;


                        var material3ds = new File3ds.Material3ds();

                        long bytesLeft = chunkLength - 6;
                        while (bytesLeft > 0)
                        {
                            bytesLeft -= ReadMaterialChunk(fileReader, material3ds);

                            if (IsBroken)
                                return 0;
                        }


                        // Materials without a name chunk are parsed but not kept in Materials3ds.
                        if (!string.IsNullOrEmpty(material3ds.Name))
                            Materials3ds[material3ds.Name] = material3ds;


                        // With DisableTransparencies, a solid diffuse brush is made opaque; an
                        // ImageBrush keeps its opacity.
                        if (_currentDiffuseMaterial.Brush is SolidColorBrush)
                        {
                            SolidColorBrush solidBrush = _currentDiffuseMaterial.Brush as SolidColorBrush;

                            if (_disableTransparencies)
                                solidBrush.Opacity = 1;

                            if (solidBrush.Opacity < 1 && _disableTransparencies)
                                solidBrush.Opacity = 1;
                        }

                        // SpecularPower comes from the shininess sub-chunk as glossiness × 100, so
                        // a material without shininess gets only its diffuse part.
                        if (_currentSpecularMaterial.SpecularPower > 0)
                        {
                            if (_importSpecularMaterial)
                            {
                                // Strength scales the specular color after clamping to 0..1: with
                                // strength 0.5, a channel of 200 becomes 100, while alpha is kept.
                                if (_currentSpecularLevel != 1)
                                {
                                    if (_currentSpecularLevel < 0)
                                        _currentSpecularLevel = 0;
                                    else if (_currentSpecularLevel > 1)
                                        _currentSpecularLevel = 1;

                                    _currentSpecularMaterial.Color = Color.FromArgb(_currentSpecularMaterial.Color.A,
                                        Convert.ToByte(_currentSpecularMaterial.Color.R * _currentSpecularLevel),
                                        Convert.ToByte(_currentSpecularMaterial.Color.G * _currentSpecularLevel),
                                        Convert.ToByte(_currentSpecularMaterial.Color.B * _currentSpecularLevel));
                                }

                                _currentMaterialGroup = new MaterialGroup();
                                _currentMaterialGroup.Children.Add(_currentDiffuseMaterial);
                                _currentMaterialGroup.Children.Add(_currentSpecularMaterial);
                                _materials[_currentMaterialName] = _currentMaterialGroup;
                            }
                            else
                            {
                                _materials[_currentMaterialName] = _currentDiffuseMaterial;
                            }
                        }
                        else
                        {
                            _materials[_currentMaterialName] = _currentDiffuseMaterial;
                        }
                    }
                    break;

                // A two-sided chunk read at this level marks the material most recently named.
                // Duplicates and a missing current name are ignored.
                case 0xA081: // two sided
                    {
                        if (string.IsNullOrEmpty(_currentMaterialName) || _twoSided == null || _twoSided.Contains(_currentMaterialName))
                            break;

                        _twoSided.Add(_currentMaterialName);
                    }
                    break;

                case 0x4130: // Face array material group 
                    ReadFaceGroup(fileReader);
                    break;

                case 0xB000: // keyframer data
                    {
                        // The keyframer section follows all objects, so the last mesh is finished
                        // here.
                        if (_meshChunk != null && !_meshChunk.IsPrepared)
                            ScheduleMeshGeometryExtraction(_meshChunk);

                        // The body length excludes the 6-byte header. One frame is assumed until a
                        // segment chunk sets the real count.
                        ReadKeyframerChunk(fileReader, chunkLength - 6, 1);
                    }
                    break;

                case 0x3D3D: // editor chunk - sub chunks are read in the main loop
                    break;

                case 0x4100: // triangle mesh - sub chunks are read in the main loop
                    break;

                case 0x4D4D: // main chunk
                    break;

                default:
                    {
                        // Unknown chunks are skipped whole, which keeps the stream aligned on the
                        // next chunk header.
                        fileReader.ReadBytes(chunkLength - 6); // read to the end of the chunk
                    }
                    break;
            }

            return chunkLength;
        }

        /// <summary>
        /// The length is valid when it is positive and the body (the length minus the 6 header
        /// bytes already read) fits in the stream. At position 100 of a 120-byte stream, a chunk of
        /// length 30 needs 24 more bytes, so it is rejected. Each call also reports reading
        /// progress as the stream position's percentage.
        /// </summary>
        private bool IsChunckLenghtOk(int chunkLength, BinaryReader fileReader, bool throwError)
        {
            bool isBroken = chunkLength <= 0 || fileReader.BaseStream.Position + chunkLength - 6 > fileReader.BaseStream.Length;

            if (isBroken && throwError)
                throw new FileFormatException("Cannot read the 3ds file because the file structure is broken! Please check that the file is a correct 3ds file.");

            if (_backgroundProgress.HasSubscribers)
                _backgroundProgress.Report(Convert.ToInt32((double)fileReader.BaseStream.Position / (double)fileReader.BaseStream.Length * 100d), ReadingFileStage);

            return !isBroken;
        }

        /// <summary>
        /// Fills each face group child's SmoothingGroups from the parent's per-face masks, using
        /// FaceIndices to map child faces to parent faces. Children that already have a list are
        /// left unchanged.
        /// </summary>
        private void CopySmoothingGroupsToChildren(MeshNode meshNode)
        {
            if (!meshNode.HasFaceGroups)
                return;

            foreach (MeshNode childNode in meshNode.Children)
            {
                if (childNode.SmoothingGroups == null)
                {
                    childNode.SmoothingGroups = new List<uint>();

                    for (int i = 0; i < childNode.FaceIndices.Length; i++)
                        childNode.SmoothingGroups.Add(meshNode.SmoothingGroups[childNode.FaceIndices[i]]);
                }
            }
        }

        /// <summary>
        /// Reads keyframer sub-chunks until length bytes are consumed. Object nodes attach tracks,
        /// pivot, id and parent id to mesh nodes. Camera, light and target nodes go into the
        /// animation dictionary, and targets are merged into their camera or spot light in
        /// whichever order they arrive. framesCount is passed on to every later track group read,
        /// after any segment chunk has updated it.
        /// </summary>
        private void ReadKeyframerChunk(BinaryReader binaryReader, int length, int framesCount)
        {
            while (length > 0)
            {
                ushort chunkId = binaryReader.ReadUInt16();
                int chunkLength = binaryReader.ReadInt32();

                if (!IsChunckLenghtOk(chunkLength, binaryReader, !TryReadBrokenFiles))
                {
                    IsBroken = true;
                    return;
                }

                switch (chunkId)
                {
                    case 0xB00A: // keyframer header
                        {
                            binaryReader.ReadUInt16();
                            ChunkReader.ReadCString(binaryReader);
                            binaryReader.ReadInt32();
                        }
                        break;

                    case 0xB009: // current frame
                        {
                            binaryReader.ReadInt32();
                        }
                        break;

                    case 0xB008: // frames segment
                        {
                            // The segment is stored on the current mesh node; frames 0 to 100 give
                            // a count of 101.
                            _meshChunk.SegmentStartFrame = binaryReader.ReadInt32();
                            _meshChunk.SegmentEndFrame = binaryReader.ReadInt32();
                            framesCount = _meshChunk.SegmentEndFrame - _meshChunk.SegmentStartFrame + 1;
                        }
                        break;

                    case 0xB002: // object node
                        {
                            var objectNode = new ObjectNode();
                            ReadKeyframeTrackGroup(binaryReader, chunkLength - 6, framesCount, objectNode);

                            foreach (File3ds.BaseKeyframesTrack track in objectNode.Tracks)
                            {
                                if (track is File3ds.PositionTracks)
                                    objectNode.PositionTrack = track as File3ds.PositionTracks;
                                else if (track is File3ds.RotationTracks)
                                    objectNode.RotationTrack = track as File3ds.RotationTracks;
                                else if (track is File3ds.ScaleTracks)
                                    objectNode.ScaleTrack = track as File3ds.ScaleTracks;
                            }

                            string nodeName = objectNode.Settings.Name;
                            MeshNode meshNode = null;

                            // A dummy gets a generated key from the node header count. The header
                            // already incremented _instancesCount, so the third header read gives
                            // DUMMY_2. The dummy's Name is the instance tag, which is also the key
                            // of its animation entry.
                            if (nodeName == "$$$DUMMY")
                            {
                                nodeName = "DUMMY_" + (_instancesCount - 1).ToString();
                                objectNode.Settings.Name = nodeName;

                                var dummyNode = new MeshNode();
                                dummyNode.Name = objectNode.Settings.Tag;
                                dummyNode.IsDummy = true;

                                _meshNodes.Add(nodeName, dummyNode);
                                meshNode = dummyNode;
                            }
                            else if (objectNode.Settings.Tag != "")
                            {
                                // instance of an existing object
                                if (_meshNodes.ContainsKey(nodeName))
                                {
                                    // A node with an instance tag and an existing object name is
                                    // an instance: the mesh node is cloned, renamed to the tag and
                                    // registered under it.
                                    meshNode = _meshNodes[nodeName].Clone();
                                    meshNode.Name = objectNode.Settings.Tag;
                                    nodeName = objectNode.Settings.Tag;

                                    _meshNodes.Add(nodeName, meshNode);
                                    AddNamesObject(nodeName, meshNode);
                                }
                            }
                            else if (_meshNodes.ContainsKey(nodeName))
                            {
                                meshNode = _meshNodes[nodeName];
                            }

                            if (meshNode != null)
                            {
                                meshNode.Tracks = objectNode.Tracks;
                                meshNode.Animation = objectNode;
                                meshNode.Center = objectNode.Pivot;
                                meshNode.NodeId = objectNode.Settings.Id;
                                // The parent id is taken from Settings.Flags. ConnectParentNodes
                                // resolves it after the read, and -1 means no parent.
                                meshNode.ParentId = objectNode.Settings.Flags;

                                // Only the first track group per name is kept, so a later node
                                // with the same name does not replace the animation.
                                if (!_animationHierarchyItemsByInstanceName.ContainsKey(meshNode.Name))
                                    _animationHierarchyItemsByInstanceName.Add(meshNode.Name, objectNode);
                            }
                        }
                        break;

                    case 0xB003: // camera node
                        {
                            var cameraKeyframes = new CameraKeyframes();
                            ReadKeyframeTrackGroup(binaryReader, chunkLength - 6, framesCount, cameraKeyframes);

                            foreach (File3ds.BaseKeyframesTrack track in cameraKeyframes.Tracks)
                            {
                                if (track is File3ds.PositionTracks)
                                {
                                    cameraKeyframes.Position = track as File3ds.PositionTracks;
                                    // A camera counts as animated only when position or field of
                                    // view has more than one key; roll keys are not counted.
                                    if (cameraKeyframes.Position.Keys.Length > 1)
                                        IsCameraAnimated = true;
                                }
                                else if (track is File3ds.FovTracks)
                                {
                                    cameraKeyframes.Fov = track as File3ds.FovTracks;
                                    if (cameraKeyframes.Fov.Keys.Length > 1)
                                        IsCameraAnimated = true;
                                }
                                else if (track is File3ds.RollTracks)
                                {
                                    cameraKeyframes.Roll = track as File3ds.RollTracks;
                                }
                            }

                            string nodeName = cameraKeyframes.Settings.Name;
                            KeyframeTrackGroup existingGroup = null;
                            string existingName;

                            if (_animationHierarchyItemsByInstanceName.ContainsKey(nodeName))
                            {
                                existingName = nodeName;
                                existingGroup = _animationHierarchyItemsByInstanceName[nodeName];
                            }
                            else
                            {
                                // Without an exact entry, the name plus .Target cut to 10
                                // characters is tried, so "Camera01" looks for "Camera01.T".
                                existingName = nodeName + ".Target";
                                if (existingName.Length > 10)
                                    existingName = existingName.Substring(0, 10);

                                if (_animationHierarchyItemsByInstanceName.ContainsKey(existingName))
                                    existingGroup = _animationHierarchyItemsByInstanceName[existingName];
                            }

                            // If the target was read first, its position track moves into this
                            // camera and the target's separate entry is removed.
                            if (existingGroup != null && existingGroup is PositionKeyframes)
                            {
                                cameraKeyframes.TargetPosition = ((PositionKeyframes)existingGroup).Position;
                                _animationHierarchyItemsByInstanceName.Remove(existingName);
                            }

                            // Add throws on a name that is still taken; under TryReadBrokenFiles
                            // the catch in ReadStream then only marks the file broken.
                            _animationHierarchyItemsByInstanceName.Add(nodeName, cameraKeyframes);
                        }
                        break;

                    case 0xB004: // camera target node
                        {
                            var targetKeyframes = new PositionKeyframes();
                            ReadKeyframeTrackGroup(binaryReader, chunkLength - 6, framesCount, targetKeyframes);

                            foreach (File3ds.BaseKeyframesTrack track in targetKeyframes.Tracks)
                            {
                                if (track is File3ds.PositionTracks)
                                    targetKeyframes.Position = track as File3ds.PositionTracks;
                            }

                            string nodeName = targetKeyframes.Settings.Name;
                            KeyframeTrackGroup existingGroup = null;

                            if (_animationHierarchyItemsByInstanceName.ContainsKey(nodeName))
                            {
                                existingGroup = _animationHierarchyItemsByInstanceName[nodeName];
                            }
                            else
                            {
                                // Without an exact entry, the part before the first dot is tried,
                                // so "Camera01.Target" finds "Camera01".
                                int dotIndex = nodeName.IndexOf('.');
                                string baseName;
                                if (dotIndex == -1)
                                    baseName = nodeName;
                                else
                                    baseName = nodeName.Substring(0, dotIndex);

                                if (_animationHierarchyItemsByInstanceName.ContainsKey(baseName))
                                    existingGroup = _animationHierarchyItemsByInstanceName[baseName];
                            }

                            // A camera read earlier takes this target track. Otherwise the target
                            // is stored under its own name, but only when no entry exists, for a
                            // camera read later to pick up.
                            if (existingGroup != null && existingGroup is CameraKeyframes)
                            {
                                ((CameraKeyframes)existingGroup).TargetPosition = targetKeyframes.Position;
                            }
                            else if (existingGroup == null || !(existingGroup is LightNode))
                            {
                                if (existingGroup == null)
                                    _animationHierarchyItemsByInstanceName.Add(nodeName, targetKeyframes);
                            }
                        }
                        break;

                    case 0xB005: // omni light node
                        {
                            var lightNode = new LightNode();
                            ReadKeyframeTrackGroup(binaryReader, chunkLength - 6, framesCount, lightNode);

                            foreach (File3ds.BaseKeyframesTrack track in lightNode.Tracks)
                            {
                                if (track is File3ds.PositionTracks)
                                    lightNode.PositionTrack = track as File3ds.PositionTracks;
                                else if (track is File3ds.ColorTracks)
                                    lightNode.ColorTrack = track as File3ds.ColorTracks;
                            }

                            // Omni light tracks are stored under the node name, and Add throws on
                            // a duplicate name.
                            _animationHierarchyItemsByInstanceName.Add(lightNode.Settings.Name, lightNode);
                        }
                        break;

                    case 0xB007: // spot light node
                        {
                            var spotLightNode = new SpotLightNode();
                            ReadKeyframeTrackGroup(binaryReader, chunkLength - 6, framesCount, spotLightNode);

                            foreach (File3ds.BaseKeyframesTrack track in spotLightNode.Tracks)
                            {
                                if (track is File3ds.PositionTracks)
                                    spotLightNode.PositionTrack = track as File3ds.PositionTracks;
                                else if (track is File3ds.ColorTracks)
                                    spotLightNode.ColorTrack = track as File3ds.ColorTracks;
                            }

                            string nodeName = spotLightNode.Settings.Name;
                            KeyframeTrackGroup existingGroup = null;
                            string existingName;

                            if (_animationHierarchyItemsByInstanceName.ContainsKey(nodeName))
                            {
                                existingName = nodeName;
                                existingGroup = _animationHierarchyItemsByInstanceName[nodeName];
                            }
                            else
                            {
                                existingName = nodeName + ".Target";
                                if (existingName.Length > 10)
                                    existingName = existingName.Substring(0, 10);

                                if (_animationHierarchyItemsByInstanceName.ContainsKey(existingName))
                                    existingGroup = _animationHierarchyItemsByInstanceName[existingName];
                            }

                            // A spot target read earlier, stored as a CameraNode, hands over its
                            // position track and is then removed.
                            if (existingGroup != null && existingGroup is CameraNode)
                            {
                                spotLightNode.TargetTrack = ((CameraNode)existingGroup).PositionTrack;
                                _animationHierarchyItemsByInstanceName.Remove(existingName);
                            }

                            _animationHierarchyItemsByInstanceName.Add(nodeName, spotLightNode);
                        }
                        break;

                    case 0xB006: // spot light target node
                        {
                            var targetNode = new CameraNode();
                            ReadKeyframeTrackGroup(binaryReader, chunkLength - 6, framesCount, targetNode);

                            foreach (File3ds.BaseKeyframesTrack track in targetNode.Tracks)
                            {
                                if (track is File3ds.PositionTracks)
                                    targetNode.PositionTrack = track as File3ds.PositionTracks;
                            }

                            string nodeName = targetNode.Settings.Name;
                            // Target names are made to end with .Target before lookup, and the
                            // part before the first dot is the fallback key. "Spot01" becomes
                            // "Spot01.Target", which then matches an entry "Spot01".
                            if (!nodeName.EndsWith(".Target"))
                                nodeName += ".Target";

                            KeyframeTrackGroup existingGroup = null;

                            if (_animationHierarchyItemsByInstanceName.ContainsKey(nodeName))
                            {
                                existingGroup = _animationHierarchyItemsByInstanceName[nodeName];
                            }
                            else
                            {
                                int dotIndex = nodeName.IndexOf('.');
                                string baseName;
                                if (dotIndex == -1)
                                    baseName = nodeName;
                                else
                                    baseName = nodeName.Substring(0, dotIndex);

                                if (_animationHierarchyItemsByInstanceName.ContainsKey(baseName))
                                    existingGroup = _animationHierarchyItemsByInstanceName[baseName];
                            }

                            if (existingGroup != null && existingGroup is SpotLightNode)
                                ((SpotLightNode)existingGroup).TargetTrack = targetNode.PositionTrack;
                            else
                                _animationHierarchyItemsByInstanceName.Add(nodeName, targetNode);
                        }
                        break;

                    case 0xB001: // ambient light node
                        binaryReader.ReadBytes(chunkLength - 6);
                        break;

                    default:
                        binaryReader.ReadBytes(chunkLength - 6);
                        break;
                }

                if (IsBroken)
                    return;

                length -= chunkLength;
            }
        }

        /// <summary>
        /// Fills a track group from its sub-chunks until length bytes are consumed: header,
        /// instance tag, id, pivot and animation tracks. After File3ds track classes parse a track
        /// chunk, the stream is moved to the chunk end, so a parser that reads fewer bytes than the
        /// chunk holds cannot shift the following headers. Handled chunks continue the loop; other
        /// chunks fall through to the skip at the bottom.
        /// </summary>
        private void ReadKeyframeTrackGroup(BinaryReader binaryReader, int length, int framesCount, KeyframeTrackGroup trackGroup)
        {
            for (; length > 0; )
            {
                ushort chunkId = binaryReader.ReadUInt16();
                int chunkLength = binaryReader.ReadInt32();

                if (!IsChunckLenghtOk(chunkLength, binaryReader, !TryReadBrokenFiles))
                {
                    IsBroken = true;
                    return;
                }

                long position;

                switch (chunkId)
                {
                    case 0xB010: // node header
                        {
                            // A header keeps any id already on the group (anything other than -1).
                            // Otherwise the group takes the running header count, which grows by
                            // one with each header.
                            int previousId = trackGroup.Settings.Id;
                            trackGroup.Settings = new NamedObjectRecord(binaryReader);

                            if (previousId != -1)
                                trackGroup.Settings.Id = previousId;
                            else
                                trackGroup.Settings.Id = _instancesCount;

                            _instancesCount++;
                        }
                        length -= chunkLength;
                        continue;

                    case 0xB011: // instance name
                        trackGroup.Settings.Tag = ChunkReader.ReadCString(binaryReader);
                        length -= chunkLength;
                        continue;

                    case 0xB030: // node id
                        // An explicit node id chunk overrides the id the header gave.
                        trackGroup.Settings.Id = binaryReader.ReadInt16();
                        length -= chunkLength;
                        continue;

                    case 0xB014: // bounding box
                        binaryReader.ReadSingle();
                        binaryReader.ReadSingle();
                        binaryReader.ReadSingle();
                        binaryReader.ReadSingle();
                        binaryReader.ReadSingle();
                        binaryReader.ReadSingle();
                        length -= chunkLength;
                        continue;

                    case 0xB013: // pivot
                        {
                            double x = binaryReader.ReadSingle();
                            double y = binaryReader.ReadSingle();
                            double z = binaryReader.ReadSingle();
                            var pivot = new Point3D(x, y, z);

                            // Only object nodes keep a pivot. It becomes the mesh node's Center,
                            // which UpdateTransform moves to the origin before the animation
                            // transform.
                            if (trackGroup is ObjectNode)
                                ((ObjectNode)trackGroup).Pivot = pivot;
                        }
                        length -= chunkLength;
                        continue;

                    case 0xB020: // position track
                        position = binaryReader.BaseStream.Position;
                        trackGroup.Tracks.Add(new File3ds.PositionTracks(binaryReader));
                        binaryReader.BaseStream.Seek(position + chunkLength - 6, SeekOrigin.Begin);
                        length -= chunkLength;
                        continue;

                    case 0xB021: // rotation track
                        position = binaryReader.BaseStream.Position;
                        trackGroup.Tracks.Add(new File3ds.RotationTracks(binaryReader));
                        binaryReader.BaseStream.Seek(position + chunkLength - 6, SeekOrigin.Begin);
                        length -= chunkLength;
                        continue;

                    case 0xB022: // scale track
                        position = binaryReader.BaseStream.Position;
                        trackGroup.Tracks.Add(new File3ds.ScaleTracks(binaryReader));
                        binaryReader.BaseStream.Seek(position + chunkLength - 6, SeekOrigin.Begin);
                        length -= chunkLength;
                        continue;

                    case 0xB025: // color track
                        position = binaryReader.BaseStream.Position;
                        trackGroup.Tracks.Add(new File3ds.ColorTracks(binaryReader));
                        binaryReader.BaseStream.Seek(position + chunkLength - 6, SeekOrigin.Begin);
                        length -= chunkLength;
                        continue;

                    case 0xB023: // fov track
                        position = binaryReader.BaseStream.Position;
                        trackGroup.Tracks.Add(new File3ds.FovTracks(binaryReader));
                        binaryReader.BaseStream.Seek(position + chunkLength - 6, SeekOrigin.Begin);
                        length -= chunkLength;
                        continue;

                    case 0xB012:
                        break;

                    case 0xB024: // roll track - not processed
                        break;
                }

                // Chunks not handled above, including 0xB012 and roll tracks, are skipped by their
                // body length.
                binaryReader.ReadBytes(chunkLength - 6);

                length -= chunkLength;
            }
        }

        /// <summary>
        /// Linear search for the first node whose NodeId matches; -1 or no match gives null.
        /// </summary>
        private MeshNode GetNodeById(int id)
        {
            MeshNode foundNode = null;

            if (id != -1)
            {
                foreach (MeshNode meshNode in _meshNodes.Values)
                {
                    if (meshNode.NodeId == id)
                    {
                        foundNode = meshNode;
                        break;
                    }
                }
            }

            return foundNode;
        }

        /// <summary>
        /// Reads one light sub-chunk into _currentLight and returns its full length so the caller
        /// can count down the parent's bytes. On a bad length it returns 0 with IsBroken set.
        /// </summary>
        private long ReadLightChunk(BinaryReader fileReader)
        {
            ushort chunkId = fileReader.ReadUInt16();
            int chunkLength = fileReader.ReadInt32();

            if (!IsChunckLenghtOk(chunkLength, fileReader, !TryReadBrokenFiles))
            {
                IsBroken = true;
                return 0;
            }

            switch (chunkId)
            {
                // A spot chunk replaces the current light with a SpotLight that has the same
                // position and color and aims at the target. Hotspot and falloff become the inner
                // and outer cone angles. After its 20-byte record (target, hotspot, falloff), the
                // chunk holds nested light sub-chunks, read recursively.
                case 0x4610: // spot light
                    {
                        double x = fileReader.ReadSingle();
                        double y = fileReader.ReadSingle();
                        double z = fileReader.ReadSingle();

                        Point3D target = AxisConverter.CreatePoint(x, y, z);

                        float hotspot = fileReader.ReadSingle();
                        float falloff = fileReader.ReadSingle();

                        Vector3D direction = target - ((PointLight)_currentLight).Position;
                        direction.Normalize();

                        var spotLight = new SpotLight();
                        spotLight.Position = ((PointLight)_currentLight).Position;
                        spotLight.Direction = direction;
                        spotLight.Color = _currentLight.Color;
                        spotLight.InnerConeAngle = Convert.ToDouble(hotspot);
                        spotLight.OuterConeAngle = Convert.ToDouble(falloff);

                        _currentLight = spotLight;

                        long bytesLeft = chunkLength - 6 - 20;
                        while (bytesLeft > 0)
                        {
                            bytesLeft -= ReadLightChunk(fileReader);

                            if (IsBroken)
                                return 0;
                        }
                    }
                    break;

                case 0x4659: // inner range
                    fileReader.ReadSingle();
                    break;

                case 0x465A: // outer range
                    {
                        // Stored as the range as soon as it is read; the light chunk later
                        // replaces it with infinity unless attenuation was switched on and
                        // ReadLightRange is true.
                        float range = fileReader.ReadSingle();

                        if (_currentLight is PointLightBase)
                            ((PointLightBase)_currentLight).Range = range;
                    }
                    break;

                case 0x4620: // light off
                    _currentLightHasRangeAttenation = false;
                    break;

                case 0x4625: // attenuation on
                    _currentLightHasRangeAttenation = true;
                    break;

                case 0x465B: // multiplier
                    {
                        float multiplier = fileReader.ReadSingle();

                        // Only multipliers below 1 change the color, and each channel is
                        // truncated: 255 × 0.5 = 127.5 becomes 127. Multipliers of 1 or more leave
                        // the color as it is, and alpha becomes opaque here.
                        if (multiplier < 1f)
                        {
                            Color color = Color.FromRgb((byte)(_currentLight.Color.R * multiplier),
                                                        (byte)(_currentLight.Color.G * multiplier),
                                                        (byte)(_currentLight.Color.B * multiplier));
                            _currentLight.Color = color;
                        }
                    }
                    break;

                case 0x0010: // float color
                    _currentLight.Color = ChunkReader.ReadFloatColor(fileReader);
                    break;

                case 0x0011: // byte color
                    _currentLight.Color = ChunkReader.ReadByteColor(fileReader);
                    break;

                default:
                    fileReader.ReadBytes(chunkLength - 6);
                    break;
            }

            return chunkLength;
        }

        /// <summary>
        /// Reads position, target, bank angle and lens length, and builds a PerspectiveCamera
        /// looking from the position to the target.
        /// </summary>
        private Camera ReadCamera(BinaryReader fileReader)
        {
            double fromX = fileReader.ReadSingle();
            double y = fileReader.ReadSingle();
            double z = fileReader.ReadSingle();

            Point3D source = AxisConverter.CreatePoint(fromX, y, z);

            double aimX = fileReader.ReadSingle();
            y = fileReader.ReadSingle();
            z = fileReader.ReadSingle();

            Point3D target = AxisConverter.CreatePoint(aimX, y, z);


            float bank = fileReader.ReadSingle();
            float fov = fileReader.ReadSingle(); // camera lens in mm

            PerspectiveCamera camera = new PerspectiveCamera();
            camera.Position = source;
            camera.LookDirection = target - source;

            // The lens length in mm is turned into WPF's horizontal field of view using the 44.2
            // constant, so a 35 mm lens gives 2 × atan(44.2 / 70) ≈ 64.5 degrees. A lens of about
            // 0 or about 53.33 mm gives 45 degrees directly.
            if (Math.Abs(fov) < 0.1)
                camera.FieldOfView = 45;
            else if (Math.Abs(fov - 53.33) < 0.1)
                camera.FieldOfView = 45;
            else
                camera.FieldOfView = 2 * Math.Atan(44.2 / (fov * 2d)) * 180 / Math.PI;


            // VectorHelper derives the up vector from the look direction and the bank angle.
            camera.UpDirection = VectorHelper.GetPerpendicularVector(camera.LookDirection, bank);

            camera.NearPlaneDistance = 0.1;
            camera.FarPlaneDistance = 10000.0;

            // The far plane is at least 10000 and at least three times the camera-to-target
            // distance, so a distance of 5000 gives 15000.
            if (camera.FarPlaneDistance < camera.LookDirection.Length * 3)
                camera.FarPlaneDistance = camera.LookDirection.Length * 3;

            return camera;
        }

        /// <summary>
        /// Reads one material sub-chunk into both the raw Material3ds and the current WPF diffuse
        /// and specular objects. It returns the chunk length consumed, or 0 with IsBroken set on a
        /// bad length. solidColorBrush is captured before the chunk is read, so it is null once a
        /// texture has replaced the diffuse brush with an ImageBrush.
        /// </summary>
        private long ReadMaterialChunk(BinaryReader fileReader, File3ds.Material3ds material3ds)
        {
            var diffuseMaterial = _currentDiffuseMaterial;

            SolidColorBrush solidColorBrush;
            if (diffuseMaterial.Brush is SolidColorBrush)
                solidColorBrush = (SolidColorBrush)diffuseMaterial.Brush;
            else
                solidColorBrush = null;


            ushort chunkId = fileReader.ReadUInt16();
            int chunkLength = fileReader.ReadInt32();

            if (!IsChunckLenghtOk(chunkLength, fileReader, !TryReadBrokenFiles))
            {
                IsBroken = true;
                return 0;
            }


            switch (chunkId)
            {
                case 0xA000: // material name
                    {
                        string name = ChunkReader.ReadCString(fileReader);

                        _currentMaterialName = name;
                        material3ds.Name = name;
                        break;
                    }

                case 0xA020: // diffuse color
                    {
                        solidColorBrush.Color = ChunkReader.ReadColorChunk(fileReader);
                        material3ds.DiffuseColor = solidColorBrush.Color;
                        break;
                    }

                case 0xA010: // ambient color
                    {
                        material3ds.AmbientColor = ChunkReader.ReadColorChunk(fileReader);
                        break;
                    }

                // The value read into Material3ds.Opacity is used as transparency, so opacity is
                // one minus it: 0.25 gives 0.75. It goes to whichever brush the diffuse material
                // holds now.
                case 0xA050: // transparency
                    {
                        material3ds.Opacity = ChunkReader.ReadFloatChunk(fileReader);

                        double opacity = 1f - material3ds.Opacity;

                        if (opacity != 1)
                        {
                            if (solidColorBrush != null)
                                solidColorBrush.Opacity = opacity;
                            else if (diffuseMaterial.Brush is ImageBrush)
                                ((ImageBrush)diffuseMaterial.Brush).Opacity = opacity;
                        }

                        break;
                    }

                case 0xA081: // two sided
                    {
                        _twoSided.Add(_currentMaterialName);
                        material3ds.IsTwoSided = true;
                        break;
                    }

                case 0xA085: // wireframe
                    {
                        material3ds.IsWireframe = true;
                        break;
                    }

                case 0xA088: // face map
                    {
                        material3ds.IsFacemap = true;
                        break;
                    }

                case 0xA040: // shininess
                    {
                        float glossiness = ChunkReader.ReadFloatChunk(fileReader);

                        material3ds.Glossiness = glossiness;

                        // Glossiness in 0..1 becomes a specular power of 0..100; a power of 0
                        // leaves the material diffuse only when it is stored.
                        _currentSpecularMaterial.SpecularPower = glossiness * 100d;
                        break;
                    }

                case 0xA041: // shininess strength
                    {
                        _currentSpecularLevel = ChunkReader.ReadFloatChunk(fileReader);

                        material3ds.SpecularLevel = (float)_currentSpecularLevel;
                        break;
                    }

                case 0xA030: // specular color
                    {
                        _currentSpecularColor.Color = ChunkReader.ReadColorChunk(fileReader);
                        material3ds.SpecularColor = _currentSpecularColor.Color;
                        break;
                    }

                case 0xA200: // texture map
                case 0xA204: // specular map
                case 0xA210: // opacity map
                case 0xA220: // reflection map
                case 0xA230: // bump map
                    {
                        // All five map kinds are parsed and kept in Maps, but only the diffuse
                        // texture changes the WPF brush.
                        File3ds.MaterialMap3ds.MapTypes mapType = File3ds.MaterialMap3ds.ToMapType(chunkId);

                        var materialMap3ds = new File3ds.MaterialMap3ds();
                        materialMap3ds.MapType = mapType;

                        if (material3ds.Maps == null)
                            material3ds.Maps = new List<File3ds.MaterialMap3ds>();

                        material3ds.Maps.Add(materialMap3ds);


                        long bytesLeft = (chunkLength - 6);
                        while (bytesLeft > 0)
                        {
                            bytesLeft -= ReadTextureChunk(fileReader, materialMap3ds);

                            if (IsBroken)
                                return 0;
                        }

                        // When the texture image was not loaded, use the diffuse color instead
                        if (mapType == File3ds.MaterialMap3ds.MapTypes.DuffuseColor)
                        {
                            // Falls back to the solid brush captured at the start of this
                            // sub-chunk, whether the diffuse brush is an ImageBrush without an
                            // image or some other brush.
                            if (diffuseMaterial.Brush is ImageBrush)
                            {
                                if (((ImageBrush)diffuseMaterial.Brush).ImageSource == null)
                                    diffuseMaterial.Brush = solidColorBrush;
                            }
                            else
                            {
                                diffuseMaterial.Brush = solidColorBrush;
                            }
                        }
                        break;
                    }

                case 0xA08A: // falloff in
                    {
                        material3ds.IsFallIn = true;
                        break;
                    }

                case 0xA100: // shading
                    {
                        material3ds.Shading = fileReader.ReadUInt16();
                        break;
                    }

                case 0xA052: // falloff amount
                    {
                        material3ds.FalloffAmount = ChunkReader.ReadFloatChunk(fileReader);
                        break;
                    }

                case 0xA084: // self illumination
                    {
                        material3ds.SelfIllumination = ChunkReader.ReadFloatChunk(fileReader);
                        break;
                    }

                case 0xA087: // wire size
                    {
                        material3ds.WireSize = fileReader.ReadSingle();
                        break;
                    }

                default:
                    {
                        fileReader.ReadBytes(chunkLength - 6);
                        break;
                    }
            }

            return chunkLength;
        }

        /// <summary>
        /// Reads one texture map sub-chunk. For a diffuse map, the diffuse brush is first turned
        /// into a tiled ImageBrush if it is not one yet. The brush's current Viewport is then
        /// copied, so scale and offset sub-chunks can edit the copy and write it back.
        /// </summary>
        private long ReadTextureChunk(BinaryReader fileReader, File3ds.MaterialMap3ds materialMap3ds)
        {
            bool isDiffuseMap = materialMap3ds.MapType == File3ds.MaterialMap3ds.MapTypes.DuffuseColor;

            DiffuseMaterial diffusematerial = _currentDiffuseMaterial;

            Rect currentViewport = new Rect();


            if (isDiffuseMap)
            {
                if (!(diffusematerial.Brush is ImageBrush))
                {
                    _currentMaterialImage = new ImageBrush();

                    diffusematerial.Brush = _currentMaterialImage;

                    _currentMaterialImage.TileMode = TileMode.Tile;
                    _currentMaterialImage.ViewportUnits = BrushMappingMode.Absolute;

                    // Creates a flip so that textures aren't upside down in WPF
                    _currentMaterialImage.Transform = new MatrixTransform(1, 0, 0, -1, 0, 1);
                }
                else
                {
                    _currentMaterialImage = (ImageBrush)diffusematerial.Brush;
                }

                currentViewport = _currentMaterialImage.Viewport;
            }

            ushort chunkId = fileReader.ReadUInt16();
            int chunkLength = fileReader.ReadInt32();

            if (!IsChunckLenghtOk(chunkLength, fileReader, !TryReadBrokenFiles))
            {
                IsBroken = true;
                return 0;
            }

            switch (chunkId)
            {
                case 0xA300: // mapping filename
                    {
                        string originalFileName = ChunkReader.ReadCString(fileReader);
                        materialMap3ds.OriginalFileName = originalFileName;

                        string resolvedFullTextureFileName;
                        // Non-diffuse maps only resolve the path (loadImage is false), so the
                        // texture callbacks still see them but no image is loaded.
                        ImageSource textureImage = LoadImageSource(originalFileName, isDiffuseMap, out resolvedFullTextureFileName);

                        materialMap3ds.FullFilePath = resolvedFullTextureFileName;

                        if (isDiffuseMap && textureImage != null)
                            _currentMaterialImage.ImageSource = textureImage;

                        break;
                    }

                case 0xA354: // mapping U scale
                    {
                        materialMap3ds.UScale = fileReader.ReadSingle();

                        double uScale = materialMap3ds.UScale;

                        // Viewport edits happen only when DisableTextureOffset is false, while
                        // Initialize sets it to true.
                        if (!DisableTextureOffset)
                        {
                            if (isDiffuseMap)
                            {
                                // U scale sets the tile width to its reciprocal, so a scale of 2
                                // gives tiles 0.5 wide and the image repeats twice across the 0..1
                                // texture range. The X origin is taken from the viewbox centre.
                                currentViewport.Width = 1d / Math.Abs(uScale);
                                currentViewport.X = _currentMaterialImage.Viewbox.X - (_currentMaterialImage.Viewbox.Width / 2);
                                _currentMaterialImage.Viewport = currentViewport;
                            }
                        }

                        break;
                    }

                case 0xA356: // mapping V scale 
                    {
                        materialMap3ds.VScale = fileReader.ReadSingle();

                        double vScale = materialMap3ds.VScale;

                        if (!DisableTextureOffset)
                        {
                            if (isDiffuseMap)
                            {
                                currentViewport.Height = 1d / Math.Abs(vScale);
                                currentViewport.Y = _currentMaterialImage.Viewbox.Y - (_currentMaterialImage.Viewbox.Height / 2);
                                _currentMaterialImage.Viewport = currentViewport;
                            }
                        }

                        break;
                    }

                case 0xA35A: // mapping V offset 
                    {
                        materialMap3ds.VOffset = fileReader.ReadSingle();

                        double vOffset = materialMap3ds.VOffset;

                        if (!DisableTextureOffset)
                        {
                            if (isDiffuseMap)
                            {
                                // Offsets shift the copied viewport origin, adding to the position
                                // that scale chunks have set.
                                currentViewport.Y += vOffset;
                                _currentMaterialImage.Viewport = currentViewport;
                            }
                        }
                        break;
                    }

                case 0xA358: // mapping U offset 
                    {
                        materialMap3ds.UOffset = fileReader.ReadSingle();

                        double uOffset = materialMap3ds.UOffset;

                        if (!DisableTextureOffset)
                        {
                            if (isDiffuseMap)
                            {
                                currentViewport.X += uOffset;
                                _currentMaterialImage.Viewport = currentViewport;
                            }
                        }
                        break;
                    }

                case 0x0030: // amount
                    {
                        materialMap3ds.Amount = fileReader.ReadInt16();
                        break;
                    }

                case 0xA351: // mapping parameters: tiling, mirroring, decaling
                    {
                        materialMap3ds.TilingFlags = fileReader.ReadUInt16();
                        break;
                    }

                case 0xA353: // mapping blur
                    {
                        materialMap3ds.Blur = fileReader.ReadSingle();
                        break;
                    }

                case 0xA252:
                    {
                        fileReader.ReadUInt16();
                        // not processed
                        break;
                    }

                default:
                    {
                        fileReader.ReadBytes(chunkLength - 6);
                        break;
                    }
            }

            return chunkLength;
        }

        /// <summary>
        /// Resolves a texture name from the file to a path and, when loadImage is true, loads the
        /// image. For file reads the base folder is TexturesPath (with forward slashes made
        /// backslashes) or the model file's folder. For stream reads it is TexturesPath alone, and
        /// a path containing / counts as non-local and is not checked on disk. Resolution then
        /// tries name fallbacks, ResolveTextureFileCallback and MissingTextureFileName. Loading
        /// uses CreateTextureCallback, TgaReader or BitmapImage, and any load error gives null.
        /// </summary>
        private ImageSource LoadImageSource(string originalFileName, bool loadImage, out string resolvedFullTextureFileName)
        {
            string textureFilePath = "";

            ImageSource textureImage = null;

            resolvedFullTextureFileName = null;


            string fullTextureFileName;

            bool isLocalTexturePath;
            if (!string.IsNullOrEmpty(_fileName))
            {
                if (!string.IsNullOrEmpty(_texturesPath))
                {
                    string texturesPath;
                    if (_texturesPath.Contains("/"))
                        texturesPath = _texturesPath.Replace('/', '\\');
                    else
                        texturesPath = _texturesPath;

                    textureFilePath = texturesPath;
                }
                else
                {
                    textureFilePath = System.IO.Path.GetDirectoryName(_fileName);
                }

                isLocalTexturePath = true;
                try
                {
                    // Path.Combine throws ArgumentException on invalid path characters; such names
                    // are treated as unresolved.
                    fullTextureFileName = System.IO.Path.Combine(textureFilePath, originalFileName);
                }
                catch (ArgumentException)
                {
                    fullTextureFileName = null;
                }
            }
            else if (!string.IsNullOrEmpty(_texturesPath))
            {
                string directorySeparator;
                if (_texturesPath.Contains("/"))
                {
                    directorySeparator = "/";
                    isLocalTexturePath = false;
                }
                else
                {
                    directorySeparator = "\\";
                    isLocalTexturePath = true;
                }

                // A trailing separator is dropped so exactly one is inserted: "textures/" and
                // "wood.jpg" give "textures/wood.jpg".
                if (_texturesPath.EndsWith(directorySeparator))
                    textureFilePath = _texturesPath.Substring(0, _texturesPath.Length - 1);
                else
                    textureFilePath = _texturesPath;

                fullTextureFileName = textureFilePath + directorySeparator + originalFileName;
            }
            else
            {
                // No path to look for texture image
                fullTextureFileName = null;
                isLocalTexturePath = false;
            }


            string textureExtension, textureFileNameWithoutExtension;

            if (fullTextureFileName != null)
            {
                textureExtension = System.IO.Path.GetExtension(originalFileName);
                textureFileNameWithoutExtension = System.IO.Path.GetFileNameWithoutExtension(originalFileName);

                if (TextureExtensions.IndexOf(textureExtension.ToLower()) != -1)
                {
                    resolvedFullTextureFileName = fullTextureFileName;

                    // Use the only file that starts with the (shortened) texture name
                    if (isLocalTexturePath && !File.Exists(resolvedFullTextureFileName) &&
                        textureFileNameWithoutExtension.Length == 8 && Directory.Exists(textureFilePath))
                    {
                        // Names of exactly eight characters are treated as possibly shortened. If
                        // "BRICKWAL.jpg" is not on disk, the folder is searched for
                        // "BRICKWAL*.jpg" and a single match is used; zero or several matches keep
                        // the original path.
                        string[] textureFiles = Directory.GetFiles(textureFilePath, textureFileNameWithoutExtension + "*" + textureExtension);
                        if (textureFiles != null && textureFiles.Length == 1)
                            resolvedFullTextureFileName = textureFiles[0];
                    }
                }
                else if (isLocalTexturePath)
                {
                    // An extension outside the known list is replaced by the first existing .gif,
                    // .jpg or .png with the same base name, tried in that order. A .tga name is
                    // kept for TgaReader, and any other name stays unresolved.
                    if (File.Exists(textureFilePath + "\\" + textureFileNameWithoutExtension + ".gif"))
                        resolvedFullTextureFileName = textureFilePath + "\\" + textureFileNameWithoutExtension + ".gif";
                    else if (File.Exists(textureFilePath + "\\" + textureFileNameWithoutExtension + ".jpg"))
                        resolvedFullTextureFileName = textureFilePath + "\\" + textureFileNameWithoutExtension + ".jpg";
                    else if (File.Exists(textureFilePath + "\\" + textureFileNameWithoutExtension + ".png"))
                        resolvedFullTextureFileName = textureFilePath + "\\" + textureFileNameWithoutExtension + ".png";
                    else if (textureExtension.ToLower() == ".tga")
                        resolvedFullTextureFileName = fullTextureFileName;
                    else
                        resolvedFullTextureFileName = null;
                }
            }


            bool isTextureFileFound;
            // Local paths are checked on disk; non-local paths count as found whenever a path was
            // built.
            if (isLocalTexturePath)
            {
                if (resolvedFullTextureFileName != null)
                    isTextureFileFound = File.Exists(resolvedFullTextureFileName);
                else
                    isTextureFileFound = false;
            }
            else
            {
                if (string.IsNullOrEmpty(fullTextureFileName))
                    isTextureFileFound = false;
                else
                    isTextureFileFound = true;
            }


            ResolvedTextureFile resolvedTextureFile;
            bool isTextureSkipped;
            // The resolve callback runs for missing textures, or for every texture with
            // ResolveAllTextureFiles, and is offered the built path when nothing was resolved.
            // Whatever it returns is treated as found, and an empty name or IsTextureSkipped means
            // no texture.
            if (ResolveTextureFileCallback != null && (!isTextureFileFound || ResolveAllTextureFiles))
            {
                resolvedTextureFile = new ResolvedTextureFile(originalFileName, resolvedFullTextureFileName);
                if (resolvedFullTextureFileName == null)
                    resolvedTextureFile.ResolvedFileName = fullTextureFileName;

                ResolveTextureFileCallback(resolvedTextureFile);

                resolvedFullTextureFileName = resolvedTextureFile.ResolvedFileName;

                isTextureSkipped = resolvedTextureFile.IsTextureSkipped || string.IsNullOrEmpty(resolvedFullTextureFileName);
                isTextureFileFound = true;
            }
            else
            {
                isTextureSkipped = false;
            }


            if (loadImage)
            {
                if (!isTextureSkipped)
                {
                    if (string.IsNullOrEmpty(resolvedFullTextureFileName) || !isTextureFileFound)
                    {
                        // A missing texture either throws MissingTextureException or is replaced
                        // by MissingTextureFileName. With neither option set, no image is loaded
                        // and the material falls back to its color.
                        if (_throwMissingTextureException)
                            throw new MissingTextureException(originalFileName, fullTextureFileName);

                        if (!string.IsNullOrEmpty(_missingTextureFileName))
                        {
                            resolvedFullTextureFileName = _missingTextureFileName;
                            isTextureFileFound = true;
                        }
                    }
                }

                if (!isTextureSkipped && !string.IsNullOrEmpty(resolvedFullTextureFileName))
                {
                    // CreateTextureCallback is called for any resolved name, found on disk or not,
                    // and its result is used as returned.
                    if (CreateTextureCallback != null)
                    {
                        textureImage = CreateTextureCallback(resolvedFullTextureFileName, originalFileName);
                    }
                    else if (isTextureFileFound)
                    {
                        textureExtension = System.IO.Path.GetExtension(resolvedFullTextureFileName);

                        if (textureExtension.ToLower() == ".tga")
                        {
                            try
                            {
                                textureImage = TgaReader.Read(resolvedFullTextureFileName);
                            }
                            catch (Exception) { }
                        }
                        else
                        {
                            try
                            {
                                textureImage = new BitmapImage(new Uri(resolvedFullTextureFileName, UriKind.Absolute));
                            }
                            catch (Exception) { }
                        }
                    }
                }
            }
            else
            {
                textureImage = null;
            }

            return textureImage;
        }

        /// <summary>
        /// Reads a face-material chunk for the current mesh, whose faces must already be read
        /// because the group indexes into its triangle list. The mesh takes the material, and if
        /// the group covers every face, nothing else happens. Otherwise a child node is built with
        /// only the group's faces, compacted positions and texture coordinates, per-face smoothing
        /// masks and the group material, and added to _meshNodes.
        /// </summary>
        private void ReadFaceGroup(BinaryReader fileReader)
        {
            string materialName = ChunkReader.ReadCString(fileReader);
            int faceCount = fileReader.ReadUInt16();

            // An empty group is ignored once the mesh already has a material.
            if (faceCount == 0 && _meshChunk.Material != null)
                return;

            _meshChunk.ObjectName = materialName;

            try
            {
                // Materials are looked up by name, so material chunks must come before the objects
                // that use them. A missing name throws FileFormatException, unless
                // TryReadBrokenFiles is on and the file is only marked broken.
                _meshChunk.Material = _materials[materialName];
            }
            catch (KeyNotFoundException ex)
            {
                string message = string.Format("The material with name '{0}' is not defined!", materialName == null ? "<null>" : materialName);

                if (!TryReadBrokenFiles)
                    throw new FileFormatException(message, ex);

                IsBroken = true;
            }


            int faceGroupFacesCount = faceCount;

            if (faceGroupFacesCount == 0)
                return;


            _currentMaterialName = materialName;


            File3ds.OptimizedMeshGeometry3D meshChunkGeometry = _meshChunk.Geometry;
            // With 100 faces, a group of 100 faces covers all 300 indices, so the whole mesh
            // simply uses the material and the 2-byte face indices are skipped.
            if (faceGroupFacesCount * 3 == meshChunkGeometry.TriangleIndices.Count)
            {
                // The face group uses all faces of the mesh
                fileReader.ReadBytes(faceCount * 2);
                return;
            }


            // Create a new geometry with only the faces used by this face group
            var usedPointIndices = new List<int>();
            // faceGroupPointIndexMap holds the new index plus one for each mesh vertex, so 0 means
            // not used yet. usedPointIndices starts with a -1 placeholder to line up with that
            // offset. For a first face on vertices 5, 7 and 9, the map gets 1, 2 and 3, and the
            // group's indices become 0, 1 and 2.
            var faceGroupPointIndexMap = new int[meshChunkGeometry.Positions.Count];
            var faceGroupGeometry = default(File3ds.OptimizedMeshGeometry3D);
            usedPointIndices.Add(-1);
            faceGroupGeometry.TriangleIndices = new List<int>(faceGroupFacesCount * 3);

            if (meshChunkGeometry.Normals != null)
                faceGroupGeometry.Normals = new List<Vector3D>(faceGroupFacesCount);

            var faceGroupMeshNode = new MeshNode();
            faceGroupMeshNode.SmoothingGroups = new List<uint>();
            faceGroupMeshNode.FaceIndices = new int[faceGroupFacesCount];

            for (int faceGroupIndex = 0; faceGroupIndex < faceCount; faceGroupIndex++)
            {
                int faceIndex = fileReader.ReadUInt16();

                faceGroupMeshNode.FaceIndices[faceGroupIndex] = faceIndex;

                int faceStart = faceIndex * 3;

                // One normal is copied per face, taken from the face's first index slot.
                if (faceGroupGeometry.Normals != null)
                    faceGroupGeometry.Normals.Add(meshChunkGeometry.Normals[faceStart]);

                for (int j = 0; j < 3; j++)
                {
                    int objectPointIndex = meshChunkGeometry.TriangleIndices[faceStart + j];

                    int faceGroupPointIndex = faceGroupPointIndexMap[objectPointIndex];
                    if (faceGroupPointIndex == 0)
                    {
                        // position is not yet added to the face group
                        usedPointIndices.Add(objectPointIndex);

                        faceGroupPointIndex = usedPointIndices.Count - 1;

                        faceGroupPointIndexMap[objectPointIndex] = faceGroupPointIndex;
                    }

                    faceGroupGeometry.TriangleIndices.Add(faceGroupPointIndex - 1);
                }

                // Masks are copied per face when the mesh already has them. If any face lacks one,
                // the child's list is dropped, and CopySmoothingGroupsToChildren fills it when the
                // smoothing chunk arrives.
                if (_meshChunk.SmoothingGroups != null && _meshChunk.SmoothingGroups.Count > faceIndex)
                    faceGroupMeshNode.SmoothingGroups.Add(_meshChunk.SmoothingGroups[faceIndex]);
                else
                    faceGroupMeshNode.SmoothingGroups = null;
            }


            bool hasTextureCoordinates;
            if (meshChunkGeometry.TextureCoordinates != null)
            {
                faceGroupGeometry.TextureCoordinates = new List<Point>(usedPointIndices.Count - 1);
                hasTextureCoordinates = true;
            }
            else
            {
                hasTextureCoordinates = false;
            }

            int textureCoordinatesCount;
            if (hasTextureCoordinates && meshChunkGeometry.TextureCoordinates != null)
                textureCoordinatesCount = meshChunkGeometry.TextureCoordinates.Count;
            else
                textureCoordinatesCount = 0;


            faceGroupGeometry.Positions = new List<Point3D>(usedPointIndices.Count - 1);
            // Positions and texture coordinates are copied in first-use order, skipping the
            // placeholder at index 0. When the texture coordinate list is shorter than the vertex
            // list, the extra vertices get none.
            for (int j = 0; j < usedPointIndices.Count - 1; j++)
            {
                int faceGroupPointIndex = usedPointIndices[j + 1];

                faceGroupGeometry.Positions.Add(meshChunkGeometry.Positions[faceGroupPointIndex]);

                if (hasTextureCoordinates && textureCoordinatesCount > faceGroupPointIndex)
                    faceGroupGeometry.TextureCoordinates.Add(meshChunkGeometry.TextureCoordinates[faceGroupPointIndex]);
            }


            // From now on the parent produces no geometry of its own in CreateGeometryModel; only
            // its face group children are drawn.
            _meshChunk.HasFaceGroups = true;

            faceGroupMeshNode.Name = _meshChunk.Name + "_" + materialName;
            faceGroupMeshNode.Parent = _meshChunk;
            // InheritsMirror makes UpdateTransform use the parent's mesh matrix and pivot for this
            // child.
            faceGroupMeshNode.InheritsMirror = true;
            faceGroupMeshNode.ObjectName = materialName;
            faceGroupMeshNode.Material = _materials[materialName];

            faceGroupMeshNode.Geometry.Positions = faceGroupGeometry.Positions;
            faceGroupMeshNode.Geometry.TriangleIndices = faceGroupGeometry.TriangleIndices;

            if (faceGroupGeometry.Normals != null)
                faceGroupMeshNode.Geometry.Normals = faceGroupGeometry.Normals;

            if (faceGroupGeometry.TextureCoordinates != null)
                faceGroupMeshNode.Geometry.TextureCoordinates = faceGroupGeometry.TextureCoordinates;


            // Face group names are made unique with a numeric suffix, so a second "Box_Wood"
            // becomes "Box_Wood_1".
            string faceGroupName = faceGroupMeshNode.Name;
            if (_meshNodes.ContainsKey(faceGroupName))
            {
                int nameIndex = 1;
                while (_meshNodes.ContainsKey(faceGroupName + "_" + nameIndex))
                    nameIndex++;

                faceGroupName = faceGroupName + "_" + nameIndex;
            }

            _meshNodes.Add(faceGroupName, faceGroupMeshNode);
        }

        /// <summary>
        /// Replaces every per-read collection and counter so a reader can be reused. Option fields,
        /// the cached root model and the current frame number are left as they are.
        /// </summary>
        private void ResetState()
        {
            _meshNodes = new Dictionary<string, MeshNode>();
            _namedObjects = new Dictionary<string, object>();
            _cameras = new List<Camera>();
            _lights = new List<Light>();
            _materials = new Dictionary<string, Material>();
            Materials3ds = new Dictionary<string, File3ds.Material3ds>();
            _extractedMaterials = new List<string>();
            _twoSided = new List<string>();
            _animationHierarchyItemsByInstanceName = new Dictionary<string, KeyframeTrackGroup>();
            _instancesCount = 0;
            _framesCount = 0;
            IsCameraAnimated = false;
            IsBroken = false;
            TransparentObjectsCount = 0;

            // AxisConverter is used through static members, so this setting applies to every
            // conversion made after this point, not only to this reader's.
            AxisConverter.InvertHandedness = _useOldCoordinateAxis;
        }

        /// <summary>
        /// Sets the defaults: a frozen silver default material, specular, camera and light import
        /// on, light ranges off, texture offsets disabled, smoothing-group shading and baked
        /// transforms.
        /// </summary>
        private void Initialize()
        {
            _defaultMaterial = new DiffuseMaterial(Brushes.Silver);
            // A frozen material can be shared by many models and used from the optimizer's work
            // items without being copied.
            _defaultMaterial.Freeze();

            _addDefaultLight = false;
            _texturesPath = null;
            _throwMissingTextureException = false;
            _missingTextureFileName = null;
            _importSpecularMaterial = true;
            _importCameras = true;
            _importLights = true;
            ReadLightRange = false;
            _disableTransparencies = false;
            _forceTwoSidedMaterials = false;
            _disableTextureOffset = true;
            _shading = ShadingType.SmoothingGroups;
            _useModelTransforms = false;
            ResolveAllTextureFiles = false;

            _backgroundProgress = new ProgressReporter();
            _backgroundProgress.UserState = this;
            // The stage regions split 0 to 100 percent of overall progress in the order ReadStream
            // goes through them.
            _backgroundProgress.AddRegion(ReadingFileStage, 0, 40);
            _backgroundProgress.AddRegion(ProcessingModelsStage, 40, 60);
            _backgroundProgress.AddRegion(ShadingStage, 60, 95);
            _backgroundProgress.AddRegion(AnimationStage, 95, 100);

            if (ModelOptimizer.IsSupported)
                _modelOptimizer = new ModelOptimizer();

            LicenseGuard.EnsureLicensed(this);

            _isTransparencySortingEnabled = true;
        }
        #endregion

        #region Properties
        /// <summary>
        /// Setting this does not change _currentFrameNo, so a later GetFrame for the current frame
        /// returns the assigned group.
        /// </summary>
        public Model3DGroup RootModel3DGroup
        {
            get { return _modelRoot; }
            set { _modelRoot = value; }
        }

        public List<Camera> Cameras
        {
            get { return _cameras; }
        }

        public List<Light> Lights
        {
            get { return _lights; }
        }

        public Material DefaultMaterial
        {
            get { return _defaultMaterial; }
            set { _defaultMaterial = value; }
        }

        public string TexturesPath
        {
            get { return _texturesPath; }
            set { _texturesPath = value; }
        }

        public string MissingTextureFileName
        {
            get { return _missingTextureFileName; }
            set { _missingTextureFileName = value; }
        }

        public bool ThrowMissingTextureException
        {
            get { return _throwMissingTextureException; }
            set { _throwMissingTextureException = value; }
        }

        public bool ResolveAllTextureFiles
        {
            get { return _resolveAllTextureFiles; }
            set { _resolveAllTextureFiles = value; }
        }

        public bool AddDefaultLight
        {
            get { return _addDefaultLight; }
            set { _addDefaultLight = value; }
        }

        public bool ImportSpecularMaterial
        {
            get { return _importSpecularMaterial; }
            set { _importSpecularMaterial = value; }
        }

        public bool ImportCameras
        {
            get { return _importCameras; }
            set { _importCameras = value; }
        }

        public bool ImportLights
        {
            get { return _importLights; }
            set { _importLights = value; }
        }

        public bool ReadLightRange
        {
            get { return _readLightRange; }
            set { _readLightRange = value; }
        }

        public bool ForceTwoSidedMaterials
        {
            get { return _forceTwoSidedMaterials; }
            set { _forceTwoSidedMaterials = value; }
        }

        public ShadingType Shading
        {
            get { return _shading; }
            set { _shading = value; }
        }

        public bool UseModelTransforms
        {
            get { return _useModelTransforms; }
            set { _useModelTransforms = value; }
        }

        /// <summary>
        /// Null until the first read or AddNamesObject call creates the dictionary.
        /// </summary>
        public Dictionary<string, object> NamedObjects
        {
            get { return _namedObjects; }
        }

        public Dictionary<string, Material> Materials
        {
            get { return _materials; }
        }

        public Dictionary<string, File3ds.Material3ds> Materials3ds
        {
            get { return _materials3ds; }
            private set { _materials3ds = value; }
        }

        public int FramesCount
        {
            get { return _framesCount; }
        }

        /// <summary>
        /// The frame number _modelRoot represents; it is -1 only during a read, before frame 0 is
        /// built.
        /// </summary>
        public double CurrentFrameNumber
        {
            get { return _currentFrameNo; }
        }

        public bool IsCameraAnimated
        {
            get { return _isCameraAnimated; }
            private set { _isCameraAnimated = value; }
        }

        public bool DisableTextureOffset
        {
            get { return _disableTextureOffset; }
            set { _disableTextureOffset = value; }
        }

        /// <summary>
        /// Reset at the start of each read; stays true after a partial read so callers can tell the
        /// model is incomplete.
        /// </summary>
        public bool IsBroken
        {
            get { return _isBroken; }
            private set { _isBroken = value; }
        }

        public bool TryReadBrokenFiles
        {
            get { return _tryReadBrokenFiles; }
            set { _tryReadBrokenFiles = value; }
        }

        /// <summary>
        /// Created on first access and bound to this reader.
        /// </summary>
        public Transformer3ds Transformer
        {
            get
            {
                if (_transformer == null)
                    _transformer = new Transformer3ds(this);

                return _transformer;
            }
        }

        public Animator3ds Animator
        {
            get
            {
                if (_animator == null)
                    _animator = new Animator3ds(this);

                return _animator;
            }
        }

        [Obsolete("This property is valid only for backward compatibility and will be removed after version 4.2")]
        public bool UseOldCoordinateAxis
        {
            get { return _useOldCoordinateAxis; }
            set { _useOldCoordinateAxis = value; }
        }

        /// <summary>
        /// Viewport passed to the last ReadFile or GetFrame overload that takes one, possibly null;
        /// GetXaml writes it when set.
        /// </summary>
        public Viewport3D TargetViewport
        {
            get { return _viewport; }
        }

        public bool IsTransparencySortingEnabled
        {
            get { return _isTransparencySortingEnabled; }
            set { _isTransparencySortingEnabled = value; }
        }

        public bool DisableTransparencies
        {
            get { return _disableTransparencies; }
            set { _disableTransparencies = value; }
        }

        public int TransparentObjectsCount
        {
            get { return _transparentObjectsCount; }
            private set { _transparentObjectsCount = value; }
        }

        /// <summary>
        /// Forwards subscriptions to the internal reporter, whose HasSubscribers check lets a read
        /// skip progress work when nobody listens.
        /// </summary>
        public event ProgressChangedEventHandler ProgressChanged
        {
            add
            {
                _backgroundProgress.ProgressChanged += value;
            }

            remove
            {
                _backgroundProgress.ProgressChanged -= value;
            }
        }
        #endregion

        #region Source
        /// <summary>
        /// Setting Source opens the model stream and reads it, at once or, inside
        /// BeginInit/EndInit, at EndInit.
        /// </summary>
        public static readonly DependencyProperty SourceProperty =
            DependencyProperty.Register("Source", typeof(Uri), typeof(Reader3ds),
            new FrameworkPropertyMetadata((Uri)null, OnSourcePropertyChanged));

        public Uri Source
        {
            get { return (Uri)GetValue(SourceProperty); }
            set { SetValue(SourceProperty, value); }
        }

        /// <summary>
        /// Opens the stream for the new URI through StreamResolver, takes the textures path it
        /// returns, and flags a pending load that FileName_Handler carries out now or at EndInit.
        /// isSyncronousLoad is false only in design mode.
        /// </summary>
        private static void OnSourcePropertyChanged(DependencyObject o, DependencyPropertyChangedEventArgs e)
        {
            var currentInstance = (Reader3ds)o;
            var isSyncronousLoad = !DesignerProperties.GetIsInDesignMode(currentInstance);
            var uri = (Uri)e.NewValue;


            string texturesPath;
            currentInstance._sourceFileStream = StreamResolver.OpenModelStream(uri, currentInstance, isSyncronousLoad, out texturesPath);
            currentInstance.TexturesPath = texturesPath;
            currentInstance._loadOnEndInit = true;
            currentInstance.FileName_Handler();
        }
        #endregion

        /// <summary>
        /// Add and remove combine delegates in a compare-and-swap loop. If another thread changed
        /// the list between reading and swapping, the loop retries with the new list, so no change
        /// is lost and no lock is taken.
        /// </summary>
        public event EventHandler ReadingComplete
        {
            add
            {
                EventHandler prevHandler;
                EventHandler newHandler;
                do
                {
                    prevHandler = this._readingCompletedCallbacks;
                    newHandler = (EventHandler)Delegate.Combine(prevHandler, value);
                } while (Interlocked.CompareExchange(ref this._readingCompletedCallbacks, newHandler, prevHandler) != prevHandler);
            }

            remove
            {
                EventHandler prevHandler;
                EventHandler newHandler;
                do
                {
                    prevHandler = this._readingCompletedCallbacks;
                    newHandler = (EventHandler)Delegate.Remove(prevHandler, value);
                }

                while (Interlocked.CompareExchange(ref this._readingCompletedCallbacks, newHandler, prevHandler) != prevHandler);
            }
        }

        /// <summary>
        /// Raised after each public ReadFile call finishes, with null event arguments.
        /// </summary>
        private void RaiseReadingCompleted()
        {
            if (_readingCompletedCallbacks != null)
                _readingCompletedCallbacks(this, null);
        }

        #region Static Create3dsGeometry
        /// <summary>
        /// Created on first access and reused by every later caller of Instance.
        /// </summary>
        public static Reader3ds Instance
        {
            get
            {
                if (_instance == null)
                    _instance = new Reader3ds();

                return _instance;
            }
        }


        /// <summary>
        /// Each call uses a new reader, so the results stay on that reader and not on Instance.
        /// </summary>
        [Obsolete("This method is obsolete - use Elvozo.Reader3ds.ReadFile instead")]
        public static Model3DGroup Read(string fileName, Viewport3D viewport, int cameraIndex)
        {
            var reader = new Reader3ds();
            return reader.ReadFile(fileName, viewport, cameraIndex);
        }

        [Obsolete("This method is obsolete - use Elvozo.Reader3ds.ReadFile instead")]
        public static Model3DGroup Read(string fileName, Viewport3D viewport)
        {
            return Read(fileName, viewport, 0);
        }

        [Obsolete("This method is obsolete - use Elvozo.Reader3ds.ReadFile instead")]
        public static Model3DGroup Read(string fileName)
        {
            var reader = new Reader3ds();
            return reader.ReadFile(fileName);
        }
        #endregion


        #region ReadFile public methods
        /// <summary>
        /// Reads the .3ds file from the specified stream and returns a loaded 3D model.
        /// </summary>
        /// <param name="fileStream">Stream for reading</param>
        /// <returns>Loaded 3D moldel</returns>
        public Model3DGroup ReadFile(Stream fileStream)
        {
            Model3DGroup loadedModel = ReadStream(fileStream);

            RaiseReadingCompleted();

            return loadedModel;
        }

        /// <summary>
        /// Reads the .3ds file from the specified stream, adds loaded 3D model to the specified Viewport3D, sets current camera of the viewport and returns a loaded 3D model.
        /// </summary>
        /// <param name="fileStream">Stream for reading</param>
        /// <param name="viewport">Viewport3D where loaded 3D model will be displayed</param>
        /// <returns>Loaded 3D moldel</returns>
        public Model3DGroup ReadFile(Stream fileStream, Viewport3D viewport)
        {
            return ReadFile(fileStream, viewport, 0);
        }
        /// <summary>
        /// Reads the .3ds file from the specified stream, adds loaded 3D model to the specified Viewport3D, sets current camera of the viewport and returns a loaded 3D model.
        /// </summary>
        /// <param name="fileStream">Stream for reading</param>
        /// <param name="viewport">Viewport3D where loaded 3D model will be displayed</param>
        /// <param name="cameraIndex">cameraIndex</param>
        /// <returns>Loaded 3D moldel</returns>
        public Model3DGroup ReadFile(Stream fileStream, Viewport3D viewport, int cameraIndex)
        {
            Model3DGroup model = ReadStream(fileStream);

            var modelVisual3D = new ModelVisual3D();
            modelVisual3D.Content = model;

            // The model is wrapped in a new ModelVisual3D and added to the viewport; earlier
            // children stay. A cameraIndex past the end falls back to camera 0, and a negative
            // index leaves the viewport camera unchanged.
            if (viewport != null)
            {
                viewport.Children.Add(modelVisual3D);

                if (cameraIndex >= 0 && Cameras.Count > 0)
                {
                    if (cameraIndex >= Cameras.Count)
                        cameraIndex = 0;

                    viewport.Camera = Cameras[cameraIndex];
                }
            }

            // Remembered for GetXaml and GetFrame, even when null.
            _viewport = viewport;

            RaiseReadingCompleted();

            return model;
        }

        /// <summary>
        /// Reads the .3ds file from the specified file name, adds loaded 3D model to the specified Viewport3D, sets current camera of the viewport and returns a loaded 3D model.
        /// </summary>
        /// <param name="fileName">File path</param>
        /// <param name="viewport">Viewport3D where loaded 3D model will be displayed</param>
        /// <param name="cameraIndex">cameraIndex</param>
        /// <returns>Loaded 3D moldel</returns>
        public Model3DGroup ReadFile(string fileName, Viewport3D viewport, int cameraIndex)
        {
            Model3DGroup model = ReadFileInternal(fileName);

            var modelVisual3D = new ModelVisual3D();
            modelVisual3D.Content = model;

            if (viewport != null)
            {
                viewport.Children.Add(modelVisual3D);

                if (cameraIndex >= 0 && Cameras.Count > 0)
                {
                    if (cameraIndex >= Cameras.Count)
                        cameraIndex = 0;

                    viewport.Camera = Cameras[cameraIndex];
                }
            }

            _viewport = viewport;

            RaiseReadingCompleted();

            return model;
        }

        /// <summary>
        /// Reads the .3ds file from the specified file name, adds loaded 3D model to the specified Viewport3D, sets current camera of the viewport and returns a loaded 3D model.
        /// </summary>
        /// <param name="fileName">File path</param>
        /// <param name="viewport">Viewport3D where loaded 3D model will be displayed</param>
        /// <returns>Loaded 3D moldel</returns>
        public Model3DGroup ReadFile(string fileName, Viewport3D viewport)
        {
            return ReadFile(fileName, viewport, 0);
        }

        /// <summary>
        /// Reads the .3ds file from the specified file name and returns a loaded 3D model.
        /// </summary>
        /// <param name="fileName">File path</param>
        /// <returns>Loaded 3D moldel</returns>
        public Model3DGroup ReadFile(string fileName)
        {
            Model3DGroup model = ReadFileInternal(fileName);

            RaiseReadingCompleted();

            return model;
        }

        /// <summary>
        /// Carries out the load flagged by OnSourcePropertyChanged once, and only outside
        /// BeginInit/EndInit; EndInit calls it again so a Source set during initialization loads
        /// then.
        /// </summary>
        private void FileName_Handler()
        {
            if (!isInitializing && _sourceFileStream != null && _loadOnEndInit)
            {
                ReadFile(_sourceFileStream);
                _loadOnEndInit = false;
            }
        }
        #endregion

        #region GetFrame methods
        /// <summary>
        /// Calculates and returns the animated scene as a Model3DGroup for the specified frame.
        /// </summary>
        /// <param name="frameNo"></param>
        /// <returns></returns>
        public Model3DGroup GetFrame(int frameNo, Viewport3D viewport)
        {
            return GetFrame(Convert.ToDouble(frameNo), viewport);
        }

        /// <summary>
        /// Calculates and returns the animated scene as a Model3DGroup for the specified frame.
        /// </summary>
        /// <param name="frameNo"></param>
        /// <returns></returns>
        public Model3DGroup GetFrame(double frameNo, Viewport3D viewport)
        {
            return GetFrame(frameNo, viewport, 0);
        }

        /// <summary>
        /// Calculates and returns the animated scene as a Model3DGroup for the specified frame and update the current camera and athe viewport.
        /// </summary>
        /// <param name="frameNo"></param>
        /// <param name="viewport"></param>
        /// <param name="cameraIndex"></param>
        /// <returns></returns>
        public Model3DGroup GetFrame(int frameNo, Viewport3D viewport, int cameraIndex)
        {
            return GetFrame(Convert.ToDouble(frameNo), viewport, cameraIndex);
        }

        /// <summary>
        /// Calculates and returns the animated scene as a Model3DGroup for the specified frame and update the current camera and athe viewport.
        /// </summary>
        /// <param name="frameNo"></param>
        /// <param name="viewport"></param>
        /// <param name="cameraIndex"></param>
        /// <returns></returns>
        public Model3DGroup GetFrame(double frameNo, Viewport3D viewport, int cameraIndex)
        {
            // The previous root identifies the ModelVisual3D in the viewport that the new frame
            // replaces.
            Model3DGroup previousModel = _modelRoot;

            Model3DGroup model = GetFrame(frameNo);

            if (viewport != null)
            {
                var modelVisual3D = new ModelVisual3D();
                modelVisual3D.Content = model;

                // try to find the previous added modelVisual
                ModelVisual3D previousModelVisual3D = null;
                // Only a visual whose content is the previous root is replaced; if none is found,
                // all viewport children are cleared, other visuals included.
                for (int i = 0; i < viewport.Children.Count; i++)
                {
                    var visual3D = viewport.Children[i] as ModelVisual3D;
                    if (visual3D != null && visual3D.Content == previousModel)
                    {
                        previousModelVisual3D = visual3D;
                        break;
                    }
                }


                // Changes are batched in BeginInit/EndInit unless a Viewport3ds is already inside
                // its own initialization block, which then ends it.
                bool isBeginInit;
                if (viewport is Controls.Viewport3ds)
                    isBeginInit = ((Controls.Viewport3ds)viewport).isBeginInit;
                else
                    isBeginInit = false;

                if (!isBeginInit)
                    viewport.BeginInit();


                if (previousModelVisual3D != null)
                    viewport.Children.Remove(previousModelVisual3D);
                else
                    viewport.Children.Clear();

                viewport.Children.Add(modelVisual3D);


                if (cameraIndex >= 0 && Cameras.Count > 0)
                {
                    if (cameraIndex >= Cameras.Count)
                        cameraIndex = 0;

                    // The camera is computed for the same frame so it moves in step with the
                    // models.
                    viewport.Camera = GetCameraForFrame(cameraIndex, frameNo);
                }

                if (!isBeginInit)
                    viewport.EndInit();
            }

            _viewport = viewport;

            return model;
        }

        /// <summary>
        /// Calculates and returns the animated scene as a Model3DGroup for the specified frame.
        /// </summary>
        /// <param name="frameNo"></param>
        /// <returns></returns>
        public Model3DGroup GetFrame(int frameNo)
        {
            return GetFrame(Convert.ToDouble(frameNo));
        }

        /// <summary>
        /// Calculates and returns the animated scene as a Model3DGroup for the specified frame.
        /// </summary>
        /// <param name="frameNo"></param>
        /// <returns></returns>
        public Model3DGroup GetFrame(double frameNo)
        {
            // Builds the scene for a frame: lights are evaluated into a group, transforms are
            // updated and baked, and models are rebuilt into a new group. When lights exist the
            // root holds both groups; otherwise the model group is the root. The result replaces
            // _modelRoot and _currentFrameNo, and the three named groups are registered without
            // the license check.
            Model3DGroup model = null;
            if (_currentFrameNo == frameNo && _modelRoot != null)
                return _modelRoot; // If frame is same as current frame then return the same modelRoot 

            // Out-of-range frames are clamped: with 101 frames, 150 becomes 100 and -5 becomes 0.
            if (frameNo < 0)
                frameNo = 0;
            else if (frameNo > _framesCount - 1)
                frameNo = _framesCount - 1;

            // The default white directional light is added to _lights itself, so later frames
            // reuse it instead of adding another.
            if (_addDefaultLight && _lights.Count == 0)
                _lights.Add(new DirectionalLight(Colors.White, AxisConverter.ConvertVector(new Vector3D(0, 0, -1))));

            if (_lights.Count > 0)
            {
                // Frame 0 is evaluated too, as meshes and cameras are: a later frame moved the lights in place.
                List<Light> lights = ProcessLightsForFrame(_lights, frameNo);

                model = new Model3DGroup();
                foreach (Light light in lights)
                    model.Children.Add(light);
            }


            // model is null when there are no lights, so the lights group name is then registered
            // with a null value.
            AddNamesObject(AllLightsGroupName, model, false);

            UpdateTransformsForFrame(frameNo);

            var allModelsGroup = CreateModelsFromOptimizedMeshGeometry3D();
            AddNamesObject(AllModelsGroupName, allModelsGroup, false);


            Model3DGroup frameModel;

            if (model != null)
            {
                frameModel = new Model3DGroup();
                frameModel.Children.Add(allModelsGroup);
                frameModel.Children.Add(model);
            }
            else
            {
                frameModel = allModelsGroup;
            }

            AddNamesObject(RootModelGroupName, frameModel, false);

            _modelRoot = frameModel;
            _currentFrameNo = frameNo;

            return frameModel;
        }

        /// <summary>
        /// Moves the camera at cameraIndex to frameNo in place and returns it. Its name is found by
        /// reference in NamedObjects, and a camera without a name, for example one AddNamesObject
        /// did not store because the license is not the pro version, comes back unchanged. A
        /// missing animation entry throws FileFormatException unless TryReadBrokenFiles is on, in
        /// which case the file is only marked broken.
        /// </summary>
        public Camera GetCameraForFrame(int cameraIndex, double frameNo)
        {
            string cameraName = "";

            if (!(_cameras[cameraIndex] is PerspectiveCamera))
                return _cameras[cameraIndex];

            var camera = _cameras[cameraIndex] as PerspectiveCamera;
            var animatedCamera = camera;

            Point3D position = camera.Position;
            Point3D targetPosition = camera.Position + camera.LookDirection;

            foreach (string objectName in _namedObjects.Keys)
            {
                if (_namedObjects[objectName] == (object)camera)
                {
                    cameraName = objectName;
                    break;
                }
            }

            if (cameraName != "")
            {
                KeyframeTrackGroup trackGroup;

                try
                {
                    trackGroup = _animationHierarchyItemsByInstanceName[cameraName];
                }
                catch (KeyNotFoundException ex)
                {
                    string message = string.Format("Animation data for camera '{0}' not defined", cameraName);

                    if (!TryReadBrokenFiles)
                        throw new FileFormatException(message, ex);

                    trackGroup = null;
                    IsBroken = true;
                }

                if (trackGroup != null)
                {
                    Transform3D parentTransform = null;

                    // The parent's transform for this frame, built with model transforms, is
                    // applied to the camera position, or to the target for a target entry.
                    if (trackGroup.Settings.Flags != -1)
                    {
                        MeshNode parentNode = GetNodeById(trackGroup.Settings.Flags);
                        if (parentNode != null)
                            parentTransform = parentNode.BuildTransform(frameNo, true);
                    }

                    if (trackGroup is CameraKeyframes)
                    {
                        var cameraKeyframes = trackGroup as CameraKeyframes;

                        position = AxisConverter.ConvertPoint(cameraKeyframes.Position.GetPositionForFrame(frameNo));

                        if (cameraKeyframes.TargetPosition != null && cameraKeyframes.TargetPosition.Keys.Length != 0)
                            targetPosition = AxisConverter.ConvertPoint(cameraKeyframes.TargetPosition.GetPositionForFrame(frameNo));

                        if (cameraKeyframes.Fov != null && cameraKeyframes.Fov.Keys.Length != 0)
                            animatedCamera.FieldOfView = cameraKeyframes.Fov.GetFovForFrame(frameNo);

                        if (parentTransform != null)
                            position = parentTransform.Transform(position);
                    }
                    else if (trackGroup is PositionKeyframes)
                    {
                        targetPosition = AxisConverter.ConvertPoint(((PositionKeyframes)trackGroup).Position.GetPositionForFrame(frameNo));

                        if (parentTransform != null)
                            targetPosition = parentTransform.Transform(targetPosition);
                    }

                    animatedCamera.Position = position;
                    animatedCamera.LookDirection = targetPosition - position;
                    // The up vector is rebuilt with zero roll, so the bank read from the file is
                    // not kept for cameras with animation entries.
                    animatedCamera.UpDirection = VectorHelper.GetPerpendicularVector(animatedCamera.LookDirection, 0);
                }

                _cameras[cameraIndex] = animatedCamera;
            }

            return animatedCamera;
        }
        #endregion

        #region Xaml and named objects
        public string GetXaml()
        {
            return GetXaml((WpfXamlWriterSettings)null, (string)null);
        }

        public string GetXaml(string objectName)
        {
            return GetXaml((WpfXamlWriterSettings)null, objectName);
        }

        public string GetXaml(WpfXamlWriterSettings settings)
        {
            return GetXaml(settings, (string)null);
        }

        /// <summary>
        /// Serializes the named object when objectName is given; otherwise the viewport of the last
        /// read or frame call, or the root model. It returns null when LicenseGuard2.LicenseInfo is
        /// null and throws when nothing has been read. Default settings pass NamedObjects so names
        /// appear in the output.
        /// </summary>
        public string GetXaml(WpfXamlWriterSettings settings, string objectName)
        {
            object objectToWrite = null;

            if (LicenseGuard2.LicenseInfo == null)
                return null;

            LicenseGuard2.CheckLicense();

            if (_modelRoot == null)
                throw new Exception("Call ReadFile before using GetXaml!");

            if (settings == null)
            {
                settings = new WpfXamlWriterSettings();
                settings.NamedObjects = NamedObjects;
            }

            // A start comment is set unless the caller's comment already contains the namespace
            // prefix.
            if (string.IsNullOrEmpty(settings.StartComment) || !settings.StartComment.Contains("Elvozo."))
                settings.StartComment = "Converted from 3ds with Elvozo.Reader3ds. See www.vendor.example for more WPF and Silverlight tools.";

            string savedRootObject;
            if (!string.IsNullOrEmpty(objectName))
            {
                NamedObjects.TryGetValue(objectName, out objectToWrite);

                // Writing a single object clears RootObject so that object becomes the root of the
                // output, and the caller's value is restored after writing.
                savedRootObject = settings.RootObject;
                settings.RootObject = "";
            }
            else
            {
                savedRootObject = null;

                if (_viewport != null)
                    objectToWrite = _viewport;
                else
                    objectToWrite = _modelRoot;
            }

            if (objectToWrite == null)
                return "";

            var xamlWriter = new WpfXamlWriter(settings);
            string xaml = xamlWriter.Write(objectToWrite);

            if (savedRootObject != null)
                settings.RootObject = savedRootObject;

            return xaml;
        }

        public void DumpNamedObjects()
        {
            new DefaultTraceListener().Write(GetNamedObjectsText());
        }

        /// <summary>
        /// Lists named cameras, then walks the root model tree, labelling the three generated
        /// groups, and ends with usage text.
        /// </summary>
        public string GetNamedObjectsText()
        {
            var sb = new StringBuilder();

            sb.Append("Hierarchy of NamedObjects" + Environment.NewLine);

            AppendNamedCameras(sb, Environment.NewLine);

            if (RootModel3DGroup != null)
                AppendModelHierarchy(RootModel3DGroup, 0, sb, " ", Environment.NewLine);

            sb.AppendLine();
            sb.AppendLine("Usage:");
            sb.AppendLine("After 3ds file was read with Elvozo.Reader3ds any child can be get with its name with the following code:");
            sb.AppendLine();
            sb.AppendLine("Model3D myModel = myReader3ds.NamedObjects[\"objectName\"] as Model3D;");
            sb.AppendLine("(myReader3ds is an instance of Elvozo.Reader3ds that was used to read the 3ds file)");

            return sb.ToString();
        }

        private void AppendNamedCameras(StringBuilder sb, string newLine)
        {
            if (Cameras == null || Cameras.Count == 0)
                return;

            foreach (string objectName in NamedObjects.Keys)
            {
                if (NamedObjects[objectName] is Camera)
                    sb.Append(string.Format("\"{0}\" as {1}{2}", objectName, NamedObjects[objectName].GetType().Name, newLine));
            }
        }

        /// <summary>
        /// Indents by four copies of indent per level, so with one space, level 2 gets 8 spaces.
        /// Child groups recurse one level deeper, and other models are printed one level deeper on
        /// a single line. Names come from a reference search, so unnamed objects print as empty
        /// quotes.
        /// </summary>
        private void AppendModelHierarchy(Model3DGroup modelGroup, int level, StringBuilder sb, string indent, string newLine)
        {
            for (int i = 0; i < level * 4; i++)
                sb.Append(indent);

            string name = GetObjectName(modelGroup);

            string description;
            switch (name)
            {
                case RootModelGroupName:
                    description = "[Reader3ds.RootModelGroupName]";
                    break;

                case AllModelsGroupName:
                    description = "[Reader3ds.AllModelsGroupName]";
                    break;

                case AllLightsGroupName:
                    description = "[Reader3ds.AllLightsGroupName]";
                    break;

                default:
                    description = "";
                    break;
            }

            sb.Append(string.Format("\"{0}\" as Model3DGroup {1}{2}", name, description, newLine));

            foreach (Model3D childModel in modelGroup.Children)
            {
                if (childModel is Model3DGroup)
                {
                    AppendModelHierarchy(childModel as Model3DGroup, level + 1, sb, indent, newLine);
                }
                else
                {
                    for (int i = 0; i < (level + 1) * 4; i++)
                        sb.Append(indent);

                    name = GetObjectName(childModel);
                    string typeName = childModel.GetType().Name;

                    sb.Append(string.Format("\"{0}\" as {1}{2}", name, typeName, newLine));
                }
            }
        }

        /// <summary>
        /// Linear search by reference through NamedObjects that returns the first matching name, or
        /// an empty string when none matches.
        /// </summary>
        private string GetObjectName(object obj)
        {
            string name = "";

            foreach (string objectName in NamedObjects.Keys)
            {
                if (NamedObjects[objectName] == obj)
                {
                    name = objectName;
                    break;
                }
            }

            return name;
        }

        /// <summary>
        /// Throws for an unknown name, unlike GetKeyFramesData, which returns null.
        /// </summary>
        public File3ds.OptimizedMeshGeometry3D GetOptimizedMeshGeometry3D(string modelName)
        {
            return GetMeshNode(modelName, true).Geometry;
        }

        public List<File3ds.BaseKeyframesTrack> GetKeyFramesData(string modelName)
        {
            MeshNode meshNode = GetMeshNode(modelName, false);

            if (meshNode == null)
                return null;

            return meshNode.Tracks;
        }

        private MeshNode GetMeshNode(string modelName, bool throwIfNotFound)
        {
            if (modelName == null)
                throw new ArgumentNullException("modelName");

            MeshNode meshNode;
            if (_meshNodes.TryGetValue(modelName, out meshNode))
                return meshNode;

            if (throwIfNotFound)
                throw new Exception(string.Format("Model with name '{0}' does not exist. Use DumpNamedObjects method to get names of all read models or use names from NamedObjects.", modelName ?? ""));

            return null;
        }
        #endregion

        public void BeginInit()
        {
            isInitializing = true;
        }

        /// <summary>
        /// Ends initialization and runs any Source load deferred while it was active.
        /// </summary>
        public void EndInit()
        {
            isInitializing = false;
            FileName_Handler();
        }

        /// <summary>
        /// Clones LicenseGuard2's info on the first access at which it exists and returns that
        /// clone from then on; null before that.
        /// </summary>
        public static AbAdvancedLicenseInfo LicenseInfo
        {
            get
            {
                if (_licenseInfo == null && LicenseGuard2.LicenseInfo != null)
                    _licenseInfo = (AbAdvancedLicenseInfo)LicenseGuard2.LicenseInfo.Clone();

                return _licenseInfo;
            }
        }

        /// <summary>
        /// Thrown by LoadImageSource when ThrowMissingTextureException is set. It carries the name
        /// from the file and the full path tried, which is null when no folder was known.
        /// </summary>
        public class MissingTextureException : Exception
        {
            private string _missingTextureFileName;
            private string _missingTextureFullFileName;

            public string MissingTextureFileName
            {
                get { return _missingTextureFileName; }
                private set { _missingTextureFileName = value; }
            }

            public string MissingTextureFullFileName
            {
                get { return _missingTextureFullFileName; }
                private set { _missingTextureFullFileName = value; }
            }

            public MissingTextureException(string missingTextureFileName, string missingTextureFullFileName)
            {
                MissingTextureFileName = missingTextureFileName;
                MissingTextureFullFileName = missingTextureFullFileName;
            }
        }

        /// <summary>
        /// Receives the resolved full name and the name stored in the file. The returned
        /// ImageSource becomes the texture, and null leaves the material with its color.
        /// </summary>
        public delegate ImageSource CreateTextureCallbackDelegate(string fullFileName, string originalFileName);

        public delegate void ResolveTextureFileDelegate(ResolvedTextureFile resolvedTextureFile);

        /// <summary>
        /// Phong shares Smoooth's value, so both weld vertices. SmoothingGroups is the default
        /// Initialize sets, and None turns geometry extraction off.
        /// </summary>
        public enum ShadingType : int
        {
            None = 0,
            Flat = 1,
            Smoooth = 2,
            Phong = Smoooth,
            SmoothingGroups = 3,
        }
    }
}
