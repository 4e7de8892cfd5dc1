/*
 * A single append-mode writer is shared and guarded by one lock. StartLog opens it and StopLog
 * closes it. Writes made outside that window are dropped without error.
 */
using System;
using System.IO;
using MainService;

namespace FTPShadowWindowsService {
    // Writes the service's events to FTPShadowWindowsService.log beside the exe, one line a call,
    // in the console host's line format.
    public static class Module_LogFile {
        private static StreamWriter writer;
        private static readonly object lockObject = new object();

        public static void StartLog() {
            string path = Path.Combine(Path.GetDirectoryName(typeof(Module_LogFile).Assembly.Location), "FTPShadowWindowsService.log");
            lock (lockObject) {
                writer = new StreamWriter(path, true);
                // AutoFlush pushes each line to disk right away, so lines written before a crash
                // are kept.
                writer.AutoFlush = true;
            }
        }

        public static void StopLog() {
            lock (lockObject) {
                if (writer != null) writer.Close();
                writer = null;
            }
        }

        public static void LogRaised(DateTime Time, Module_Event.EventClassEnum EventClass, string Data, Guid LinkID) {
            // The "N" format writes the LinkID as 32 hex digits without hyphens.
            LogRaised(Time, "Event:" + EventClass.ToString() + "; Data:" + Data + "; LinkID:" + LinkID.ToString("N"));
        }

        public static void LogRaised(DateTime Time, string Text) {
            lock (lockObject) {
                // The timestamp is 14 digits, from year to seconds, with no separators.
                if (writer != null) writer.WriteLine(Time.ToString("yyyyMMddHHmmss") + " " + Text);
            }
        }
    }
}
