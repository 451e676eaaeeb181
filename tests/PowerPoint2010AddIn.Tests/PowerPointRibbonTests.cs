/*
 * Runs the PowerPoint add-in in the OfficeHost runner on presentations written as XML: slides with
 * shapes, selected marks, <start/> and <end/> for a text selection, and a view. Tests run ribbon
 * commands by id (click, pick, menu, state), then compare the printed presentation, the dialog
 * lines in Out or the engine log. Translated text lands in a run with the target font, and heart
 * and patient map to 心臓 and 患者 through the default data. Engine("PowerPoint") clears that settings
 * subkey before and after each test.
 */
using System.Linq;
using System.Windows.Forms;
using OfficeHost;
using TestSupport;
using Xunit;

[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace PowerPoint2010AddIn.Tests
{
    public class PowerPointRibbonTests
    {
        private static Host Start(Engine e, string slides, string view = "normal")
        {
            // Normal view is where shape selections are translated; notes and sorter change what a
            // click translates, as the tests below show.
            return e.Start(typeof(ThisAddIn).Assembly, "powerpoint", "<powerpoint view=\"" + view + "\">" + slides + "</powerpoint>");
        }

        // The shapes of the first slide as show prints them, a line each.
        private static string[] Shapes(Host host)
        {
            // Skip(2) drops the lines before the first slide's shapes, and the closing slide tag,
            // indented two spaces, ends the list.
            return host.Show().Split('\n').Skip(2).TakeWhile(line => line != "  </slide>").Select(line => line.Trim()).ToArray();
        }

        /// <summary>
        /// MS Mincho is the default target font from the data folder, replaced once a font is set
        /// up, as in the Setup test.
        /// </summary>
        private const string Translated = "<r font=\"MS Mincho\">";

        [Fact]
        public void Overwrite_TranslatesEveryKindOfSelectedShape()
        {
            using (Engine e = new Engine("PowerPoint"))
            {
                // Every selected shape with text is translated; the picture has no text and the
                // empty cell stays empty; the group's members are translated though only the group
                // is selected; the last textbox is not selected and keeps its source.
                Host host = Start(e, "<slide>"
                    + "<textbox selected=\"1\">heart</textbox><autoshape selected=\"1\">patient</autoshape><comment selected=\"1\">heart</comment>"
                    + "<placeholder selected=\"1\">heart</placeholder><picture selected=\"1\"/>"
                    + "<table selected=\"1\"><row><cell>heart</cell><cell/></row></table>"
                    + "<group selected=\"1\"><textbox>patient</textbox><picture/></group><textbox>heart</textbox></slide>");
                host.Run("click", "XM8_TranslationOverwrite");
                Assert.Equal(new[]
                {
                    "<textbox><p>" + Translated + "心臓</r></p></textbox>",
                    "<autoshape><p>" + Translated + "患者</r></p></autoshape>",
                    "<comment><p>" + Translated + "心臓</r></p></comment>",
                    "<placeholder><p>" + Translated + "心臓</r></p></placeholder>",
                    "<picture />",
                    "<table><row><cell><p>" + Translated + "心臓</r></p></cell><cell /></row></table>",
                    "<group><textbox><p>" + Translated + "患者</r></p></textbox><picture /></group>",
                    "<textbox><p>heart</p></textbox>",
                }, Shapes(host));
            }
        }

        [Fact]
        public void NotesPageView_LeavesPlaceholdersAlone()
        {
            using (Engine e = new Engine("PowerPoint"))
            {
                // In notes view the selected placeholder is left alone while the textbox beside it
                // is translated.
                Host host = Start(e, "<slide><placeholder selected=\"1\">heart</placeholder><textbox selected=\"1\">heart</textbox></slide>", "notes");
                host.Run("click", "XM8_TranslationOverwrite");
                Assert.Equal(new[] { "<placeholder><p>heart</p></placeholder>", "<textbox><p>" + Translated + "心臓</r></p></textbox>" }, Shapes(host));
            }
        }

        [Fact]
        public void Slides_TranslateTheShapesOfEachSelectedSlide()
        {
            using (Engine e = new Engine("PowerPoint"))
            {
                // Each shape of each selected slide is translated; Contains is used because Shapes
                // reads only the first slide, and the unselected third slide keeps heart.
                Host host = Start(e, "<slide selected=\"1\"><textbox>heart</textbox></slide><slide selected=\"1\"><autoshape>patient</autoshape></slide><slide><textbox>heart</textbox></slide>", "sorter");
                host.Run("click", "XM8_TranslationOverwrite");
                string shown = host.Show();
                Assert.Contains("<textbox><p>" + Translated + "心臓</r></p></textbox>", shown);
                Assert.Contains("<autoshape><p>" + Translated + "患者</r></p></autoshape>", shown);
                Assert.Contains("<textbox><p>heart</p></textbox>", shown);
            }
        }

        [Fact]
        public void TextSelection_TranslatesTheSelectionOrTheWholeFrameForACaret()
        {
            using (Engine e = new Engine("PowerPoint"))
            {
                // The marks select only heart, so The stays outside the translated run and the
                // second paragraph is untouched.
                Host host = Start(e, "<slide><textbox><p>The <start/>heart<end/></p><p>heart</p></textbox></slide>");
                host.Run("click", "XM8_TranslationOverwrite");
                Assert.Equal(new[] { "<textbox><p>The " + Translated + "心臓</r></p><p>heart</p></textbox>" }, Shapes(host));
                // A start mark alone is a caret, so the whole frame is translated, the first
                // paragraph as the one segment The heart.
                host = Start(e, "<slide><textbox><p>The <start/>heart</p><p>heart</p></textbox></slide>");
                host.Run("click", "XM8_TranslationOverwrite");
                Assert.Equal(new[] { "<textbox><p>" + Translated + "The 心臓</r></p><p>" + Translated + "心臓</r></p></textbox>" }, Shapes(host));
            }
        }

        [Fact]
        public void Paragraphs_AndRunsOfBreaksAreTranslatedSegmentBySegment()
        {
            using (Engine e = new Engine("PowerPoint"))
            {
                // Each text between line breaks is its own segment, so heart and patient are
                // translated apart with both breaks kept; empty paragraphs stay empty, and a run
                // that already has a font, Arial, keeps it.
                Host host = Start(e, "<slide><textbox selected=\"1\"><p>heart<br/><br/>patient</p><p/><p/><p><r font=\"Arial\">the heart</r></p></textbox></slide>");
                host.Run("click", "XM8_TranslationOverwrite");
                Assert.Equal(new[] { "<textbox><p>" + Translated + "心臓</r><br /><br />" + Translated + "患者</r></p><p /><p /><p><r font=\"Arial\">the 心臓</r></p></textbox>" }, Shapes(host));
            }
        }

        [Fact]
        public void Insert_KeepsTheSourceAndAddsTheTranslationBelowIt()
        {
            using (Engine e = new Engine("PowerPoint"))
            {
                // Insert keeps each paragraph's source, adds a line break and puts the translation
                // after it in the target font.
                Host host = Start(e, "<slide><textbox selected=\"1\"><p>heart</p><p>patient</p></textbox></slide>");
                host.Run("click", "XM8_TranslationInsert");
                Assert.Equal(new[] { "<textbox><p>heart<lf />" + Translated + "心臓</r></p><p>patient<lf />" + Translated + "患者</r></p></textbox>" }, Shapes(host));
            }
        }

        [Fact]
        public void Errors_AreShownForNoPresentationAndNoSelection()
        {
            using (Engine e = new Engine("PowerPoint"))
            {
                // window="none" gives the host no presentation, which brings the first message.
                e.Start(typeof(ThisAddIn).Assembly, "powerpoint", "<powerpoint window=\"none\"/>").Run("click", "XM8_TranslationOverwrite");
                Host host = Start(e, "<slide><textbox>heart</textbox><picture selected=\"1\"/></slide>");
                host.Run("click", "XM8_TranslationInsert");
                Start(e, "<slide><textbox>heart</textbox></slide>").Run("click", "XM8_TranslationOverwrite");
                // The three runs print exactly these two dialog lines, picked from Out by their
                // prefix, and the second host's shapes stay as they were.
                Assert.Equal(new[]
                {
                    "dialog: DalleTia Medical 2015 for PowerPoint: 開かれているプレゼンテーションがありません。 | OK",
                    "dialog: DalleTia Medical 2015 for PowerPoint: 翻訳したい文章を選択してください。 | OK",
                }, e.Out.ToString().Split('\n').Where(line => line.StartsWith("dialog")).ToArray());
                Assert.Equal(new[] { "<textbox><p>heart</p></textbox>", "<picture />" }, Shapes(host));
            }
        }

        [Fact]
        public void Cancel_StopsTheWalkBetweenSegments()
        {
            using (Engine e = new Engine("PowerPoint"))
            {
                // 2000 paragraphs keep the walk busy long enough for the cancel to come between
                // two segments.
                Host host = Start(e, "<slide><textbox selected=\"1\">" + string.Concat(Enumerable.Repeat("<p>heart</p>", 2000)) + "</textbox></slide>");
                // Engine.StartsWith reads this store from the watcher thread while the command
                // edits it on this one.
                Microsoft.Office.StandIn.TextStore store = ((Microsoft.Office.Interop.PowerPoint.Application)host.Application).ActiveWindow.Selection.ShapeRange[1].TextFrame.Store;
                // Cancel once the walk has translated its start.
                Engine.Answer(() => host.Run("click", "XM8_TranslationOverwrite"), form => ((Button)form.AcceptButton).PerformClick(), form => form.Text == "Translating" && Engine.StartsWith(store, "心臓"));
                // The first paragraph is translated and the last still reads heart, so the walk
                // stopped partway, and no form is left open.
                Assert.StartsWith("<textbox><p>" + Translated + "心臓</r></p><p>", Shapes(host)[0]);
                Assert.EndsWith("<p>heart</p></textbox>", Shapes(host)[0]);
                Assert.Empty(Application.OpenForms);
            }
        }

        [Fact]
        public void Launchers_HandTheSelectedTextToTheEngineButNotInSlideSorterView()
        {
            using (Engine e = new Engine("PowerPoint"))
            {
                // Applet lines read program, mode, pair, style and text; the EDX browser's has an
                // empty style.
                Host host = Start(e, "<slide><textbox><start/>heart<end/></textbox></slide>");
                host.Run("click", "XM8_TranslationViewer");
                host.Run("click", "XM8_DictionaryViewer");
                host.Run("click", "XM8_SearchTranslation");
                host.Run("click", "XM8_EDXBrowser");
                // In sorter view the selected text is not handed on: the viewer gets an empty text
                // and the lookup finds no entry.
                host = Start(e, "<slide><textbox><start/>heart<end/></textbox></slide>", "sorter");
                host.Run("click", "XM8_TranslationViewer");
                host.Run("click", "XM8_DictionaryViewer");
                Assert.Equal(new[]
                {
                    "XM8TranslationAssistant.Application\t0\tEnglish to Japanese\tGeneral\theart",
                    "DoDictionaryLookup\t医学辞典\tEnglish to Japanese\tGeneral\theart\t心臓 (名) しんぞう",
                    "XM8SearchTranslator.Application\t0\tEnglish to Japanese\tGeneral\theart",
                    "XM8EDXBrowser.Application\t0\tEnglish to Japanese\t\theart",
                    "XM8TranslationAssistant.Application\t0\tEnglish to Japanese\tGeneral\t",
                    "DoDictionaryLookup\t医学辞典\tEnglish to Japanese\tGeneral\t\tno entry",
                }, e.Log());
            }
        }

        [Fact]
        public void Setup_ShowsTheStylesAndSetsTheTargetFont()
        {
            using (Engine e = new Engine("PowerPoint"))
            {
                Host host = Start(e, "<slide><textbox selected=\"1\">heart</textbox></slide>");
                // The stub's style manager marks the current style with an asterisk, General shown
                // as 一般.
                host.Run("click", "XM8_StyleManager");
                Assert.Contains("* 一般", e.Out.ToString());
                // The last TextBox is the target font in the stub's font dialog, so the next
                // translation is written in Meiryo.
                host.Answer = form =>
                {
                    form.Controls.OfType<TextBox>().Last().Text = "Meiryo";
                    ((Button)form.AcceptButton).PerformClick();
                };
                host.Run("click", "XM8_FontSetup");
                host.Run("click", "XM8_TranslationOverwrite");
                Assert.Equal(new[] { "<textbox><p><r font=\"Meiryo\">心臓</r></p></textbox>" }, Shapes(host));
            }
        }

        [Fact]
        public void Menus_ChooseBIOrMLAndRedrawTheButtonsWhenAvailabilityTurns()
        {
            using (Engine e = new Engine("PowerPoint"))
            {
                e.Write("pairs.txt", "English to Japanese\t1", "Japanese to English\t0");
                Host host = Start(e, "<slide/>");
                Assert.NotNull(host.UI.Descendants().FirstOrDefault(c => (string)c.Attribute("id") == "XM8_SelectEnginePair"));
                // Picking the unavailable pair makes the add-in invalidate the translation and
                // style buttons, whose state then reports them disabled.
                host.Run("pick", "XM8_EnginePair_01");
                host.Run("state", "XM8_TranslationOverwrite");
                string printed = e.Out.ToString();
                Assert.Contains("InvalidateControl XM8_TranslationOverwrite", printed);
                Assert.Contains("InvalidateControl XM8_StyleManager", printed);
                Assert.Contains("enabled: False", printed);
                // Three pairs give the source menu instead of the pair menu.
                e.Write("pairs.txt", "English to Japanese\t1", "Japanese to English\t1", "English to Chinese\t1");
                Assert.NotNull(Start(e, "<slide/>").UI.Descendants().FirstOrDefault(c => (string)c.Attribute("id") == "XM8_SelectEngineSource"));
            }
        }

        [Fact]
        public void Choices_SavedAtShutdownComeBackAtTheNextStart()
        {
            using (Engine e = new Engine("PowerPoint"))
            {
                Host host = Start(e, "<slide/>");
                host.Run("pick", "XM8_EnginePair_01");
                // Each dynamic menu is opened before an item of it is picked, as a user would.
                host.Run("menu", "XM8_SelectEngineStyle");
                host.Run("pick", "XM8_EngineStyle_01");
                host.Run("menu", "XM8_LookupDictionaryMenu");
                host.Run("pick", "XM8_LookupDictionary_01");
                // Shutdown saves the choices; the next Start reads them back, so the labels and
                // the pressed dictionary item show them.
                host.Shutdown();

                host = Start(e, "<slide/>");
                host.Run("state", "XM8_SelectEnginePair");
                host.Run("state", "XM8_SelectEngineStyle");
                host.Run("menu", "XM8_LookupDictionaryMenu");
                host.Run("state", "XM8_LookupDictionary_01");
                string printed = e.Out.ToString();
                Assert.Contains("label: 日本語→英語", printed);
                Assert.Contains("label: Medical", printed);
                Assert.Contains("label: 一般辞典", printed);
                Assert.Contains("pressed: True", printed);
            }
        }
    }
}
