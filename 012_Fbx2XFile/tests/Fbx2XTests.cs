/*
 * Runs the converter end to end by calling Program.Main with argument arrays, capturing what it
 * prints and its exit code, then checking the .x files it writes. Files are checked as text with
 * regular expressions and also read back through FbxModel. xUnit makes a new instance for each
 * test, so each test gets its own temporary folder, created in the constructor and deleted in
 * Dispose. Text appends the text-format flag and a fixed output path, so every text check reads
 * t.x in that folder. The parser tests call CommandParser.ParseCommandLine directly and read its
 * static setting. Console redirection and that static state are process-wide, which is why the
 * assembly turns off parallel test runs.
 */
using System;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Text.RegularExpressions;
using System.Threading;
using Fbx2XFile;
using Microsoft.DirectX.Direct3D;
using SELRATO;
using Xunit;

[assembly: CollectionBehavior(DisableTestParallelization = true)]

// The jobs of Fbx2X.exe run through Main on the sample models of Debian's assimp-testmodels, and the
// command-line rules of CommandParser. Outputs are read back with assimp (through FbxModel) and as text.
public class Fbx2XTests : IDisposable
{
    /// <summary>
    /// This is an absolute path, so these tests need the sample models installed at this location.
    /// </summary>
    const string Models = "/usr/share/assimp/models/FBX/";
    const string Skinned = Models + "huesitos.fbx";
    /// <summary>
    /// The Guid in the folder name keeps outputs such as t.x and albedo.png from different tests
    /// and runs apart.
    /// </summary>
    readonly string dir = Path.Combine(Path.GetTempPath(), "fbx2x-" + Guid.NewGuid().ToString("N"));

    public Fbx2XTests() { Directory.CreateDirectory(dir); }
    /// <summary>
    /// The delete is recursive, so copied inputs, Textures subfolders and copied textures go with
    /// the folder.
    /// </summary>
    public void Dispose() { Directory.Delete(dir, true); }

    string Out(string name) { return Path.Combine(dir, name); }

    /// <summary>
    /// Console output is redirected only for the call to Main and is restored in finally, even if
    /// Main throws. The return value is everything Main printed.
    /// </summary>
    static string Run(out int rc, params string[] args)
    {
        TextWriter old = Console.Out;
        StringWriter sw = new StringWriter();
        Console.SetOut(sw);
        try { rc = Program.Main(args); }
        finally { Console.SetOut(old); }
        return sw.ToString();
    }

    /// <summary>
    /// The caller's arguments come first, followed by the text format and t.x as output. Exit code
    /// 0 is asserted before the file is read, so a failed conversion shows up as a code mismatch
    /// and not as a missing file.
    /// </summary>
    string Text(params string[] args)
    {
        int rc;
        Run(out rc, args.Concat(new[] { "/xt", "/o", Out("t.x") }).ToArray());
        Assert.Equal(0, rc);
        return File.ReadAllText(Out("t.x"));
    }

    /// <summary>
    /// This counts lines whose first word is the template name, followed by a word boundary and an
    /// opening brace. Because of the \b, counting "Animation" does not also count "AnimationSet",
    /// and "Frame" does not count "FrameTransformMatrix".
    /// </summary>
    static int Count(string x, string template) { return Regex.Matches(x, @"^\s*" + template + @"\b[^{]*\{", RegexOptions.Multiline).Count; }

    /// <summary>
    /// The match returns the text between the first matching head and the first closing brace after
    /// it. If there is no match, Groups[1].Value is an empty string.
    /// </summary>
    static string Body(string x, string head) { return Regex.Match(x, Regex.Escape(head) + @"\s*\{([^}]*)\}").Groups[1].Value; }

    [Fact]
    public void QuestionMarkPrintsUsage()
    {
        int rc;
        string o = Run(out rc, "/?", Skinned);
        // /? ends with exit code 1, the same code the error paths return.
        Assert.Equal(1, rc);
        Assert.Contains("Usage:  Fbx2X.exe", o);
        Assert.Contains("(Default: output compressed model with its animation.)", o);
    }

    [Fact]
    public void SkinnedAnimatedModelToText()
    {
        string x = Text(Skinned);
        Assert.StartsWith("xof 0303txt 0032", x);
        Assert.Equal(16, Count(x, "Frame"));
        Assert.Equal(1, Count(x, "Mesh"));
        Assert.Equal(8, Count(x, "SkinWeights"));
        Assert.Equal(1, Count(x, "AnimationSet"));
        Assert.Equal(10, Count(x, "Animation"));
        // In the X file format, the three header values are the most weights per vertex, the most
        // per face, and the bone count. The bone count here is 8, which matches the 8 SkinWeights
        // blocks.
        Assert.Matches(@"XSkinMeshHeader \{\s*4;\s*7;\s*8;", x);
        // The second field of a SkinWeights block is the number of weighted vertices, here 52 for
        // "Bone".
        Assert.Matches(@"SkinWeights \{\s*""Bone"";\s*52;", x);

        FbxModel back = new FbxModel(Out("t.x"), false, false, false, false);
        Assert.Equal(120, back.Meshes[0].Faces.Length);
        Assert.Equal(8, back.Meshes[0].BoneInfo.LinkMatrixes.Count);
        Assert.Equal(10, back.Animations[0].Channels.Count);
    }

    [Fact]
    public void BinaryAndCompressedReadBackAsText()
    {
        string text = Text(Skinned);
        foreach (string f in new[] { "/x", "/xc" })
        {
            int rc;
            Run(out rc, f, Skinned, "/o", Out("b.x"));
            // Only the first 16 bytes are compared, which are the ASCII header: "xof 0303", then
            // the format ("bin " or "bzip"), then the float size "0032".
            Assert.Equal(f == "/x" ? "xof 0303bin 0032" : "xof 0303bzip0032", File.ReadAllText(Out("b.x")).Substring(0, 16));
            FbxModel b = new FbxModel(Out("b.x"), false, false, false, false), t = new FbxModel(Out("t.x"), false, false, false, false);
            // Vertex coordinates are compared element by element with a 1e-5 tolerance, which
            // allows for the rounding of the text form.
            Assert.True(t.Meshes[0].Vertices.Zip(b.Meshes[0].Vertices, (p, q) => Math.Abs(p - q)).Max() < 1e-5);
            Assert.Equal(t.Meshes[0].BoneInfo.Weights.Keys, b.Meshes[0].BoneInfo.Weights.Keys);
            Assert.Equal(t.Animations[0].Channels.Count, b.Animations[0].Channels.Count);
        }
    }

    [Fact]
    public void SeparateAnimationAndMaterials()
    {
        int rc;
        // /sx writes the animation to a_anim.x, a name derived from the /o path, and leaves the
        // model file without animations. /m writes the materials as XML.
        Run(out rc, "/sx", "/m", Out("m.xml"), Models + "animation_with_skeleton.fbx", "/o", Out("a.x"));
        Assert.Equal(0, rc);
        FbxModel model = new FbxModel(Out("a.x"), false, false, false, false);
        Assert.Empty(model.Animations);
        Assert.Equal(14, model.Meshes[0].BoneInfo.Weights.Count);
        FbxModel anim = new FbxModel(Out("a_anim.x"), false, false, false, false);
        Assert.Empty(anim.Meshes);
        Assert.Single(anim.Animations);
        XmlMaterial m = XmlMaterialList.Load(Out("m.xml")).materialList.Single();
        Assert.Equal("Material", m.Name);
        Assert.Equal(4, m.Diffuse.Length);
    }

    [Fact]
    public void AxisHandednessAndScale()
    {
        string root = Body(Text(Skinned), "FrameTransformMatrix");
        // With the default unit scale of 100, the written scale is 1/100 = 0.01. By default the
        // second row holds the third column, which exchanges Y and Z. With /y the matrix is
        // diagonal instead.
        Assert.StartsWith("0.010000,0.000000,0.000000,0.000000,0.000000,0.000000,0.010000,", root.Trim());
        Assert.StartsWith("0.010000,0.000000,0.000000,0.000000,0.000000,0.010000,0.000000,", Body(Text("/y", Skinned), "FrameTransformMatrix").Trim());
        // The written scale is the reciprocal of the /s value: /s 2.5 gives 1/2.5 = 0.4.
        Assert.StartsWith("0.400000,", Body(Text("/s", "2.5", Skinned), "FrameTransformMatrix").Trim());
        Assert.Contains("-4.024000,0.000000,307.135000,1.000000;;", Text(Skinned));
        // /r negates the z translation of the root frame, so 307.135 becomes -307.135.
        Assert.Contains("-4.024000,0.000000,-307.135000,1.000000;;", Text("/r", Skinned));
    }

    [Fact]
    public void MeshOptions()
    {
        // The mesh has 128 vertices by default and twice as many, 256, with /nop.
        Assert.Matches(@"Mesh Cylinder \{\s*128;", Text(Skinned));
        Assert.Matches(@"Mesh Cylinder \{\s*256;", Text("/nop", Skinned));
        // By default a face is written as 2,1,0, and /w writes it as 0,1,2.
        Assert.Contains("3;2,1,0;,", Text(Skinned));
        Assert.Contains("3;0,1,2;,", Text("/w", Skinned));
        Assert.Equal(0, Count(Text(Skinned), "DeclData"));
        // Element type 2 is a float3. Usage 6 is a tangent and usage 7 a binormal. The DWORD count
        // is 128 vertices × 3 floats = 384 for tangents, and 128 × 6 = 768 for tangents plus
        // binormals.
        Assert.Matches(@"DeclData \{\s*1;\s*2;0;6;0;;\s*384;", Text("/t", Skinned));
        Assert.Matches(@"DeclData \{\s*2;\s*2;0;6;0;,\s*2;0;7;0;;\s*768;", Text("/tb", Skinned));
        Assert.Equal(19, Count(Text(Models + "spider.fbx"), "Mesh"));
        // With /d, the spider's 19 meshes are all left out of the output.
        Assert.Equal(0, Count(Text("/d", Models + "spider.fbx"), "Mesh"));
    }

    [Fact]
    public void TexturesCopiedUnlessNt()
    {
        // The texture sits in a Textures folder beside the input model. Only whether the file
        // exists is checked, never its contents.
        Directory.CreateDirectory(Out("in/Textures"));
        File.Copy(Models + "maxPbrMaterial_metalRough.fbx", Out("in/m.fbx"));
        File.WriteAllText(Out("in/Textures/albedo.png"), "png");
        // With /nt the material still names albedo.png, but the file is not copied next to the
        // output.
        Assert.Contains("\"albedo.png\";", Text("/nt", Out("in/m.fbx")));
        Assert.False(File.Exists(Out("albedo.png")));
        Text(Out("in/m.fbx"));
        Assert.True(File.Exists(Out("albedo.png")));
    }

    [Fact]
    public void MissingInputAndUnknownFlagEndWithTheParsersMessages()
    {
        int rc;
        // The message puts the path straight after the colon, with no space.
        Assert.Contains("Error: cannot find the Input file:" + Out("none.fbx"), Run(out rc, Out("none.fbx")));
        Assert.Equal(1, rc);
        string o = Run(out rc, "/q", Skinned);
        // The flag is reported with a dash even though it was given with a slash.
        Assert.Contains("Unrecognized or incorrect flag usage: -q", o);
        Assert.Contains("Type \"Fbx2X.exe /?\" for a complete list of options", o);
        Assert.Equal(1, rc);
    }

    [Fact]
    public void ParserDefaultsAndFileNames()
    {
        // A bare input file gives these defaults: compressed format, Z-up, left-handed, animation
        // not separated, scale 100. The output and _anim names are derived from the input path,
        // and there is no material file.
        Assert.True(CommandParser.ParseCommandLine(new[] { Skinned }));
        SETTINGS s = CommandParser.setting;
        Assert.Equal(XFileFormat.Compressed, s.outputType);
        Assert.True(s.bZuP && s.bLeftHand && s.bNotSeperate && !s.bSwapWindingOrder);
        Assert.Equal(100, s.dUnitScale);
        Assert.Equal(Models + "huesitos.x", s.strOutputFile);
        Assert.Equal(Models + "huesitos_anim.x", s.strOutputAnimationFile);
        Assert.Null(s.strOutputMaterialFile);

        // Flags are accepted with either prefix and in any case, and the later /x replaces -XT.
        // The animation file name follows the /o path.
        Assert.True(CommandParser.ParseCommandLine(new[] { "-XT", "/x", "/o", "/tmp/o/a.x", Skinned }));
        Assert.Equal(XFileFormat.Binary, CommandParser.setting.outputType);
        Assert.Equal("/tmp/o/a_anim.x", CommandParser.setting.strOutputAnimationFile);
        Assert.True(CommandParser.ParseCommandLine(new[] { "/a", "b.x", "/o", "/tmp/o/a.x", Skinned }));
        // A relative /a path is resolved against the current directory.
        Assert.Equal(Path.Combine(Directory.GetCurrentDirectory(), "b.x"), CommandParser.setting.strOutputAnimationFile);
    }

    [Fact]
    public void ParserStartsAfreshEachCall()
    {
        // This first call sets tangents, separation and an output file. The second call must show
        // none of them.
        Assert.True(CommandParser.ParseCommandLine(new[] { "/t", "/sx", "/o", "/tmp/o/a.x", Skinned }));
        Assert.True(CommandParser.ParseCommandLine(new[] { Models + "box.fbx" }));
        Assert.False(CommandParser.setting.bGenTangents);
        Assert.False(CommandParser.setting.bOutputFileProvided);
        Assert.Equal(Models + "box.x", CommandParser.setting.strOutputFile);
    }

    [Fact]
    public void ScaleIsReadTheSameInEveryCulture()
    {
        // de-DE uses a comma as its decimal separator. The expected results show that /s is parsed
        // with a fixed culture: "2.5" is read as 2.5 and "2,5" is rejected.
        CultureInfo old = Thread.CurrentThread.CurrentCulture;
        Thread.CurrentThread.CurrentCulture = new CultureInfo("de-DE");
        try
        {
            Assert.True(CommandParser.ParseCommandLine(new[] { "/s", "2.5", Skinned }));
            Assert.Equal(2.5, CommandParser.setting.dUnitScale);
            int rc;
            Assert.Contains("Incorrect flag usage: /s", Run(out rc, "/s", "2,5", Skinned));
        }
        finally { Thread.CurrentThread.CurrentCulture = old; }
    }

    [Fact]
    public void ParserErrors()
    {
        int rc;
        // A second input file is an error, and so is /o with no value after it. A flag alone with
        // no input prints the usage.
        Assert.Contains("Too many input files provided: " + Models + "box.fbx", Run(out rc, Skinned, Models + "box.fbx"));
        Assert.Contains("Incorrect flag usage: /o", Run(out rc, Skinned, "/o"));
        Assert.Contains("Usage:", Run(out rc, "/y"));
        Assert.Equal(1, rc);
    }
}
