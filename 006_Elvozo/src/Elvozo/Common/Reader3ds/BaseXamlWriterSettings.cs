using System;
using System.Collections.Generic;

namespace Elvozo.Common.Reader3ds
{
    /// <summary>
    /// Derived classes need to settings = new SpecialXamlWriterSettings(); and specify properties
    /// </summary>
    public abstract class BaseXamlWriterSettings
    {
        /// <summary>
        /// Gets or sets a delegate that will be called for each image that needs to be written to xaml.
        /// </summary>
        public ResolveImagePathDelegate ResolveImagePath { get; set; }
        
        /// <summary>
        /// Objects that will be referenced in the sceme (like recoruces). Dictionary key is the x:Key.
        /// </summary>
        public Dictionary<string, object> NamedObjects { get; set; }

        /// <summary>
        /// Gets or sets the XAML namespace. The default value is "xmlns=\"http://schemas.microsoft.com/winfx/2006/xaml/presentation\" xmlns:x=\"http://schemas.microsoft.com/winfx/2006/xaml\""
        /// </summary>
        public string XamlNamespace { get; set; }

        /// <summary>
        /// Gets or sets the string that contains element type name for the root object. The default value is "" (so the root type is the base object type, for example "Geometry3D" for MeshGeometry3D, "Brush" for LinearGradientBrush, ...)
        /// </summary>
        public string RootObject { get; set; }

        /// <summary>
        /// Gets or sets the string that will be written at the start of the XAML string (example: "&lt;!--  --&gt;").
        /// </summary>
        public string StartComment { get; set; }

        /// <summary>
        /// IndentStep determines how much more space each "subelement" is indented.
        /// The default value is 4, so elements on first level have 4 space characters before,
        /// elements on second level have 8 characters before, elements on third level have 12 characters before, ...
        /// </summary>
        public int IndentStep { get; set; }

        /// <summary>
        /// Gets or sets the number of spaces that the root element will be indented.
        /// This can be helpful for example when the wrinting the main Viewport3D element and all its content.
        /// In this case you will probably want to set the StartIndent to value 4. So the root element (Viewport3D)
        /// will be indented by 4 spaces and all content will also be indented by 4 characters.
        /// The default value is 0.
        /// </summary>
        public int StartIndent { get; set; }




        /// <summary>
        /// Gets the format string that is combined from NumberFormatString
        /// </summary>
        public string FullNumberFormatString { get; private set; }

        /// <summary>
        /// Gets or sets the formate string that will be applied to all numbers in the XAML.
        /// The default value is "0.###".
        /// </summary>
        public string NumberFormatString
        {
            // Returns the raw pattern as set, not the wrapped FullNumberFormatString.
            get { return _numberFormatString; }
            set
            {
                // The setter is the only place FullNumberFormatString is assigned, so the two
                // always stay in step; a derived class that sets the backing field directly would
                // leave them out of sync.
                _numberFormatString = value;

                // Null or empty falls back to "{0}", giving the default ToString output. Otherwise
                // "0.###" becomes "{0:0.###}", so 1.23456 is written as "1.235" and 2.0 as "2".
                if(string.IsNullOrEmpty(_numberFormatString))
                    FullNumberFormatString = "{0}";
                else
                    FullNumberFormatString = "{0:" + _numberFormatString + "}";
            }
        } 
        /// <summary>
        /// Holds the pattern exactly as given; only FullNumberFormatString is meant for
        /// string.Format calls.
        /// </summary>
        string _numberFormatString;


        /// <summary>
        /// Gets or sets whether the property Name will contain the name of the object.
        /// The name of the object is taken from object's Name property.
        /// The default value is true.
        /// </summary>
        public bool WriteElementNames { get; set; }

        /// <summary>
        /// Gets or sets whether the root element will have a key of type x:Key="{@RootElementKeyValue}" added to it.
        /// The default value is false.
        /// </summary>
        public bool WriteRootObjectResouceKey { get; set; }

        /// <summary>
        /// Gets or sets the key value that will be writen to the root element as x:Key="{@RootElementKeyValue}".
        /// If it is empty then the name of this object will be written
        /// </summary>
        public string RootElementKeyValue { get; set; }

        /// <summary>
        /// Gets or sets whether wroting MaterialGroup will generate x:Array.Resources instead of x:Array. The difference is that x:Array.Resource can be used inside a ResourceDictionary.
        /// The default value is false.
        /// </summary>
        public bool IsResourceDictionary { get; set; }

        /// <summary>
        /// MaxDataTextLength determines how many numbers are written per line. If weset it to 12 then 
        /// (12/3=) 4 points are written per line. If It is set to  0 (=disabled or small number then 
        /// all Positions are written in one long line.
        /// </summary>
        public int MaxDataTextLength { get; set; }

        /// <summary>
        /// If true then DiffuseMaterial with Red brush will be written as "{x:Static Brushes.Red}"
        /// </summary>
        public bool UseColorNames { get; set; }


        /// <summary>
        /// Gets or sets the format of the string that is constructed for the textures when they are not resolved by external ImagePathDelegate.
        /// The default value is "image_{0}.{1}" where {0} is replaced with image number and {1} is replaced with image file extension.
        /// </summary>
        public string DefaultImageUriFormatString { get; set; }

        /// <summary>
        /// Gets or sets the format of the name that is constructed for objects when the NameForElementAction is not defined.
        /// It must contain {0} which represents the element number and {1} that represents the element type.
        /// It must contain {1} if you write object with the same id but different types
        /// (for example "GeometryModel3d" and "BeometryModel3d" are both with id 1). 
        /// </summary>
        public string NameFormatString { get; set; }



        /// <summary>
        /// If true then camera position will be used in the Canvas.Left and Canvas.Top properties
        /// </summary>
        public bool UseCanvasPositionForTranslateTransform { get; set; }

        /// <summary>
        /// Gets or sets whethet the transformations will be written as a "attribute string" or as "nested elements".
        /// For example:
        /// &lt;RotateTransform3D Rotation="0.5, 1, 0, 50" /&gt;
        /// or
        /// &lt;RotateTransform3DT>
        ///    &lt;RotateTransform3D>
        ///       &lt;RotateTransform3D Rotation>
        ///           &lt;AxisAngleRotation3D Angle="20" Axis="0 1 0" />
        ///       &lt;/RotateTransform3D.Rotation>
        ///    &lt;/RotateTransform3D/>
        /// &lt;/Transform3DString>
        /// The default value is false - transformation as simple string is written by default.
        /// </summary>
        public bool WriteTransformationsAsElement { get; set; }


        /// <summary>
        /// Sets the documented defaults. Properties not assigned here keep their type defaults:
        /// StartIndent 0, WriteRootObjectResouceKey and IsResourceDictionary false, and
        /// RootElementKeyValue, ResolveImagePath and NameFormatString null.
        /// </summary>
        public BaseXamlWriterSettings()
        {
            // Starts with an empty dictionary so callers can add entries without a null check;
            // assigning null through the public setter removes that guarantee.
            NamedObjects = new Dictionary<string, object>();

            // Uses the constant below, which declares both the default presentation namespace and
            // the x: prefix.
            this.XamlNamespace = DefaultXamlNamespaceDeclaration;
            this.RootObject = "";
            this.StartComment = "";
            // Zero writes all positions on one line, as described for MaxDataTextLength.
            this.MaxDataTextLength = 0;
            this.IndentStep = 4;
            this.UseColorNames = true;
            this.WriteElementNames = true;
            this.UseCanvasPositionForTranslateTransform = true;
            this.WriteTransformationsAsElement = false;


            // Assigned through the property rather than the field so that FullNumberFormatString
            // is built too; setting _numberFormatString directly would leave it null.
            this.NumberFormatString = "0.###";
            // {0} is the image number and {1} the file extension, so image 3 of type png gives
            // "image_3.png".
            this.DefaultImageUriFormatString = "image_{0}.{1}";
        }


        /// <summary>
        /// A const, so its value is compiled into any assembly that references it.
        /// </summary>
        public const string DefaultXamlNamespaceDeclaration = "xmlns=\"http://schemas.microsoft.com/winfx/2006/xaml/presentation\" xmlns:x=\"http://schemas.microsoft.com/winfx/2006/xaml\"" ;
    }
}
