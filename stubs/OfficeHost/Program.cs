// Stand-in for the Office host programs: the command line of the host runner.
using System;
using System.IO;
using System.Linq;
using System.Reflection;

namespace OfficeHost
{
    public static class Program
    {
        // OfficeHost.exe <word|powerpoint|outlook> <add-in dll> <document xml> [step ...]
        [STAThread]
        public static int Main(string[] args)
        {
            if (args.Length < 3)
            {
                Console.Error.WriteLine("usage: OfficeHost.exe <word|powerpoint|outlook> <add-in dll> <document xml> [step ...]");
                return 2;
            }
            string folder = Path.GetDirectoryName(Path.GetFullPath(args[1]));
            AppDomain.CurrentDomain.AssemblyResolve += (sender, e) =>
            {
                string path = Path.Combine(folder, new AssemblyName(e.Name).Name + ".dll");
                return File.Exists(path) ? Assembly.LoadFrom(path) : null;
            };
            Host host = Host.Start(Assembly.LoadFrom(args[1]), args[0], File.ReadAllText(args[2]));
            for (int i = 3; i < args.Length; i++)
            {
                string step = args[i];
                string id = i + 1 < args.Length && !Host.Steps.Contains(args[i + 1]) ? args[++i] : null;
                host.Out.WriteLine("> " + step + (id == null ? "" : " " + id));
                host.Run(step, id);
            }
            host.Shutdown();
            return 0;
        }
    }
}
