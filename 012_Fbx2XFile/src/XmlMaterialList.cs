/*
 * Writes and reads a material list as XML through XmlSerializer, with the entries placed under a
 * Materials element.
 */
using System;
using System.Collections.Generic;
using System.Xml.Serialization;

namespace Fbx2XFile
{
	[Serializable]
	public class XmlMaterialList
	{
		[XmlArray("Materials")]
		public List<XmlMaterial> materialList = new List<XmlMaterial>();
		/// <summary>
		/// Returns true whenever it returns; a failure to open or serialize comes out as an
		/// exception instead.
		/// </summary>
		public static bool Save(XmlMaterialList xml, String url)
		{
			// FileMode.Create overwrites any file already at the path.
			using (System.IO.Stream stream = System.IO.File.Open(url, System.IO.FileMode.Create))
			{
				System.Xml.Serialization.XmlSerializer xmlSerializer = new System.Xml.Serialization.XmlSerializer(typeof(XmlMaterialList));
				xmlSerializer.Serialize(stream, xml);
				stream.Flush();
			}

			return true;
		}

		public static XmlMaterialList Load(String url)
		{
			XmlMaterialList list = null;
			System.Xml.Serialization.XmlSerializer xmlSerializer = new System.Xml.Serialization.XmlSerializer(typeof(XmlMaterialList));
			// The read-only, read-shared open lets other readers keep the file open meanwhile.
			using (System.IO.Stream stream = System.IO.File.Open(url, System.IO.FileMode.Open, System.IO.FileAccess.Read, System.IO.FileShare.Read))
			{
				list = (XmlMaterialList)xmlSerializer.Deserialize(stream);
			}
			return list;
		}
	}
}
