using System.Collections.Generic;
using System.Windows.Media;
using System.Windows.Media.Media3D;
using System.Windows;

internal class MaterialHelper
{
    /// <summary>
    /// Returns the first opacity below 1 found. A brush's own Opacity takes precedence over its
    /// color alpha; for example, an alpha of 128 gives 128/255 ≈ 0.502. Materials other than
    /// diffuse or group count as opaque.
    /// </summary>
    public static double GetMaterialOpacity(Material material)
    {
        double opacity = 1;

        if (material is DiffuseMaterial)
        {
            var dm = (DiffuseMaterial)material;

            if (dm.Brush.Opacity < 1)
                opacity = dm.Brush.Opacity;
            else if (dm.Brush is SolidColorBrush)
            {
                var scb = (SolidColorBrush)dm.Brush;
                if (scb.Opacity < 1)
                    opacity = scb.Opacity;
                else if (scb.Color.A < 255)
                    opacity = ((double)scb.Color.A) / 255.0;
            }
        }
        else if (material is MaterialGroup)
        {
            var mg = (MaterialGroup)material;

            // Children are checked in order. If none is transparent, the last child's value, which
            // is 1, is returned.
            foreach (var child in mg.Children)
            {
                opacity = GetMaterialOpacity(child);
                if (opacity < 1)
                    break;
            }
        }

        return opacity;
    }

    /// <summary>
    /// The result lists each group that holds transparent models before those models, in
    /// depth-first order. MoveTransparentModelsToEnd relies on that order.
    /// </summary>
    public static List<Model3D> GetTransparentModels(Model3DGroup modelGroup)
    {
        var transparentModels = new List<Model3D>();

        if (modelGroup == null)
            return transparentModels;

        foreach (var model in modelGroup.Children)
        {
            if (model is GeometryModel3D)
            {
                if (GetMaterialOpacity(((GeometryModel3D)model).Material) < 1)
                {
                    transparentModels.Add(model);
                }
            }
            else if (model is Model3DGroup)
            {
                var childTransparentModels = GetTransparentModels((Model3DGroup) model);

                if (childTransparentModels != null && childTransparentModels.Count > 0)
                {
                    // The group is added too, so its parent also moves it to the end.
                    transparentModels.Add(model); // Add the group
                    transparentModels.AddRange(childTransparentModels);
                }
            }
        }

        return transparentModels;
    }

    /// <summary>
    /// MoveTransparentModelsToEnd moves models that have transparent mateials to the end of ModelGroup.Children list. 
    /// This must be used if one of the models has materials with bitmaps that have alpha channel and the 
    /// models are in the front of objects that would be visible through the alpha layer.
    /// </summary>
    /// <param name="modelGroup">The model group.</param>
    /// <param name="transparentModels">List of transparent models.</param>
    public static void MoveTransparentModelsToEnd(Model3DGroup modelGroup, List<Model3D> transparentModels)
    {
        // Sub-groups are processed first, then the direct children found in the list are moved to
        // the end. Their relative order follows transparentModels.
        if (modelGroup == null || modelGroup.Children.Count == 0 || transparentModels == null || transparentModels.Count == 0)
            return;


        List<Model3D> transparentModelsInGroup = null; 

        // First search in sub-groups
        foreach (Model3D childModel in modelGroup.Children)
        {
            if (transparentModels.Contains(childModel))
            {
                if (transparentModelsInGroup == null)
                    transparentModelsInGroup = new List<Model3D>();

                transparentModelsInGroup.Add(childModel);
            }

            if (childModel is Model3DGroup)
                MoveTransparentModelsToEnd((Model3DGroup) childModel, transparentModels);
        }

        // We need to put them in the same order as in transparentModels list
        if (transparentModelsInGroup != null && transparentModelsInGroup.Count > 0)
        {
            foreach (Model3D transparentModel in transparentModels)
            {
                if (transparentModelsInGroup.Contains(transparentModel))
                {
                    // Remove followed by Add moves an existing child to the last position.
                    // Repeating this in list order keeps the listed order at the end.
                    modelGroup.Children.Remove(transparentModel);
                    modelGroup.Children.Add(transparentModel);
                }
            }
        }
    }
}
