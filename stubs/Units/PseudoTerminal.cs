// Stand-in for the RS-485 line to the air-conditioning units: a pseudo-terminal in raw mode,
// made through libc. The program opens the slave side (or a link to it that
// SerialPort.GetPortNames lists); the stand-in reads and writes the master side.
using System;
using System.Runtime.InteropServices;
using System.Text;

namespace TalbeNia.Units
{
    internal sealed class PseudoTerminal : IDisposable
    {
        private const int O_RDWR = 2;
        private const int O_NOCTTY = 0x100;
        private const int TCSANOW = 0;
        private const short POLLIN = 0x1;
        private const short POLLOUT = 0x4;
        private const short POLLHUP = 0x10;

        [StructLayout(LayoutKind.Sequential)]
        private struct PollFd
        {
            public int fd;
            public short events;
            public short revents;
        }

        [DllImport("libc", SetLastError = true)] private static extern int posix_openpt(int flags);
        [DllImport("libc", SetLastError = true)] private static extern int grantpt(int fd);
        [DllImport("libc", SetLastError = true)] private static extern int unlockpt(int fd);
        [DllImport("libc", SetLastError = true)] private static extern IntPtr ptsname(int fd);
        [DllImport("libc", SetLastError = true)] private static extern int open(string path, int flags);
        [DllImport("libc", SetLastError = true)] private static extern int close(int fd);
        [DllImport("libc", SetLastError = true)] private static extern int tcgetattr(int fd, byte[] termios);
        [DllImport("libc", SetLastError = true)] private static extern void cfmakeraw(byte[] termios);
        [DllImport("libc", SetLastError = true)] private static extern int tcsetattr(int fd, int action, byte[] termios);
        [DllImport("libc", SetLastError = true)] private static extern IntPtr read(int fd, byte[] buffer, IntPtr count);
        [DllImport("libc", SetLastError = true)] private static extern IntPtr write(int fd, byte[] buffer, IntPtr count);
        [DllImport("libc", SetLastError = true)] private static extern int poll([In, Out] PollFd[] fds, uint count, int timeout);
        [DllImport("libc", SetLastError = true)] private static extern int symlink(string target, string path);
        [DllImport("libc", SetLastError = true)] private static extern int unlink(string path);
        [DllImport("libc", SetLastError = true)] private static extern IntPtr readlink(string path, byte[] buffer, IntPtr size);

        private int _master;
        private string _link;

        /// <summary>
        /// Opens the master, unlocks the slave and puts the line in raw mode, so bytes pass
        /// unchanged. The slave is opened once and closed again: until the program opens it, the
        /// master reports a hang-up and nothing is sent.
        /// </summary>
        public PseudoTerminal()
        {
            _master = posix_openpt(O_RDWR | O_NOCTTY);
            if (_master < 0 || grantpt(_master) != 0 || unlockpt(_master) != 0)
            {
                throw new InvalidOperationException("posix_openpt failed, errno " + Marshal.GetLastWin32Error());
            }
            SlaveName = Marshal.PtrToStringAnsi(ptsname(_master));

            int slave = open(SlaveName, O_RDWR | O_NOCTTY);
            if (slave < 0)
            {
                throw new InvalidOperationException("cannot open " + SlaveName + ", errno " + Marshal.GetLastWin32Error());
            }
            byte[] termios = new byte[256];
            tcgetattr(slave, termios);
            cfmakeraw(termios);
            tcsetattr(slave, TCSANOW, termios);
            close(slave);
        }

        /// <summary>The slave device, e.g. /dev/pts/3.</summary>
        public string SlaveName { get; private set; }

        /// <summary>
        /// Makes path a symbolic link to the slave. An old link there is replaced; anything else
        /// there is left alone and the link is not made.
        /// </summary>
        public bool Link(string path)
        {
            if (Target(path) != null)
            {
                unlink(path);
            }
            if (symlink(SlaveName, path) != 0)
            {
                return false;
            }
            _link = path;
            return true;
        }

        private static string Target(string link)
        {
            byte[] buffer = new byte[1024];
            long length = readlink(link, buffer, (IntPtr)buffer.Length).ToInt64();
            return length < 0 ? null : Encoding.ASCII.GetString(buffer, 0, (int)length);
        }

        /// <summary>
        /// Waits up to timeout ms for bytes from the program. Connected tells whether the program
        /// has the slave open.
        /// </summary>
        public bool Poll(int timeout, out bool connected)
        {
            PollFd[] fds = { new PollFd { fd = _master, events = POLLIN } };
            int count = poll(fds, 1, timeout);
            connected = count <= 0 || (fds[0].revents & POLLHUP) == 0;
            return connected && count > 0 && (fds[0].revents & POLLIN) != 0;
        }

        public int Read(byte[] buffer)
        {
            return (int)read(_master, buffer, (IntPtr)buffer.Length).ToInt64();
        }

        /// <summary>
        /// Writes one frame unless the program has the slave closed or is not reading (the line
        /// buffer is full); then the frame is lost, as on a bus nobody listens to.
        /// </summary>
        public bool Write(byte[] frame)
        {
            PollFd[] fds = { new PollFd { fd = _master, events = POLLOUT } };
            if (poll(fds, 1, 0) <= 0 || (fds[0].revents & POLLHUP) != 0 || (fds[0].revents & POLLOUT) == 0)
            {
                return false;
            }
            return write(_master, frame, (IntPtr)frame.Length).ToInt64() == frame.Length;
        }

        public void Dispose()
        {
            // The link is removed only while it still leads here; a later stand-in may own it.
            if (_link != null && Target(_link) == SlaveName)
            {
                unlink(_link);
                _link = null;
            }
            if (_master >= 0)
            {
                close(_master);
                _master = -1;
            }
        }
    }
}
