using System.Drawing;
using System.IO;

namespace TorvoZo.Resources.CashDeskServices
{
    /// <summary>The icons of this library by logical name (TorvoZo.Resources.CashDeskServices.Actions.Name).</summary>
    public class ResourceAccessor
    {
        private static readonly ResourceAccessor _myInstance = new ResourceAccessorNew();

        public static ResourceAccessor MyInstance
        {
            get { return _myInstance; }
        }

        /// <summary>The icon of that name, or null when the library has none.</summary>
        public Icon GetIcon(string name)
        {
            using (Stream stream = typeof(ResourceAccessor).Assembly.GetManifestResourceStream(name))
                return stream == null ? null : new Icon(stream);
        }

        /// <summary>The icon of that name drawn at the given size, or null.</summary>
        public Image GetBitmap(string name, int width, int height)
        {
            using (Icon icon = GetIcon(name))
                return icon == null ? null : new Bitmap(icon.ToBitmap(), width, height);
        }
    }

    public class ResourceAccessorNew : ResourceAccessor
    {
    }
}
