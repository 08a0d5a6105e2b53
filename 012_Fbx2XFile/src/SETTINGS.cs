/*
 * Holds the converter's options as one value type: on/off switches, a unit scale, the X file
 * output format and the input, output, animation and material file paths.
 */
using System;
using Microsoft.DirectX.Direct3D;
using Fbx;

namespace Fbx2XFile
{
    public struct SETTINGS
    {
        public bool bVerbose;
        public bool bInputFileProvided;
        public bool bOutputFileProvided;
        public bool bOverwrite;
        public bool bNotCopyTexture;
        public bool bGenTangents;
        public bool bGenBinormals;
        public bool bAnimationFileProvided;
		public bool bMaterialFileProvided;
        public bool bNoOpt;
        public bool bNotSeperate;
        public bool bZuP;
        public bool bDeleteNoSkin;
        public bool bSwapWindingOrder;
        public bool bLeftHand;
        /// <summary>
        /// No constructor sets this, so a default-built struct carries 0.0 here, just as its
        /// switches start false and its paths null.
        /// </summary>
        public double dUnitScale;
        public XFileFormat outputType;
        public String strInputFile;
        public String strOutputFile;
        public String strOutputAnimationFile;
		public String strOutputMaterialFile;
    }
}
