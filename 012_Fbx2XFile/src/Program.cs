/*
 * Converts a model read by FbxModel into a DirectX .x file from the command line. Main parses the
 * arguments into CommandParser.setting and runs Convert, which rescales and turns the root frame,
 * builds one XmlMaterial per model material, then writes the frame tree with its meshes, materials
 * and skins through XFileSaveObject. Animations go into the same file, or into a second file that
 * repeats the frames without meshes so the animation's frame references still resolve; the
 * materials can also be saved as XML. An exception ends the run with its message and exit code 1.
 */
using System;
using System.Collections.Generic;
using System.IO;

using Microsoft.DirectX;
using Microsoft.DirectX.Direct3D;
using FbxModel = SELRATO.FbxModel;

namespace Fbx2XFile
{
    public class Program
    {
        static public int Main(string[] args)
        {
            // A failed parse returns 1 without converting; 0 is returned only after Convert
            // finishes.
            if (!CommandParser.ParseCommandLine(args))
                return 1;
            try
            {
                Convert(CommandParser.setting);
            }
            catch (Exception e)
            {
                Console.WriteLine("Error: " + e.Message);
                return 1;
            }
            return 0;
        }

        /// <summary>
        /// Reads the input and writes the model, the animation (with the model, or in its own file when
        /// kept separate), the textures beside the model and, with /m, the materials as XML.
        /// </summary>
        static void Convert(SETTINGS setting)
        {
            // The third argument is true when exactly one of bLeftHand and bSwapWindingOrder is
            // set: left-handed alone gives true, left-handed with the swap gives false.
            FbxModel model = new FbxModel(setting.strInputFile, setting.bLeftHand,
                setting.bLeftHand != setting.bSwapWindingOrder, !setting.bNoOpt, setting.bGenTangents);

            // The root frame takes the unit (dUnitScale cm) and, for Z up, a quarter turn about X.
            float k = (float)(model.UnitScale / setting.dUnitScale);
            Matrix convert = Matrix.Identity;
            convert.M11 = k;
            // With row vectors this maps (x, y, z) to (k·x, -k·z, k·y): the model's Y axis goes to
            // +Z and its Z axis to -Y.
            if (setting.bZuP)
            {
                convert.M22 = 0; convert.M23 = k;
                convert.M32 = -k; convert.M33 = 0;
            }
            else
            {
                convert.M22 = k; convert.M33 = k;
            }
            // Multiplying on the right applies the conversion after the root's own transform, so
            // every frame below the root is converted with it.
            model.Root.Transform = model.Root.Transform * convert;

            XmlMaterialList materials = new XmlMaterialList();
            // Built in model order so that a mesh's MaterialIndex picks its entry from this list.
            foreach (FbxModel.FbxMaterial m in model.Materials)
                materials.materialList.Add(GetMaterial(m, setting));

            XFileSaveObject x = new XFileSaveObject(setting.strOutputFile, setting.outputType);
            AddFrame(x, model.Root, model, materials, setting, true);
            if (model.Animations.Count > 0 && setting.bNotSeperate)
                AddAnimations(x, model);
            x.Save();
            Console.WriteLine("Model: " + setting.strOutputFile);

            if (model.Animations.Count > 0 && !setting.bNotSeperate)
            {
                XFileSaveObject a = new XFileSaveObject(setting.strOutputAnimationFile, setting.outputType);
                // false writes the same frames with their transforms but no meshes, so the
                // animation file holds the frames its animations name without repeating the
                // geometry.
                AddFrame(a, model.Root, model, materials, setting, false);
                AddAnimations(a, model);
                a.Save();
                Console.WriteLine("Animation: " + setting.strOutputAnimationFile);
            }
            if (setting.bMaterialFileProvided)
            {
                XmlMaterialList.Save(materials, setting.strOutputMaterialFile);
                Console.WriteLine("Materials: " + setting.strOutputMaterialFile);
            }
        }

        /// <summary>
        /// The material as written; its texture is named by file name and, unless /nt, copied beside
        /// the model.
        /// </summary>
        static XmlMaterial GetMaterial(FbxModel.FbxMaterial m, SETTINGS setting)
        {
            XmlMaterial xm = new XmlMaterial();
            xm.Name = m.Name;
            xm.Diffuse = m.Diffuse;
            xm.Power = m.Power;
            xm.Specular = m.Specular;
            xm.Emissive = m.Emissive;
            // A texture name beginning with '*' gets no texture entry and is not copied.
            if (m.Texture != null && !m.Texture.StartsWith("*"))
            {
                // The path is taken relative to the input file's folder, with backslashes turned
                // into '/' first.
                string src = Path.Combine(Path.GetDirectoryName(setting.strInputFile), m.Texture.Replace('\\', '/'));
                xm.Texture = Path.GetFileName(src);
                string dst = Path.Combine(Path.GetDirectoryName(setting.strOutputFile), xm.Texture);
                // Copies, overwriting, only when the source exists and differs from the
                // destination as a full path, so writing into the input folder never copies a file
                // onto itself.
                if (!setting.bNotCopyTexture && File.Exists(src) && Path.GetFullPath(src) != Path.GetFullPath(dst))
                    File.Copy(src, dst, true);
            }
            return xm;
        }

        static void AddFrame(XFileSaveData parent, FbxModel.FbxNode node, FbxModel model, XmlMaterialList materials, SETTINGS setting, bool bMeshes)
        {
            XFileSaveData frame = parent.AddDataObject("Frame", Name(node.Name), null);
            using (XStream s = new XStream())
            {
                s.Append(node.Transform);
                frame.AddDataObject("FrameTransformMatrix", null, s.ToArray());
            }
            if (bMeshes)
            {
                foreach (int i in node.Meshes)
                {
                    FbxModel.FbxMesh mesh = model.Meshes[i];
                    // With bDeleteNoSkin, meshes that have no bone weights are left out of the
                    // frame.
                    if (setting.bDeleteNoSkin && mesh.BoneInfo.Weights.Count == 0)
                        continue;
                    AddMesh(frame, mesh, materials.materialList[mesh.MaterialIndex], setting);
                }
            }
            // bMeshes is passed down, so a tree written without meshes has none at any depth.
            foreach (FbxModel.FbxNode child in node.Children)
                AddFrame(frame, child, model, materials, setting, bMeshes);
        }

        static void AddMesh(XFileSaveData frame, FbxModel.FbxMesh mesh, XmlMaterial material, SETTINGS setting)
        {
            // Vertices is a flat array of x, y, z floats: 300 floats give 100 vertices.
            int nVertices = mesh.Vertices.Length / 3;
            XFileSaveData x;
            using (XStream s = new XStream())
            {
                s.Append(nVertices);
                s.Append(mesh.Vertices);
                AppendFaces(s, mesh.Faces);
                x = frame.AddDataObject("Mesh", Name(mesh.Name), s.ToArray());
            }
            // The face lists are repeated so each face takes its normals by the same indices as
            // its vertices.
            if (mesh.Normals != null)
            {
                using (XStream s = new XStream())
                {
                    s.Append(nVertices);
                    s.Append(mesh.Normals);
                    AppendFaces(s, mesh.Faces);
                    x.AddDataObject("MeshNormals", null, s.ToArray());
                }
            }
            if (mesh.TexCoords != null)
            {
                using (XStream s = new XStream())
                {
                    s.Append(nVertices);
                    s.Append(mesh.TexCoords);
                    x.AddDataObject("MeshTextureCoords", null, s.ToArray());
                }
            }
            if (setting.bGenTangents && mesh.Tangents != null)
            {
                // Vertex elements: FLOAT3 (2), default method, usage TANGENT (6) or BINORMAL (7).
                int nElements = setting.bGenBinormals ? 2 : 1;
                using (XStream s = new XStream())
                {
                    s.Append(nElements);
                    s.Append(new int[] { 2, 0, 6, 0 });
                    if (setting.bGenBinormals)
                        s.Append(new int[] { 2, 0, 7, 0 });
                    // The float count covers every element of every vertex: 100 vertices with
                    // binormals give 100 × 3 × 2 = 600.
                    s.Append(nVertices * 3 * nElements);
                    // Floats are interleaved per vertex, tangent then binormal, matching the
                    // element order declared above.
                    for (int i = 0; i < nVertices; ++i)
                    {
                        s.Append(new float[] { mesh.Tangents[3 * i], mesh.Tangents[3 * i + 1], mesh.Tangents[3 * i + 2] });
                        if (setting.bGenBinormals)
                            s.Append(new float[] { mesh.Binormals[3 * i], mesh.Binormals[3 * i + 1], mesh.Binormals[3 * i + 2] });
                    }
                    x.AddDataObject("DeclData", null, s.ToArray());
                }
            }
            using (XStream s = new XStream())
            {
                // One material for the whole mesh: the face count, then a zero-filled index per
                // face, so every face uses material 0.
                s.Append(1);
                s.Append(mesh.Faces.Length);
                s.Append(new int[mesh.Faces.Length]);
                XFileSaveData list = x.AddDataObject("MeshMaterialList", null, s.ToArray());
                using (XStream m = new XStream())
                {
                    m.Append(material.Diffuse);
                    m.Append(material.Power);
                    m.Append(material.Specular);
                    m.Append(material.Emissive);
                    XFileSaveData xm = list.AddDataObject("Material", Name(material.Name), m.ToArray());
                    if (material.Texture != null)
                        xm.AddDataObject("TextureFilename", null, XStream.ToBytes(material.Texture));
                }
            }
            if (mesh.BoneInfo.Weights.Count > 0)
                AddSkin(x, mesh, nVertices);
        }

        static void AppendFaces(XStream s, int[][] faces)
        {
            // Each face is its vertex count followed by its indices, so faces of any size can be
            // written.
            s.Append(faces.Length);
            foreach (int[] face in faces)
            {
                s.Append(face.Length);
                s.Append(face);
            }
        }

        /// <summary>The skin header, then one SkinWeights block per bone as XSkinInfo builds it.</summary>
        static void AddSkin(XFileSaveData x, FbxModel.FbxMesh mesh, int nVertices)
        {
            // bones[v] lists the bones weighting vertex v; vertices without weights stay null.
            List<string>[] bones = new List<string>[nVertices];
            using (XSkinInfo skin = new XSkinInfo())
            {
                foreach (KeyValuePair<string, List<KeyValuePair<int, float>>> bone in mesh.BoneInfo.Weights)
                {
                    foreach (KeyValuePair<int, float> w in bone.Value)
                    {
                        skin.AddVertex(bone.Key, w.Key, w.Value);
                        if (bones[w.Key] == null)
                            bones[w.Key] = new List<string>();
                        bones[w.Key].Add(bone.Key);
                    }
                }
                skin.SetBoneMatrix(mesh.BoneInfo);
                Dictionary<string, XStream> blocks = skin.GetMeshSkinInfoBytes();

                // maxPerVertex is the longest list; maxPerFace counts distinct bones over a face's
                // vertices, so a triangle weighted by {A, B}, {B, C} and {C} gives 3.
                int maxPerVertex = 0, maxPerFace = 0;
                foreach (List<string> b in bones)
                    maxPerVertex = Math.Max(maxPerVertex, b == null ? 0 : b.Count);
                foreach (int[] face in mesh.Faces)
                {
                    HashSet<string> set = new HashSet<string>();
                    foreach (int v in face)
                        if (bones[v] != null)
                            set.UnionWith(bones[v]);
                    maxPerFace = Math.Max(maxPerFace, set.Count);
                }
                using (XStream s = new XStream())
                {
                    s.Append((ushort)maxPerVertex);
                    s.Append((ushort)maxPerFace);
                    s.Append((ushort)blocks.Count);
                    x.AddDataObject("XSkinMeshHeader", null, s.ToArray());
                }
                // Each block is disposed once its bytes have been added.
                foreach (XStream block in blocks.Values)
                {
                    x.AddDataObject("SkinWeights", null, block.ToArray());
                    ((IDisposable)block).Dispose();
                }
            }
        }

        static void AddAnimations(XFileSaveData x, FbxModel model)
        {
            using (XStream s = new XStream())
            {
                // Ticks per second come from the first animation only, rounded to an integer, and
                // every set in the file shares it.
                s.Append((int)Math.Round(model.Animations[0].TicksPerSecond));
                x.AddDataObject("AnimTicksPerSecond", null, s.ToArray());
            }
            foreach (FbxModel.FbxAnimation anim in model.Animations)
            {
                XFileSaveData set = x.AddDataObject("AnimationSet", Name(anim.Name), null);
                foreach (FbxModel.FbxChannel channel in anim.Channels)
                {
                    XFileSaveData a = set.AddDataObject("Animation", null, null);
                    // The node name goes through Name, as frame names do in AddFrame, so both get
                    // the same replacements.
                    a.AddDataReference(Name(channel.Node));
                    // An empty key list writes no AnimationKey for that type.
                    AddKeys(a, 0, channel.Rotation);
                    AddKeys(a, 1, channel.Scale);
                    AddKeys(a, 2, channel.Position);
                }
            }
        }

        /// <summary>Key types: 0 rotation (w,x,y,z, stored as the conjugate), 1 scale, 2 position.</summary>
        static void AddKeys(XFileSaveData a, int keyType, List<KeyValuePair<double, float[]>> keys)
        {
            if (keys.Count == 0)
                return;
            using (XStream s = new XStream())
            {
                s.Append(keyType);
                s.Append(keys.Count);
                foreach (KeyValuePair<double, float[]> key in keys)
                {
                    // Times are rounded with Math.Round's default half-to-even rule: 12.5 gives
                    // 12, 13.5 gives 14.
                    s.Append((int)Math.Round(key.Key));
                    s.Append(key.Value.Length);
                    if (keyType == 0)
                        s.Append(new float[] { key.Value[0], -key.Value[1], -key.Value[2], -key.Value[3] });
                    else
                        s.Append(key.Value);
                }
                a.AddDataObject("AnimationKey", null, s.ToArray());
            }
        }

        /// <summary>Names as the .x file takes them: spaces, dots and colons become '_'; none when empty.</summary>
        static string Name(string name)
        {
            return string.IsNullOrEmpty(name) ? null : XStream.ValidString(name);
        }
    }
}
