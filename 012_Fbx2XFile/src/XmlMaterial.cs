using System;

namespace Fbx2XFile
{
	/// <summary>
	/// One material as the converter writes it into the .x file: the face color (RGBA), the specular
	/// power, the specular and emissive colors (RGB) and the texture file name.
	/// </summary>
	[Serializable]
	public class XmlMaterial
	{
		public String Name;
		public float[] Diffuse;
		public float Power;
		public float[] Specular;
		public float[] Emissive;
		public String Texture;
	}
}
