// Stand-in for the .x file saving of Managed DirectX (Microsoft.DirectX.Direct3D: XFileFormat and the
// save object of Direct3DX), which can't be had here. Each data object is given as the binary layout of
// its template (as XStream builds it) and is written as text ("txt"), as binary tokens ("bin") or as
// MSZIP-compressed binary ("bzip": deflate by Mono's System.IO.Compression over Debian's zlib). The
// templates are those of the .x format that the converter writes; the file holds no template definitions.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.IO.Compression;
using System.Text;

namespace Microsoft.DirectX.Direct3D
{
    public enum XFileFormat { Binary = 0, Text = 1, Compressed = 2 }

    public class XFileSaveData
    {
        internal string Template, Name;
        internal byte[] Data;
        internal List<XFileSaveData> Children = new List<XFileSaveData>();

        /// <summary>Adds a child object; name may be null, data is the template's binary layout.</summary>
        public XFileSaveData AddDataObject(string template, string name, byte[] data)
        {
            XFileSaveData d = new XFileSaveData();
            d.Template = template;
            d.Name = name;
            d.Data = data;
            Children.Add(d);
            return d;
        }

        /// <summary>Adds a reference to a named object, as an Animation names its frame.</summary>
        public void AddDataReference(string name)
        {
            XFileSaveData d = new XFileSaveData();
            d.Name = name;
            Children.Add(d);
        }
    }

    public class XFileSaveObject : XFileSaveData
    {
        /// <summary>
        /// Templates are named by strings and looked up in this table, so an object whose template
        /// is not listed here throws KeyNotFoundException when Save writes its data; Direct3DX's
        /// save object instead identifies templates by GUID and accepts any template registered
        /// with it.
        /// </summary>
        static readonly Dictionary<string, string> Templates = new Dictionary<string, string> {
            { "Vector", "FLOAT x; FLOAT y; FLOAT z" },
            { "Coords2d", "FLOAT u; FLOAT v" },
            { "Matrix4x4", "array FLOAT matrix[16]" },
            { "ColorRGBA", "FLOAT red; FLOAT green; FLOAT blue; FLOAT alpha" },
            { "ColorRGB", "FLOAT red; FLOAT green; FLOAT blue" },
            { "Material", "ColorRGBA faceColor; FLOAT power; ColorRGB specularColor; ColorRGB emissiveColor" },
            { "TextureFilename", "STRING filename" },
            { "MeshFace", "DWORD nFaceVertexIndices; array DWORD faceVertexIndices[nFaceVertexIndices]" },
            { "Mesh", "DWORD nVertices; array Vector vertices[nVertices]; DWORD nFaces; array MeshFace faces[nFaces]" },
            { "MeshNormals", "DWORD nNormals; array Vector normals[nNormals]; DWORD nFaceNormals; array MeshFace faceNormals[nFaceNormals]" },
            { "MeshTextureCoords", "DWORD nTextureCoords; array Coords2d textureCoords[nTextureCoords]" },
            { "MeshMaterialList", "DWORD nMaterials; DWORD nFaceIndexes; array DWORD faceIndexes[nFaceIndexes]" },
            { "VertexElement", "DWORD Type; DWORD Method; DWORD Usage; DWORD UsageIndex" },
            { "DeclData", "DWORD nElements; array VertexElement Elements[nElements]; DWORD nDWords; array DWORD data[nDWords]" },
            { "XSkinMeshHeader", "WORD nMaxSkinWeightsPerVertex; WORD nMaxSkinWeightsPerFace; WORD nBones" },
            { "SkinWeights", "STRING transformNodeName; DWORD nWeights; array DWORD vertexIndices[nWeights]; array FLOAT weights[nWeights]; Matrix4x4 matrixOffset" },
            { "FrameTransformMatrix", "Matrix4x4 frameMatrix" },
            { "FloatKeys", "DWORD nValues; array FLOAT values[nValues]" },
            { "TimedFloatKeys", "DWORD time; FloatKeys tfkeys" },
            { "AnimationKey", "DWORD keyType; DWORD nKeys; array TimedFloatKeys keys[nKeys]" },
            { "AnimTicksPerSecond", "DWORD AnimTicksPerSecond" },
        };

        string fileName;
        XFileFormat format;

        public XFileSaveObject(string fileName, XFileFormat format)
        {
            this.fileName = fileName;
            this.format = format;
        }

        public void Save()
        {
            Writer w = format == XFileFormat.Text ? (Writer)new TextWriter() : new BinaryTokenWriter();
            foreach (XFileSaveData d in Children)
                Walk(d, w);
            byte[] body = w.ToArray();
            using (FileStream f = File.Create(fileName))
            {
                string head = format == XFileFormat.Text ? "xof 0303txt 0032\n" : format == XFileFormat.Binary ? "xof 0303bin 0032" : "xof 0303bzip0032";
                byte[] h = Encoding.ASCII.GetBytes(head);
                f.Write(h, 0, h.Length);
                if (format != XFileFormat.Compressed)
                {
                    f.Write(body, 0, body.Length);
                    return;
                }
                // MSZIP: the whole size, then blocks of at most 32 KB, each a deflate stream after "CK".
                BinaryWriter bw = new BinaryWriter(f);
                bw.Write(h.Length + body.Length);
                for (int pos = 0; pos < body.Length; pos += 32768)
                {
                    int n = Math.Min(32768, body.Length - pos);
                    MemoryStream z = new MemoryStream();
                    using (DeflateStream d = new DeflateStream(z, CompressionMode.Compress, true))
                        d.Write(body, pos, n);
                    bw.Write((ushort)n);
                    bw.Write((ushort)(z.Length + 2));
                    bw.Write(new byte[] { (byte)'C', (byte)'K' });
                    bw.Write(z.ToArray());
                }
                bw.Flush();
            }
        }

        static void Walk(XFileSaveData d, Writer w)
        {
            if (d.Template == null)
            {
                w.Reference(d.Name);
                return;
            }
            w.Begin(d.Template, d.Name);
            int pos = 0;
            if (d.Data != null && d.Data.Length > 0)
                Struct(d.Template, d.Data, ref pos, w, 0);
            foreach (XFileSaveData c in d.Children)
                Walk(c, w);
            w.End();
        }

        static void Struct(string template, byte[] data, ref int pos, Writer w, int level)
        {
            Dictionary<string, long> values = new Dictionary<string, long>();
            foreach (string member in Templates[template].Split(';'))
            {
                string[] p = member.Trim().Split(new char[] { ' ', '[', ']' }, StringSplitOptions.RemoveEmptyEntries);
                if (p[0] == "array")
                {
                    int count;
                    if (!int.TryParse(p[3], out count))
                        count = (int)values[p[3]];
                    bool nested = Templates.ContainsKey(p[1]);
                    for (int i = 0; i < count; ++i)
                    {
                        Value(p[1], data, ref pos, w, level);
                        if (i < count - 1)
                            w.Separator(',', level == 0 && nested);
                    }
                }
                else
                    values[p[1]] = Value(p[0], data, ref pos, w, level);
                w.Separator(';', level == 0);
            }
        }

        static long Value(string type, byte[] data, ref int pos, Writer w, int level)
        {
            long v = 0;
            switch (type)
            {
                case "WORD":
                    v = BitConverter.ToUInt16(data, pos);
                    pos += 2;
                    w.Integer((uint)v);
                    break;
                case "DWORD":
                    v = BitConverter.ToUInt32(data, pos);
                    pos += 4;
                    w.Integer((uint)v);
                    break;
                case "FLOAT":
                    w.Float(BitConverter.ToSingle(data, pos));
                    pos += 4;
                    break;
                case "STRING":
                    int end = Array.IndexOf(data, (byte)0, pos);
                    w.String(Encoding.UTF8.GetString(data, pos, end - pos));
                    pos = end + 1;
                    break;
                default:
                    Struct(type, data, ref pos, w, level + 1);
                    break;
            }
            return v;
        }

        abstract class Writer
        {
            public abstract void Begin(string template, string name);
            public abstract void End();
            public abstract void Reference(string name);
            public abstract void Integer(uint v);
            public abstract void Float(float v);
            public abstract void String(string s);
            public virtual void Separator(char c, bool newLine) { }
            public abstract byte[] ToArray();
        }

        class TextWriter : Writer
        {
            StringBuilder sb = new StringBuilder();
            int depth;
            bool fresh = true;

            void Put(string s)
            {
                if (fresh)
                    sb.Append(' ', depth);
                sb.Append(s);
                fresh = false;
            }
            void Line()
            {
                if (!fresh)
                    sb.Append('\n');
                fresh = true;
            }
            public override void Begin(string template, string name)
            {
                Line();
                Put(name == null ? template + " {" : template + " " + name + " {");
                Line();
                ++depth;
            }
            public override void End()
            {
                Line();
                --depth;
                Put("}");
                Line();
            }
            public override void Reference(string name)
            {
                Line();
                Put("{ " + name + " }");
                Line();
            }
            public override void Integer(uint v) { Put(v.ToString(CultureInfo.InvariantCulture)); }
            public override void Float(float v) { Put(v.ToString("0.000000", CultureInfo.InvariantCulture)); }
            public override void String(string s) { Put("\"" + s + "\""); }
            public override void Separator(char c, bool newLine)
            {
                sb.Append(c);
                if (newLine)
                    Line();
            }
            public override byte[] ToArray() { return Encoding.UTF8.GetBytes(sb.ToString()); }
        }

        /// <summary>Tokens of the binary format; runs of integers and of floats go out as one list each.</summary>
        class BinaryTokenWriter : Writer
        {
            MemoryStream mem = new MemoryStream();
            BinaryWriter bw;
            List<uint> ints = new List<uint>();
            List<float> floats = new List<float>();

            public BinaryTokenWriter() { bw = new BinaryWriter(mem); }

            void Flush()
            {
                if (ints.Count > 0)
                {
                    bw.Write((ushort)6);
                    bw.Write(ints.Count);
                    foreach (uint i in ints) bw.Write(i);
                    ints.Clear();
                }
                if (floats.Count > 0)
                {
                    bw.Write((ushort)7);
                    bw.Write(floats.Count);
                    foreach (float f in floats) bw.Write(f);
                    floats.Clear();
                }
            }
            void Name(string s)
            {
                byte[] b = Encoding.UTF8.GetBytes(s);
                bw.Write((ushort)1);
                bw.Write(b.Length);
                bw.Write(b);
            }
            public override void Begin(string template, string name)
            {
                Flush();
                Name(template);
                if (name != null)
                    Name(name);
                bw.Write((ushort)0x0a);
            }
            public override void End()
            {
                Flush();
                bw.Write((ushort)0x0b);
            }
            public override void Reference(string name)
            {
                Flush();
                bw.Write((ushort)0x0a);
                Name(name);
                bw.Write((ushort)0x0b);
            }
            public override void Integer(uint v)
            {
                if (floats.Count > 0) Flush();
                ints.Add(v);
            }
            public override void Float(float v)
            {
                if (ints.Count > 0) Flush();
                floats.Add(v);
            }
            public override void String(string s)
            {
                Flush();
                byte[] b = Encoding.UTF8.GetBytes(s);
                bw.Write((ushort)2);
                bw.Write(b.Length);
                bw.Write(b);
                bw.Write((ushort)0x14);
            }
            public override byte[] ToArray()
            {
                Flush();
                bw.Flush();
                return mem.ToArray();
            }
        }
    }
}
