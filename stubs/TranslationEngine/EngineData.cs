// Stand-in for the translation engine's COM helpers: the engine data folder that the helper
// classes read, the log of the engine's other programs and the small forms the helpers show.
using System;
using System.Collections.Generic;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Text;
using System.Windows.Forms;
using Microsoft.Win32;

namespace TranslationEngine
{
    internal static class EngineData
    {
        // Environment variable that points the engine at another data folder.
        internal const string FolderVariable = "XM8_ENGINE_DATA";
        // The engine's own settings in the current user's registry.
        internal const string RegistryKey = @"Software\DalleTia_Corp\XMedicalV8\Engine";
        // The installer's key, read by CommonLibrary.LaunchHtmlHelp.
        private const string InstallKey = @"SOFTWARE\DalleTia_Corp\XMedicalV8";
        private static bool fRecorded;

        internal static string Folder
        {
            get
            {
                string folder = Environment.GetEnvironmentVariable(FolderVariable);
                if (string.IsNullOrEmpty(folder))
                {
                    folder = Path.Combine(Path.GetDirectoryName(typeof(EngineData).Assembly.Location), "data");
                }
                if (!fRecorded)
                {
                    fRecorded = true;
                    try
                    {
                        using (RegistryKey key = Registry.LocalMachine.CreateSubKey(InstallKey))
                        {
                            key.SetValue("InstallFolder", folder);
                        }
                    }
                    catch
                    {
                    }
                }
                return folder;
            }
        }

        // The tab-separated rows of one data file; a missing file has none.
        internal static List<string[]> Rows(string file)
        {
            string path = Path.Combine(Folder, file);
            if (!File.Exists(path))
            {
                return new List<string[]>();
            }
            return File.ReadAllLines(path, Encoding.UTF8).Where(l => l.Length > 0).Select(l => l.Split('\t')).ToList();
        }

        internal static string Source(string pair)
        {
            return pair.Substring(0, pair.IndexOf(" to "));
        }

        internal static string Target(string pair)
        {
            return pair.Substring(pair.IndexOf(" to ") + 4);
        }

        // Replaces the pair's glossary terms found in the text, longest term first.
        internal static string Translate(string pair, string text)
        {
            List<string[]> terms = Rows("glossary.txt").Where(r => r[0] == pair).OrderByDescending(r => r[1].Length).ToList();
            StringBuilder sb = new StringBuilder();
            int i = 0;
            while (i < text.Length)
            {
                string[] term = terms.FirstOrDefault(r => string.CompareOrdinal(text, i, r[1], 0, r[1].Length) == 0);
                if (term == null)
                {
                    sb.Append(text[i]);
                    i++;
                }
                else
                {
                    sb.Append(term[2]);
                    i += term[1].Length;
                }
            }
            return sb.ToString();
        }

        // One line on standard output and in engine.log for each call of the engine's programs.
        internal static void Report(params object[] fields)
        {
            string line = string.Join("\t", fields.Select(f => Convert.ToString(f).Replace("\r", "\\r").Replace("\n", "\\n")));
            Console.WriteLine(line);
            File.AppendAllText(Path.Combine(Folder, "engine.log"), line + Environment.NewLine, new UTF8Encoding(false));
        }

        internal static object Setting(string name, object defaultValue)
        {
            using (RegistryKey key = Registry.CurrentUser.CreateSubKey(RegistryKey))
            {
                return key.GetValue(name, defaultValue);
            }
        }

        internal static void SaveSetting(string name, object value)
        {
            using (RegistryKey key = Registry.CurrentUser.CreateSubKey(RegistryKey))
            {
                key.SetValue(name, value);
            }
        }

        // A form with the given controls one under another; modal forms get an OK button.
        internal static Form NewForm(string title, string buttonText, params Control[] controls)
        {
            Form form = new Form { Text = title, FormBorderStyle = FormBorderStyle.FixedDialog, StartPosition = FormStartPosition.CenterScreen };
            int y = 10;
            foreach (Control control in controls.Concat(new[] { new Button { Text = buttonText, DialogResult = DialogResult.OK } }))
            {
                control.Location = new Point(10, y);
                control.Width = 260;
                form.Controls.Add(control);
                y += control.Height + 8;
            }
            form.AcceptButton = (Button)form.Controls[form.Controls.Count - 1];
            form.ClientSize = new Size(280, y);
            return form;
        }
    }
}
