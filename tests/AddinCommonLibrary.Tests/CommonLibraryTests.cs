/*
 * Runs CommonLibrary on a data folder of each test's own, made by TestSupport.Engine: a test
 * rewrites the data files it needs or keeps the default copy, starts the library the way a ribbon
 * does, and checks the selection, the ribbon menu XML, translation and the dialogs. Tests run one
 * at a time because Engine points the process-wide XM8_ENGINE_DATA variable at its folder and
 * clears a shared registry key, and the dialog tests read Application.OpenForms.
 */
using System.Linq;
using System.Windows.Forms;
using Microsoft.Win32;
using TestSupport;
using Xunit;

[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace AddinCommonLibrary.Tests
{
    public class CommonLibraryTests
    {
        // As a ribbon starts the library.
        private static CommonLibrary Start(Engine e)
        {
            // Saved status for the test's subkey comes first, then the pairs, then styles and
            // dictionaries; the tests call InitializeStyles again after a pair change so the
            // styles follow the new pair.
            CommonLibrary lib = new CommonLibrary();
            lib.LoadEngineStatus(e.Subkey);
            lib.InitializeEngines(false);
            lib.InitializeStyles();
            lib.InitializeLookupDictionary();
            return lib;
        }

        private static string Menu(string callbacks, params string[] idsAndLabels)
        {
            // Ids and labels alternate, so each step of two makes one toggleButton;
            // Menu("EnginePair", "XM8_EnginePair_00", "日本語→英語") gives
            // getPressed="GetEnginePairToggleButtonPressed". With no ids it gives an empty menu
            // element, and the result must match the library's string character for character.
            string items = "";
            for (int i = 0; i < idsAndLabels.Length; i += 2)
            {
                items += "<toggleButton id=\"" + idsAndLabels[i] + "\" label=\"" + idsAndLabels[i + 1] + "\" getPressed=\"Get" + callbacks + "ToggleButtonPressed\" onAction=\"On" + callbacks + "ToggleButtonClicked\" />";
            }
            return "<menu xmlns=\"http://schemas.microsoft.com/office/2006/01/customui\" >" + items + "</menu>";
        }

        [Fact]
        public void InitializeEngines_WithNoPairLeavesEveryMenuEmpty()
        {
            using (Engine e = new Engine())
            {
                e.Write("pairs.txt");
                CommonLibrary lib = Start(e);
                Assert.Equal(0, lib.EnginePairCount);
                Assert.Equal("", lib.CurrentEnginePair);
                Assert.False(lib.EngineAvailable);
                Assert.Equal(Menu("EnginePair"), lib.GetEnginePairDynamicMenuString());
                Assert.Equal(Menu("EngineStyle"), lib.GetEngineStyleDynamicMenuString());
            }
        }

        [Fact]
        public void InitializeEngines_WithOnePairSelectsIt()
        {
            using (Engine e = new Engine())
            {
                // A row is the pair name and, after a tab, 1 when its engine is available; the
                // label 日本語→英語 comes from the default language names, joined by an arrow.
                e.Write("pairs.txt", "Japanese to English\t1");
                CommonLibrary lib = Start(e);
                Assert.Equal("Japanese to English", lib.CurrentEnginePair);
                Assert.Equal("English", lib.CurrentEngineTarget);
                Assert.Equal(Menu("EnginePair", "XM8_EnginePair_00", "日本語→英語"), lib.GetEnginePairDynamicMenuString());
                Assert.True(lib.GetEnginePairToggleButtonPressed("XM8_EnginePair_00"));
            }
        }

        [Fact]
        public void InitializeEngines_WithTwoPairsMovesToTheAvailableOne()
        {
            using (Engine e = new Engine())
            {
                // The first pair is marked 0, unavailable, so the selection moves to the second,
                // index 01, and the pair menu's label shows it.
                e.Write("pairs.txt", "English to Japanese\t0", "Japanese to English\t1");
                CommonLibrary lib = Start(e);
                Assert.Equal("Japanese to English", lib.CurrentEnginePair);
                Assert.Equal("日本語→英語", lib.GetSelectEnginePairMenuLabel());
                Assert.True(lib.GetEnginePairToggleButtonPressed("XM8_EnginePair_01"));
                Assert.Equal(Menu("EnginePair", "XM8_EnginePair_00", "英語→日本語", "XM8_EnginePair_01", "日本語→英語"), lib.GetEnginePairDynamicMenuString());
            }
        }

        [Fact]
        public void InitializeEngines_WithMoreThanTwoPairsSelectsTheFirstAvailableSourceAndTarget()
        {
            using (Engine e = new Engine())
            {
                // Sources are the distinct sources in row order (English, Japanese), targets
                // likewise (Japanese, English, Chinese). Source 00, English, is taken first; of
                // its pairs English to Japanese is marked 0 and English to Chinese 1, so target
                // 02, Chinese, is chosen, which is pair 02.
                e.Write("pairs.txt", "English to Japanese\t0", "Japanese to English\t1", "English to Chinese\t1");
                e.Write("languages.txt", "English\t英語", "Japanese\t日本語", "Chinese\t中国語");
                e.Write("styles.txt", "English to Chinese\tGeneral\t一般");
                CommonLibrary lib = Start(e);
                Assert.Equal("English to Chinese", lib.CurrentEnginePair);
                Assert.Equal(Menu("EngineSource", "XM8_EngineSource_00", "英語", "XM8_EngineSource_01", "日本語"), lib.GetEngineSourceDynamicMenuString());
                Assert.Equal(Menu("EngineTarget", "XM8_EngineTarget_00", "日本語", "XM8_EngineTarget_01", "英語", "XM8_EngineTarget_02", "中国語"), lib.GetEngineTargetDynamicMenuString());
                Assert.True(lib.GetEngineSourceToggleButtonPressed("XM8_EngineSource_00"));
                Assert.True(lib.GetEngineTargetToggleButtonPressed("XM8_EngineTarget_02"));
                Assert.True(lib.GetEnginePairToggleButtonPressed("XM8_EnginePair_02"));
            }
        }

        [Fact]
        public void Menus_PressAndClickPairStyleAndDictionary()
        {
            using (Engine e = new Engine())
            {
                // With nothing written, the default copy supplies two styles for the starting pair
                // and two lookup dictionaries.
                CommonLibrary lib = Start(e);
                Assert.Equal(Menu("EngineStyle", "XM8_EngineStyle_00", "一般", "XM8_EngineStyle_01", "医学"), lib.GetEngineStyleDynamicMenuString());
                Assert.Equal(Menu("LookupDictionary", "XM8_LookupDictionary_00", "医学辞典", "XM8_LookupDictionary_01", "一般辞典"), lib.GetLookupDynamicMenuString());

                // Picking pair 01 and rereading the styles moves the source to Japanese; style ids
                // map to internal names (General, Medical) while the menus show the display names.
                lib.OnEnginePairToggleButtonClicked("XM8_EnginePair_01");
                lib.InitializeStyles();
                Assert.True(lib.GetEnginePairToggleButtonPressed("XM8_EnginePair_01"));
                Assert.False(lib.GetEnginePairToggleButtonPressed("XM8_EnginePair_00"));
                Assert.Equal("Japanese", lib.CurrentEngineSource);
                Assert.Equal("General", lib.CurrentEngineStyle);

                lib.OnEngineStyleToggleButtonClicked("XM8_EngineStyle_01");
                Assert.Equal("Medical", lib.CurrentEngineStyle);
                Assert.True(lib.GetEngineStyleToggleButtonPressed("XM8_EngineStyle_01"));

                lib.OnLookupDictionaryToggleButtonClicked("XM8_LookupDictionary_01");
                Assert.Equal("一般辞典", lib.GetCurrentLookupDictionaryName());
                Assert.True(lib.GetLookupDictionaryToggleButtonPressed("XM8_LookupDictionary_01"));
            }
        }

        [Fact]
        public void SourceAndTargetChanges_FindAPairOrLeaveItUnavailable()
        {
            using (Engine e = new Engine())
            {
                e.Write("pairs.txt", "English to Japanese\t1", "Japanese to English\t1", "English to Chinese\t1");
                e.Write("styles.txt", "English to Japanese\tGeneral\t一般", "English to Chinese\tGeneral\t一般");
                CommonLibrary lib = Start(e);

                // Target 02 is Chinese; with source English that gives English to Chinese, pair
                // 02, which has a General style.
                lib.OnEngineTargetToggleButtonClicked("XM8_EngineTarget_02");
                Assert.Equal("English to Chinese", lib.CurrentEnginePair);
                Assert.True(lib.GetEnginePairToggleButtonPressed("XM8_EnginePair_02"));
                Assert.True(lib.EngineAvailable);
                Assert.Equal("General", lib.CurrentEngineStyle);

                // Japanese to Chinese has no row in pairs.txt, so the pair name is still built but
                // unavailable, and selecting source 1 by index leaves no pair index, -1.
                lib.OnEngineSourceToggleButtonClicked("XM8_EngineSource_01");
                Assert.Equal("Japanese to Chinese", lib.CurrentEnginePair);
                Assert.False(lib.EngineAvailable);

                lib.SetEngineSourceIndex(1);
                Assert.Equal(-1, lib.SelectedEnginePair);
            }
        }

        [Fact]
        public void SyncTranslate_UsesTheLongestGlossaryTermAndTakesEmptyOrNullAsEmpty()
        {
            using (Engine e = new Engine())
            {
                CommonLibrary lib = Start(e);
                // The default glossary has both heart and heart failure; the longer term wins
                // where both match.
                Assert.Equal("The 心不全 患者 has a 心臓.", lib.SyncTranslate("The heart failure patient has a heart."));
                Assert.Equal("", lib.SyncTranslate(""));
                Assert.Equal("", lib.SyncTranslate(null));
                // pos gives six A's to "heart " and seven B's to "failure", 13 in all; the stub
                // translates each run alone, so heart failure is never seen whole and only heart
                // becomes 心臓.
                Assert.Equal("心臓 failure", lib.SyncTranslateWithPos("Word", "heart failure", "AAAAAABBBBBBB"));
            }
        }

        [Fact]
        public void CancelDialog_ShowsThePairAndReportsTheCancel()
        {
            using (Engine e = new Engine())
            {
                CommonLibrary lib = Start(e);
                // The stub returns only once the dialog is shown, so exactly one form is open; its
                // label holds the default pair.
                Assert.True(lib.ShowCancelDialog());
                Form dialog = Application.OpenForms.Cast<Form>().Single();
                Assert.Contains("英語→日本語", OfficeHost.Host.Texts(dialog));
                Assert.False(lib.IsCancel());
                Assert.False(lib.IsTranslationOK());

                // The stub runs the dialog on its own thread, so the click goes through Invoke;
                // the click handler sets the value IsCancel reads.
                dialog.Invoke((System.Action)((Button)dialog.AcceptButton).PerformClick);
                Assert.True(lib.IsCancel());
                Assert.True(lib.HideCancelDialog());
                Assert.Empty(Application.OpenForms);
                Assert.True(lib.IsTranslationOK());
            }
        }

        [Fact]
        public void LaunchHtmlHelp_NeedsTheInstallFolder()
        {
            using (Engine e = new Engine())
            using (RegistryKey key = Registry.LocalMachine.CreateSubKey(@"SOFTWARE\DalleTia_Corp\XMedicalV8"))
            {
                CommonLibrary lib = Start(e);
                key.SetValue("InstallFolder", e.Folder);
                // Help launches only while the InstallFolder value is set under the machine key;
                // the same call fails once it is deleted.
                Assert.True(lib.LaunchHtmlHelp(@"\help.chm", "index.htm"));
                key.DeleteValue("InstallFolder");
                Assert.False(lib.LaunchHtmlHelp(@"\help.chm", "index.htm"));
            }
        }

        [Fact]
        public void FontSetup_SetsTheSharedFonts()
        {
            using (Engine e = new Engine())
            {
                CommonLibrary lib = Start(e);
                // Answer runs the modal font dialog on this thread while its watcher fills the two
                // boxes, source then target, the order the stub adds them.
                Engine.Answer(() => lib.LaunchFontSetup(), form =>
                {
                    TextBox[] boxes = form.Controls.OfType<TextBox>().ToArray();
                    boxes[0].Text = "Times";
                    boxes[1].Text = "Meiryo";
                    ((Button)form.AcceptButton).PerformClick();
                });
                Assert.True(lib.GetSharedFontName(out string source, out string target));
                Assert.Equal("Times", source);
                Assert.Equal("Meiryo", target);
            }
        }

        [Fact]
        public void GroupSetup_TurnsGroupingOnForTheProductOnly()
        {
            using (Engine e = new Engine())
            {
                CommonLibrary lib = Start(e);
                // Engine cleared the settings key, so grouping starts off; the stub keeps it as
                // Group_ plus the product, so Word's setting leaves PowerPoint off.
                Assert.False(lib.IsGroup("Word"));
                Engine.Answer(() => lib.LaunchGroupSetup("Word"), form =>
                {
                    form.Controls.OfType<CheckBox>().Single().Checked = true;
                    ((Button)form.AcceptButton).PerformClick();
                });
                Assert.True(lib.IsGroup("Word"));
                Assert.False(lib.IsGroup("PowerPoint"));
            }
        }

        [Fact]
        public void GetFromTA_WithNothingSentGivesAnEmptyText()
        {
            using (Engine e = new Engine())
            {
                // A fresh engine has been handed no text, yet the call succeeds with an empty one.
                Assert.True(Start(e).GetFromTA(out string text));
                Assert.Equal("", text);
            }
        }
    }
}
