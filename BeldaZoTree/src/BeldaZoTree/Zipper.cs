using System.IO;
using System.IO.Compression;
using System.Text;

namespace BeldaZoTree
{
    /// <summary>
    /// GZip compression of the settings XML kept in the cloud.
    /// </summary>
    public static class Zipper
    {
        public static string UnzipStr(byte[] input)
        {
            using (GZipStream gzip = new GZipStream(new MemoryStream(input), CompressionMode.Decompress))
            using (StreamReader reader = new StreamReader(gzip, Encoding.UTF8))
            {
                return reader.ReadToEnd();
            }
        }

        public static bool ZipStr(string str, ref MemoryStream output)
        {
            byte[] bytes = Encoding.UTF8.GetBytes(str);
            using (GZipStream gzip = new GZipStream(output, CompressionMode.Compress, true))
            {
                gzip.Write(bytes, 0, bytes.Length);
            }
            return true;
        }
    }
}
