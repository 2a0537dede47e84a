/*
 * Appends timestamped trace lines to a single log file under G7ROOT, and one lock serializes the
 * writes. The method-call setting is read once, when the type is initialized, from CashDesk.xml.
 * TraceMethodEntered and TraceMethodLeft write whatever the setting, leaving the check of
 * UseMethodCallTracking to their callers.
 */
using System;
using System.IO;
using System.Reflection;
using System.Xml.Linq;

namespace Torvozo.Helpers
{
    /// <summary>
    /// The trace of the Torvozo applications: lines "date time text" appended to
    /// &lt;G7ROOT&gt;/Local/Trace/Torvozo.log. Exceptions are always written; the entry and exit of
    /// methods only when the cash desk's trace level (Trace TraceLevel of
    /// Local/LocalIni/CashDesk.xml) is MethodCalls when the program starts.
    /// </summary>
    public static class TraceHelper
    {
        private static readonly object _lock = new object();
        /// <summary>
        /// Read once when the type is initialized, so a later change to CashDesk.xml takes effect
        /// only after the process restarts.
        /// </summary>
        private static readonly bool _useMethodCallTracking = ReadMethodCallTracking();

        private static string Root
        {
            get { return Environment.GetEnvironmentVariable("G7ROOT") ?? string.Empty; }
        }

        /// <summary>The file of the trace.</summary>
        public static string TraceFileName
        {
            get { return Path.Combine(Path.Combine(Path.Combine(Root, "Local"), "Trace"), "Torvozo.log"); }
        }

        public static bool UseMethodCallTracking
        {
            get { return _useMethodCallTracking; }
        }

        private static bool ReadMethodCallTracking()
        {
            string settings = Path.Combine(Path.Combine(Path.Combine(Root, "Local"), "LocalIni"), "CashDesk.xml");
            try
            {
                XElement trace = File.Exists(settings) ? XElement.Load(settings).Element("Trace") : null;
                // Only the exact, case-sensitive value MethodCalls turns tracking on; a missing
                // file, Trace element or attribute gives false.
                return trace != null && (string)trace.Attribute("TraceLevel") == "MethodCalls";
            }
            catch (IOException)
            {
                return false;
            }
        }

        public static void TraceMethodEntered(MethodBase method)
        {
            TraceMethodEntered(method, null);
        }

        public static void TraceMethodEntered(MethodBase method, string info)
        {
            // Lines read "> Type.Method info"; an empty info adds nothing, not even the space.
            Write("> " + method.DeclaringType.Name + "." + method.Name + (string.IsNullOrEmpty(info) ? string.Empty : " " + info));
        }

        public static void TraceMethodLeft(MethodBase method)
        {
            TraceMethodLeft(method, null);
        }

        public static void TraceMethodLeft(MethodBase method, string info)
        {
            // "<" marks the exit, in the same layout as the entry line.
            Write("< " + method.DeclaringType.Name + "." + method.Name + (string.IsNullOrEmpty(info) ? string.Empty : " " + info));
        }

        public static void WriteException(Exception exception)
        {
            // The exception's ToString is written, so its type, message, inner exceptions and
            // stack trace all go into the log.
            Write("! " + exception);
        }

        private static void Write(string text)
        {
            // The lock keeps lines from different threads of this process whole and in order. An
            // IOException drops the line instead of reaching the caller.
            lock (_lock)
            {
                try
                {
                    Directory.CreateDirectory(Path.GetDirectoryName(TraceFileName));
                    // Uses local time to the millisecond, so lines sort by time only within one
                    // time zone setting.
                    File.AppendAllText(TraceFileName, DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss.fff") + " " + text + Environment.NewLine);
                }
                catch (IOException)
                {
                }
            }
        }
    }

    public static class EnumHelper
    {
        public static bool EnumTryParse<T>(string value, out T result) where T : struct
        {
            // Delegates to Enum.TryParse, which is case-sensitive; a numeric string parses even
            // when no member has that value.
            return Enum.TryParse(value, out result);
        }
    }
}
