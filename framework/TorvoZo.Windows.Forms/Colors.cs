using System.Drawing;

namespace TorvoZo.Drawing
{
    /// <summary>The named colours of the Torvozo applications.</summary>
    public static class Colors
    {
        public static Color Anthracite
        {
            get { return Color.FromArgb(56, 62, 66); }
        }
    }
}
