using System;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using AddinCommonLibrary;
using Microsoft.Win32;

[assembly: Xunit.CollectionBehavior(DisableTestParallelization = true)]

namespace AddinCommonLibrary.Tests
{
    // A data folder and registry subkey of the test's own, on a copy of the engine's default data.
    public sealed class Engine : IDisposable
    {
        public readonly string Folder = Path.Combine(Path.GetTempPath(), "xm8-" + Guid.NewGuid().ToString("N"));
        public readonly string Subkey = "Test-" + Guid.NewGuid().ToString("N");

        public Engine()
        {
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

        // As a ribbon starts the library.
        public CommonLibrary Start()
        {
            CommonLibrary lib = new CommonLibrary();
            lib.LoadEngineStatus(Subkey);
            lib.InitializeEngines(false);
            lib.InitializeStyles();
            lib.InitializeLookupDictionary();
            return lib;
        }

        // Runs show, answering the first modal form it opens; returns the texts of that form.
        public static string Answer(Action show, Action<Form> answer)
        {
            string texts = null;
            Timer timer = new Timer { Interval = 50 };
            timer.Tick += (sender, e) =>
            {
                Form form = Application.OpenForms.Cast<Form>().FirstOrDefault(f => f.Modal);
                if (form != null)
                {
                    timer.Stop();
                    texts = Texts(form);
                    answer(form);
                }
            };
            timer.Start();
            show();
            timer.Dispose();
            return texts;
        }

        public static string Texts(Control control)
        {
            string texts = control.Text;
            if (control is ListBox list)
            {
                texts += "|" + string.Join("|", list.Items.Cast<object>());
            }
            return texts + string.Concat(control.Controls.Cast<Control>().Select(c => "|" + Texts(c)));
        }

        public void Dispose()
        {
            Registry.CurrentUser.DeleteSubKeyTree(@"Software\DalleTia_Corp\XMedicalV8\Addin2007\" + Subkey, false);
            Registry.CurrentUser.DeleteSubKeyTree(@"Software\DalleTia_Corp\XMedicalV8\Engine", false);
            Directory.Delete(Folder, true);
        }
    }
}
