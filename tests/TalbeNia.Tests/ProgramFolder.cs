using System;
using System.IO;
using System.Runtime.InteropServices;

namespace TalbeNia.Tests
{
    /// <summary>
    /// Makes the test output folder the program's folder. The code finds its data under
    /// Application.StartupPath, which Mono takes from the process's first argument: under the test
    /// host that is the SDK's TestHostNetFramework folder, not this output folder where Projects\
    /// lands. The .lang files and image paths are relative to the working folder.
    /// </summary>
    internal static class ProgramFolder
    {
        public static readonly string Path = AppDomain.CurrentDomain.BaseDirectory.TrimEnd(System.IO.Path.DirectorySeparatorChar);

        [DllImport("__Internal")]
        private static extern int mono_runtime_set_main_args(int argc, string[] argv);

        public static void Enter()
        {
            Environment.CurrentDirectory = Path;
            string[] args = Environment.GetCommandLineArgs();
            args[0] = System.IO.Path.Combine(Path, "TalbeNia.Tests.dll");
            mono_runtime_set_main_args(args.Length, args);
        }
    }
}
