// Stand-in for the FBX SDK's managed wrapper (namespace Fbx) and the model class built on it
// (SELRATO.FbxModel with FbxBoneInfo.LinkMatrixes), which can't be had here. The reading is handed
// on to Debian's assimp (libassimp.so.5): it imports the file with the post-processing the converter
// asks for and gives the scene back through its own JSON exporter ("assjson"); only the file's unit
// (UnitScaleFactor) is read from the scene's metadata. Only the members the converter calls are here.
using System;
using System.Collections.Generic;
using System.Runtime.InteropServices;
using System.Web.Script.Serialization;
using Microsoft.DirectX;

namespace Fbx
{
    /// <summary>The calls into libassimp that the model needs.</summary>
    public static class Assimp
    {
        const string Lib = "libassimp.so.5";
        [DllImport(Lib)] static extern IntPtr aiCreatePropertyStore();
        [DllImport(Lib)] static extern void aiReleasePropertyStore(IntPtr store);
        [DllImport(Lib)] static extern void aiSetImportPropertyInteger(IntPtr store, string name, int value);
        [DllImport(Lib)] static extern IntPtr aiImportFileExWithProperties(string file, uint flags, IntPtr fs, IntPtr store);
        [DllImport(Lib)] static extern void aiReleaseImport(IntPtr scene);
        [DllImport(Lib)] static extern IntPtr aiGetErrorString();
        [DllImport(Lib)] static extern IntPtr aiExportSceneToBlob(IntPtr scene, string format, uint pp);
        [DllImport(Lib)] static extern void aiReleaseExportBlob(IntPtr blob);

        public const uint CalcTangentSpace = 0x1, JoinIdenticalVertices = 0x2, MakeLeftHanded = 0x4,
            Triangulate = 0x8, ImproveCacheLocality = 0x800, FlipUVs = 0x800000, FlipWindingOrder = 0x1000000;

        /// <summary>Imports the file and returns the scene as parsed JSON and the file's unit in cm.</summary>
        public static Dictionary<string, object> Import(string file, uint flags, out double unitScale)
        {
            IntPtr store = aiCreatePropertyStore();
            aiSetImportPropertyInteger(store, "IMPORT_FBX_PRESERVE_PIVOTS", 0);
            IntPtr scene = aiImportFileExWithProperties(file, flags, IntPtr.Zero, store);
            aiReleasePropertyStore(store);
            if (scene == IntPtr.Zero)
                throw new ApplicationException(Marshal.PtrToStringAnsi(aiGetErrorString()));
            try
            {
                unitScale = MetaDouble(scene, "UnitScaleFactor", 1.0);
                IntPtr blob = aiExportSceneToBlob(scene, "assjson", 0);
                if (blob == IntPtr.Zero)
                    throw new ApplicationException(Marshal.PtrToStringAnsi(aiGetErrorString()));
                long size = Marshal.ReadIntPtr(blob).ToInt64();
                byte[] json = new byte[size];
                Marshal.Copy(Marshal.ReadIntPtr(blob, IntPtr.Size), json, 0, (int)size);
                aiReleaseExportBlob(blob);
                JavaScriptSerializer js = new JavaScriptSerializer();
                js.MaxJsonLength = int.MaxValue;
                return (Dictionary<string, object>)js.DeserializeObject(System.Text.Encoding.UTF8.GetString(json));
            }
            finally
            {
                aiReleaseImport(scene);
            }
        }

        // aiScene: seven (count, pointer) pairs, then aiMetadata* { count; aiString* keys; entry* values }
        // with aiString { uint length; char data[1024]; } and entry { int type; void* data; }.
        static double MetaDouble(IntPtr scene, string key, double fallback)
        {
            IntPtr md = Marshal.ReadIntPtr(scene, 14 * IntPtr.Size);
            if (md == IntPtr.Zero) return fallback;
            int n = Marshal.ReadInt32(md);
            IntPtr keys = Marshal.ReadIntPtr(md, IntPtr.Size), values = Marshal.ReadIntPtr(md, 2 * IntPtr.Size);
            for (int i = 0; i < n; ++i)
            {
                IntPtr k = keys + i * 1028;
                byte[] name = new byte[Marshal.ReadInt32(k)];
                Marshal.Copy(k + 4, name, 0, name.Length);
                if (System.Text.Encoding.UTF8.GetString(name) != key) continue;
                int type = Marshal.ReadInt32(values + i * 2 * IntPtr.Size);
                IntPtr data = Marshal.ReadIntPtr(values + i * 2 * IntPtr.Size + IntPtr.Size);
                if (type == 3) return BitConverter.ToSingle(BitConverter.GetBytes(Marshal.ReadInt32(data)), 0);
                if (type == 4) return BitConverter.Int64BitsToDouble(Marshal.ReadInt64(data));
            }
            return fallback;
        }
    }
}

namespace SELRATO
{
    /// <summary>
    /// A model read from an FBX file: the node tree, the meshes with their skins, the materials and the
    /// animations. Matrices are Direct3D's (row vectors, translation in M41..M43).
    /// </summary>
    public class FbxModel
    {
        public class FbxNode
        {
            public string Name;
            public Matrix Transform;
            public List<int> Meshes = new List<int>();
            public List<FbxNode> Children = new List<FbxNode>();
        }
        /// <summary>The skin of one mesh: per bone the matrix from mesh space to bone space and the weights.</summary>
        public class FbxBoneInfo
        {
            public IDictionary<string, Matrix> LinkMatrixes = new Dictionary<string, Matrix>();
            public IDictionary<string, List<KeyValuePair<int, float>>> Weights = new Dictionary<string, List<KeyValuePair<int, float>>>();
        }
        public class FbxMesh
        {
            public string Name;
            public int MaterialIndex;
            /// <summary>x,y,z per vertex (u,v for TexCoords); null where the file has none.</summary>
            public float[] Vertices, Normals, Tangents, Binormals, TexCoords;
            public int[][] Faces;
            public FbxBoneInfo BoneInfo = new FbxBoneInfo();
        }
        public class FbxMaterial
        {
            public string Name, Texture;
            public float[] Diffuse = { 1, 1, 1, 1 }, Specular = { 0, 0, 0 }, Emissive = { 0, 0, 0 };
            public float Power;
        }
        /// <summary>Keys of one node: time in ticks, then the value (rotation w,x,y,z; scale and position x,y,z).</summary>
        public class FbxChannel
        {
            public string Node;
            public List<KeyValuePair<double, float[]>> Rotation = new List<KeyValuePair<double, float[]>>(),
                Scale = new List<KeyValuePair<double, float[]>>(), Position = new List<KeyValuePair<double, float[]>>();
        }
        public class FbxAnimation
        {
            public string Name;
            public double TicksPerSecond;
            public List<FbxChannel> Channels = new List<FbxChannel>();
        }

        /// <summary>Centimeters per unit of the file.</summary>
        public double UnitScale;
        public FbxNode Root;
        public List<FbxMesh> Meshes = new List<FbxMesh>();
        public List<FbxMaterial> Materials = new List<FbxMaterial>();
        public List<FbxAnimation> Animations = new List<FbxAnimation>();

        /// <summary>
        /// Reads the file as triangles with Direct3D's texture coordinates. leftHand mirrors the scene
        /// into a left-handed one, swapWinding reverses every triangle, optimize joins identical
        /// vertices and orders them for the vertex cache, tangents adds tangents and binormals.
        /// </summary>
        public FbxModel(string fileName, bool leftHand, bool swapWinding, bool optimize, bool tangents)
        {
            uint flags = Fbx.Assimp.Triangulate | Fbx.Assimp.FlipUVs;
            if (leftHand) flags |= Fbx.Assimp.MakeLeftHanded;
            if (swapWinding) flags |= Fbx.Assimp.FlipWindingOrder;
            if (optimize) flags |= Fbx.Assimp.JoinIdenticalVertices | Fbx.Assimp.ImproveCacheLocality;
            if (tangents) flags |= Fbx.Assimp.CalcTangentSpace;
            Dictionary<string, object> scene = Fbx.Assimp.Import(fileName, flags, out UnitScale);

            Root = ReadNode((Dictionary<string, object>)scene["rootnode"]);
            foreach (Dictionary<string, object> m in List(scene, "meshes"))
            {
                FbxMesh mesh = new FbxMesh();
                mesh.Name = (string)m["name"];
                mesh.MaterialIndex = Convert.ToInt32(m["materialindex"]);
                mesh.Vertices = Floats(m, "vertices");
                mesh.Normals = Floats(m, "normals");
                mesh.Tangents = Floats(m, "tangents");
                mesh.Binormals = Floats(m, "bitangents");
                object[] uvs = List(m, "texturecoords");
                if (uvs.Length > 0)
                {
                    int n = Convert.ToInt32(List(m, "numuvcomponents")[0]);
                    float[] all = Floats(uvs[0]);
                    mesh.TexCoords = new float[all.Length / n * 2];
                    for (int i = 0; i < all.Length / n; ++i)
                    {
                        mesh.TexCoords[2 * i] = all[n * i];
                        mesh.TexCoords[2 * i + 1] = n > 1 ? all[n * i + 1] : 0;
                    }
                }
                object[] faces = List(m, "faces");
                mesh.Faces = new int[faces.Length][];
                for (int i = 0; i < faces.Length; ++i)
                    mesh.Faces[i] = Array.ConvertAll((object[])faces[i], Convert.ToInt32);
                foreach (Dictionary<string, object> b in List(m, "bones"))
                {
                    string name = (string)b["name"];
                    mesh.BoneInfo.LinkMatrixes[name] = ToMatrix(Floats(b, "offsetmatrix"));
                    List<KeyValuePair<int, float>> w = new List<KeyValuePair<int, float>>();
                    foreach (object[] pair in List(b, "weights"))
                        w.Add(new KeyValuePair<int, float>(Convert.ToInt32(pair[0]), Convert.ToSingle(pair[1])));
                    mesh.BoneInfo.Weights[name] = w;
                }
                Meshes.Add(mesh);
            }
            foreach (Dictionary<string, object> m in List(scene, "materials"))
            {
                FbxMaterial mat = new FbxMaterial();
                string baseColor = null;
                foreach (Dictionary<string, object> p in List(m, "properties"))
                {
                    string key = (string)p["key"];
                    int semantic = Convert.ToInt32(p["semantic"]);
                    object v = p["value"];
                    if (key == "?mat.name") mat.Name = (string)v;
                    else if (key == "$clr.diffuse") Array.Copy(Floats(v), mat.Diffuse, 3);
                    else if (key == "$mat.opacity") mat.Diffuse[3] = Convert.ToSingle(v);
                    else if (key == "$clr.specular") Array.Copy(Floats(v), mat.Specular, 3);
                    else if (key == "$clr.emissive") Array.Copy(Floats(v), mat.Emissive, 3);
                    else if (key == "$mat.shininess") mat.Power = Convert.ToSingle(v);
                    else if (key == "$tex.file" && semantic == 1) mat.Texture = (string)v;
                    else if (key == "$tex.file" && semantic == 12) baseColor = (string)v;
                }
                if (mat.Texture == null) mat.Texture = baseColor;
                Materials.Add(mat);
            }
            foreach (Dictionary<string, object> a in List(scene, "animations"))
            {
                FbxAnimation anim = new FbxAnimation();
                anim.Name = (string)a["name"];
                anim.TicksPerSecond = Convert.ToDouble(a["tickspersecond"]);
                foreach (Dictionary<string, object> c in List(a, "channels"))
                {
                    FbxChannel ch = new FbxChannel();
                    ch.Node = (string)c["name"];
                    Keys(c, "rotationkeys", ch.Rotation);
                    Keys(c, "scalingkeys", ch.Scale);
                    Keys(c, "positionkeys", ch.Position);
                    anim.Channels.Add(ch);
                }
                Animations.Add(anim);
            }
        }

        static FbxNode ReadNode(Dictionary<string, object> n)
        {
            FbxNode node = new FbxNode();
            node.Name = (string)n["name"];
            node.Transform = ToMatrix(Floats(n, "transformation"));
            foreach (object i in List(n, "meshes")) node.Meshes.Add(Convert.ToInt32(i));
            foreach (Dictionary<string, object> c in List(n, "children")) node.Children.Add(ReadNode(c));
            return node;
        }

        static void Keys(Dictionary<string, object> c, string name, List<KeyValuePair<double, float[]>> keys)
        {
            foreach (object[] k in List(c, name))
                keys.Add(new KeyValuePair<double, float[]>(Convert.ToDouble(k[0]), Floats(k[1])));
        }

        static object[] List(Dictionary<string, object> d, string name)
        {
            object o;
            return d.TryGetValue(name, out o) && o is object[] ? (object[])o : new object[0];
        }

        static float[] Floats(Dictionary<string, object> d, string name)
        {
            object o;
            return d.TryGetValue(name, out o) ? Floats(o) : null;
        }

        static float[] Floats(object o)
        {
            return Array.ConvertAll((object[])o, Convert.ToSingle);
        }

        /// <summary>assimp's matrices take column vectors; Direct3D's is the transpose.</summary>
        static Matrix ToMatrix(float[] a)
        {
            Matrix m = new Matrix();
            m.M11 = a[0]; m.M21 = a[1]; m.M31 = a[2]; m.M41 = a[3];
            m.M12 = a[4]; m.M22 = a[5]; m.M32 = a[6]; m.M42 = a[7];
            m.M13 = a[8]; m.M23 = a[9]; m.M33 = a[10]; m.M43 = a[11];
            m.M14 = a[12]; m.M24 = a[13]; m.M34 = a[14]; m.M44 = a[15];
            return m;
        }
    }
}
