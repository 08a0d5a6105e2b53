using System.Collections.Generic;
using System.Windows.Media.Media3D;
using System.Windows;

namespace Elvozo.File3ds
{
    /// <summary>
    /// Material3ds is used to store materials in 3DS file.
    /// </summary>
    public class Material3ds
    {

        /// <summary>
        /// Name property specifies the name of the material.
        /// </summary>
        public string Name { get; set; }

        /// <summary>
        /// Shading property specifies the shadding type.
        /// </summary>
        public int Shading { get; set; }

        /// <summary>
        /// AmbientColor property specifies the color of the material as is returned by ambient light.
        /// </summary>
        public System.Windows.Media.Color AmbientColor { get; set; }

        /// <summary>
        /// DiffuseColor property specifies the color of the material as is returned by diffuse light.
        /// </summary>
        public System.Windows.Media.Color DiffuseColor { get; set; }

        /// <summary>
        /// SpecularColor property specifies the color of the material as is returned by specular light.
        /// </summary>
        public System.Windows.Media.Color SpecularColor { get; set; }

        /// <summary>
        /// SpecularLevel property specifies the amount of freflective light in specular highlights.
        /// </summary>
        public float SpecularLevel { get; set; }

        /// <summary>
        /// Glossiness property specifies the size of surface material specular highlights.
        /// </summary>
        public float Glossiness { get; set; }

        /// <summary>
        /// Opacity property specifies the opacity (transparency) of the material.
        /// </summary>
        public float Opacity { get; set; }

        /// <summary>
        /// IsTwoSided property specifies whether the material is double sided.
        /// </summary>
        public bool IsTwoSided { get; set; }

        /// <summary>
        /// IsWireframe property specifies whether the material is used in a wireframe rendering.
        /// </summary>
        public bool IsWireframe { get; set; }

        /// <summary>
        /// IsFacemap
        /// </summary>
        public bool IsFacemap { get; set; }

        /// <summary>
        /// WireSize
        /// </summary>
        public float WireSize { get; set; }

        /// <summary>
        /// FalloffAmount property
        /// </summary>
        public float FalloffAmount { get; set; }

        /// <summary>
        /// IsFallIn property specifies whether material falls in or falls out of luminosity.
        /// </summary>
        public bool IsFallIn { get; set; }

        /// <summary>
        /// SelfIllumination proper specifies self illumination.
        /// </summary>
        public float SelfIllumination { get; set; }

        /// <summary>
        /// Maps property holds a List with texture maps.
        /// </summary>
        public List<MaterialMap3ds> Maps { get; set; }
    }

    /// <summary>
    /// Describes one texture map of a material; FullFilePath is kept apart from OriginalFileName,
    /// the name as it is written in the file.
    /// </summary>
    public class MaterialMap3ds
    {
        public enum MapTypes
        {
            Unknown,
            DuffuseColor,
            SpecularLevel,
            Opacity,
            Bump,
            Reflection,
        }


        /// <summary>
        /// MapType
        /// </summary>
        public MapTypes MapType { get; set; }

        /// <summary>
        /// OriginalFileName
        /// </summary>
        public string OriginalFileName { get; set; }

        /// <summary>
        /// FullFilePath
        /// </summary>
        public string FullFilePath { get; set; }

        /// <summary>
        /// Amount
        /// </summary>
        public int Amount { get; set; }

        /// <summary>
        /// UScale
        /// </summary>
        public float UScale { get; set; }

        /// <summary>
        /// VScale
        /// </summary>
        public float VScale { get; set; }

        /// <summary>
        /// UOffset
        /// </summary>
        public float UOffset { get; set; }

        /// <summary>
        /// VOffset
        /// </summary>
        public float VOffset { get; set; }

        /// <summary>
        /// TilingFlags
        /// </summary>
        public int TilingFlags { get; set; }

        /// <summary>
        /// Blur
        /// </summary>
        public float Blur { get; set; }

        /// <summary>
        /// Turns a map chunk id into a map type. Any id not listed gives Unknown instead of
        /// throwing.
        /// </summary>
        internal static MapTypes ToMapType(int chunkId)
        {
            MapTypes mapType = MapTypes.Unknown;

            switch (chunkId)
            {
                case 0xA200:
                    mapType = MapTypes.DuffuseColor;
                    break;
                case 0xA210:
                    mapType = MapTypes.Opacity;
                    break;
                case 0xA230:
                    mapType = MapTypes.Bump;
                    break;
                case 0xA220:
                    mapType = MapTypes.Reflection;
                    break;
                case 0xA204:
                    mapType = MapTypes.SpecularLevel;
                    break;
            }

            return mapType;
        }
    }

    /// <summary>
    /// BaseKeyframesTrack is a base track class that defines base properties for the other keyframe track objects
    /// </summary>
    public class BaseKeyframesTrack
    {
        public TrackHeader Header;

        /// <summary>
        /// The base track has no keys and returns null for every frame; derived tracks override
        /// this to return their value at the frame.
        /// </summary>
        internal virtual object SampleValue(int frameNumber)
        {
            return null;
        }

        /// <summary>
        /// StartFrame property can be used to retrieve the value of the first frame parameter of each animation track.
        /// </summary>
        public virtual int StartFrame
        {
            get
            {
                // Reads Header without a null check, so Header has to be set before StartFrame is
                // read; the value is cast to int.
                return (int)Header.StartFrame;
            }
        }

        /// <summary>
        /// LastFrame property can be used to retrieve the value of the last frame parameter of each animation track.
        /// </summary>
        public virtual int LastFrame
        {
            get 
            {
                // The base class reports 0; derived tracks override this with their real last
                // frame.
                return 0;
            }
        }
    }
}
