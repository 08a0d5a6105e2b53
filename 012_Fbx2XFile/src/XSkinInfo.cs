/*
 * Collects skin weights per bone and turns them into byte blocks. Callers add vertex index and
 * weight pairs with AddVertex, then copy link matrices with SetBoneMatrix, and finally call
 * GetMeshSkinInfoBytes for one XStream per bone, keyed by the unaltered bone name.
 */
using System;
using System.Collections.Generic;

using Microsoft.DirectX;
using FbxModel = SELRATO.FbxModel;

namespace Fbx2XFile {
    public class XSkinInfo : IDisposable 
    {
        /// <summary>
        /// Indices and Weights are parallel lists: entry k of each belongs to the same vertex.
        /// </summary>
        private class XBoneInfo
        {
            public List<int> Indices = new List<int>();
            public List<float> Weights = new List<float>();
            /// <summary>
            /// Stays identity unless SetBoneMatrix finds a link matrix under the same bone name.
            /// </summary>
            public Matrix BoneMatrix = Matrix.Identity;
        }
        private Dictionary<string, XBoneInfo> _boneInfo = new Dictionary<string, XBoneInfo>();

        /// <summary>
        /// Adding the same vertex twice for one bone stores a second pair rather than merging the
        /// two.
        /// </summary>
        public void AddVertex(string boneName, int vexindex, float vexweight)
        {
            XBoneInfo info = null;
            if (_boneInfo.ContainsKey(boneName)){
                info = _boneInfo[boneName];
            }
            else{
                info = new XBoneInfo();
                _boneInfo.Add(boneName, info);
            }
            info.Indices.Add(vexindex);
            info.Weights.Add(vexweight);
        }
        public Dictionary<string, XStream> GetMeshSkinInfoBytes()
        {
            Dictionary<string, XStream> result = new Dictionary<string, XStream>();
            XBoneInfo info;
            XStream s;
            int num;
            foreach (string key in _boneInfo.Keys)
            {
                info = _boneInfo[key];
                s = new XStream();
                // Each block holds the name with spaces, dots and colons turned to '_' plus a zero
                // byte, the count, all indices, all weights in the same order, and then the
                // matrix.
                s.Append(XStream.ValidString(key));
                num = info.Indices.Count;
                s.Append(num);
                for (int i = 0; i < num; ++i)
                {
                    s.Append(info.Indices[i]);
                }
                for (int i = 0; i < num; ++i)
                {
                    s.Append(info.Weights[i]);
                }
                s.Append(info.BoneMatrix);
                result.Add(key, s);
            }
            return result;
        }
        internal void SetBoneMatrix(FbxModel.FbxBoneInfo fbx)
        {
            XBoneInfo info;
            foreach (string key in _boneInfo.Keys)
            {
                if (fbx.LinkMatrixes.ContainsKey(key))
                {
                    info = _boneInfo[key];
                    info.BoneMatrix = fbx.LinkMatrixes[key];
                }
            }
        }
        public void Dispose()
        {
            _boneInfo.Clear();
            // Any later call on this instance dereferences the null dictionary and throws.
            _boneInfo = null;
        }
    }
}
