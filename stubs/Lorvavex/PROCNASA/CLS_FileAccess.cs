// Stand-in for the maker's framework: file helpers.
using System.IO;

namespace LORVAVEX.PROCNASA.BusinessLayer
{
    public static class CLS_FileAccess
    {
        /// <summary>Writes the bytes to the path, creating its folder when it is missing.</summary>
        public static void WriteFile(string path, byte[] data)
        {
            string folder = Path.GetDirectoryName(Path.GetFullPath(path));
            if (!string.IsNullOrEmpty(folder)) Directory.CreateDirectory(folder);
            File.WriteAllBytes(path, data);
        }
    }
}
