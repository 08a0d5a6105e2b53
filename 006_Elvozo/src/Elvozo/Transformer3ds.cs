using System;
using System.Diagnostics;
using System.Linq;
using System.Windows.Media.Media3D;

namespace Elvozo
{
    /// <summary>
    /// Transformer3ds class contains references to read 3DS model and methods that can be used to rotate/scale/translate
    /// the specified object in the read 3DS mode.
    /// Transformer3ds must be create by using a Reader3ds - after the model is read successfully.
    /// 
    /// <seealso cref="Reader3ds"/>
    /// </summary>
    public class Transformer3ds
    {
        #region Reader3ds
        /// <summary>
        /// Hidden from the debugger view so the full reader object tree is not expanded each time a
        /// Transformer3ds is inspected.
        /// </summary>
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private Reader3ds _usedReader3ds;
        /// <summary>
        /// Reader3ds that contains the read model that is target of the Transformer3ds
        /// </summary>
        public Reader3ds UsedReader3ds
        {
            get { return _usedReader3ds; }
        }

        /// <summary>
        /// Creates a new Transformer3ds for the specified Reader3ds
        /// </summary>
        /// <param name="usedReader3ds">Reader3ds that has already read a 3DS model</param>
        public Transformer3ds(Reader3ds usedReader3ds)
        {
            // Null is accepted here; several members return early on a null reader, but others
            // such as ClearAllTransformations and GetObjectName dereference it directly.
            _usedReader3ds = usedReader3ds;
        }
        #endregion

        #region Clear Transformations
        /// <summary>
        /// Removes all transformations from the specified object.
        /// </summary>
        /// <param name="objectName">Name of the object/group in the 3DS file.</param>
        public void ClearTransformations(string objectName)
        {
            if (_usedReader3ds == null)
                return;

            if (!_usedReader3ds.NamedObjects.ContainsKey(objectName))
                return;

            // Any named Model3D is handled here; a mesh is resolved to its group when it has one.
            var model = _usedReader3ds.NamedObjects[objectName] as Model3D;

            if (model == null)
                return;

            var objectToRotate = GetObjectOrItsGroup(model);

            ClearTransformations(objectToRotate);
        }

        /// <summary>
        /// Removes all transformations from the specified objectsGroup.
        /// </summary>
        /// <param name="objectsGroup">Model3D (GeometryModel3D or Model3DGroup)</param>
        /// <remarks>Only transformations that are not stored in MatrixTransform3D will be removed.</remarks>
        public void ClearTransformations(Model3D objectsGroup)
        {
            // A MatrixTransform3D that stands on its own is kept, so any transform held in a
            // matrix survives a clear.
            if (objectsGroup.Transform == null || (objectsGroup.Transform is MatrixTransform3D))
                return;

            if (objectsGroup.Transform is Transform3DGroup)
            {
                var transformation3DGroup = objectsGroup.Transform as Transform3DGroup;

                // Walks backwards so that RemoveAt does not shift the indexes of children still to
                // be checked.
                for (int i = transformation3DGroup.Children.Count - 1; i >= 0; i--)
                {
                    // Matrix transforms inside a group are kept and everything else is removed,
                    // which leaves the group in place even when it ends up empty.
                    if (!(transformation3DGroup.Children[i] is MatrixTransform3D))
                        transformation3DGroup.Children.RemoveAt(i);
                }
            }
            else
            {
                objectsGroup.Transform = null;
            }
        }
        
        /// <summary>
        /// Removes all transformations from all objects
        /// </summary>
        /// <remarks>Only transformations that are not stored in MatrixTransform3D will be removed.</remarks>
        public void ClearAllTransformations()
        {
            foreach (var objectValue in _usedReader3ds.NamedObjects.Values)
            {
                // Named groups and named GeometryModel3D entries are both cleared, so transforms
                // set on a mesh without children are removed as well.
                if (objectValue is Model3D)
                    ClearTransformations((Model3D)objectValue);
            }
        }
        #endregion

        #region Get methods for scale, rotation, translation
        /// <summary>
        /// ApplyTransformation method applies the newTransformation to the Transform of the modelToApplyTransformtion.
        /// The method checks the Transform of the model. If the transformation type is the same as newTransformation (if Transform is RotateTransform3D and newTransformation is also RotateTransform3D) then the transformation is replaced with new transformation.
        /// If the Transform object is Transform3DGroup then the method iterates thru all the transformations to see
        /// if the new transformation type is already contained in the group. If it already exists it replaces the old one with the
        /// newTransformation otherwise the newTransformation is added at the end of the existing transformations.
        /// If there is no transformation of the specifed type then the newTransformation is added at the end of existing transformations.
        /// </summary>
        /// <param name="modelToApplyTransformtion">Model3D to apply the transformation</param>
        /// <param name="newTransformation">transformation to apply to the model</param>
        public void ApplyTransformation(Model3D modelToApplyTransformtion, Transform3D newTransformation)
        {
            // With no current transform the new one is set as is, without any wrapping group.
            if (modelToApplyTransformtion.Transform == null)
            {
                modelToApplyTransformtion.Transform = newTransformation;
            }
            else
            {
                if (modelToApplyTransformtion.Transform is Transform3DGroup)
                {
                    // If we have transformations stored in Transform3DGroup then we try to encaptulate all transformations into one Transform3DGroup
                    // If the new transformation of the same type as the one already in the group
                    // then the old one is overwritten with the new one

                    var transformation3dGroup = modelToApplyTransformtion.Transform as Transform3DGroup;

                    int foundTransformIndex = -1;

                    for (int i = 0; i < transformation3dGroup.Children.Count; i++)
                    {
                        // Matching is by exact runtime type, so a subclass of a transform is
                        // treated as a separate kind and gets appended instead of replacing.
                        if (transformation3dGroup.Children[i].GetType() == newTransformation.GetType())
                        {
                            foundTransformIndex = i;
                            // Only the first child of the same type is replaced; any later
                            // duplicates stay and still take part in the composed transform.
                            break;
                        }
                    }

                    // Appending at the end means the new transform runs after the existing ones;
                    // for example scale then translate moves the scaled object, not the other way
                    // round.
                    if (foundTransformIndex == -1)
                    {
                        // not found - add at end
                        transformation3dGroup.Children.Add(newTransformation);
                    }
                    else
                    {
                        // change
                        transformation3dGroup.Children[foundTransformIndex] = newTransformation;
                    }
                }
                else if (modelToApplyTransformtion.Transform.GetType() == newTransformation.GetType())
                {
                    // if only one transformation was stored in model and if it was the same type as new transformation then
                    // just replace the old transformation with the new one
                    modelToApplyTransformtion.Transform = newTransformation;
                }
                else
                {
                    // create new Transform3DGroup and add the old transformation and the new one
                    var transformationGroup = new Transform3DGroup();
                    // The old transform goes first so its effect is kept and the new one is
                    // applied on top of it.
                    transformationGroup.Children.Add(modelToApplyTransformtion.Transform);
                    transformationGroup.Children.Add(newTransformation);

                    modelToApplyTransformtion.Transform = transformationGroup;
                }
            }
        }

        /// <summary>
        /// Returns RotateTransform3D that is set to the object or null if the object does not contain a RotateTransform3D.
        /// </summary>
        /// <param name="objectName">Name of the object/group in the 3DS file.</param>
        /// <returns>RotateTransform3D or Null</returns>
        public RotateTransform3D GetObjectRotation(string objectName)
        {
            var objectModel = GetObjectOrItsGroup(objectName);

            return GetObjectRotation(objectModel);
        }

        /// <summary>
        /// Returns RotateTransform3D that is set to the object or null if the object does not contain a RotateTransform3D.
        /// </summary>
        /// <param name="model">Model3D</param>
        /// <returns>RotateTransform3D or Null</returns>
        public RotateTransform3D GetObjectRotation(Model3D model)
        {
            return GetTransformationByModelType<RotateTransform3D>(model);
        }


        /// <summary>
        /// Returns ScaleTransform3D that is set to the object or null if the object does not contain a ScaleTransform3D.
        /// </summary>
        /// <param name="model">Model3D</param>
        /// <returns>ScaleTransform3D or Null</returns>
        public ScaleTransform3D GetObjectScale(Model3D model)
        {
            return GetTransformationByModelType<ScaleTransform3D>(model);
        }


        /// <summary>
        /// Returns ScaleTransform3D that is set to the object or null if the object does not contain a ScaleTransform3D.
        /// </summary>
        /// <param name="objectName">Name of the object/group in the 3DS file.</param>
        /// <returns>ScaleTransform3D or Null</returns>
        public ScaleTransform3D GetObjectScale(string objectName)
        {
            var model3D = GetObjectOrItsGroup(objectName);

            return GetObjectScale(model3D);
        }
        

        /// <summary>
        /// Returns TranslateTransform3D that is set to the object or null if the object does not contain a TranslateTransform3D.
        /// </summary>
        /// <param name="model">Model3D</param>
        /// <returns>TranslateTransform3D or Null</returns>
        public TranslateTransform3D GetObjectTranslation(Model3D model)
        {
            return GetTransformationByModelType<TranslateTransform3D>(model);
        }


        /// <summary>
        /// Returns TranslateTransform3D that is set to the object or null if the object does not contain a TranslateTransform3D.
        /// </summary>
        /// <param name="objectName">Name of the object/group in the 3DS file.</param>
        /// <returns>TranslateTransform3D or Null</returns>
        public TranslateTransform3D GetObjectTranslation(string objectName)
        {
            var model3D = GetObjectOrItsGroup(objectName);

            return GetObjectTranslation(model3D);
        }
        #endregion

        #region Rotate
        /// <summary>
        /// Rotates the object with the specified rotationAxis and the specified rotationAngle.
        /// The RotateTransform3D is stored in the Transform property of the specified object.
        /// If the object already has a transformation set to it and the specified isAdditive ir set to true then the specified rotation is added after the current transformation of the object.
        /// </summary>
        /// <remarks>
        /// To use this method, Transformer3ds must be already initialized with the Reader3ds to that contains the wanted object.
        /// </remarks>
        /// <param name="objectRotationAxis">Axis of rotation in the world coordinates</param>
        /// <param name="objectRotationAngle">rotation angle in degrees</param>
        public void RotateObject(Vector3D objectRotationAxis, double objectRotationAngle)
        {
            // "__RootModelsGroup" is the key these overloads without a name use to reach the whole
            // scene; it must exist in NamedObjects or the indexer throws.
            RotateObject(Reader3ds.RootModelGroupName, objectRotationAxis, objectRotationAngle, false);
        }

        /// <summary>
        /// Rotates the object with the specified rotationAxis and the specified rotationAngle.
        /// The RotateTransform3D is stored in the Transform property of the specified object.
        /// If the object already has a transformation set to it and the specified isAdditive ir set to true then the specified rotation is added after the current transformation of the object.
        /// </summary>
        /// <remarks>
        /// To use this method, Transformer3ds must be already initialized with the Reader3ds to that contains the wanted object.
        /// </remarks>
        /// <param name="objectName">Name of the object/group in the 3DS file.</param>
        /// <param name="objectRotationAxis">Axis of rotation in the world coordinates</param>
        /// <param name="objectRotationAngle">rotation angle in degrees</param>
        public void RotateObject(string objectName, Vector3D objectRotationAxis, double objectRotationAngle)
        {
            RotateObject(objectName, objectRotationAxis, objectRotationAngle, false);
        }

        /// <summary>
        /// Rotates the object with the specified rotationAxis and the specified rotationAngle.
        /// The RotateTransform3D is stored in the Transform property of the specified object.
        /// If the object already has a transformation set to it and the specified isAdditive ir set to true then the specified rotation is added after the current transformation of the object.
        /// </summary>
        /// <remarks>
        /// To use this method, Transformer3ds must be already initialized with the Reader3ds to that contains the wanted object.
        /// </remarks>
        /// <param name="objectRotationAxis">Axis of rotation in the world coordinates</param>
        /// <param name="objectRotationAngle">rotation angle in degrees</param>
        /// <param name="isAdditive">
        /// If isAdditive is true then the specified rotation is added after the current transformation of the object.
        /// </param>
        public void RotateObject(Vector3D objectRotationAxis, double objectRotationAngle, bool isAdditive)
        {
            RotateObject(Reader3ds.RootModelGroupName, objectRotationAxis, objectRotationAngle, isAdditive);
        }

        /// <summary>
        /// Rotates the object with the specified rotationAxis and the specified rotationAngle.
        /// The RotateTransform3D is stored in the Transform property of the specified object.
        /// If the object already has a transformation set to it and the specified isAdditive ir set to true then the specified rotation is added after the current transformation of the object.
        /// </summary>
        /// <remarks>
        /// To use this method, Transformer3ds must be already initialized with the Reader3ds to that contains the wanted object.
        /// </remarks>
        /// <param name="objectName">Name of the object/group in the 3DS file.</param>
        /// <param name="objectRotationAxis">Axis of rotation in the world coordinates</param>
        /// <param name="objectRotationAngle">rotation angle in degrees</param>
        /// <param name="isAdditive">
        /// If isAdditive is true then the specified rotation is added after the current transformation of the object.
        /// </param>
        public void RotateObject(string objectName, Vector3D objectRotationAxis, double objectRotationAngle, bool isAdditive)
        {
            if (_usedReader3ds == null)
                return;

            // The indexer throws KeyNotFoundException for an unknown name, unlike
            // ClearTransformations, which checks ContainsKey first.
            var model = _usedReader3ds.NamedObjects[objectName] as Model3D;

            if (model == null)
                return;

            // A mesh that has a companion group is rotated through that group, so its children
            // turn with it.
            var objectToRotate = GetObjectOrItsGroup(model);

            // The centre comes from the original model, not from the group that will carry the
            // transform, so a mesh with children turns about the mesh's own centre.
            var modelCenter = GetObjectCenter(model);

            RotateTransform3D rotateTransform;

            if (isAdditive)
            {
                // Check if the objects is already rotated - then add new rotation on top of existing rotations
                rotateTransform = GetObjectRotation(objectToRotate);

                // Additive rotation adds the angles and keeps the new axis; for example 30 degrees
                // already set plus 15 gives one rotation of 45 degrees about objectRotationAxis,
                // even when the old axis was different.
                var additiveAngle = objectRotationAngle;

                if (rotateTransform != null)
                {
                    var axisAngleRotation = rotateTransform.Rotation as AxisAngleRotation3D;

                    // Only AxisAngleRotation3D angles can be summed; a quaternion rotation already
                    // present is replaced without being added.
                    if (axisAngleRotation != null)
                        additiveAngle += axisAngleRotation.Angle;
                }

                // Bounds include the model's current Transform, so the centre moves after earlier
                // transforms have been applied.
                rotateTransform = new RotateTransform3D(new AxisAngleRotation3D(objectRotationAxis, additiveAngle), modelCenter);
            }
            else
            {
                rotateTransform = new RotateTransform3D(new AxisAngleRotation3D(objectRotationAxis, objectRotationAngle), modelCenter);
            }

            ApplyTransformation(objectToRotate, rotateTransform);
        }

        /// <summary>
        /// Rotates the object with the specified AxisAngleRotation3D rotation.
        /// </summary>
        /// <param name="objectRotation"> AxisAngleRotation3D specifies the rotation</param>        
        public void RotateObject(AxisAngleRotation3D objectRotation)
        {
            RotateObject(Reader3ds.RootModelGroupName, objectRotation);
        }

        /// <summary>
        /// Rotates the object with the specified AxisAngleRotation3D rotation.
        /// </summary>
        /// <param name="objectName">Name of the object/group in the 3DS file.</param>
        /// <param name="objectRotation"> AxisAngleRotation3D specifies the rotation</param>        
        public void RotateObject(string objectName, AxisAngleRotation3D objectRotation)
        {
            if (_usedReader3ds == null)
                return;

            var model = _usedReader3ds.NamedObjects[objectName] as Model3D;

            if (model == null)
                return;

            var objectToRotate = GetObjectOrItsGroup(model);

            // As in the other overloads, the centre is taken from the named model while the
            // transform goes to the resolved object.
            var modelCenter = GetObjectCenter(model);

            var rotateTransform = new RotateTransform3D();
            // The caller's rotation object is attached directly, so changing it later also changes
            // this transform.
            rotateTransform.Rotation = objectRotation;
            rotateTransform.CenterX = modelCenter.X;
            rotateTransform.CenterY = modelCenter.Y;
            rotateTransform.CenterZ = modelCenter.Z;

            ApplyTransformation(objectToRotate, rotateTransform);
        }

        /// <summary>
        /// Rotates the object with the specified RotateTransform3D transformation.
        /// </summary>
        /// <param name="objectRotateTransform"> RotateTransform3D specifies the rotation</param>        
        public void RotateObject(RotateTransform3D objectRotateTransform)
        {
            RotateObject(Reader3ds.RootModelGroupName, objectRotateTransform);
        }

        /// <summary>
        /// Rotates the object with the specified RotateTransform3D transformation.
        /// </summary>
        /// <param name="objectName">Name of the object/group in the 3DS file.</param>
        /// <param name="objectRotateTransform"> RotateTransform3D specifies the rotation</param>        
        public void RotateObject(string objectName, RotateTransform3D objectRotateTransform)
        {
            if (_usedReader3ds == null)
                return;

            var model = _usedReader3ds.NamedObjects[objectName] as Model3D;

            if (model == null)
                return;

            var objectToRotate = GetObjectOrItsGroup(model);

            // The caller's centre is used as given; no bounds centre is filled in.
            ApplyTransformation(objectToRotate, objectRotateTransform);
        }
        #endregion

        #region Scale

        /// <summary>
        /// Scales the object with the specified scales.
        /// The ScaleTransform3D is stored in the Transform property of the specified object.
        /// </summary>
        /// <param name="scaleX">Scale for the X axis</param>
        /// <param name="scaleY">Scale for the Y axis</param>
        /// <param name="scaleZ">Scale for the Z axis</param>
        public void ScaleObject(double scaleX, double scaleY, double scaleZ)
        {
            ScaleObject(Reader3ds.RootModelGroupName, scaleX, scaleY, scaleZ, false);
        }

        /// <summary>
        /// Scales the object with the specified scales.
        /// The ScaleTransform3D is stored in the Transform property of the specified object.
        /// </summary>
        /// <param name="objectName">Name of the object/group in the 3DS file.</param>
        /// <param name="scaleX">Scale for the X axis</param>
        /// <param name="scaleY">Scale for the Y axis</param>
        /// <param name="scaleZ">Scale for the Z axis</param>
        public void ScaleObject(string objectName, double scaleX, double scaleY, double scaleZ)
        {
            ScaleObject(objectName, scaleX, scaleY, scaleZ, false);
        }

        /// <summary>
        /// Scales the object with the specified scales.
        /// The ScaleTransform3D is stored in the Transform property of the specified object.
        /// </summary>
        /// <param name="scaleX">Scale for the X axis</param>
        /// <param name="scaleY">Scale for the Y axis</param>
        /// <param name="scaleZ">Scale for the Z axis</param>
        /// <param name="isAdditive">
        /// If isAdditive is true then the specified scale is multiplyed with the current scale of the object.
        /// </param>
        public void ScaleObject(double scaleX, double scaleY, double scaleZ, bool isAdditive)
        {
            ScaleObject(Reader3ds.RootModelGroupName, scaleX, scaleY, scaleZ, isAdditive);
        }

        /// <summary>
        /// Scales the object with the specified scales.
        /// The ScaleTransform3D is stored in the Transform property of the specified object.
        /// </summary>
        /// <param name="objectName">Name of the object/group in the 3DS file.</param>
        /// <param name="scaleX">Scale for the X axis</param>
        /// <param name="scaleY">Scale for the Y axis</param>
        /// <param name="scaleZ">Scale for the Z axis</param>
        /// <param name="isAdditive">
        /// If isAdditive is true then the specified scale is multiplyed with the current scale of the object.
        /// </param>
        public void ScaleObject(string objectName, double scaleX, double scaleY, double scaleZ, bool isAdditive)
        {
            if (_usedReader3ds == null)
                return;

            var model = _usedReader3ds.NamedObjects[objectName] as Model3D;

            if (model == null)
                return;

            var objectToScale = GetObjectOrItsGroup(model);

            var modelCenter = GetObjectCenter(model);

            var modelScale = new Vector3D(scaleX, scaleY, scaleZ);

            // Additive scaling multiplies per axis; for example an existing 2,2,2 followed by
            // 1.5,1,1 gives 3,2,2. With isAdditive false, the new scale replaces the old one.
            if (isAdditive)
            {
                // Check if the objects is already scaled - then add new scale
                var existingScale = GetObjectScale(objectToScale);

                if (existingScale != null)
                {
                    modelScale.X *= existingScale.ScaleX;
                    modelScale.Y *= existingScale.ScaleY;
                    modelScale.Z *= existingScale.ScaleZ;
                }
            }

            // The centre is set after construction because this constructor takes only the scale
            // vector.
            var scaleTransform3D = new ScaleTransform3D(modelScale);
            scaleTransform3D.CenterX = modelCenter.X;
            scaleTransform3D.CenterY = modelCenter.Y;
            scaleTransform3D.CenterZ = modelCenter.Z;

            ApplyTransformation(objectToScale, scaleTransform3D);
        }

        /// <summary>
        /// Scales the object with the specified scale. 
        /// Using ScaleTransform3D allows for more control - the scaling center is also defined as part of the scale and it can scale in each axis individually.
        /// The ScaleTransform3D is stored in the Transform property of the specified object.
        /// </summary>
        /// <param name="objectScale">ScaleTransform3D</param>
        public void ScaleObject(ScaleTransform3D objectScale)
        {
            ScaleObject(Reader3ds.RootModelGroupName, objectScale);
        }

        /// <summary>
        /// Scales the object with the specified scale. 
        /// Using ScaleTransform3D allows for more control - the scaling center is also defined as part of the scale and it can scale in each axis individually.
        /// The ScaleTransform3D is stored in the Transform property of the specified object.
        /// </summary>
        /// <param name="objectName">Name of the object/group in the 3DS file.</param>
        /// <param name="objectScale">ScaleTransform3D</param>
        public void ScaleObject(string objectName, ScaleTransform3D objectScale)
        {
            // Returns null for an unknown name and then passes null to ApplyTransformation, which
            // dereferences it; unlike the other overloads, there is no null check on the reader.
            var model = GetObjectOrItsGroup(objectName);

            ApplyTransformation(model, objectScale);
        }
        #endregion

        #region Translate
        /// <summary>
        /// Translates (moves) the object with the specified offsets.
        /// The TranslateTransform3D is stored in the Transform property of the specified object.
        /// </summary>
        /// <param name="offsetX">Offset for the X axis</param>
        /// <param name="offsetY">Offset for the Y axis</param>
        /// <param name="offsetZ">Offset for the Z axis</param>
        public void TranslateObject(double offsetX, double offsetY, double offsetZ)
        {
            TranslateObject(Reader3ds.RootModelGroupName, offsetX, offsetY, offsetZ, false);
        }

        /// <summary>
        /// Translates (moves) the object with the specified offset.
        /// The TranslateTransform3D is stored in the Transform property of the specified object.
        /// </summary>
        /// <param name="objectName">Name of the object/group in the 3DS file.</param>
        /// <param name="offsetX">Offset for the X axis</param>
        /// <param name="offsetY">Offset for the Y axis</param>
        /// <param name="offsetZ">Offset for the Z axis</param>
        public void TranslateObject(string objectName, double offsetX, double offsetY, double offsetZ)
        {
            TranslateObject(objectName, offsetX, offsetY, offsetZ, false);
        }

        /// <summary>
        /// Translates (moves) the object with the specified offset.
        /// The TranslateTransform3D is stored in the Transform property of the specified object.
        /// </summary>
        /// <param name="offsetX">Offset for the X axis</param>
        /// <param name="offsetY">Offset for the Y axis</param>
        /// <param name="offsetZ">Offset for the Z axis</param>
        /// <param name="isAdditive">
        /// If isAdditive is true then the specified offset is added to the existing offset of the object.
        /// </param>
        public void TranslateObject(double offsetX, double offsetY, double offsetZ, bool isAdditive)
        {
            TranslateObject(Reader3ds.RootModelGroupName, offsetX, offsetY, offsetZ, isAdditive);
        }

        /// <summary>
        /// Translates (moves) the object with the specified offset.
        /// The TranslateTransform3D is stored in the Transform property of the specified object.
        /// </summary>
        /// <param name="objectName">Name of the object/group in the 3DS file.</param>
        /// <param name="offsetX">Offset for the X axis</param>
        /// <param name="offsetY">Offset for the Y axis</param>
        /// <param name="offsetZ">Offset for the Z axis</param>
        /// <param name="isAdditive">
        /// If isAdditive is true then the specified offset is added to the existing offset of the object.
        /// </param>
        public void TranslateObject(string objectName, double offsetX, double offsetY, double offsetZ, bool isAdditive)
        {
            if (_usedReader3ds == null)
                return;

            var model = _usedReader3ds.NamedObjects[objectName] as Model3D;

            if (model == null)
                return;

            var objectToTranslate = GetObjectOrItsGroup(model);

            // The centre is computed but not used; a translation does not depend on a centre.
            var modelCenter = GetObjectCenter(model);

            var translationVector = new Vector3D(offsetX, offsetY, offsetZ);

            // Additive translation sums the offsets; for example 1,0,0 already set plus 2,0,0
            // gives 3,0,0.
            if (isAdditive)
            {
                // Check if the objects is already translated - then add new translation
                var existingTranslation = GetObjectTranslation(objectToTranslate);

                if (existingTranslation != null)
                {
                    translationVector.X += existingTranslation.OffsetX;
                    translationVector.Y += existingTranslation.OffsetY;
                    translationVector.Z += existingTranslation.OffsetZ;
                }
            }
            
            var translateTransform3D = new TranslateTransform3D(translationVector);

            ApplyTransformation(objectToTranslate, translateTransform3D);
        }

        /// <summary>
        /// Translates (moves) the object with the specified TranslateTransform3D.
        /// The TranslateTransform3D is stored in the Transform property of the specified object.
        /// </summary>
        /// <param name="objectTranslation">
        /// TranslateTransform3D that defines the translation of the object. 
        /// </param>
        public void TranslateObject(TranslateTransform3D objectTranslation)
        {
            TranslateObject(Reader3ds.RootModelGroupName, objectTranslation);
        }

        /// <summary>
        /// Translates (moves) the object with the specified TranslateTransform3D.
        /// The TranslateTransform3D is stored in the Transform property of the specified object.
        /// </summary>
        /// <param name="objectName">Name of the object/group in the 3DS file.</param>
        /// <param name="objectTranslation">
        /// TranslateTransform3D that defines the translation of the object. 
        /// </param>
        public void TranslateObject(string objectName, TranslateTransform3D objectTranslation)
        {
            // No reader or name checks here either, so an unknown name reaches ApplyTransformation
            // as null.
            var modelToTranslate = GetObjectOrItsGroup(objectName);

            ApplyTransformation(modelToTranslate, objectTranslation);
        }
        #endregion

        #region Get Model members
        /// <summary>
        /// Returns the object for the specified object name if the object contains children.
        /// If the object does not contain children then the group for the object will be returned.
        /// </summary>
        /// <param name="objectName">Name of the object/group in the 3DS file.</param>
        /// <returns>Model3DGroup or Model3D for the specified name</returns>
        public Model3D GetObjectOrItsGroup(string objectName)
        {
            if (!UsedReader3ds.NamedObjects.ContainsKey(objectName))
                return null;

            return GetObjectOrItsGroup(UsedReader3ds.NamedObjects[objectName] as Model3D);
        }

        /// <summary>
        /// If the object contains children the same object is returned.
        /// If the object does not contain children then the group for the object will be returned.
        /// </summary>
        /// <param name="model">Model3D model</param>
        /// <returns>Model3DGroup or Model3D</returns>
        public Model3D GetObjectOrItsGroup(Model3D model)
        {
            // Groups and lights are returned as they are; only GeometryModel3D can be redirected
            // to a group.
            if (model is Model3DGroup || model is Light)
                return model;

            // A mesh counts as having children when a "name__Group" entry exists, and in that case
            // the group returned is the one that holds the mesh in the scene tree, which can be
            // null if it is not found.
            if (HasChildren(model))
                return GetParentGroup(model as GeometryModel3D);

            return model;
        }

        /// <summary>
        /// Returns the size of a Model3D object.
        /// </summary>
        /// <param name="oneObject">Model3D object</param>
        /// <returns></returns>
        public double GetObjectSize(Model3D oneObject)
        {
            return GetSize(oneObject);
        }

        /// <summary>
        /// Returns the size of a Model3D object.
        /// </summary>
        /// <param name="oneObject">Model3D object</param>
        /// <returns></returns>
        public static double GetSize(Model3D oneObject)
        {
            if (oneObject == null)
                return 0;

            double modelSize;

            // Bounds reflect the model's current Transform, so the size changes after scaling.
            Rect3D modelBounds = oneObject.Bounds;

            // Size is the diagonal of the bounding box; for example a box of 3 by 4 by 0 gives 5.
            if (!modelBounds.IsEmpty)
                modelSize = Math.Sqrt(modelBounds.SizeX * modelBounds.SizeX +
                                      modelBounds.SizeY * modelBounds.SizeY +
                                      modelBounds.SizeZ * modelBounds.SizeZ);
            else
                modelSize = 0; // If model has no visible parts

            return modelSize;
        }

        /// <summary>
        /// Gets the center of objects bounds.
        /// </summary>
        /// <param name="oneObject">Model3D</param>
        /// <returns>Point3D</returns>
        public Point3D GetObjectCenter(Model3D oneObject)
        {
            return GetCenterPosition(oneObject);
        }

        /// <summary>
        /// Gets the center of objects bounds.
        /// </summary>
        /// <param name="oneObject">Model3D</param>
        /// <returns>Point3D</returns>
        public static Point3D GetCenterPosition(Model3D oneObject)
        {
            if (oneObject == null)
                return new Point3D(0, 0, 0);

            // An empty Rect3D has infinite or undefined fields, so the centre of a model with no
            // geometry is not meaningful.
            Rect3D modelBounds = oneObject.Bounds;

            // Centre is the box origin plus half of each size; for example X 2 and SizeX 6 give 5.
            return new Point3D()
            {
                X = modelBounds.X + modelBounds.SizeX / 2,
                Y = modelBounds.Y + modelBounds.SizeY / 2,
                Z = modelBounds.Z + modelBounds.SizeZ / 2,
            };
        }

        /// <summary>
        /// Returns true if the object contains children.
        /// </summary>
        /// <param name="objectName">Name of the object/group in the 3DS file.</param>
        /// <returns>bool</returns>
        public bool HasChildren(string objectName)
        {
            if (!UsedReader3ds.NamedObjects.ContainsKey(objectName))
                return false;

            return HasChildren(UsedReader3ds.NamedObjects[objectName] as Model3D);
        }

        /// <summary>
        /// Returns true if the object contains children.
        /// </summary>
        /// <param name="model">Model3D</param>
        /// <returns>bool</returns>
        public bool HasChildren(Model3D model)
        {
            if (model == null)
                return false;

            var children = GetChildren(model);

            if (children != null && children.Count > 0)
                return true;

            return false;
        }

        /// <summary>
        /// Returns children (or Group children if the object does not contain children).
        /// </summary>
        /// <param name="objectName">Name of the object/group in the 3DS file.</param>
        /// <returns>Model3DCollection or null</returns>
        public Model3DCollection GetChildren(string objectName)
        {
            if (!UsedReader3ds.NamedObjects.ContainsKey(objectName))
                return null;

            return GetChildren(UsedReader3ds.NamedObjects[objectName] as Model3D);
        }

        /// <summary>
        /// Returns children (or Group children if the object does not contain children).
        /// </summary>
        /// <param name="model">Model3D</param>
        /// <returns>Model3DCollection or null</returns>
        public Model3DCollection GetChildren(Model3D model)
        {
            if (model == null)
                return null;

            Model3DCollection children;

            if (model is Light)
            {
                children = null;
            }
            else if (model is Model3DGroup)
            {
                // The live collection is returned, so callers that change it change the scene.
                children = (model as Model3DGroup).Children;
            }
            else
            {
                // Try to find Group for object
                string objectGroupName = GetObjectName(model) + Reader3ds.GroupNameSuffix;

                // Relies on the "__Group" naming convention for a mesh's companion group; the cast
                // gives null, and .Children then throws, if that entry is not a Model3DGroup.
                if (UsedReader3ds.NamedObjects.ContainsKey(objectGroupName))
                    children = (UsedReader3ds.NamedObjects[objectGroupName] as Model3DGroup).Children;
                else
                    children = null;
            }

            return children;
        }
        #endregion

        #region Helper methods
        /// <summary>
        /// Returns the name used for the specified Model3D.
        /// The method searches thru the NamedObjects to find the one that keeps the reference to the specified Model3D.
        /// </summary>
        /// <param name="model">Model3D</param>
        /// <returns>string</returns>
        public string GetObjectName(Model3D model)
        {
            string modelName = null;

            // Linear search by reference, with cost proportional to the number of named entries;
            // the first matching key wins if one model is stored under several names.
            foreach (var objectName in _usedReader3ds.NamedObjects.Keys)
            {
                // named object can be either Material or original objects
                if (_usedReader3ds.NamedObjects[objectName] == model)
                {
                    modelName = objectName;
                    break;
                }
            }

            return modelName;
        }

        /// <summary>
        /// Returns parent Model3DGroup for the specified object name.
        /// If parent is not found, null is returned.
        /// If the object does not belong into any (visible) group (parent is RootModelsGroup) then RootModelsGroup is returned.
        /// </summary>
        /// <param name="objectName">Name of the object/group in the 3DS file.</param>
        /// <returns>Model3DGroup or null</returns>
        public Model3DGroup GetParentGroup(string objectName)
        {
            if (_usedReader3ds == null)
                return null;

            if (!_usedReader3ds.NamedObjects.ContainsKey(objectName))
                return null;

            Model3DGroup parentModel3DGroup;

            // A name that maps to a group returns that group itself, not its parent.
            if (_usedReader3ds.NamedObjects[objectName] is Model3DGroup)
            {
                parentModel3DGroup = _usedReader3ds.NamedObjects[objectName] as Model3DGroup;
            }
            else
            {
                var modelToFind = _usedReader3ds.NamedObjects[objectName] as GeometryModel3D;

                if (modelToFind == null)
                    return null;

                parentModel3DGroup = GetParentGroup(modelToFind);
            }

            return parentModel3DGroup;
        }

        /// <summary>
        /// Returns reference to parent of the specified model.
        /// The method searches the RootModel3DGroup.
        /// If parent is not found, null is returned.
        /// </summary>
        /// <param name="modelToFind">GeometryModel3D for which to find the parent</param>
        /// <returns>Model3DGroup</returns>
        public Model3DGroup GetParentGroup(GeometryModel3D modelToFind)
        {
            return GetParentGroup(_usedReader3ds.RootModel3DGroup, modelToFind);
        }

        /// <summary>
        /// Returns parent of the specified model by searching the childern of the specified rootModel.
        /// If parent is not found in childern of direct child - then this method is called recursivly for all child groups.
        /// If parent is not found, null is returned.
        /// </summary>
        /// <param name="rootModel">Root Model3DGroup</param>
        /// <param name="modelToFind">GeometryModel3D for which to find the parent</param>
        /// <returns>Model3DGroup</returns>
        public Model3DGroup GetParentGroup(Model3DGroup rootModel, GeometryModel3D modelToFind)
        {
            Model3DGroup foundGroup = null;

            // Depth-first search, so the first match in child order wins if a mesh is shared by
            // several groups.
            foreach (Model3D child in rootModel.Children)
            {
                if (child is GeometryModel3D)
                {
                    if (child == modelToFind)
                    {
                        foundGroup = rootModel;
                        break;
                    }
                }
                else if (child is Model3DGroup)
                {
                    // Lights and other model types are skipped; only geometry and nested groups
                    // are searched.
                    foundGroup = GetParentGroup(child as Model3DGroup, modelToFind);

                    if (foundGroup != null)
                        break;
                }
            }

            return foundGroup;
        }

        private T GetTransformationByModelType<T>(Model3D model) where T : Transform3D
        {
            if (model == null)
                return null;

            T transformation = null;

            // A transform of type T set on its own is returned directly; otherwise the first T
            // inside a group is returned, and nested groups are not searched.
            if (model.Transform is T)
            {
                transformation = model.Transform as T;
            }
            else if (model.Transform is Transform3DGroup)
            {
                foreach (var child in ((Transform3DGroup)model.Transform).Children)
                {
                    if (child is T)
                    {
                        transformation = child as T;
                        break;
                    }
                }
            }

            return transformation;
        }

        #endregion

    }
}
