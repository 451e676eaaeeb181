// Stand-in for the translation engine's COM helper LVXHELPERLib.XlateHelper: language pairs,
// styles, glossary translation and the launches of the engine's other programs.
using System;
using System.Linq;
using System.Windows.Forms;
using TranslationEngine;

namespace LVXHELPERLib
{
    /// <summary>
    /// Answers the helper calls from rows of the engine data files, read through EngineData:
    /// pairs.txt gives each pair and, in its second column, a 1 when that engine is available;
    /// languages.txt and styles.txt give display names; fonts.txt gives default fonts.
    /// SetEnginePairAndPrefs keeps the pair that later SyncTranslate and SyncTranslateWithPOS calls
    /// translate with. The launches only report their arguments, and the font dialog saves its
    /// choices as EngineData settings.
    /// </summary>
    public class XlateHelper
    {
        private string fPair = "";
        private string fStyle = "";

        public string[] GetAllLanguagePairs(Enum allowCross)
        {
            return EngineData.Rows("pairs.txt").Select(r => r[0]).ToArray();
        }

        public string[] GetAllSourceLanguages(Enum allowCross)
        {
            return GetAllLanguagePairs(allowCross).Select(EngineData.Source).Distinct().ToArray();
        }

        public string[] GetAllTargetLanguages(Enum allowCross)
        {
            return GetAllLanguagePairs(allowCross).Select(EngineData.Target).Distinct().ToArray();
        }

        public int IsEngineAvailable(string pair)
        {
            return EngineData.Rows("pairs.txt").Any(r => r[0] == pair && r.Length > 1 && r[1] == "1") ? 1 : 0;
        }

        public string GetUILanguageName(string language, Enum type, Enum shortcut)
        {
            string[] row = EngineData.Rows("languages.txt").FirstOrDefault(r => r[0] == language);
            return row == null ? language : row[1];
        }

        public string GetUILanguagePair(string pair, Enum shortcut)
        {
            return GetUILanguageName(EngineData.Source(pair), null, shortcut) + "→" + GetUILanguageName(EngineData.Target(pair), null, shortcut);
        }

        public string[] GetPrefsNames(string pair)
        {
            return EngineData.Rows("styles.txt").Where(r => r[0] == pair).Select(r => r[1]).ToArray();
        }

        public string[] GetUIPrefsNames2(string pair, object names)
        {
            return ((Array)names).Cast<string>().Select(n => EngineData.Rows("styles.txt").Where(r => r[0] == pair && r[1] == n).Select(r => r[2]).DefaultIfEmpty(n).First()).ToArray();
        }

        public void SetEnginePairAndPrefs(string pair, string style)
        {
            fPair = pair;
            fStyle = style;
        }

        public string SyncTranslate(string text)
        {
            return EngineData.Translate(fPair, text);
        }

        // pos holds one style code per character; each run of equal codes is translated alone.
        public string SyncTranslateWithPOS(string product, string text, string pos)
        {
            string result = "";
            int start = 0;
            for (int i = 1; i <= text.Length; i++)
            {
                if (i == text.Length || i >= pos.Length || pos[i] != pos[start])
                {
                    result += EngineData.Translate(fPair, text.Substring(start, i - start));
                    start = i;
                }
            }
            return result;
        }

        public void TranslateAssistantWithPOS(object assistant, string pair, string style, string product, string text, string pos)
        {
            EngineData.Report("TranslateAssistantWithPOS", product, pair, style, text, pos);
        }

        public void LaunchKoryaApplet(string progId, int mode, string text, string pair)
        {
            EngineData.Report(progId, mode, pair, "", text);
        }

        public void LaunchKoryaAppletEx(string progId, int mode, string text, string pair, string style)
        {
            EngineData.Report(progId, mode, pair, style, text);
        }

        public void ShowTranslationStyleManager(int parent, int flags, string pair, string style)
        {
            ListBox list = new ListBox { Height = 100 };
            foreach (string[] row in EngineData.Rows("styles.txt").Where(r => r[0] == pair))
            {
                list.Items.Add((row[1] == style ? "* " : "  ") + row[2]);
            }
            using (Form form = EngineData.NewForm("Translation Style Manager - " + pair, "OK", list))
            {
                form.ShowDialog();
            }
        }

        public void EditProductPreferences()
        {
            TextBox source = new TextBox { Text = (string)EngineData.Setting("SourceFont", "") };
            TextBox target = new TextBox { Text = (string)EngineData.Setting("TargetFont", "") };
            using (Form form = EngineData.NewForm("Font Setup", "OK", new Label { Text = "Source font" }, source, new Label { Text = "Target font" }, target))
            {
                if (form.ShowDialog() == DialogResult.OK)
                {
                    EngineData.SaveSetting("SourceFont", source.Text);
                    EngineData.SaveSetting("TargetFont", target.Text);
                }
            }
        }

        public int IsGroup(string product)
        {
            return Convert.ToInt32(EngineData.Setting("Group_" + product, 0));
        }

        // The fonts set in EditProductPreferences win over the pair's fonts in the data folder.
        public void GetDefaultFontName(string pair, out string source, out string target)
        {
            string[] row = EngineData.Rows("fonts.txt").FirstOrDefault(r => r[0] == pair) ?? new[] { pair, "", "" };
            source = (string)EngineData.Setting("SourceFont", "");
            target = (string)EngineData.Setting("TargetFont", "");
            source = source.Length > 0 ? source : row[1];
            target = target.Length > 0 ? target : row[2];
        }
    }
}
