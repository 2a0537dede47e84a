using System;
using System.IO;

namespace GBasicCS
{
    /// <summary>Levels of a trace line. Two spellings of one meaning share one value.</summary>
    public enum TraceLevel
    {
        Error = 1,
        Errors = Error,
        Severe = 2,
        ExceptionCatch = 3,
        Warnings = 4,
        Init = 5,
        Normal = 6,
        Info = 7,
        Information = Info,
        TRACE = 8,
        Trace1 = 9,
        Debug = 10,
    }

    /// <summary>The programs and engines that keep a trace file of their own.</summary>
    public enum TraceSourceEnum
    {
        GTSKPrinting,
        GTSKPhoto,
    }

    /// <summary>
    /// The trace of one source: lines "date time level text" appended to
    /// &lt;GLocalPath&gt;\Trace\&lt;source&gt;.log. Before the framework knows its paths, lines go to
    /// the error output.
    /// </summary>
    public class GTrace
    {
        private readonly string _source;
        private static readonly object _lock = new object();

        public GTrace(TraceSourceEnum source)
        {
            _source = source.ToString();
        }

        public void Print(TraceLevel level, string format, params object[] args)
        {
            string text = (args == null || args.Length == 0) ? format : string.Format(format, args);
            string line = DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss.fff") + " " + level + " " + text;
            GBasic.GGBasic gb = new GBasic.GBGlobal().GB;
            lock (_lock)
            {
                try
                {
                    if (gb.GPath == "")
                    {
                        Console.Error.WriteLine(_source + ": " + line);
                        return;
                    }
                    string dir = gb.ConcatDirectoryFile(gb.GLocalPath, "Trace");
                    Directory.CreateDirectory(dir);
                    File.AppendAllText(Path.Combine(dir, _source + ".log"), line + Environment.NewLine);
                }
                catch (IOException)
                {
                }
            }
        }
    }
}
