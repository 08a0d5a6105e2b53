using System.ComponentModel;
using System.Linq;
using System.Windows;
using System.Windows.Media.Media3D;

namespace Elvozo.Visuals
{
    /// <summary>
    /// BaseModel3dsVisual3D serves as base class for creationd 3DS Visual3Ds.
    /// The Visual inherites from ModelVisual3D.
    /// The Visual cannot contain child Visuals - instead it will internally instantiate a GeometryModel3D and set it to the Content property of the ModelVisual3D.
    /// </summary>
    public abstract class BaseModel3dsVisual3D : ModelVisual3D, ISupportInitialize // inherites from ModelVisual3D

    {
        /// <summary>
        /// Set from BeginInit until EndInit so that a batch of property changes triggers a single
        /// geometry rebuild.
        /// </summary>
        protected bool isInitializing;
        protected abstract void RefreshGeometry();

        /// <summary>
        /// Constructor
        /// Constructor initializes BaseModel3dsVisual3D with a new instance of GeometryModel3D
        /// which will be assigned to the Content property.
        /// </summary>
        public BaseModel3dsVisual3D()
        {
            // Content is never null after construction, which keeps the visual valid before any
            // model is set.
            Content = new GeometryModel3D();
        }

        protected static void OnPropertyChanged(DependencyObject obj, DependencyPropertyChangedEventArgs args)
        {
            var visual = obj as BaseModel3dsVisual3D; 
            // Assumes the handler is only registered on BaseModel3dsVisual3D subclasses; any other
            // sender gives a null visual and throws here.
            visual.UpdateContentIfNotInizializing();
        }

        /// <summary>
        /// SetModel method is called from any of the derived classes.
        /// It assigns the specified model to the Content property.
        /// If it contains no model a new GeometryModel3D is assigned to the Content property.
        /// </summary>
        /// <param name="model"></param>
        protected void SetModel(Model3D model)
        {
            // A null model becomes an empty GeometryModel3D so that Content is never left null.
            if (model != null)
                Content = model;
            else
                Content = new GeometryModel3D();
        }

        /// <summary>
        /// Calls RefreshGeometry when the object is not being initialized.
        /// </summary>
        protected virtual void UpdateContentIfNotInizializing()
        {
            if (!isInitializing)
                 RefreshGeometry();
        }

        /// <summary>
        /// Indicates that the object is being initialized. 
        /// </summary>
        public void BeginInit()
        {
            isInitializing = true;
        }

        /// <summary>
        /// Indicates that the object is no longer initializing. 
        /// </summary>
        public void EndInit()
        {
            // The flag is cleared before the refresh call so that the refresh actually runs once
            // all properties have been set.
            isInitializing = false;
            UpdateContentIfNotInizializing();
        }
    }
}
