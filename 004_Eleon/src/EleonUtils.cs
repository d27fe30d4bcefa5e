using System.Diagnostics;

namespace Eleon
{
    // Logging facade used by the PDA and binary helpers.
    public static class EleonUtils
    {
        public static void LogWarning(string msg)
        {
            Trace.TraceWarning(msg);
        }

        public static void LogError(string msg)
        {
            Trace.TraceError(msg);
        }
    }
}
