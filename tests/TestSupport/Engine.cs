using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Threading;
using Form = System.Windows.Forms.Form;
using Application = System.Windows.Forms.Application;
using Microsoft.Win32;
using OfficeHost;

namespace TestSupport
{
    // An engine data folder of the test's own, on a copy of the engine's default data, and the
    // add-in's registry subkey, both removed at the end.
    public sealed class Engine : IDisposable
    {
        public readonly string Folder = Path.Combine(Path.GetTempPath(), "xm8-" + Guid.NewGuid().ToString("N"));
        public readonly string Subkey;
        public readonly StringWriter Out = new StringWriter();
        private readonly List<Host> fHosts = new List<Host>();

        public Engine(string subkey = null)
        {
            Subkey = subkey ?? "Test-" + Guid.NewGuid().ToString("N");
            DeleteSettings();
            Directory.CreateDirectory(Folder);
            foreach (string file in Directory.GetFiles(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "data")))
            {
                File.Copy(file, Path.Combine(Folder, Path.GetFileName(file)));
            }
            Environment.SetEnvironmentVariable("XM8_ENGINE_DATA", Folder);
        }

        public void Write(string file, params string[] rows)
        {
            File.WriteAllLines(Path.Combine(Folder, file), rows);
        }

        public string[] Log()
        {
            string path = Path.Combine(Folder, "engine.log");
            return File.Exists(path) ? File.ReadAllLines(path) : new string[0];
        }

        public static void Group(string product, bool on)
        {
            using (RegistryKey key = Registry.CurrentUser.CreateSubKey(@"Software\DalleTia_Corp\XMedicalV8\Engine"))
            {
                key.SetValue("Group_" + product, on ? 1 : 0);
            }
        }

        // Starts the add-in in the host runner; its prints go to Out. A process starts an add-in
        // once, so the add-in's Globals are cleared first, as a new process would have them.
        public Host Start(Assembly addIn, string kind, string document)
        {
            foreach (FieldInfo field in addIn.GetTypes().Where(t => t.Name == "Globals").SelectMany(t => t.GetFields(BindingFlags.Static | BindingFlags.NonPublic)))
            {
                field.SetValue(null, null);
            }
            Host host = Host.Start(addIn, kind, document, Out);
            fHosts.Add(host);
            return host;
        }

        // Whether the text starts with start yet, read while a command on another thread edits it.
        public static bool StartsWith(Microsoft.Office.StandIn.TextStore store, string start)
        {
            try
            {
                return store.Text.ToString(0, start.Length) == start;
            }
            catch (Exception)
            {
                return false;
            }
        }

        // Acts on the first open form that matches, on the form's own thread, while show runs;
        // returns the form's texts.
        public static string Answer(Action show, Action<Form> answer, Func<Form, bool> which = null)
        {
            string texts = null;
            bool done = false;
            Thread thread = new Thread(() =>
            {
                while (!done && texts == null)
                {
                    try
                    {
                        Form form = Application.OpenForms.Cast<Form>().FirstOrDefault(f => f.IsHandleCreated && (which ?? (g => g.Modal))(f));
                        form?.Invoke((Action)(() =>
                        {
                            texts = Host.Texts(form);
                            answer(form);
                        }));
                    }
                    catch (InvalidOperationException)
                    {
                        // The forms changed, or the form went away or is not shown yet: look again.
                    }
                    Thread.Sleep(1);
                }
            });
            thread.Start();
            show();
            done = true;
            thread.Join();
            return texts;
        }

        private void DeleteSettings()
        {
            Registry.CurrentUser.DeleteSubKeyTree(@"Software\DalleTia_Corp\XMedicalV8\Addin2007\" + Subkey, false);
            Registry.CurrentUser.DeleteSubKeyTree(@"Software\DalleTia_Corp\XMedicalV8\Engine", false);
        }

        public void Dispose()
        {
            fHosts.ForEach(host => host.Shutdown());
            DeleteSettings();
            Directory.Delete(Folder, true);
        }
    }
}
