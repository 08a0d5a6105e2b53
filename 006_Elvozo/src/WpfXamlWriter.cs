/*
 * Serializes a WPF object graph into indented XAML text. Write switches the thread to the
 * invariant culture, resets per-call state, optionally opens wrapper elements named in the
 * settings, and hands the root to WriteObject. WriteObject reads each object's MarkupObject
 * properties, writes simple values as attributes and composite ones as nested property elements,
 * and recurses through WriteProperty and WriteValue; images, image drawings, bitmap images and 3D
 * meshes go to dedicated writers. Solid color brushes and pens counted through SetResourceCounts
 * can be written once as keyed resources and referenced with StaticResource, and their keys are
 * cached across calls until ResetResources. All writers share one indentation counter and one
 * image counter, so every nested write must keep IncreaseIndent and DecreaseIndent balanced.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using System.Reflection;
using System.Text;
using System.Threading;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Markup;
using System.Windows.Markup.Primitives;
using System.Windows.Media;
using System.Windows.Media.Imaging;
using System.Windows.Media.Media3D;
using System.Windows.Shapes;
using Elvozo.Common.Reader3ds;

/// <summary>
/// Generates XAML from WPF objects.
/// </summary>
internal class WpfXamlWriter : XamlWriterBase
{
    #region Private fields

    /// <summary>
    /// Current indentation in spaces. It starts at settings.StartIndent, changes only through
    /// IncreaseIndent and DecreaseIndent, and is read by every writer through the Indent property.
    /// </summary>
    private int _indent;

    /// <summary>
    /// Cached reflection handles for the non-public ConvertToString(format, provider) methods,
    /// looked up on first use. If the lookup finds nothing, the GetStringValue overloads fall back
    /// to ToString.
    /// </summary>
    private MethodInfo _pathGeometryConvertToString;
    private MethodInfo _streamGeometryConvertToString;

    // XML namespace that defines the PresentationOptions:Freeze attribute
    private const string PRESENTATIONOPTIONS_XMLNS = "xmlns:PresentationOptions=\"http://schemas.microsoft.com/winfx/2006/xaml/presentation/options\"";

    // object => element name
    protected Dictionary<object, string> elementNames;

    /// <summary>
    /// Occurrence counts supplied by SetResourceCounts. A color or pen becomes a keyed resource
    /// only when its count reaches ResourcesCountLimit.
    /// </summary>
    private Dictionary<Pen, int> _pensOccurrences;
    private Dictionary<Color, int> _colorsOccurrences;
    /// <summary>
    /// Resource keys already assigned to colors and pens. Write does not clear them, so a later
    /// call reuses the same keys; only ResetResources drops them.
    /// </summary>
    private Dictionary<Color, string> _colorBrushHashNames;
    private Dictionary<Pen, string> _penHashNames;

    /// <summary>
    /// Per-type cache of the ContentPropertyAttribute name, holding an empty string for types
    /// without one, so WriteObject scans a type's attributes only once.
    /// </summary>
    private Dictionary<Type, string> _primaryPropertyNames = new Dictionary<Type, string>();
    /// <summary>
    /// Next numeric suffix for generated brush and pen keys. Each is seeded from the resource
    /// settings' start index when its key dictionary is created.
    /// </summary>
    private int _colorBrushIndex;
    private int _penIndex;

    /// <summary>
    /// Numbers images that have no source URI so that DefaultImageUriFormatString produces a
    /// distinct path for each one; Write resets it to zero.
    /// </summary>
    protected int imageCounter;

    /// <summary>
    /// True when WidthOverride or HeightOverride is set.
    /// </summary>
    private bool _useSizeOverride;

    /// <summary>
    /// Strings written verbatim in place of numeric Width and Height values. A null string leaves
    /// that dimension with its own formatted number.
    /// </summary>
    private string _widthStr;
    private string _heightStr;

    /// <summary>
    /// Number of element levels on which the Width and Height values are replaced by WidthOverride and HeightOverride.
    /// </summary>
    public int sizeOverrideLevel;

    /// <summary>
    /// Element levels left in the current Write on which the size overrides still apply.
    /// WriteObject decrements it once per element, after that element's attributes, so with
    /// sizeOverrideLevel 1 only the first element written through the generic path receives the
    /// overrides.
    /// </summary>
    private int _remainingSizeOverrideLevels;

    /// <summary>
    /// When true the PresentationOptions:Freeze attribute is not written.
    /// </summary>
    protected bool suppressFreeze;

    /// <summary>
    /// Indicates whether the shared brushes and pens are written as resource elements.
    /// </summary>
    private bool _writeResources;

    /// <summary>
    /// True until the first element has been written.
    /// </summary>
    private bool _isFirstElement;

    /// <summary>
    /// True when the PresentationOptions:Freeze attribute has already been written.
    /// </summary>
    private bool _oneObjectFrozen;

    /// <summary>
    /// Optional resource settings. When this is null, or its ResourcesCountLimit is zero or less,
    /// WriteResources and WriteBrushAsStaticResource do nothing.
    /// </summary>
    private IResourceXamlWriterSettings _resourceXamlWriterSettings;

    /// <summary>
    /// Namespaces and settings for XAML writer.
    /// </summary>
    protected WpfXamlWriterSettings settings;

    /// <summary>
    /// Map from a packed ARGB value to a standard color name, built on first use by
    /// InitializeStandardColorsHashCodes.
    /// </summary>
    private Dictionary<uint, string> _standardColorsHashCodes;

    #endregion

    #region Constructors

    ///<summary>
    /// Initializes a new instance of <see cref="WpfXamlWriter"/> class. 
    ///</summary>
    public WpfXamlWriter(WpfXamlWriterSettings xamlWriterSettings)
    {
        // Starting at the configured StartIndent lets the generated XAML be inserted at an
        // existing nesting depth.
        _indent = xamlWriterSettings.StartIndent;
        settings = xamlWriterSettings;
    }

    /// <summary>
    /// Initializes a new instance of <see cref="WpfXamlWriter"/> class. 
    /// </summary>
    public WpfXamlWriter(WpfXamlWriterSettings xamlWriterSettings, IResourceXamlWriterSettings resourceXamlWriterSettings)
        : this(xamlWriterSettings)
    {
        // The resource settings can also be assigned or replaced later through ResourceSettings.
        _resourceXamlWriterSettings = resourceXamlWriterSettings;
    }

    #endregion // Constructors

    /// <summary>
    /// Value that is written instead of the Width values.
    /// </summary>
    public string WidthOverride
    {
        get
        {
            return _widthStr;
        }
        set
        {
            // A non-null width turns the size overrides on. Clearing it turns them off only when
            // HeightOverride is also null, so the flag stays set while either override exists.
            if (value != null)
            {
                _useSizeOverride = true;
            }
            else
            {
                if (_heightStr == null)
                    _useSizeOverride = false;
            }

            _widthStr = value;
        }
    }

    /// <summary>
    /// Value that is written instead of the Height values.
    /// </summary>
    public string HeightOverride
    {
        get
        {
            return _heightStr;
        }
        set
        {
            if (value != null)
            {
                // Same rule as WidthOverride: the flag drops only when both overrides are null.
                _useSizeOverride = true;
            }
            else
            {
                if (_widthStr == null)
                    _useSizeOverride = false;
            }

            _heightStr = value;
        }
    }

    /// <summary>
    /// Exposes the same field that the two-argument constructor sets, so resource settings can be
    /// swapped between Write calls.
    /// </summary>
    public IResourceXamlWriterSettings ResourceSettings
    {
        get { return _resourceXamlWriterSettings; }
        set { _resourceXamlWriterSettings = value; }
    }

    public WpfXamlWriterSettings Settings
    {
        get { return settings; }
    }

    #region Public methods

    /// <summary>
    /// Sets the number of occurrences of colors and pens that are used to decide which of them are written as resources.
    /// </summary>
    /// <param name="colors"></param>
    /// <param name="pens"></param>
    /// <param name="writeResources"></param>
    public void SetResourceCounts(Dictionary<Color, int> colors, Dictionary<Pen, int> pens, bool writeResources)
    {
        // The dictionaries are stored as given, and WriteResources and WriteBrushAsStaticResource
        // only read them. The counts therefore need to be complete before Write runs, because the
        // resource decisions are made while writing.
        _pensOccurrences = pens;
        _colorsOccurrences = colors;
        _writeResources = writeResources;
    }

    /// <summary>
    /// Creates XAML from <paramref name="rootObject"/>.
    /// </summary>
    /// <param name="rootObject">The object to serialize.</param>
    /// <returns>XAML.</returns>
    public string Write(object rootObject)
    {
        // Saves the caller's culture and switches to the invariant culture, so formatting calls
        // without an explicit provider, such as "{0:0}", FormatDouble or Color.ToString, use '.'
        // as the decimal separator. The finally block restores the culture even when writing
        // throws.
        CultureInfo currentCulture = Thread.CurrentThread.CurrentCulture;

        Thread.CurrentThread.CurrentCulture = CultureInfo.InvariantCulture;

        // Per-call state: image numbering restarts, the first element written may receive the root
        // x:Key, and one Freeze attribute may be written again.
        imageCounter = 0;
        _isFirstElement = true;
        _oneObjectFrozen = false;

        // The override level counter is re-armed only when the runtime type name is not
        // "SilverlightXamlWriter"; otherwise it keeps whatever value it already has.
        if (_useSizeOverride && GetType().Name != "SilverlightXamlWriter")
        {
            _remainingSizeOverrideLevels = sizeOverrideLevel;
        }

        StringBuilder sb = new StringBuilder();
        try
        {
            // Builds the reverse map from object to name out of NamedObjects. Null values are
            // skipped, and when two names refer to the same object the first one enumerated is
            // kept.
            if (settings.WriteElementNames && settings.NamedObjects != null)
            {
                elementNames = new Dictionary<object, string>();
                var namedObjects = settings.NamedObjects;

                foreach (string name in namedObjects.Keys)
                {
                    object value = namedObjects[name];
                    if (value != null && !elementNames.ContainsKey(value))
                        elementNames.Add(value, name);
                }
            }
            else
                elementNames = null;

            if (settings.StartComment != "")
            {
                string comment;
                // A start comment not already in comment form is wrapped; for example "Generated"
                // becomes "<!-- Generated -->". A value that already starts with "<!--" is written
                // unchanged.
                if (!settings.StartComment.StartsWith("<!--"))
                    comment = "<!-- " + settings.StartComment + " -->";
                else
                    comment = settings.StartComment;

                sb.Append(comment);
                sb.Append(Environment.NewLine);
            }

            // With no RootObject configured, or one equal to the root's type name, the object is
            // written directly with isRoot true, so it carries the namespace and the Resources
            // block. Otherwise RootObject is a semicolon-separated list of wrapper tags; "Canvas;
            // Viewbox" opens Canvas, then Viewbox inside it.
            if (string.IsNullOrEmpty(settings.RootObject) || settings.RootObject == rootObject.GetType().Name)
                DoInternalWriteXaml(rootObject, sb, true);
            else
            {
                string[] rootElementNames = settings.RootObject.Split(';');

                for (int i = 0; i < rootElementNames.Length; i++)
                {
                    string rootElementName = rootElementNames[i].Trim();
                    // Blank entries, for example from a trailing ';', are skipped here and in the
                    // closing loop, so the opened and closed tags match.
                    if (rootElementName == "")
                        continue;

                    sb.AppendFormat("{0}<{1}", Indent, rootElementName);

                    // Only the first listed wrapper receives XamlNamespace and the Resources
                    // block, so the namespace appears once and the resources are visible to
                    // everything inside.
                    if (i == 0 && !string.IsNullOrEmpty(settings.XamlNamespace))
                        sb.Append(' ').Append(settings.XamlNamespace);

                    sb.Append('>');
                    sb.Append(Environment.NewLine);
                    IncreaseIndent();

                    if (i == 0)
                        WriteResources(rootElementName, sb);
                }

                // The object itself goes inside the wrappers with isRoot false, so the namespace
                // and resources are not repeated on it.
                DoInternalWriteXaml(rootObject, sb, false);

                // Wrappers close in reverse order, and each close first undoes the IncreaseIndent
                // made when that wrapper was opened.
                for (int i = rootElementNames.Length - 1; i >= 0; i--)
                {
                    string rootElementName = rootElementNames[i].Trim();
                    if (rootElementName == "")
                        continue;

                    DecreaseIndent();
                    sb.AppendFormat("{0}</{1}>", Indent, rootElementName);
                    if (i < rootElementNames.Length)
                        sb.Append(Environment.NewLine);
                }
            }
        }
        finally
        {
            Thread.CurrentThread.CurrentCulture = currentCulture;
        }

        return sb.ToString();
    }

    /// <summary>
    /// Clears cached resource names.
    /// </summary>
    public void ResetResources()
    {
        // Forgets every assigned key and restarts numbering, so the next WriteResources recreates
        // the dictionaries from the configured start indexes. The occurrence counts from
        // SetResourceCounts are kept.
        _colorBrushHashNames = null;
        _penHashNames = null;
        _colorBrushIndex = 0;
        _penIndex = 0;
    }

    /// <summary>
    /// Writes the SolidColorBrush and Pen resources that are used at least ResourcesCountLimit times.
    /// </summary>
    public void WriteResources(string tagName, StringBuilder objectElements)
    {
        // Resource handling is off without settings or with a non-positive limit; in that case
        // nothing, not even an empty Resources element, is written.
        if (_resourceXamlWriterSettings == null || _resourceXamlWriterSettings.ResourcesCountLimit <= 0)
            return;

        // When resources are written and the owner is not itself a ResourceDictionary, they are
        // wrapped in a "<Tag.Resources>" property element; inside a ResourceDictionary the entries
        // are written directly.
        if (_writeResources && tagName != "ResourceDictionary")
        {
            objectElements.AppendFormat("{0}<{1}.Resources>{2}", Indent, tagName, Environment.NewLine);
            IncreaseIndent();
        }

        // Keys are assigned even when _writeResources is false, so elements can still refer
        // through StaticResource to resources written somewhere else.
        if (_colorsOccurrences != null && _colorsOccurrences.Count > 0)
        {
            if (_colorBrushHashNames == null)
            {
                _colorBrushHashNames = new Dictionary<Color, string>();
                _colorBrushIndex = _resourceXamlWriterSettings.ResourcesBrushStartIndex;
            }

            foreach (var color in _colorsOccurrences.Keys)
            {
                // A color gets a key at most once, and only when its count reaches the limit. With
                // ResourcesCountLimit 3, a color seen twice stays inline while one seen three
                // times becomes a resource.
                if (!_colorBrushHashNames.ContainsKey(color) && _colorsOccurrences[color] >= _resourceXamlWriterSettings.ResourcesCountLimit)
                {
                    string colorName;

                    // With UseColorNames, a standard color uses its name as the key part; any
                    // other color takes the next numeric index. The index therefore advances only
                    // for unnamed colors.
                    if (settings.UseColorNames)
                        colorName = GetColorBrushElementName(color);
                    else
                        colorName = null;

                    if (colorName == null)
                    {
                        colorName = _colorBrushIndex.ToString();

                        _colorBrushIndex++;
                    }

                    // The key comes from the brush key format string. ResolveResourceKey may
                    // replace it; it receives a new SolidColorBrush of that color, not the brush
                    // instance the element uses.
                    string key = string.Format(_resourceXamlWriterSettings.ResourcesSolidColorBrushKeyFormatString, colorName);

                    if (_resourceXamlWriterSettings.ResolveResourceKey != null)
                        key = _resourceXamlWriterSettings.ResolveResourceKey.Invoke(new SolidColorBrush(color), key);

                    _colorBrushHashNames.Add(color, key);
                }
            }
        }

        if (_writeResources && _colorBrushHashNames != null)
        {
            // Entries are sorted by key string, not by number. With a format such as "Brush{0}",
            // the keys Brush10 and Brush2 come out as Brush10 and then Brush2.
            foreach (var entry in _colorBrushHashNames.OrderBy(c => c.Value))
            {
                string brushId = entry.Value;
                Color color = entry.Key;

                // Each brush is a single self-closing element whose Color is either the standard
                // name or the color's string form.
                objectElements.AppendFormat("{0}<SolidColorBrush x:Key=\"{1}\" Color=\"{2}\"{3}", Indent, brushId, GetColorString(color), "/>" + Environment.NewLine);
            }
        }

        // Write Pen resources
        if (_pensOccurrences != null && _pensOccurrences.Count > 0)
        {
            // Pen keys always use the numeric index; unlike brushes, no color names are involved.
            if (_penHashNames == null)
            {
                _penHashNames = new Dictionary<Pen, string>();
                _penIndex = _resourceXamlWriterSettings.ResourcesPenStartIndex;
            }

            foreach (var pen in _pensOccurrences.Keys)
            {
                if (!_penHashNames.ContainsKey(pen) && _pensOccurrences[pen] >= _resourceXamlWriterSettings.ResourcesCountLimit)
                {
                    string key = string.Format(_resourceXamlWriterSettings.ResourcesPenKeyFormatString, _penIndex);

                    if (_resourceXamlWriterSettings.ResolveResourceKey != null)
                        key = _resourceXamlWriterSettings.ResolveResourceKey.Invoke(pen, key);

                    _penHashNames.Add(pen, key);

                    _penIndex++;
                }
            }

            // Pen output sits inside the pen-count check, so when no pen counts are set, no Pen
            // resources are written, even if keys were assigned by an earlier call.
            if (_writeResources && _penHashNames != null)
            {
                foreach (var entry in _penHashNames.OrderBy(c => c.Value))
                {
                    string penId = entry.Value;
                    Pen pen = entry.Key;

                    objectElements.AppendFormat("{0}<Pen x:Key=\"{1}\" ", Indent, penId);

                    // Loop each markup property
                    foreach (var prop in MarkupWriter.GetMarkupObjectFor(pen).Properties)
                    {
                        string outPutName = prop.Name;
                        object outPut = prop.Value;

                        string outPutValue = null;

                        if (outPutName == "Brush")
                        {
                            // A solid brush whose color reached the limit is written as a
                            // StaticResource reference to the brush resource; below the limit its
                            // color is written inline. Non-solid brushes leave outPutValue null
                            // and fall through to ToString.
                            if (outPut is SolidColorBrush)
                            {
                                Color brushColor = ((SolidColorBrush)outPut).Color;

                                if (_colorsOccurrences != null && _colorsOccurrences[brushColor] >= _resourceXamlWriterSettings.ResourcesCountLimit)
                                {
                                    string colorKey = _colorBrushHashNames[brushColor];
                                    outPutValue = string.Format("{{StaticResource {0}}}", colorKey);
                                }
                                else
                                    outPutValue = GetColorString(brushColor);
                            }
                        }
                        else if (outPut is double || outPut is float)
                        {
                            // Whole numbers lose their decimals, so 2.0 becomes "2"; other values
                            // use the composite FullNumberFormatString.
                            if ((outPut is double && (double)outPut % 1 == 0) || (outPut is float && (float)outPut % 1 == 0))
                                outPutValue = string.Format("{0:0}", outPut);
                            else
                            {
                                outPutValue = string.Format(CultureInfo.InvariantCulture, settings.FullNumberFormatString, outPut);
                            }
                        }

                        // Enums, dash styles and other values are written through ToString.
                        if (outPutValue == null)
                            outPutValue = outPut.ToString();

                        objectElements.Append(string.Format(CultureInfo.InvariantCulture, " {0}=\"{1}\"", prop.Name, outPutValue));
                    }

                    objectElements.AppendFormat("/>{0}", Environment.NewLine);
                }
            }
        }

        // Closes the Resources element and undoes the indent opened above. Both _writeResources
        // checks must stay identical so the tags balance.
        if (_writeResources && tagName != "ResourceDictionary")
        {
            DecreaseIndent();

            objectElements.AppendFormat("{0}</{1}.Resources>{2}", Indent, tagName, Environment.NewLine);
        }
    }

    #endregion

    #region Private & protected methods

    /// <summary>
    /// Three entry points into WriteObject that differ only in key and root flag. Nested values use
    /// the two- and three-argument forms, so only a top-level call passes isRoot true.
    /// </summary>
    private void DoInternalWriteXaml(object rootObject, StringBuilder sb, bool isRoot)
    {
        // Passes no x:Key; only the keyed overload supplies one.
        WriteObject(null, rootObject, sb, isRoot);
    }

    private void DoInternalWriteXaml(object rootObject, StringBuilder sb)
    {
        WriteObject(null, rootObject, sb, false);
    }

    private void DoInternalWriteXaml(object elementKey, object rootObject, StringBuilder sb)
    {
        WriteObject(elementKey, rootObject, sb, false);
    }

    /// <summary>
    /// Writes XAML for <paramref name="rootObject"/> into <paramref name="sb"/>.
    /// </summary>
    /// <param name="elementKey">x:Key of the element or null</param>
    /// <param name="rootObject">The object to serialize.</param>
    /// <param name="sb">StringBuilder to add xaml output</param>
    /// <param name="isRoot">true for the root element</param>
    protected virtual void WriteObject(object elementKey, object rootObject, StringBuilder sb, bool isRoot)
    {
        // An Image gets the compact WriteImage output, except when its Source is a DrawingImage,
        // which needs the generic serialization to write the drawing.
        if (rootObject is Image && !(((Image)rootObject).Source is DrawingImage)) // if Source is DrawingImage - we need to use default object serialization
        {
            WriteImage(rootObject as Image, sb);
            return;
        }

        if (rootObject is ImageDrawing)
        {
            WriteImageDrawing(rootObject as ImageDrawing, sb);
            return;
        }

        if (rootObject is BitmapImage)
        {
            WriteBitmapImage(rootObject as BitmapImage, null, sb);
            return;
        }

        // A mesh is written by WriteMeshGeometry, which puts each point collection on its own
        // aligned line.
        if (rootObject is MeshGeometry3D)
        {
            this.WriteMeshGeometry((MeshGeometry3D)rootObject, sb);
            return;
        }

        // Collects the properties that need property-element syntax. They are written into the
        // element body after every attribute of the start tag is complete.
        List<MarkupProperty> complexProperties = new List<MarkupProperty>();
        string stringElement = rootObject as string;
        // A string value, such as a string item in a content collection, is appended as it is,
        // with no tag and no indentation.
        if (stringElement != null)
        {
            sb.Append(stringElement);
            return;
        }

        MarkupProperty contentProperty = null;

        MarkupObject markupObjectFor = MarkupWriter.GetMarkupObjectFor(rootObject);
        Type t = rootObject.GetType();
        // The tag name comes from the MarkupObject's type, and two types are renamed to "Viewbox"
        // and "Image".
        string tagName = markupObjectFor.ObjectType.Name;

        if (tagName == "EvaluationFirewallViewbox")
            tagName = "Viewbox";
        else if (tagName == "EvaluationFirewallImage")
            tagName = "Image";

        sb.Append(Indent + "<" + tagName);

        // Only the first element of a Write call can receive the resource x:Key. It is
        // RootElementKeyValue, or else the tag name plus "1" (for example "Canvas1"), optionally
        // replaced by ResolveResourceKey.
        if (_isFirstElement)
        {
            if (settings.IsResourceDictionary || settings.WriteRootObjectResouceKey)
            {
                string resourceKey;

                if (!string.IsNullOrEmpty(settings.RootElementKeyValue))
                    resourceKey = settings.RootElementKeyValue;
                else
                    resourceKey = tagName + "1";

                if (_resourceXamlWriterSettings != null && _resourceXamlWriterSettings.ResolveResourceKey != null)
                    resourceKey = _resourceXamlWriterSettings.ResolveResourceKey.Invoke(rootObject, resourceKey);

                sb.AppendFormat(" x:Key=\"{0}\"", resourceKey);
            }

            _isFirstElement = false;
        }

        // Keys of dictionary entries, which arrive through WriteValue, are written as x:Key only
        // when they are non-empty strings; other key types are dropped.
        if (elementKey is string && !string.IsNullOrEmpty((string)elementKey))
            sb.AppendFormat(" x:Key=\"{0}\"", elementKey);

        // At most one Freeze attribute per Write call, on the first frozen Freezable met. The
        // PresentationOptions namespace is added next to it unless XamlNamespace is empty or
        // already declares it.
        if (!suppressFreeze && !_oneObjectFrozen && rootObject is Freezable && ((Freezable)rootObject).IsFrozen)
        {
            if (settings.XamlNamespace != "" && settings.XamlNamespace.IndexOf(PRESENTATIONOPTIONS_XMLNS) == -1)
                sb.Append(' ').Append(PRESENTATIONOPTIONS_XMLNS);

            sb.Append(" PresentationOptions:Freeze=\"True\"");
            _oneObjectFrozen = true;
        }

        // Only the root carries XamlNamespace, because nested elements inherit it.
        if (isRoot && !string.IsNullOrEmpty(settings.XamlNamespace))
            sb.Append(' ').Append(settings.XamlNamespace);

        bool hasElementName = false;

        // Write element names
        if (settings.WriteElementNames)
        {
            // Objects with a real Name property get Name="..."; any other object mapped in
            // NamedObjects gets x:Name. GetObjectElementName has already applied NameFormatString
            // and made the name a valid identifier.
            bool hasName = HasNameProperty(rootObject);

            if (elementNames != null)
            {
                string elementName = GetObjectElementName(rootObject);
                if (!string.IsNullOrEmpty(elementName))
                {
                    string nameLiteral;

                    if (hasName)
                        nameLiteral = "";
                    else
                        nameLiteral = "x:";

                    sb.AppendFormat(" {0}Name=\"{1}\"", nameLiteral, elementName);

                    hasElementName = true;
                }
            }

            // Fallback: a FrameworkElement's own Name, passed through NameFormatString when one is
            // set. hasElementName later suppresses the Name property and the x:Name written for 3D
            // objects.
            if (!hasElementName && rootObject is FrameworkElement)
            {
                string elementName = ((FrameworkElement)rootObject).Name;

                if (!string.IsNullOrEmpty(elementName))
                {
                    if (!string.IsNullOrEmpty(settings.NameFormatString))
                        elementName = string.Format(settings.NameFormatString, elementName);

                    sb.AppendFormat(" Name=\"{0}\"", elementName);

                    hasElementName = true;
                }
            }
        }

        string primaryPropertyName;
        // The content property name is looked up once per runtime type and cached; an empty name
        // never matches a property, so such types have no held-back content.
        if (!_primaryPropertyNames.ContainsKey(t))
        {
            primaryPropertyName = string.Empty;
            foreach (Attribute attribute in markupObjectFor.Attributes)
            {
                if (attribute is ContentPropertyAttribute)
                {
                    ContentPropertyAttribute contentPropertyAttribute = attribute as ContentPropertyAttribute;
                    if (contentPropertyAttribute != null)
                    {
                        primaryPropertyName = contentPropertyAttribute.Name;
                        break;
                    }
                }
            }

            _primaryPropertyNames.Add(t, primaryPropertyName);
        }
        else primaryPropertyName = _primaryPropertyNames[t];

        // Set from an IsValueAsString property or a string ComboBoxItem content. When non-empty,
        // the element closes as <Tag>text</Tag>, and any body collected in objectElements is left
        // out.
        string primaryPropertyValue = string.Empty; // when set, it is written as the element text
        Transform elementTransform = null;
        bool canvasLeftWritten = false;
        bool canvasTopWritten = false;

        foreach (MarkupProperty markupProperty in markupObjectFor.Properties)
        {
            string propertyName = markupProperty.Name;
            // The content property is held back and written last, inside the element body after
            // all other property elements.
            if (propertyName == primaryPropertyName)
            {
                contentProperty = markupProperty;
                continue;
            }

            object obj = markupProperty.Value;

            // Skip Canvas.Left and Canvas.Top when they are not set or were already written from the transformation
            bool isCanvasLeft = propertyName == "Canvas.Left";
            // Canvas.Left and Canvas.Top are skipped when zero or NaN (unset), or when a translate
            // transform has already produced them earlier in this loop.
            if (isCanvasLeft)
            {
                if (canvasLeftWritten)
                    continue;

                double left = (double)markupProperty.Value;
                if (left == 0 || double.IsNaN(left))
                    continue;
            }

            bool isCanvasTop = propertyName == "Canvas.Top";
            if (isCanvasTop)
            {
                if (canvasTopWritten)
                    continue;

                double top = (double)markupProperty.Value;
                if (top == 0 || double.IsNaN(top))
                    continue;
            }

            if (markupProperty.IsValueAsString)
            {
                // A value that the markup object can express as a string becomes element text
                // rather than an attribute.
                primaryPropertyValue = obj as string;
            }
            else if (!markupProperty.IsComposite)
            {
                // Brush and Fill become a StaticResource reference when WriteBrushAsStaticResource
                // writes one; otherwise they fall through to the normal attribute formatting.
                if ((propertyName == "Brush" || propertyName == "Fill") && WriteBrushAsStaticResource(sb, propertyName, obj))
                    continue;

                if (rootObject is Path && propertyName == "Data")
                    continue; // Data is written after the properties

                // Clip is deferred to property-element form, even when it is not composite, and
                // later goes through WriteClip.
                if (propertyName == "Clip")
                {
                    complexProperties.Add(markupProperty);
                    continue;
                }

                if (rootObject is GeometryDrawing && propertyName == "Geometry")
                    continue; // Geometry is written after the properties

                // A translation-only transform can be folded into Canvas.Left and Canvas.Top when
                // the setting allows it and the element has no canvas position. For a translate of
                // (10, 0) with Canvas.Left unset, this writes Canvas.Left="10" and no Canvas.Top,
                // because the Y offset is 0.
                if (propertyName == "LayoutTransform" || propertyName == "RenderTransform")
                {
                    Transform transform = obj as Transform;

                    if (!canvasLeftWritten && !canvasTopWritten && settings.UseCanvasPositionForTranslateTransform && IsTranslateMatrixTransform(transform) && !CanvasHelper.HasCanvasPosition(rootObject as FrameworkElement))
                    {
                        string left = null;
                        string top = null;
                        Matrix matrix = transform.Value;
                        double canvasLeft = matrix.OffsetX;
                        double attachedLeft = Canvas.GetLeft((UIElement)rootObject);
                        if (!double.IsNaN(attachedLeft))
                        {
                            canvasLeft += attachedLeft;
                        }
                        if (canvasLeft != 0)
                            left = string.Format(CultureInfo.InvariantCulture, " Canvas.Left=\"{0}\"", GetDoubleStringValue(canvasLeft));
                        else
                            left = "";

                        // Marking both coordinates as handled makes any later Canvas.Left or
                        // Canvas.Top property in this loop be skipped, so the position is not
                        // written twice.
                        canvasLeftWritten = true;

                        matrix = transform.Value;
                        double offsetY = matrix.OffsetY;
                        double attachedTop = Canvas.GetTop((UIElement)rootObject);
                        if (!double.IsNaN(attachedTop))
                        {
                            offsetY += attachedTop;
                        }
                        if (offsetY != 0)
                            top = String.Format(CultureInfo.InvariantCulture, " Canvas.Top=\"{0}\"", GetDoubleStringValue(offsetY));
                        else
                            top = "";

                        canvasTopWritten = true;

                        sb.Append(left).Append(top);
                    }
                    else if (settings.WriteTransformationsAsElement)
                        elementTransform = obj as Transform;
                    else
                    {
                        Matrix matrix = transform.Value;

                        // An identity transform is omitted; any other is written as the matrix's
                        // string form in a RenderTransform attribute.
                        if (!matrix.IsIdentity)
                        {
                            sb.Append(string.Format(CultureInfo.InvariantCulture, " RenderTransform=\"{0}\"", transform.Value));
                        }
                    }
                    continue;
                }

                // Name is skipped when names are not written at all, or when one was already
                // written from NamedObjects or the element's own name.
                if (propertyName == "Name"
                    && (!settings.WriteElementNames || hasElementName))
                    continue;

                string value;

                if (obj is double || obj is float)
                {
                    // Properties of elements whose tag contains "Transform" keep full precision,
                    // without the trimming done by GetDoubleStringValue.
                    if (tagName.IndexOf("Transform") != -1)
                        value = string.Format(CultureInfo.InvariantCulture, "{0}", obj); // transformation values are written without rounding
                    else
                    {
                        // infinite Range is the default value and is not written
                        if (propertyName == "Range")
                        {
                            // An infinite Range is the default value, so it is not written.
                            if (double.IsInfinity((double)obj))
                                continue;
                        }

                        // While override levels remain, Width and Height take the override strings
                        // as written. A null override keeps the element's own value.
                        if (_useSizeOverride && _remainingSizeOverrideLevels > 0)
                        {
                            // With WidthOverride "Auto" and a null HeightOverride on an override
                            // level, Width="Auto" is written and Height keeps its own formatted
                            // number.
                            if (propertyName == "Width" && _widthStr != null)
                                value = _widthStr;
                            else if (propertyName == "Height" && _heightStr != null)
                                value = _heightStr;
                            else
                                value = GetDoubleStringValue(obj);
                        }
                        else
                            value = GetDoubleStringValue(obj);
                    }
                }
                else if (obj is PointCollection)
                {
                    // Point collections are written inline as a space-separated attribute by the
                    // generic Write helper.
                    Write(((PointCollection)obj), sb, propertyName);
                    continue;
                }
                else if (obj is Point3DCollection)
                {
                    Write(((Point3DCollection)obj), sb, propertyName);
                    continue;
                }
                else if (obj is Point)
                {
                    Point point = (Point)obj;
                    // Components are trimmed by GetDoubleStringValue, so the point (3, 4) becomes
                    // "3,4".
                    value = string.Format("{0},{1}", GetDoubleStringValue(point.X), GetDoubleStringValue(point.Y));
                }
                else if (obj is Point3D)
                {
                    Point3D point3D = (Point3D)obj;
                    value = string.Format("{0},{1},{2}", GetDoubleStringValue(point3D.X), GetDoubleStringValue(point3D.Y), GetDoubleStringValue(point3D.Z));
                }
                else if (markupProperty.Value is Vector3D)
                {
                    Vector3D vector3D = (Vector3D)obj;
                    value = string.Format("{0},{1},{2}", GetDoubleStringValue(vector3D.X), GetDoubleStringValue(vector3D.Y), GetDoubleStringValue(vector3D.Z));
                }
                else if (obj is Rect)
                    value = string.Format(CultureInfo.InvariantCulture, settings.FullNumberFormatString, obj);
                else if (rootObject is TextBlock && markupProperty.Name == "Text")
                {
                    // TextBlock Text is encoded for use as an attribute value, including line
                    // breaks and braces.
                    value = GetXmlStringValue(markupProperty.Value.ToString());
                }
                else if (rootObject is GlyphRun && obj is IEnumerable)
                {
                    // GlyphRun collections are flattened: bools become 1 or 0 and other items are
                    // joined with single spaces, while chars are joined with no separator. [true,
                    // false] becomes "1 0", and the chars 'a', 'b' become "ab".
                    bool hasItems = false;
                    StringBuilder stringBuilderValue = new StringBuilder();
                    foreach (object item in (IEnumerable)obj)
                    {
                        if (item is bool)
                            stringBuilderValue.Append((bool)item ? "1" : "0");
                        else
                            stringBuilderValue.Append(item.ToString());

                        if (!(item is char))
                        {
                            hasItems = true;
                            stringBuilderValue.Append(" ");
                        }
                    }

                    // Trim last space
                    if (hasItems)
                        stringBuilderValue.Remove(stringBuilderValue.Length - 1, 1);

                    value = stringBuilderValue.ToString();

                    // Characters can contain any text, so they are encoded like TextBlock Text.
                    if (markupProperty.Name == "Characters")
                        value = GetXmlStringValue(value);
                }
                else if (obj is SolidColorBrush)
                    value = GetColorString(((SolidColorBrush)obj).Color);
                else if (obj is Color)
                {
                    value = GetColorString((Color)obj);
                }
                else if (obj is BitmapSource)
                {
                    BitmapSource bitmap = (BitmapSource)obj;
                    if (settings.ResolveImagePath != null)
                    {
                        value = settings.ResolveImagePath.Invoke(bitmap);
                    }
                    else value = null;

                    if (string.IsNullOrEmpty(value))
                    {
                        value = bitmap.ToString();

                        if (value.StartsWith("file:///"))
                            value = value.Substring("file:///".Length);
                    }
                }
                else
                    value = obj.ToString();

                sb.Append(string.Format(CultureInfo.InvariantCulture, " {0}=\"{1}\"", propertyName, value));
            }
            else if (markupProperty.Value.GetType() == typeof(NullExtension))
                sb.Append("");
            else
                complexProperties.Add(markupProperty);

            // Recording a real Canvas.Left or Canvas.Top stops a later translate transform from
            // being folded into the canvas position.
            if (isCanvasLeft)
                canvasLeftWritten = true;

            if (isCanvasTop)
                canvasTopWritten = true;
        }

        // One override level is used up per element, after its own Width and Height have been
        // written, so children are checked against the reduced count.
        if (_useSizeOverride && _remainingSizeOverrideLevels > 0)
            _remainingSizeOverrideLevels--;

        #region Write Properties

        bool hasPropertyGeometry = false;
        bool hasPropertyPen = false;

        if (rootObject is Path)
        {
            // Path Data is written from the geometry's path markup. GetStringValue returns "" for
            // geometry types other than path, stream and group geometries, and then no Data
            // attribute is added.
            string pathData = GetStringValue(((Path)rootObject).Data);
            if (pathData != "")
            {
                sb.Append(string.Format(" Data=\"{0}\"", pathData));
            }
        }
        else if (rootObject is GeometryDrawing)
        {
            GeometryDrawing geometryDrawing = rootObject as GeometryDrawing;

            string penName;
            // A pen that already has a resource key is written as a StaticResource reference, and
            // hasPropertyPen stops the Pen property element from being written as well.
            if (_penHashNames != null && geometryDrawing.Pen != null && _penHashNames.TryGetValue(geometryDrawing.Pen, out penName))
            {
                sb.AppendFormat(" Pen=\"{{StaticResource {0}}}\"", penName);
                hasPropertyPen = true;
            }

            // When the geometry yields path markup, it becomes an attribute, and
            // hasPropertyGeometry suppresses the Geometry property element; otherwise that element
            // is still written.
            string geometryData = GetStringValue(geometryDrawing.Geometry);

            if (geometryData != "")
            {
                sb.Append(string.Format(" Geometry=\"{0}\"", geometryData));
                hasPropertyGeometry = true;
            }
        }
        else if (rootObject is PathGeometry)
        {
            string geometryData = "";

            PathGeometry pathGeometry = (PathGeometry)rootObject;
            // A PathGeometry's own markup goes into Figures, and clearing contentProperty stops
            // its Figures collection from also being written as child elements.
            geometryData = GetStringValue((Geometry)pathGeometry);

            if (geometryData != "")
            {
                sb.Append(string.Format(" Figures=\"{0}\"", geometryData));
                hasPropertyGeometry = true;
                contentProperty = null;
            }
        }
        else if (rootObject is TextBox)
        {
            // Underline becomes an attribute here; the TextDecorations property element is skipped
            // later for exactly this value.
            if (((TextBox)rootObject).TextDecorations == TextDecorations.Underline)
                sb.Append(" TextDecorations=\"Underline\"");

            // TextBox text is XML-encoded, like TextBlock Text.
            sb.Append(string.Format(" Text=\"{0}\"", GetXmlStringValue(((TextBox)rootObject).Text)));
            // Clearing the content property keeps the text from also being written as a child.
            contentProperty = null;
        }
        else if (rootObject is TextBlock && ((TextBlock)rootObject).TextDecorations == TextDecorations.Underline)
            sb.Append(" TextDecorations=\"Underline\"");
        else if (rootObject is ComboBoxItem && ((ComboBoxItem)rootObject).Content is string)
        {
            // String content of a ComboBoxItem becomes element text and is escaped when the
            // element is closed.
            primaryPropertyValue = ((ComboBoxItem)rootObject).Content as string;
            contentProperty = null;
        }
        else if (rootObject is Model3D || rootObject is Visual3D)
        {
            // 3D objects get their Name as x:Name, unless a name attribute was already written
            // from the name settings.
            string objName = ((DependencyObject)rootObject).GetValue(FrameworkElement.NameProperty) as string;

            if (!hasElementName && !string.IsNullOrEmpty(objName))
            {
                sb.AppendFormat(" x:Name=\"{0}\"", objName);
            }
        }

        // Collects the element body in order: resources (root only), the element transform, the
        // Resources property, other property elements, and the content last.
        StringBuilder objectElements = new StringBuilder();
        if (isRoot)
        {
            // The resources are indented one level deeper than this element's tag, and the pair of
            // calls keeps the shared indent balanced.
            IncreaseIndent();
            this.WriteResources(tagName, objectElements);
            DecreaseIndent();
        }

        // A transform kept in element form is written before the other property elements.
        if (elementTransform != null)
        {
            IncreaseIndent();
            WriteTransform(elementTransform, tagName, objectElements);
            DecreaseIndent();
        }

        if (contentProperty != null || complexProperties.Count > 0)
        {
            // Every property element in the body is indented one level deeper than the tag.
            IncreaseIndent();

            // Resources are always written first
            foreach (MarkupProperty complexProperty in complexProperties)
            {
                // Only the first property named Resources is written here; the loop below skips
                // it, so it is never written twice.
                if (complexProperty.Name == "Resources")
                {
                    WriteProperty(tagName, objectElements, complexProperty);
                    break;
                }
            }

            foreach (MarkupProperty complexProperty in complexProperties)
            {
                // The Path Data, Geometry and Pen cases below skip properties that were already
                // written as attributes.
                if (rootObject is Path && complexProperty.Name == "Data")
                {
                    continue;
                }
                else if (hasPropertyGeometry && rootObject is GeometryDrawing && complexProperty.Name == "Geometry")
                {
                    continue;
                }
                else if (complexProperty.Name == "Resources")
                {
                    continue;
                }
                else if (hasPropertyPen && complexProperty.Name == "Pen")
                {
                    continue;
                }
                else if (complexProperty.Name == "TextDecorations" && complexProperty.Value == (object)TextDecorations.Underline)
                    continue; // serialized in attributes

                else if (complexProperty.Name == "Clip")
                    WriteClip(tagName, objectElements, complexProperty);

                else if (complexProperty.Name == "RenderTransform")
                {
                    if (settings.WriteTransformationsAsElement)
                    {
                        WriteProperty(tagName, objectElements, complexProperty);
                    }
                    else
                    {
                        // sb still holds the open start tag at this point, because '>' is written
                        // only later, so appending to it adds an attribute rather than body text.
                        Transform transform = complexProperty.Value as Transform;
                        Matrix matrix = transform.Value;

                        if (!matrix.IsIdentity)
                        {
                            sb.Append(string.Format(CultureInfo.InvariantCulture, " RenderTransform=\"{0}\"", transform.Value));
                        }
                    }
                }
                else
                {
                    WriteProperty(tagName, objectElements, complexProperty);
                }
            }

            if (contentProperty != null)
            {
                // The content property goes last, without a property-element wrapper, as the
                // element's direct children.
                WriteValue(objectElements, contentProperty);
            }

            DecreaseIndent();
        }

        if (primaryPropertyValue != "")
        {
            // Text content wins over any collected body; SecurityElement.Escape encodes it, so a
            // ComboBoxItem with content "A & B" becomes <ComboBoxItem>A &amp; B</ComboBoxItem>.
            sb.AppendFormat(">{0}</{1}>{2}", System.Security.SecurityElement.Escape(primaryPropertyValue), tagName, Environment.NewLine);
        }
        else if (objectElements.Length == 0)
        {
            // With no body the element self-closes; otherwise the body is followed by a closing
            // tag at this element's indentation.
            sb.Append("/>" + Environment.NewLine);
        }
        else
        {
            sb.AppendFormat(">{3}{0}{1}</{2}>{3}",
                objectElements,
                Indent, tagName, Environment.NewLine);
        }

        #endregion
    }

    /// <summary>
    /// Default clip output is an ordinary property element.
    /// </summary>
    protected virtual void WriteClip(string complexPropertyOwnerName, StringBuilder sb, MarkupProperty markupProperty)
    {
        WriteProperty(complexPropertyOwnerName, sb, markupProperty);
    }

    /// <summary>
    /// Writes an Image as one element with Source, Width and Height always present. Stretch,
    /// StretchDirection and the alignments are written only when they differ from Uniform, Both and
    /// Stretch.
    /// </summary>
    protected virtual void WriteImage(Image rootObject, StringBuilder sb)
    {
        string uri = null;
        string positionStr = "";

        BitmapImage uriBitmapImage = rootObject.Source as BitmapImage;

        double x, y;
        // When CanvasHelper reports a canvas position, both coordinates are written through
        // FormatDouble.
        if (CanvasHelper.TryGetCanvasPosition(rootObject, out x, out y))
        {
            positionStr = string.Format(" Canvas.Left=\"{0}\" Canvas.Top=\"{1}\"", FormatDouble(x), FormatDouble(y));
        }
        else
            positionStr = "";

        string elementName = "";
        // The Image's own Name wins; otherwise the NamedObjects map is used. Either one is written
        // as a Name attribute, and NameFormatString applies only to the mapped name.
        elementName = rootObject.Name;
        if (string.IsNullOrEmpty(elementName) && elementNames != null)
            elementName = GetObjectElementName(rootObject);

        if (!string.IsNullOrEmpty(elementName))
        {
            elementName = string.Format(" Name=\"{0}\"", elementName);
        }

        // Add stretch if necessary
        string imageStretch;
        if (rootObject.Stretch == Stretch.Uniform)
        {
            imageStretch = "";
        }
        else
        {
            imageStretch = string.Format(" Stretch=\"{0}\"", rootObject.Stretch);
        }

        if (rootObject.StretchDirection != StretchDirection.Both)
            imageStretch += string.Format(" StretchDirection=\"{0}\"", rootObject.StretchDirection);

        // Add horizontal/vertical alignment if necessary
        if (rootObject.HorizontalAlignment != HorizontalAlignment.Stretch)
            imageStretch += string.Format(" HorizontalAlignment=\"{0}\"", rootObject.HorizontalAlignment);

        if (rootObject.VerticalAlignment != VerticalAlignment.Stretch)
            imageStretch += string.Format(" VerticalAlignment=\"{0}\"", rootObject.VerticalAlignment);

        string translationStr = "";
        Transform transformObject = null;

        if (rootObject.RenderTransform != null && !rootObject.RenderTransform.Value.IsIdentity)
        {
            Matrix matrix;
            double offsetOfCoordinates;

            // A translation-only transform becomes canvas coordinates, but only when no canvas
            // position was written above. A translate of (5, -3) with unset attached values gives
            // Canvas.Left="5" Canvas.Top="-3", and a zero offset writes no attribute.
            if (settings.UseCanvasPositionForTranslateTransform && IsTranslateMatrixTransform(rootObject.RenderTransform) && positionStr == "")
            {
                string leftStr;
                string topStr;

                matrix = rootObject.RenderTransform.Value;
                offsetOfCoordinates = matrix.OffsetX;
                if (offsetOfCoordinates != 0)
                {
                    double canvasLeft = Canvas.GetLeft(rootObject);
                    if (!double.IsNaN(canvasLeft))
                        offsetOfCoordinates = offsetOfCoordinates + canvasLeft;

                    leftStr = string.Format(CultureInfo.InvariantCulture, " Canvas.Left=\"{0}\"", GetDoubleStringValue(offsetOfCoordinates));
                }
                else
                    leftStr = "";

                matrix = rootObject.RenderTransform.Value;
                offsetOfCoordinates = matrix.OffsetY;
                if (offsetOfCoordinates != 0)
                {
                    double canvasTop = Canvas.GetTop(rootObject);
                    if (!double.IsNaN(canvasTop))
                        offsetOfCoordinates = offsetOfCoordinates + canvasTop;

                    topStr = string.Format(CultureInfo.InvariantCulture, " Canvas.Top=\"{0}\"", GetDoubleStringValue(offsetOfCoordinates));
                }
                else
                    topStr = "";

                translationStr = leftStr + topStr;

                transformObject = null;
            }
            else if (settings.WriteTransformationsAsElement)
            {
                // In element form, the transform is written as a child after the start tag is
                // closed.
                transformObject = rootObject.RenderTransform;
            }
            else
            {
                translationStr = string.Format(CultureInfo.InvariantCulture, " RenderTransform=\"{0}\"", rootObject.RenderTransform.Value);
                transformObject = null;
            }
        }

        BitmapSource bitmapSource = rootObject.Source as BitmapSource;
        if (bitmapSource != null)
        {
            if (settings.ResolveImagePath != null)
            {
                uri = settings.ResolveImagePath.Invoke(bitmapSource);
            }

            if (string.IsNullOrEmpty(uri) && uriBitmapImage != null)
            {
                if (uriBitmapImage.UriSource != null)
                {
                    uri = uriBitmapImage.UriSource.ToString();

                    if (uri.StartsWith("file:///"))
                        uri = uri.Substring("file:///".Length);
                }
                else
                {
                    uri = string.Format(settings.DefaultImageUriFormatString, imageCounter, "png");
                    imageCounter++;
                }
            }
        }

        sb.Append(string.Format("{0}<Image{1}{2} Source=\"{3}\" Width=\"{4}\" Height=\"{5}\"{6}{7}",
                                Indent,
                                elementName,
                                positionStr,
                                uri,
                                FormatDouble(rootObject.Width),
                                FormatDouble(rootObject.Height),
                                imageStretch,
                                translationStr));

        // A child transform needs an open tag and a closing </Image>; otherwise the element
        // self-closes.
        if (transformObject != null)
        {
            sb.AppendLine(">");

            IncreaseIndent();
            WriteTransform(transformObject, "Image", sb);
            DecreaseIndent();

            sb.Append(string.Format("{0}</Image>{1}", Indent, Environment.NewLine));
        }
        else
            sb.AppendLine(" />");
    }

    /// <summary>
    /// Returns true when the transform only translates.
    /// </summary>
    private bool IsTranslateMatrixTransform(Transform transform)
    {
        // Identity is excluded, so this is true only for a pure translation with a non-zero
        // offset. The matrix (1,0,0,1,10,5) qualifies; identity and a scale of (2,0,0,2,0,0) do
        // not.
        Matrix matrix = transform.Value;
        return !matrix.IsIdentity && matrix.M11 == 1 && matrix.M12 == 0 && matrix.M21 == 0 && matrix.M22 == 1;
    }

    /// <summary>
    /// Writes the transform as a RenderTransform element with MatrixTransform.
    /// </summary>
    private void WriteTransform(Transform transform, string ownerName, StringBuilder sb)
    {
        // Null and identity transforms write nothing, so callers may pass any transform. The six
        // values follow MatrixTransform's order (M11 M12 M21 M22 OffsetX OffsetY) and are
        // formatted in the thread culture, which is invariant during Write.
        if (transform == null || transform.Value.IsIdentity)
            return;

        Matrix matrix = transform.Value;

        sb.Append(string.Format("{0}<{1}.RenderTransform>{2}", Indent, ownerName, Environment.NewLine));

        IncreaseIndent();
        sb.Append(string.Format("{0}<MatrixTransform Matrix=\"{1} {2} {3} {4} {5} {6}\"/>{7}",
                                Indent,
                                matrix.M11, matrix.M12,
                                matrix.M21, matrix.M22,
                                matrix.OffsetX, matrix.OffsetY,
                                Environment.NewLine));
        DecreaseIndent();

        sb.Append(string.Format("{0}</{1}.RenderTransform>{2}", Indent, ownerName, Environment.NewLine));
    }

    /// <summary>
    /// Writes the Rect as four space-separated numbers, and an ImageSource child only for
    /// BitmapImage sources. The element always has an opening and a closing tag.
    /// </summary>
    protected virtual void WriteImageDrawing(ImageDrawing rootObject, StringBuilder sb)
    {
        string elementName = "";

        BitmapImage rootBitmapImage = rootObject.ImageSource as BitmapImage;

        if (elementNames != null)
        {
            elementName = GetObjectElementName(rootObject);
            if (!string.IsNullOrEmpty(elementName))
                elementName = string.Format(" x:Name=\"{0}\"", elementName);
        }

        sb.Append(string.Format("{0}<ImageDrawing{1} Rect=\"{2} {3} {4} {5}\">{6}",
                                Indent,
                                elementName,
                                FormatDouble(rootObject.Rect.X),
                                FormatDouble(rootObject.Rect.Y),
                                FormatDouble(rootObject.Rect.Width),
                                FormatDouble(rootObject.Rect.Height),
                                Environment.NewLine));

        if (rootBitmapImage != null)
        {
            string stringValue;

            // Unlike WriteImage, a resolver result is used even when it is empty, and then no
            // ImageSource child is written.
            if (settings.ResolveImagePath != null)
            {
                stringValue = settings.ResolveImagePath.Invoke(rootBitmapImage);
            }
            else if (rootBitmapImage.UriSource != null)
            {
                stringValue = rootBitmapImage.UriSource.ToString();
                if (stringValue.StartsWith("file:///"))
                    stringValue = stringValue.Substring("file:///".Length);
            }
            else
            {
                stringValue = string.Format(settings.DefaultImageUriFormatString, imageCounter, "png");
                imageCounter++;
            }

            if (!string.IsNullOrEmpty(stringValue))
            {
                // Two indent levels nest the BitmapImage inside the property element; both are
                // undone before the closing tags.
                IncreaseIndent();
                sb.Append(string.Format("{0}<ImageDrawing.ImageSource>{1}", Indent, Environment.NewLine));
                IncreaseIndent();

                // Passing a non-empty URI makes WriteBitmapImage skip its own resolution, so
                // imageCounter is advanced only once.
                WriteBitmapImage(rootBitmapImage, stringValue, sb);

                DecreaseIndent();
                sb.Append(string.Format("{0}</ImageDrawing.ImageSource>{1}", Indent, Environment.NewLine));
                DecreaseIndent();
            }
        }

        sb.Append(string.Format("{0}</ImageDrawing>{1}", Indent, Environment.NewLine));
    }

    private void WriteMeshGeometry(MeshGeometry3D obj, StringBuilder sb)
    {
        sb.Append(Indent);
        sb.Append("<MeshGeometry3D ");

        // Continuation lines align under the first attribute: the current indent plus the 16
        // characters of "<MeshGeometry3D ". At indent 4, the later attributes start at column 20.
        int baseIndent = _indent + "<MeshGeometry3D ".Length;

        Point3DCollection positions = obj.Positions;
        Int32Collection triangleIndices = obj.TriangleIndices;
        Vector3DCollection normals = obj.Normals;
        PointCollection uvs = obj.TextureCoordinates;

        // Empty collections are omitted. A line break is added only when another attribute
        // follows, and the alignment indent only when something came before.
        bool hasPositions = (positions != null && positions.Count > 0);
        bool hasTriangleIndices = (triangleIndices != null && triangleIndices.Count > 0);
        bool hasNormals = (normals != null && normals.Count > 0);
        bool hasTextureCoordinates = (uvs != null && uvs.Count > 0);

        if (hasPositions)
        {
            sb.Append("Positions=\"");
            Write(positions, sb);
            sb.Append("\"");

            if (hasTriangleIndices || hasNormals || hasTextureCoordinates)
                sb.AppendLine();
        }

        if (hasTriangleIndices)
        {
            if (hasPositions)
                sb.Append(CreateIndent(baseIndent));

            sb.Append("TriangleIndices=\"");
            // Indices are written as plain integers, because the generic Write detects the integer
            // element type.
            Write(triangleIndices, sb);
            sb.Append('"');

            if (hasNormals || hasTextureCoordinates)
                sb.AppendLine();
        }

        if (hasNormals)
        {
            if (hasPositions || hasTriangleIndices)
                sb.Append(CreateIndent(baseIndent));

            sb.Append("Normals=\"");
            Write(normals, sb);
            sb.Append("\"");

            if (hasTextureCoordinates)
                sb.AppendLine();
        }

        if (hasTextureCoordinates)
        {
            if (hasPositions || hasTriangleIndices || hasNormals)
                sb.Append(CreateIndent(baseIndent));

            sb.Append("TextureCoordinates=\"");
            Write(uvs, sb);
            sb.Append("\"");
        }

        // The element closes with a CR LF pair.
        sb.Append("/>\r\n");
    }

    /// <summary>
    /// Resolves the URI only when the caller did not pass one. DecodePixelWidth and
    /// DecodePixelHeight are written only when both are positive, for example DecodePixelWidth="64"
    /// DecodePixelHeight="32"; an empty URI writes nothing.
    /// </summary>
    protected virtual void WriteBitmapImage(BitmapImage rootObject, string uri, StringBuilder sb)
    {
        if (rootObject == null)
            return;

        if (string.IsNullOrEmpty(uri))
        {
            if (settings.ResolveImagePath != null)
            {
                uri = settings.ResolveImagePath(rootObject);
            }
            else if (rootObject.UriSource != null)
            {
                uri = rootObject.UriSource.ToString();
                if (uri.StartsWith("file:///"))
                    uri = uri.Substring("file:///".Length);
            }
            else
            {
                uri = string.Format(settings.DefaultImageUriFormatString, imageCounter, "png");
                imageCounter++;
            }
        }

        if (!string.IsNullOrEmpty(uri))
        {
            string decodeString = "";
            if (!double.IsNaN(rootObject.DecodePixelWidth) && rootObject.DecodePixelWidth > 0 && !double.IsNaN(rootObject.DecodePixelHeight) && rootObject.DecodePixelHeight > 0)
            {
                decodeString = string.Format(" DecodePixelWidth=\"{0:0}\" DecodePixelHeight=\"{1:0}\"", rootObject.DecodePixelWidth, rootObject.DecodePixelHeight);
            }

            sb.Append(string.Format("{0}<BitmapImage{1} UriSource=\"{2}\"/>{3}", Indent, decodeString, uri, Environment.NewLine));
        }
    }

    private bool WriteBrushAsStaticResource(StringBuilder sb, string propertyName, object property)
    {
        bool useBrushValueFromResources = false;

        // Returns false whenever resource handling is off, so the caller writes the value inline.
        if (_resourceXamlWriterSettings == null || _resourceXamlWriterSettings.ResourcesCountLimit <= 0)
            return false;

        if (property is SolidColorBrush)
        {
            var solidColorBrushProperty = (SolidColorBrush)property;

            int colorCount;
            // Needs keys from an earlier WriteResources. For the root element this runs before its
            // own WriteResources call, so on a first Write its Brush or Fill finds no keys and
            // stays inline; children are written after the resources, so they can be replaced.
            if (_colorBrushHashNames != null && _colorsOccurrences.TryGetValue(solidColorBrushProperty.Color, out colorCount) && colorCount >= _resourceXamlWriterSettings.ResourcesCountLimit)
            {
                string identifier = _colorBrushHashNames[solidColorBrushProperty.Color];

                sb.AppendFormat(" {0}=\"{{StaticResource {1}}}\"", propertyName, identifier);
                useBrushValueFromResources = true;
            }
        }

        return useBrushValueFromResources;
    }

    /// <summary>
    /// Wraps the value in an "Owner.Property" element, with the value one indent level deeper.
    /// </summary>
    protected void WriteProperty(string complexPropertyOwnerName, StringBuilder sb, MarkupProperty markupProperty)
    {
        string complexPropertyName = complexPropertyOwnerName + "." + markupProperty.Name;
        sb.Append(Indent + "<" + complexPropertyName + ">");
        sb.Append(Environment.NewLine);

        IncreaseIndent();
        WriteValue(sb, markupProperty);
        DecreaseIndent();

        sb.Append(Indent + "</" + complexPropertyName + ">" + Environment.NewLine);
    }

    private void WriteValue(StringBuilder sb, MarkupProperty markupProperty)
    {
        // A non-composite value is a single object; an IList writes each item, and an IDictionary
        // writes each value with its key as x:Key.
        if (!markupProperty.IsComposite)
        {
            DoInternalWriteXaml(markupProperty.Value, sb);
            return;
        }

        IList enumerableValue = markupProperty.Value as IList;
        IDictionary dictionaryValue = markupProperty.Value as IDictionary;

        // IList is tested first, so a type that is both a list and a dictionary is written as a
        // list.
        if (enumerableValue != null)
        {
            foreach (object item in enumerableValue)
            {
                DoInternalWriteXaml(item, sb);
            }
        }
        else if (dictionaryValue != null)
        {
            foreach (object key in dictionaryValue.Keys)
            {
                DoInternalWriteXaml(key, dictionaryValue[key], sb);
            }
        }
        else
        {
            DoInternalWriteXaml(markupProperty.Value, sb);
        }
    }

    /// <summary>
    /// Returns the path markup for PathGeometry, StreamGeometry and GeometryGroup.
    /// The internal ConvertToString methods are used so that the NumberFormatString can be applied.
    /// </summary>
    /// <param name="geometry"></param>
    /// <returns></returns>
    private string GetStringValue(Geometry geometry)
    {
        string geometryData = "";

        // Dispatches on the geometry type. A GeometryGroup is flattened into one markup string,
        // and the trailing space added after its last child is removed.
        if (geometry is PathGeometry || geometry is StreamGeometry)
        {
            if (geometry is PathGeometry)
            {
                geometryData = GetStringValue(geometry as PathGeometry);
            }
            else
            {
                geometryData = GetStringValue(geometry as StreamGeometry);
            }
        }
        else if (geometry is GeometryGroup)
        {
            var geo = geometry as GeometryGroup;
            StringBuilder geometryStringBuilder = new StringBuilder();
            this.Write(geometryStringBuilder, geo);

            // Remove last space
            if (geometryStringBuilder.Length > 0)
                geometryStringBuilder.Remove(geometryStringBuilder.Length - 1, 1);

            geometryData = geometryStringBuilder.ToString();
        }

        // With a positive MaxDataTextLength the markup is cut and "..." is appended; at a limit of
        // 10, a 25-character string becomes the first 10 characters plus "...", 13 in all.
        if (settings.MaxDataTextLength > 0 && geometryData.Length > settings.MaxDataTextLength)
            geometryData = geometryData.Substring(0, settings.MaxDataTextLength) + "...";

        return geometryData;
    }

    private string GetStringValue(PathGeometry pathGeometry)
    {
        if (pathGeometry == null)
            return "";

        try
        {
            // The reflected ConvertToString applies NumberFormatString to the coordinates. Without
            // a format or without the method, the invariant ToString is used, and any exception
            // falls back to plain ToString, which is also invariant during Write.
            if (_pathGeometryConvertToString == null)
                _pathGeometryConvertToString = typeof(PathGeometry).GetMethod("ConvertToString", BindingFlags.Instance | BindingFlags.NonPublic);

            if (string.IsNullOrEmpty(settings.NumberFormatString) || _pathGeometryConvertToString == null)
                return pathGeometry.ToString(CultureInfo.InvariantCulture);
            else
            {
                // ConvertToString(string format, IFormatProvider provider)
                return (string)_pathGeometryConvertToString.Invoke(pathGeometry, new object[] { settings.NumberFormatString, CultureInfo.InvariantCulture });
            }
        }
        catch
        {
            return pathGeometry.ToString();
        }
    }

    private string GetStringValue(StreamGeometry streamGeometry)
    {
        if (streamGeometry == null)
            return "";

        try
        {
            // Same lookup and fallbacks as the PathGeometry overload, with a separate cached
            // handle.
            if (_streamGeometryConvertToString == null)
                _streamGeometryConvertToString = typeof(StreamGeometry).GetMethod("ConvertToString", BindingFlags.Instance | BindingFlags.NonPublic);

            if (string.IsNullOrEmpty(settings.NumberFormatString) || _streamGeometryConvertToString == null)
                return streamGeometry.ToString(CultureInfo.InvariantCulture);
            else
            {
                // ConvertToString(string format, IFormatProvider provider)
                return (string)_streamGeometryConvertToString.Invoke(streamGeometry, new object[] { settings.NumberFormatString, CultureInfo.InvariantCulture });
            }
        }
        catch
        {
            return streamGeometry.ToString();
        }
    }

    /// <summary>
    /// Writes the children of GeometryGroup as one path markup string.
    /// </summary>
    /// <param name="sb"></param>
    /// <param name="geometryGroup"></param>
    private void Write(StringBuilder sb, GeometryGroup geometryGroup)
    {
        // The fill rule prefix is written only while the builder is empty, which means only for
        // the outermost group; nested groups recurse into the same builder without adding their
        // own.
        if (sb.Length == 0)
            sb.Append((geometryGroup.FillRule == FillRule.Nonzero) ? "F1" : "F0");

        foreach (Geometry geometry in geometryGroup.Children)
        {
            string geometryPath = "";

            if (geometry is GeometryGroup)
                Write(sb, geometry as GeometryGroup);
            else if (geometry is PathGeometry)
            {
                geometryPath = GetStringValue(geometry as PathGeometry);
            }
            else if (geometry is StreamGeometry)
            {
                geometryPath = GetStringValue(geometry as StreamGeometry);
            }

            if (geometryPath != "")
            {
                // A child's "F0" or "F1" prefix is cut, and the leading space it left keeps the
                // separation: "F1 M0,0 L10,0" becomes " M0,0 L10,0", so the group gives "F1 M0,0
                // L10,0 " before its trailing space is removed.
                if (geometryPath[0] == 'F') // remove fill rule
                    geometryPath = geometryPath.Substring(2);

                sb.Append(geometryPath);
                sb.Append(' ');
            }
        }
    }

    #region Private properties

    protected string Indent
    {
        // Builds a new string of _indent spaces on each access.
        get { return CreateIndent(_indent); }
    }

    #endregion

    #region Private helper methods

    protected static string CreateIndent(int len)
    {
        if (len == 0)
            return string.Empty;

        return new string(' ', len);
    }

    protected void IncreaseIndent()
    {
        // Each step adds settings.IndentStep spaces.
        _indent += settings.IndentStep;
    }

    protected void DecreaseIndent()
    {
        _indent -= settings.IndentStep;

        // Clamping at zero keeps CreateIndent away from a negative length, which new string(' ',
        // len) would reject.
        if (_indent < 0)
            _indent = 0;
    }

    private string GetObjectElementName(object namedObject)
    {
        // Callers check that elementNames is not null first. A mapped name is formatted and made a
        // valid identifier; an unmapped object yields an empty string, not null.
        string elementName = null;
        if (elementNames.TryGetValue(namedObject, out elementName))
        {
            if (!string.IsNullOrEmpty(settings.NameFormatString))
                elementName = string.Format(settings.NameFormatString, elementName);

            elementName = IdentifierHelper.EnsureIdentifier(ref elementName);
        }
        else
            elementName = string.Empty;

        return elementName;
    }

    /// <summary>
    /// Returns the name of the standard color or null.
    /// </summary>
    /// <param name="color"></param>
    /// <returns></returns>
    private string GetColorBrushElementName(Color color)
    {
        // Packs the channels into one value with alpha in the high byte: A=255, R=1, G=2, B=3
        // gives 0xFF010203.
        uint hashkey = (uint)color.A << 24 |
                       (uint)color.R << 16 |
                       (uint)color.G << 8 |
                       color.B;

        InitializeStandardColorsHashCodes();

        string name = null;
        // A color not in the standard table returns null, and WriteResources then falls back to a
        // numeric key.
        _standardColorsHashCodes.TryGetValue(hashkey, out name);

        return name;
    }

    private string GetColorString(Color color)
    {
        string colorName;

        // A standard color is written by name; any other color, or any color when names are off,
        // uses Color.ToString.
        if (settings.UseColorNames)
        {
            uint hashkey = (uint)color.A << 24 |
                            (uint)color.R << 16 |
                            (uint)color.G << 8 |
                            color.B;

            InitializeStandardColorsHashCodes();

            if (!_standardColorsHashCodes.TryGetValue(hashkey, out colorName))
                colorName = color.ToString();
        }
        else
            colorName = color.ToString();

        return colorName;
    }

    private void Write<T>(T list, StringBuilder sb, string propertyName) where T : IList
    {
        // Writes the list as a complete attribute: a leading space, the name, and the quoted
        // values.
        sb.Append(' ').Append(propertyName).Append("=\"");
        Write(list, sb);
        sb.Append('"');
    }

    private void Write<T>(T list, StringBuilder sb) where T : IList
    {
        if (list == null || list.Count == 0)
            return;

        int count = list.Count;
        int lastIndex = count - 1;

        // The element type is judged from the first item only. Integer lists are joined with
        // single spaces, so {0, 1, 2} becomes "0 1 2"; everything else goes through the composite
        // FullNumberFormatString in the invariant culture.
        if (list[0] is int || list[0] is long || list[0] is byte)
        {
            for (int i = 0; i < count; i++)
            {
                sb.Append(list[i].ToString());
                if (i < lastIndex)
                    sb.Append(' ');
            }

            return;
        }

        string numberFormat = settings.FullNumberFormatString;
        for (int i = 0; i < count; i++)
        {
            sb.AppendFormat(CultureInfo.InvariantCulture, numberFormat, list[i]);
            if (i < lastIndex)
                sb.Append(' ');
        }
    }

    /// <summary>
    /// Initializes the _standardColorsHashCodes that maps the ARGB value of a standard color to its name.
    /// </summary>
    private void InitializeStandardColorsHashCodes()
    {
        // The table is built once per writer instance, on first use. Its keys use the same A,R,G,B
        // packing as GetColorBrushElementName.
        if (_standardColorsHashCodes == null)
        {
            _standardColorsHashCodes = new Dictionary<uint, string>();

            _standardColorsHashCodes.Add(4293982463, "AliceBlue");
            _standardColorsHashCodes.Add(4294634455, "AntiqueWhite");
            _standardColorsHashCodes.Add(4278255615, "Aqua");
            _standardColorsHashCodes.Add(4286578644, "Aquamarine");
            _standardColorsHashCodes.Add(4293984255, "Azure");
            _standardColorsHashCodes.Add(4294309340, "Beige");
            _standardColorsHashCodes.Add(4294960324, "Bisque");
            _standardColorsHashCodes.Add(4278190080, "Black");
            _standardColorsHashCodes.Add(4294962125, "BlanchedAlmond");
            _standardColorsHashCodes.Add(4278190335, "Blue");
            _standardColorsHashCodes.Add(4287245282, "BlueViolet");
            _standardColorsHashCodes.Add(4289014314, "Brown");
            _standardColorsHashCodes.Add(4292786311, "BurlyWood");
            _standardColorsHashCodes.Add(4284456608, "CadetBlue");
            _standardColorsHashCodes.Add(4286578432, "Chartreuse");
            _standardColorsHashCodes.Add(4291979550, "Chocolate");
            _standardColorsHashCodes.Add(4294934352, "Coral");
            _standardColorsHashCodes.Add(4284782061, "CornflowerBlue");
            _standardColorsHashCodes.Add(4294965468, "Cornsilk");
            _standardColorsHashCodes.Add(4292613180, "Crimson");
            _standardColorsHashCodes.Add(4278190219, "DarkBlue");
            _standardColorsHashCodes.Add(4278225803, "DarkCyan");
            _standardColorsHashCodes.Add(4290283019, "DarkGoldenrod");
            _standardColorsHashCodes.Add(4289309097, "DarkGray");
            _standardColorsHashCodes.Add(4278215680, "DarkGreen");
            _standardColorsHashCodes.Add(4290623339, "DarkKhaki");
            _standardColorsHashCodes.Add(4287299723, "DarkMagenta");
            _standardColorsHashCodes.Add(4283788079, "DarkOliveGreen");
            _standardColorsHashCodes.Add(4294937600, "DarkOrange");
            _standardColorsHashCodes.Add(4288230092, "DarkOrchid");
            _standardColorsHashCodes.Add(4287299584, "DarkRed");
            _standardColorsHashCodes.Add(4293498490, "DarkSalmon");
            _standardColorsHashCodes.Add(4287609999, "DarkSeaGreen");
            _standardColorsHashCodes.Add(4282924427, "DarkSlateBlue");
            _standardColorsHashCodes.Add(4281290575, "DarkSlateGray");
            _standardColorsHashCodes.Add(4278243025, "DarkTurquoise");
            _standardColorsHashCodes.Add(4287889619, "DarkViolet");
            _standardColorsHashCodes.Add(4294907027, "DeepPink");
            _standardColorsHashCodes.Add(4278239231, "DeepSkyBlue");
            _standardColorsHashCodes.Add(4285098345, "DimGray");
            _standardColorsHashCodes.Add(4280193279, "DodgerBlue");
            _standardColorsHashCodes.Add(4289864226, "Firebrick");
            _standardColorsHashCodes.Add(4294966000, "FloralWhite");
            _standardColorsHashCodes.Add(4280453922, "ForestGreen");
            _standardColorsHashCodes.Add(4292664540, "Gainsboro");
            _standardColorsHashCodes.Add(4294506751, "GhostWhite");
            _standardColorsHashCodes.Add(4294956800, "Gold");
            _standardColorsHashCodes.Add(4292519200, "Goldenrod");
            _standardColorsHashCodes.Add(4286611584, "Gray");
            _standardColorsHashCodes.Add(4278222848, "Green");
            _standardColorsHashCodes.Add(4289593135, "GreenYellow");
            _standardColorsHashCodes.Add(4293984240, "Honeydew");
            _standardColorsHashCodes.Add(4294928820, "HotPink");
            _standardColorsHashCodes.Add(4291648604, "IndianRed");
            _standardColorsHashCodes.Add(4283105410, "Indigo");
            _standardColorsHashCodes.Add(4294967280, "Ivory");
            _standardColorsHashCodes.Add(4293977740, "Khaki");
            _standardColorsHashCodes.Add(4293322490, "Lavender");
            _standardColorsHashCodes.Add(4294963445, "LavenderBlush");
            _standardColorsHashCodes.Add(4286381056, "LawnGreen");
            _standardColorsHashCodes.Add(4294965965, "LemonChiffon");
            _standardColorsHashCodes.Add(4289583334, "LightBlue");
            _standardColorsHashCodes.Add(4293951616, "LightCoral");
            _standardColorsHashCodes.Add(4292935679, "LightCyan");
            _standardColorsHashCodes.Add(4294638290, "LightGoldenrodYellow");
            _standardColorsHashCodes.Add(4292072403, "LightGray");
            _standardColorsHashCodes.Add(4287688336, "LightGreen");
            _standardColorsHashCodes.Add(4294948545, "LightPink");
            _standardColorsHashCodes.Add(4294942842, "LightSalmon");
            _standardColorsHashCodes.Add(4280332970, "LightSeaGreen");
            _standardColorsHashCodes.Add(4287090426, "LightSkyBlue");
            _standardColorsHashCodes.Add(4286023833, "LightSlateGray");
            _standardColorsHashCodes.Add(4289774814, "LightSteelBlue");
            _standardColorsHashCodes.Add(4294967264, "LightYellow");
            _standardColorsHashCodes.Add(4278255360, "Lime");
            _standardColorsHashCodes.Add(4281519410, "LimeGreen");
            _standardColorsHashCodes.Add(4294635750, "Linen");
            _standardColorsHashCodes.Add(4294902015, "Magenta");
            _standardColorsHashCodes.Add(4286578688, "Maroon");
            _standardColorsHashCodes.Add(4284927402, "MediumAquamarine");
            _standardColorsHashCodes.Add(4278190285, "MediumBlue");
            _standardColorsHashCodes.Add(4290401747, "MediumOrchid");
            _standardColorsHashCodes.Add(4287852763, "MediumPurple");
            _standardColorsHashCodes.Add(4282168177, "MediumSeaGreen");
            _standardColorsHashCodes.Add(4286277870, "MediumSlateBlue");
            _standardColorsHashCodes.Add(4278254234, "MediumSpringGreen");
            _standardColorsHashCodes.Add(4282962380, "MediumTurquoise");
            _standardColorsHashCodes.Add(4291237253, "MediumVioletRed");
            _standardColorsHashCodes.Add(4279834992, "MidnightBlue");
            _standardColorsHashCodes.Add(4294311930, "MintCream");
            _standardColorsHashCodes.Add(4294960353, "MistyRose");
            _standardColorsHashCodes.Add(4294960309, "Moccasin");
            _standardColorsHashCodes.Add(4294958765, "NavajoWhite");
            _standardColorsHashCodes.Add(4278190208, "Navy");
            _standardColorsHashCodes.Add(4294833638, "OldLace");
            _standardColorsHashCodes.Add(4286611456, "Olive");
            _standardColorsHashCodes.Add(4285238819, "OliveDrab");
            _standardColorsHashCodes.Add(4294944000, "Orange");
            _standardColorsHashCodes.Add(4294919424, "OrangeRed");
            _standardColorsHashCodes.Add(4292505814, "Orchid");
            _standardColorsHashCodes.Add(4293847210, "PaleGoldenrod");
            _standardColorsHashCodes.Add(4288215960, "PaleGreen");
            _standardColorsHashCodes.Add(4289720046, "PaleTurquoise");
            _standardColorsHashCodes.Add(4292571283, "PaleVioletRed");
            _standardColorsHashCodes.Add(4294963157, "PapayaWhip");
            _standardColorsHashCodes.Add(4294957753, "PeachPuff");
            _standardColorsHashCodes.Add(4291659071, "Peru");
            _standardColorsHashCodes.Add(4294951115, "Pink");
            _standardColorsHashCodes.Add(4292714717, "Plum");
            _standardColorsHashCodes.Add(4289781990, "PowderBlue");
            _standardColorsHashCodes.Add(4286578816, "Purple");
            _standardColorsHashCodes.Add(4294901760, "Red");
            _standardColorsHashCodes.Add(4290547599, "RosyBrown");
            _standardColorsHashCodes.Add(4282477025, "RoyalBlue");
            _standardColorsHashCodes.Add(4287317267, "SaddleBrown");
            _standardColorsHashCodes.Add(4294606962, "Salmon");
            _standardColorsHashCodes.Add(4294222944, "SandyBrown");
            _standardColorsHashCodes.Add(4281240407, "SeaGreen");
            _standardColorsHashCodes.Add(4294964718, "SeaShell");
            _standardColorsHashCodes.Add(4288696877, "Sienna");
            _standardColorsHashCodes.Add(4290822336, "Silver");
            _standardColorsHashCodes.Add(4287090411, "SkyBlue");
            _standardColorsHashCodes.Add(4285160141, "SlateBlue");
            _standardColorsHashCodes.Add(4285563024, "SlateGray");
            _standardColorsHashCodes.Add(4294966010, "Snow");
            _standardColorsHashCodes.Add(4278255487, "SpringGreen");
            _standardColorsHashCodes.Add(4282811060, "SteelBlue");
            _standardColorsHashCodes.Add(4291998860, "Tan");
            _standardColorsHashCodes.Add(4278222976, "Teal");
            _standardColorsHashCodes.Add(4292394968, "Thistle");
            _standardColorsHashCodes.Add(4294927175, "Tomato");
            _standardColorsHashCodes.Add(16777215, "Transparent");
            _standardColorsHashCodes.Add(4282441936, "Turquoise");
            _standardColorsHashCodes.Add(4293821166, "Violet");
            _standardColorsHashCodes.Add(4294303411, "Wheat");
            _standardColorsHashCodes.Add(4294967295, "White");
            _standardColorsHashCodes.Add(4294309365, "WhiteSmoke");
            _standardColorsHashCodes.Add(4294967040, "Yellow");
            _standardColorsHashCodes.Add(268020947, "YellowGreen");
        }
    }

    protected string FormatDouble(double value)
    {
        // Formats through FullNumberFormatString in the thread culture, which is invariant during
        // Write, and without the whole-number and trailing-zero trimming of GetDoubleStringValue.
        return string.Format(settings.FullNumberFormatString, value);
    }

    private string GetDoubleStringValue(object value)
    {
        // Values that are not double or float are written with ToString.
        if (!(value is double) && !(value is float))
            return value.ToString();

        string text;
        double doubleValue;

        if (value is float)
            doubleValue = Convert.ToDouble((float)value);
        else
            doubleValue = (double)value;

        // Whole numbers are written without decimals, so 12.0 becomes "12".
        if (doubleValue % 1 == 0)
            text = string.Format("{0:0}", value);
        else
        {
            // With a NumberFormatString of "0", values between -1 and 1 keep one decimal, so 0.4
            // is written as "0.4" rather than rounded to a whole number.
            if (settings.NumberFormatString == "0" && doubleValue < 1 && doubleValue > -1)
                text = string.Format(CultureInfo.InvariantCulture, "{0:0.0}", value);
            else
            {
                text = string.Format(CultureInfo.InvariantCulture, settings.FullNumberFormatString, value);

                // Trailing zeros are stripped after formatting, so "2.500" becomes "2.5". A value
                // that rounds to a whole number, such as 2.0004 formatted as "2.000", becomes "2."
                // and then "2".
                if (text.Contains(".") && text.Length > 1 && text.EndsWith("0"))
                {
                    // remove trailing zeros
                    int lastIndex = text.Length - 1;
                    char lastChar = text[lastIndex];
                    while (lastChar == '0' && lastIndex >= 0)
                    {
                        lastIndex--;
                        lastChar = text[lastIndex];
                    }
                    text = text.Substring(0, lastIndex + 1);

                    // if string ends with "." then remove it
                    if (text.EndsWith("."))
                        text = text.Substring(0, text.Length - 1);
                }
            }
        }

        return text;
    }

    /// <summary>
    /// Returns true when the object has a Name property (FrameworkElement or FrameworkContentElement).
    /// </summary>
    private bool HasNameProperty(object rootObject)
    {
        // Decides between Name and x:Name: only FrameworkElement and FrameworkContentElement
        // objects have a Name property.
        if (rootObject is FrameworkElement || rootObject is FrameworkContentElement)
            return true;

        return false;
    }

    /// <summary>
    /// Encodes the string so that it can be used as an XML attribute value.
    /// </summary>
    /// <param name="value"></param>
    /// <returns></returns>
    private static string GetXmlStringValue(string value)
    {
        // Escapes the five XML special characters, and writes CR, LF and tab as character
        // references so that XML attribute normalization does not turn them into spaces. Other
        // control characters below ' ' are dropped, so "x<y\n" becomes "x&lt;y&#10;".
        if (value.Length == 0)
            return value;

        bool needsMarkupExtensionSyntax = false;
        string encodedString = "";

        for (int i = 0; i < value.Length; i++)
        {
            char ch = value[i];

            switch (ch)
            {
                case '&':
                    encodedString += "&amp;";
                    continue;

                case '\'':
                    encodedString += "&apos;";
                    continue;

                case '"':
                    encodedString += "&quot;";
                    continue;

                case '<':
                    encodedString += "&lt;";
                    continue;

                case '>':
                    encodedString += "&gt;";
                    continue;

                case '\r':
                    encodedString += @"&#13;";
                    continue;

                case '\n':
                    encodedString += @"&#10;";
                    continue;

                case '\t':
                    encodedString += @"&#9;";
                    continue;
            }

            if (ch == '{' || ch == '}')
                needsMarkupExtensionSyntax = true;

            if (ch < ' ')
            {
                // other control characters are skipped
                encodedString = encodedString ?? "";
            }
            else
            {
                encodedString += ch;
            }
        }

        // Any brace anywhere adds the "{}" escape prefix, so XAML does not read the value as a
        // markup extension; "a{b}" becomes "{}a{b}".
        if (needsMarkupExtensionSyntax)
            encodedString = "{}" + encodedString;

        return encodedString;
    }

    #endregion

    #endregion
}
