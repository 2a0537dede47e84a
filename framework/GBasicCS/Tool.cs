using System.Drawing;
using System.IO;

namespace GBasicCS
{
    /// <summary>Helpers for the printer drivers.</summary>
    public static class Tool
    {
        /// <summary>Loads a picture file into memory, so that the file is not kept open.</summary>
        public static Bitmap BitmapFromFile(string path)
        {
            using (MemoryStream ms = new MemoryStream(File.ReadAllBytes(path)))
            using (Image image = Image.FromStream(ms))
                return new Bitmap(image);
        }
    }
}
