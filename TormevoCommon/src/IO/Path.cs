namespace Tormevo.Common.IO
{
    /// <summary>
    /// The parts of a file path that the screens read (file name, extension), as System.IO.Path
    /// gives them.
    /// </summary>
    public static class Path
    {
        /// <summary>The file name and extension of the path.</summary>
        public static string GetFileName(string path) => System.IO.Path.GetFileName(path);

        /// <summary>The extension of the path, with its dot; empty when it has none.</summary>
        public static string GetExtension(string path) => System.IO.Path.GetExtension(path);
    }
}
