// Stand-in for System.IO.Ports.SerialPort off Windows, compiled into RalleRia by its project there.
// Mono's SerialPort never raises DataReceived and cannot open a pseudo-terminal, so this class
// replaces the members that ClassPoly calls and that fail under Mono: it opens the port's device
// file, reads it on a background thread and raises DataReceived when bytes arrive. The settings and
// GetPortNames stay those of the base class.
using System;
using System.Collections.Generic;
using System.IO;
using System.IO.Ports;
using System.Runtime.InteropServices;
using System.Threading;

namespace RalleRia
{
    internal class SerialPort : System.IO.Ports.SerialPort
    {
        private struct PollFd { public int fd; public short events; public short revents; }

        [DllImport("libc")] private static extern int open(string path, int flags);
        [DllImport("libc")] private static extern int close(int fd);
        [DllImport("libc")] private static extern int read(int fd, byte[] buf, IntPtr count);
        [DllImport("libc")] private static extern int write(int fd, byte[] buf, IntPtr count);
        [DllImport("libc")] private static extern int poll(ref PollFd fds, uint nfds, int timeout);

        private const int O_RDWR = 2, O_NOCTTY = 0x100, O_NONBLOCK = 0x800;   // Linux values
        private const short POLLIN = 1;

        private volatile int fd = -1;
        private Thread reader;
        private readonly List<byte> received = new List<byte>();

        public new event SerialDataReceivedEventHandler DataReceived;

        public new bool IsOpen => fd >= 0;

        public new int BytesToRead { get { lock (received) return received.Count; } }

        public new void Open()
        {
            int port = open(PortName, O_RDWR | O_NOCTTY | O_NONBLOCK);
            if (port < 0) throw new IOException("Cannot open " + PortName);
            lock (received) received.Clear();
            fd = port;
            reader = new Thread(() => Receive(port)) { IsBackground = true };
            reader.Start();
        }

        public new void Close()
        {
            int port = fd;
            if (port < 0) return;
            fd = -1;
            reader.Join();
            close(port);
        }

        public new void Write(string text)
        {
            byte[] bytes = Encoding.GetBytes(text);
            if (write(fd, bytes, (IntPtr)bytes.Length) < 0) throw new IOException("Cannot write " + PortName);
        }

        public new int Read(byte[] buffer, int offset, int count)
        {
            lock (received)
            {
                count = Math.Min(count, received.Count);
                received.CopyTo(0, buffer, offset, count);
                received.RemoveRange(0, count);
                return count;
            }
        }

        // Waits at most 50 ms at a time, so that Close ends the thread before the file is closed.
        private void Receive(int port)
        {
            var chunk = new byte[4096];
            var waitFor = new PollFd { fd = port, events = POLLIN };
            while (fd == port)
            {
                if (poll(ref waitFor, 1, 50) <= 0) continue;
                int n = read(port, chunk, (IntPtr)chunk.Length);
                if (n <= 0) { Thread.Sleep(50); continue; }
                lock (received) received.AddRange(new ArraySegment<byte>(chunk, 0, n));
                DataReceived?.Invoke(this, null);
            }
        }
    }
}
