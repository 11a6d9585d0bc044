using System.IO;

namespace CommonHelper.Helper
{
    /// <summary>File name helpers.</summary>
    public static class Files
    {
        /// <summary>The folder part of a path; empty for no path.</summary>
        public static string GetDirectoryFromPath(string path)
        {
            return string.IsNullOrEmpty(path) ? string.Empty : Path.GetDirectoryName(path);
        }

        /// <summary>The name with every character that a file name may not hold replaced by '_'.</summary>
        public static string GetSafePath(string fileName)
        {
            foreach (char c in Path.GetInvalidFileNameChars())
                fileName = fileName.Replace(c, '_');
            return fileName.Replace('/', '_').Replace('\\', '_').Replace(':', '_');
        }
    }
}
