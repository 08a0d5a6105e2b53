namespace Elvozo.Common.Reader3ds
{
    /// <summary>
    /// Stores original file name and new resolved file name
    /// </summary>
    public class ResolvedTextureFile
    {
        /// <summary>
        /// Gets the original relative file name that was defined in the 3ds file for this texture.
        /// </summary>
        public string OriginalFileName { get; private set; }

        /// <summary>
        /// Gets or sets the absolute (recommended) file name where the image will be written.
        /// The file will fully resolve to absolute file path (in the path is defined in the 3ds file)
        /// </summary>
        public string ResolvedFileName { get; set; }

        /// <summary>
        /// Gets or sets if the texture should be skipped. If the result of ResolveImagePathDelegate is "skip", then this property is set to true.
        /// </summary>
        public bool IsTextureSkipped { get; set; }


        /// <summary>
        /// Initializes a new instance of the <see cref="ResolvedTextureFile"/> class.
        /// </summary>
        /// <param name="originalFileName">Original file name</param>
        /// <param name="recommendedFilePath">New resolved file name</param>
        public ResolvedTextureFile(string originalFileName, string recommendedFilePath)
        {
            // No argument is validated; null is stored as given.
            OriginalFileName = originalFileName;
            // Starts as the recommended path. Because it has a public setter, a resolver may
            // replace it afterwards.
            ResolvedFileName = recommendedFilePath;
            // Every texture starts as not skipped; only later resolution sets this to true.
            IsTextureSkipped = false;
        }
    }
}
