/*
 * These tests drive the Word add-in through a simulated Office host. Each test creates an Engine,
 * starts the add-in assembly on a document written as markup, and fires ribbon actions by control
 * id through Host.Run. The `<start/>` and `<end/>` tags in that markup mark the selection. Results
 * are checked against the document that Show returns or against the text written to Engine.Out.
 * Start and Doc wrap paragraph fragments into the input markup and the expected markup. Parallel
 * runs are switched off for the assembly, because the check on Application.OpenForms looks at
 * forms for the whole process.
 */
using System.Linq;
using System.Windows.Forms;
using OfficeHost;
using TestSupport;
using Xunit;

[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace Word2010AddIn.Tests
{
    public class WordRibbonTests
    {
        /// <summary>
        /// Every paragraph starts as Times at size 12, so any run the add-in leaves alone comes
        /// back in that font, as the third paragraph of the overwrite test does.
        /// </summary>
        private static Host Start(Engine e, string paragraphs)
        {
            return e.Start(typeof(ThisAddIn).Assembly, "word", "<word font=\"Times\" size=\"12\">" + paragraphs + "</word>");
        }

        private static string Doc(params string[] paragraphs)
        {
            // Builds the expected serialisation: a root with protection="-1", each paragraph on
            // its own line indented two spaces, and the closing tag on a new line. For example,
            // Doc("a") gives `<word protection="-1">\n  <p>a</p>\n</word>`.
            return "<word protection=\"-1\">" + string.Concat(paragraphs.Select(p => "\n  <p>" + p + "</p>")) + "\n</word>";
        }

        [Fact]
        public void Overwrite_TranslatesEachParagraphInTheTargetFontAndLeavesTheCursorAtTheStart()
        {
            using (Engine e = new Engine("Word"))
            {
                // The selection covers the first two paragraphs only, so the third stays in Times.
                // The size-20 "patient" comes back at size 12 because the size is taken from
                // "The", the paragraph's first printable character.
                Host host = Start(e, "<p><start/>The heart</p><p>The <r size=\"20\">patient</r><end/></p><p>heart</p>");
                host.Run("click", "XM7_TranslationOverwrite");
                // After the overwrite, `<end/>` is gone and `<start/>` remains in front, so the
                // selection has collapsed to its start.
                Assert.Equal(Doc(
                    "<start /><r font=\"MS Mincho\" size=\"12\">The 心臓</r>",
                    "<r font=\"MS Mincho\" size=\"12\">The 患者</r>",
                    "<r font=\"Times\" size=\"12\">heart</r>"), host.Show());
            }
        }

        [Fact]
        public void Insert_KeepsEachBlockAndAddsItsTranslationAfterALineBreak()
        {
            using (Engine e = new Engine("Word"))
            {
                // The tab stays in the original run, but the translation appended after the `<br
                // />` has a space where the tab was ("a 心臓 x").
                Host host = Start(e, "<p><start/>a heart<tab/>x</p><p>patient<end/></p>");
                host.Run("click", "XM7_TranslationInsert");
                Assert.Equal(Doc(
                    "<start /><r font=\"Times\" size=\"12\">a heart<tab />x</r><r font=\"MS Mincho\" size=\"12\"><br />a 心臓 x</r>",
                    "<r font=\"Times\" size=\"12\">patient</r><r font=\"MS Mincho\" size=\"12\"><br />患者</r>"), host.Show());
            }
        }

        [Fact]
        public void JapaneseToEnglish_AddsASpaceAndTakesTheFirstPrintableCharacterSize()
        {
            using (Engine e = new Engine("Word"))
            {
                // The leading tab in the size-8 run is not printable, so the size comes from 心臓,
                // which is 12. Picking pair 01 switches the direction, and the output shows Arial
                // with a space on each side of "heart".
                Host host = Start(e, "<p><start/><r size=\"8\"><tab/></r>心臓<end/></p>");
                host.Run("pick", "XM8_EnginePair_01");
                host.Run("click", "XM7_TranslationOverwrite");
                Assert.Equal(Doc("<start /><r font=\"Arial\" size=\"12\"> heart </r>"), host.Show());
            }
        }

        [Fact]
        public void Translation_WithNoSelectionShowsAMessage()
        {
            using (Engine e = new Engine("Word"))
            {
                // The caret sits after "heart" and there is no `<end/>`, so nothing is selected.
                // The message goes to Out as a dialog line and the document is left unchanged.
                Host host = Start(e, "<p>heart<start/></p>");
                host.Run("click", "XM7_TranslationOverwrite");
                Assert.Contains("dialog: DalleTia Medical 2015 for Word: 翻訳するテキストを選択してください。", e.Out.ToString());
                Assert.Equal(Doc("<r font=\"Times\" size=\"12\">heart</r><start />"), host.Show());
            }
        }

        [Fact]
        public void GroupedTranslation_TranslatesEachStyleRunOnItsOwn()
        {
            using (Engine e = new Engine("Word"))
            {
                // Grouping is switched on for Word before the add-in starts. The bold "failure"
                // run is handled on its own and comes out as written, while "heart" becomes 心臓,
                // all inside one run.
                Engine.Group("Word", true);
                Host host = Start(e, "<p><start/>heart <r b=\"1\">failure</r><end/></p>");
                host.Run("click", "XM7_TranslationOverwrite");
                Assert.Equal(Doc("<start /><r font=\"MS Mincho\" size=\"12\">心臓 failure</r>"), host.Show());
            }
        }

        [Fact]
        public void Cancel_StopsTheTranslation()
        {
            using (Engine e = new Engine("Word"))
            {
                // 2002 paragraphs make the walk long enough for the "Translating" form to be
                // caught and cancelled while it is open.
                Host host = Start(e, "<p><start/>heart</p>" + string.Concat(Enumerable.Repeat("<p>heart</p>", 2000)) + "<p>heart<end/></p>");
                // The text store is fetched up front so that the form predicate can read the live
                // document while the translation is still running.
                Microsoft.Office.StandIn.TextStore store = ((Microsoft.Office.Interop.Word.Application)host.Application).ActiveDocument.Store;
                // Cancel once the walk has translated its start.
                Engine.Answer(() => host.Run("click", "XM7_TranslationOverwrite"), form => ((Button)form.AcceptButton).PerformClick(), form => form.Text == "Translating" && Engine.StartsWith(store, "心臓"));
                // The closing tag is stripped from the expected text so that it works as a prefix.
                // The first paragraph was translated before the cancel.
                Assert.StartsWith(Doc("<start /><r font=\"MS Mincho\" size=\"12\">心臓</r>").Replace("\n</word>", ""), host.Show());
                // The last paragraph is still in Times, which shows the walk stopped before
                // reaching the end.
                Assert.EndsWith("<p><r font=\"Times\" size=\"12\">heart</r></p>\n</word>", host.Show());
                // No progress form is left open after the cancel.
                Assert.Empty(Application.OpenForms);
            }
        }

        private static string EngineMenus(Host host)
        {
            // Collects, in UI order, the ids of ribbon controls that start with XM7_SelectEngine,
            // joined by single spaces.
            return string.Join(" ", host.UI.Descendants().Select(c => (string)c.Attribute("id")).Where(id => id != null && id.StartsWith("XM7_SelectEngine")));
        }

        [Fact]
        public void Menus_ChooseBIOrMLByPairCount()
        {
            using (Engine e = new Engine("Word"))
            {
                // With no pairs.txt there is a single pair menu. Once three pairs are written
                // (each line is a name, a tab, then a flag), separate source and target menus
                // appear instead.
                Assert.Equal("XM7_SelectEnginePair XM7_SelectEngineStyle", EngineMenus(Start(e, "<p/>")));
                e.Write("pairs.txt", "English to Japanese\t1", "Japanese to English\t1", "English to Chinese\t1");
                Assert.Equal("XM7_SelectEngineSource XM7_SelectEngineTarget XM7_SelectEngineStyle", EngineMenus(Start(e, "<p/>")));
            }
        }

        [Fact]
        public void PairChange_RedrawsTheButtonsWhenAvailabilityTurns()
        {
            using (Engine e = new Engine("Word"))
            {
                // The second pair is flagged 0, and that is the pair picked below, so the
                // overwrite button should end up disabled.
                e.Write("pairs.txt", "English to Japanese\t1", "Japanese to English\t0");
                Host host = Start(e, "<p/>");
                host.Run("pick", "XM8_EnginePair_01");
                host.Run("state", "XM7_TranslationOverwrite");
                string printed = e.Out.ToString();
                // Only the InvalidateControl lines are kept, trimmed and joined with a trailing
                // space each. This means the three invalidations must appear back to back in this
                // order.
                Assert.Contains("InvalidateControl XM7_SelectEnginePair InvalidateControl XM7_SelectEngineStyle InvalidateControl XM7_TranslationOverwrite ",
                    string.Concat(printed.Split('\n').Where(line => line.StartsWith("InvalidateControl")).Select(line => line.Trim() + " ")));
                Assert.Contains("InvalidateControl XM7_StyleManager", printed);
                Assert.Contains("enabled: False", printed);
            }
        }

        [Fact]
        public void Choices_SavedAtShutdownComeBackAtTheNextStart()
        {
            using (Engine e = new Engine("Word"))
            {
                Host host = Start(e, "<p/>");
                host.Run("pick", "XM8_EnginePair_01");
                host.Run("menu", "XM7_SelectEngineStyle");
                host.Run("pick", "XM8_EngineStyle_01");
                host.Run("menu", "XM7_LookupDictionaryMenu");
                host.Run("pick", "XM8_LookupDictionary_01");
                // Shutdown stores the three choices. The next Start on the same Engine must read
                // them back and show them as menu labels.
                host.Shutdown();

                host = Start(e, "<p/>");
                host.Run("menu", "XM7_SelectEnginePair");
                host.Run("menu", "XM7_SelectEngineStyle");
                host.Run("menu", "XM7_LookupDictionaryMenu");
                string printed = e.Out.ToString();
                Assert.Contains("label: 日本語→英語", printed);
                Assert.Contains("label: Medical", printed);
                Assert.Contains("label: 一般辞典", printed);
            }
        }

        [Fact]
        public void Lookups_HandTheSelectedTextToTheEngine()
        {
            using (Engine e = new Engine("Word"))
            {
                Host host = Start(e, "<p><start/>heart<end/></p>");
                host.Run("click", "XM7_DictionaryViewer");
                host.Run("click", "XM7_SearchTranslation");
                host.Run("click", "XM7_EDXBrowser");
                // Each log entry is tab-separated. The dictionary lookup also carries its result,
                // and the browser entry has an empty field where the other two carry General.
                Assert.Equal(new[]
                {
                    "DoDictionaryLookup\t医学辞典\tEnglish to Japanese\tGeneral\theart\t心臓 (名) しんぞう",
                    "XM8SearchTranslator.Application\t0\tEnglish to Japanese\tGeneral\theart",
                    "XM8EDXBrowser.Application\t0\tEnglish to Japanese\t\theart",
                }, e.Log());
            }
        }

        [Fact]
        public void SendToTA_ReportsThatTheAssistantCannotStartHere()
        {
            using (Engine e = new Engine("Word"))
            {
                Host host = Start(e, "<p><start/>heart<end/></p>");
                host.Run("click", "XM7_SendToTA");
                host.Run("click", "XM7_GetFromTA");
                // Both clicks end in the failure message, and the document and selection come
                // through untouched.
                Assert.Contains("翻訳アシスタントの起動に失敗しました。", e.Out.ToString());
                Assert.Equal(Doc("<start /><r font=\"Times\" size=\"12\">heart</r><end />"), host.Show());
            }
        }

        [Fact]
        public void Setup_ShowsTheStylesAndSetsTheFontsAndGrouping()
        {
            using (Engine e = new Engine("Word"))
            {
                Host host = Start(e, "<p><start/>heart<end/></p>");
                host.Run("click", "XM7_StyleManager");
                Assert.Contains("* 一般", e.Out.ToString());
                // Every form shown while this is set gets all text boxes after the first set to
                // Meiryo and every check box ticked, then is accepted. This applies to both the
                // font dialog and the group dialog.
                host.Answer = form =>
                {
                    form.Controls.OfType<TextBox>().Skip(1).ToList().ForEach(box => box.Text = "Meiryo");
                    form.Controls.OfType<CheckBox>().ToList().ForEach(box => box.Checked = true);
                    ((Button)form.AcceptButton).PerformClick();
                };
                host.Run("click", "XM7_FontSetup");
                host.Run("click", "XM7_GroupSetup");
                // Cleared so that the translation run below is not answered by the setup handler.
                host.Answer = null;
                host.Run("click", "XM7_TranslationOverwrite");
                // The overwrite now uses the Meiryo font chosen in the font dialog.
                Assert.Equal(Doc("<start /><r font=\"Meiryo\" size=\"12\">心臓</r>"), host.Show());
                // The grouping ticked in the dialog is visible through CommonLibrary for Word.
                Assert.True(new AddinCommonLibrary.CommonLibrary().IsGroup("Word"));
            }
        }
    }
}
