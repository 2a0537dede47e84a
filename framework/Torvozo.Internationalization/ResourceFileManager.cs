using System;

namespace Torvozo.Internationalization
{
    /// <summary>
    /// The process's one keeper of localisation resources, created on first use. Programs
    /// dispose it at exit; the next use starts a fresh instance.
    /// </summary>
    public sealed class ResourceFileManager : IDisposable
    {
        private static ResourceFileManager _instance;

        private ResourceFileManager()
        {
        }

        public static ResourceFileManager MyInstance
        {
            get { return _instance ?? (_instance = new ResourceFileManager()); }
        }

        public void Dispose()
        {
            if (_instance == this)
                _instance = null;
        }
    }
}
