using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using System.Threading;

namespace RalleRia.Tests
{
    /// <summary>Runs stubs/filter_device.py for the tests of one class and keeps what it prints.</summary>
    public sealed class StandInDevice : IDisposable
    {
        public static readonly string Stubs = FindStubs();
        public static readonly string Table = Path.Combine(Stubs, "filter_table.dat");
        private readonly Process process;
        private readonly List<string> lines = new List<string>();

        public StandInDevice()
        {
            process = Process.Start(new ProcessStartInfo("python3", Path.Combine(Stubs, "filter_device.py"))
            {
                UseShellExecute = false,
                RedirectStandardOutput = true,
            });
            // Background thread, so a blocked ReadLine cannot keep the test host alive. Lines are
            // added under the same lock that Clear and Printed take.
            new Thread(() =>
            {
                for (string line; (line = process.StandardOutput.ReadLine()) != null;)
                    lock (lines) lines.Add(line);
            }) { IsBackground = true }.Start();
            // Fails construction when the device has not announced its port within about 2 s.
            if (!Printed("ready /dev/ttyUSB0"))
                throw new InvalidOperationException("The stand-in device did not start.");
        }

        public void Clear()
        {
            lock (lines) lines.Clear();
        }

        /// <summary>Whether the device has read this frame, waiting a moment for its output.</summary>
        public bool Received(string frame) => Printed("> " + frame);

        private bool Printed(string line)
        {
            // Up to 40 checks 50 ms apart, about 2 s in all, because frames arrive asynchronously
            // after the call that sent them.
            for (int i = 0; i < 40; i++, Thread.Sleep(50))
                lock (lines) if (lines.Contains(line)) return true;
            return false;
        }

        public void Dispose()
        {
            // Sends the default signal through the kill command, then waits for the Python process
            // to exit.
            Process.Start("kill", process.Id.ToString()).WaitForExit();
            process.WaitForExit();
        }

        private static string FindStubs()
        {
            var dir = new DirectoryInfo(AppDomain.CurrentDomain.BaseDirectory);
            while (!Directory.Exists(Path.Combine(dir.FullName, "stubs"))) dir = dir.Parent;
            return Path.Combine(dir.FullName, "stubs");
        }
    }
}
