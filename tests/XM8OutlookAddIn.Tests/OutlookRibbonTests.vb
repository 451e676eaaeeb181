Imports OfficeHost
Imports TestSupport
Imports Xunit

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Each test starts the add-in in a host over an XML list of items and drives it with ui, click,
''' pick, menu and state commands. It then checks the shown markup, the engine log or the printed
''' output. The assembly attribute makes these tests run one after another.
''' </summary>
Public Class OutlookRibbonTests

    ''' <summary>
    ''' This is the ribbon id that Start loads for tests acting on an inspector's selection rather
    ''' than on the explorer.
    ''' </summary>
    Private Const Inspector As String = "Microsoft.Outlook.Mail.Read"

    Private Shared Function Start(ByVal e As Engine, ByVal items As String, Optional ByVal ribbonId As String = Nothing) As Host
        ' Items are wrapped in one outlook element. A given ribbon id is loaded with the ui
        ' command before the test's own commands run.
        Dim host As Host = e.Start(GetType(XM8OutlookAddIn.ThisAddIn).Assembly, "outlook", "<outlook>" & items & "</outlook>")
        If ribbonId IsNot Nothing Then
            host.Run("ui", ribbonId)
        End If
        Return host
    End Function

    ' The lines of show after its first, trimmed.
    Private Shared Function Shown(ByVal host As Host) As String()
        ' Splitting at LF and trimming lets the assertions compare markup lines without
        ' indentation or a trailing CR.
        Return host.Show().Split(ChrW(10)).Skip(1).Select(Function(line) line.Trim()).ToArray()
    End Function

    Private Shared Function Dialogs(ByVal e As Engine) As String()
        ' Lines keep the order the engine printed them, so dialogs from several Starts on one
        ' engine come out in sequence.
        Return e.Out.ToString().Split(ChrW(10)).Where(Function(line) line.StartsWith("dialog")).ToArray()
    End Function

    <Fact>
    Public Sub Layout_FollowsTheRibbonId()
        Using e As New Engine("Outlook")
            Dim host As Host = Start(e, "")
            For Each id As String In {"Microsoft.Outlook.Explorer", "Microsoft.Outlook.Mail.Read", "Microsoft.Outlook.Mail.Compose", "Microsoft.Outlook.RSS"}
                host.Run("ui", id)
                ' Only the explorer id binds the overwrite button to OnTranslationOverwrite2; the
                ' other three ids bind OnTranslationOverwrite.
                Dim action As String = host.UI.Descendants().First(Function(c) CStr(c.Attribute("id")) = "XM8_Translation1Overwrite").Attribute("onAction").Value
                Assert.Equal(If(id.EndsWith("Explorer"), "OnTranslationOverwrite2", "OnTranslationOverwrite"), action)
            Next
        End Using
    End Sub

    <Fact>
    Public Sub InspectorOverwrite_TranslatesEachBlockWithTheCharacterRules()
        Using e As New Engine("Outlook")
            ' The selection runs from start to end across three paragraphs. The fourth "heart"
            ' lies outside it and keeps its own font.
            Dim host As Host = Start(e, "<mail/><inspector item=""1"" font=""Times"" size=""12"">" &
                "<p><start/>the heart<br/>patient</p><p>heart<tab/>patient</p><p>the　patient’s <r size=""20"">heart</r><end/></p><p>heart</p></inspector>", Inspector)
            host.Run("click", "XM8_Translation1Overwrite")
            ' The br splits the first paragraph, and the second part opens with lf. The tab and
            ' the ideographic space become spaces, and the curly apostrophe becomes straight.
            ' Every translated run takes the target font at the inspector's size 12, even the
            ' size-20 run.
            Assert.Equal({"<p><start /><r font=""MS Mincho"" size=""12"">the 心臓</r></p>",
                          "<p><r font=""MS Mincho"" size=""12""><lf />患者</r></p>",
                          "<p><r font=""MS Mincho"" size=""12"">心臓 患者</r></p>",
                          "<p><r font=""MS Mincho"" size=""12"">the 患者's 心臓</r></p>",
                          "<p><r font=""Times"" size=""12"">heart</r></p>"}, Shown(host).Skip(2).Take(5).ToArray())
        End Using
    End Sub

    <Fact>
    Public Sub InspectorInsert_KeepsEachBlockAndAddsALineBreakAndItsTranslation()
        Using e As New Engine("Outlook")
            Dim host As Host = Start(e, "<mail/><inspector item=""1"" font=""Times"" size=""12""><p><start/>heart<tab/>patient</p><p>heart<end/></p></inspector>", Inspector)
            host.Run("click", "XM8_TranslationInsert")
            ' Insert keeps each original run, tab included, and appends a run in the target font
            ' that opens with a br before the translation.
            Assert.Equal({"<p><start /><r font=""Times"" size=""12"">heart<tab />patient</r><r font=""MS Mincho"" size=""12""><br />心臓 患者</r></p>",
                          "<p><r font=""Times"" size=""12"">heart</r><r font=""MS Mincho"" size=""12""><br />心臓</r></p>"}, Shown(host).Skip(2).Take(2).ToArray())
        End Using
    End Sub

    <Fact>
    Public Sub ProtectedEditor_SendsTheTextToTheQuickViewer()
        Using e As New Engine("Outlook")
            ' With the inspector's protection attribute set, no text is rewritten. Each click
            ' instead logs the selection to the quick viewer, overwrite with 2 and insert with 1,
            ' in click order.
            Dim host As Host = Start(e, "<mail/><inspector item=""1"" protection=""3""><p><start/>heart<end/></p></inspector>", Inspector)
            host.Run("click", "XM8_Translation1Overwrite")
            host.Run("click", "XM8_TranslationInsert")
            Assert.Equal({"XM8QuickTrans.Application" & vbTab & "2" & vbTab & "English to Japanese" & vbTab & "General" & vbTab & "heart",
                          "XM8QuickTrans.Application" & vbTab & "1" & vbTab & "English to Japanese" & vbTab & "General" & vbTab & "heart"}, e.Log())
        End Using
    End Sub

    <Fact>
    Public Sub ExplorerOverwrite_SavesTranslatedCopiesOfTheItems()
        Using e As New Engine("Outlook")
            Dim host As Host = Start(e, "<mail subject="" Hello "" selected=""1""><p>The heart</p><p>patient</p></mail><note selected=""1""><p>heart</p></note>")
            host.Run("click", "XM8_Translation1Overwrite")
            ' The subject " Hello " is trimmed and prefixed with [J], and the note's copy gets an
            ' empty subject. Each paragraph is translated on its own.
            Assert.Equal({"<mail subject=""[J]Hello""><p>The 心臓</p><p>患者</p></mail>",
                          "<note subject=""""><p>心臓</p></note>"}, Shown(host).Skip(2).Take(2).ToArray())
            Assert.Equal(2, Shown(host).Count(Function(line) line.StartsWith("<inspector")))
        End Using
    End Sub

    <Fact>
    Public Sub ExplorerInsert_KeepsTheBodyAboveTheTranslation()
        Using e As New Engine("Outlook")
            Dim host As Host = Start(e, "<post subject=""Hi"" selected=""1""><p> heart </p></post>")
            host.Run("click", "XM8_TranslationInsert")
            ' The original body is trimmed to "heart" and followed by an empty paragraph. The
            ' translation then keeps the surrounding spaces.
            Assert.Equal("<post subject=""[J]Hi""><p>heart</p><p></p><p> 心臓 </p></post>", Shown(host)(1))
        End Using
    End Sub

    <Fact>
    Public Sub ExplorerTranslation_OfASelectionInsideAnItemGoesToTheQuickViewer()
        Using e As New Engine("Outlook")
            Dim host As Host = Start(e, "<mail subject=""Hi"" selected=""1""><p>The heart</p></mail><inspector item=""1""><p>The <start/>heart<end/></p></inspector>")
            ' The item's inspector holds a selection, so this explorer click translates only that
            ' word. Only the quick viewer is called, with 1, and no copy is saved, which leaves
            ' one mail line.
            host.Run("click", "XM8_TranslationInsert")
            Assert.Equal({"XM8QuickTrans.Application" & vbTab & "1" & vbTab & "English to Japanese" & vbTab & "General" & vbTab & "heart"}, e.Log())
            Assert.Equal(1, Shown(host).Count(Function(line) line.StartsWith("<mail")))
        End Using
    End Sub

    <Fact>
    Public Sub Messages_ForNoItemSeveralItemsAndAnItemThatCannotBeTranslated()
        Using e As New Engine("Outlook")
            ' All three hosts share one engine, so Dialogs collects three messages in this order:
            ' no selected item, two selected items, and a selected item of a kind outside the
            ' translatable list.
            Start(e, "<mail/>").Run("click", "XM8_Translation1Overwrite")
            Start(e, "<mail selected=""1""/><mail selected=""1""/>").Run("click", "XM8_TranslationViewer")
            Start(e, "<mail selected=""1""/><document selected=""1""/>").Run("click", "XM8_TranslationInsert")
            Assert.Equal({"dialog: DalleTia Medical 2015 for Outlook: 翻訳するアイテムを選択してください。 | OK",
                          "dialog: DalleTia Medical 2015 for Outlook: 複数のアイテムを同時に翻訳することはできません。 | OK",
                          "dialog: DalleTia Medical 2015 for Outlook: メッセージ,RSS,投稿,予定,連絡先,仕事,メモ以外は翻訳できません。 | OK"}, Dialogs(e))
        End Using
    End Sub

    <Fact>
    Public Sub Launchers_HandTheInspectorOrItemTextToTheEngine()
        Using e As New Engine("Outlook")
            Dim host As Host = Start(e, "<mail/><mail subject=""Hi"" selected=""1""><p>patient</p></mail><inspector item=""1""><p><start/>heart<end/></p></inspector>", Inspector)
            ' In the inspector ribbon every launcher takes the inspector's selection "heart".
            ' Speech logs twice for one click, with 0 and then 2, and the dictionary lookup also
            ' logs its result.
            For Each id As String In {"XM8_TranslationViewer", "XM8_DictionaryViewer", "XM8_SearchTranslation", "XM8_EDXBrowser", "XM8_AddinSpeech", "XM8_AddinPinyin"}
                host.Run("click", id)
            Next
            ' Once the explorer ribbon loads, the launchers read the selected mail's body
            ' "patient", and speech logs once.
            host.Run("ui", "Microsoft.Outlook.Explorer")
            host.Run("click", "XM8_TranslationViewer")
            host.Run("click", "XM8_AddinSpeech")
            Dim pair As String = vbTab & "English to Japanese" & vbTab
            Assert.Equal({"XM8TranslationAssistant.Application" & vbTab & "0" & pair & "General" & vbTab & "heart",
                          "DoDictionaryLookup" & vbTab & "医学辞典" & pair & "General" & vbTab & "heart" & vbTab & "心臓 (名) しんぞう",
                          "XM8SearchTranslator.Application" & vbTab & "0" & pair & "General" & vbTab & "heart",
                          "XM8EDXBrowser.Application" & vbTab & "0" & pair & vbTab & "heart",
                          "XM8Agent.LVSpeech" & vbTab & "0" & pair & vbTab & "heart",
                          "XM8Agent.LVSpeech" & vbTab & "2" & pair & vbTab & "heart",
                          "XM8TranslationAssistant.Application" & vbTab & "0" & pair & "General" & vbTab & "patient",
                          "XM8Agent.LVSpeech" & vbTab & "0" & pair & vbTab & "patient"}, e.Log())
        End Using
    End Sub

    <Fact>
    Public Sub Setup_ShowsTheStylesAndSetsTheTargetFont()
        Using e As New Engine("Outlook")
            Dim host As Host = Start(e, "<mail/><inspector item=""1""><p><start/>heart<end/></p></inspector>", Inspector)
            host.Run("click", "XM8_StyleManager")
            ' The style manager prints its styles, and one of them appears on a line starting with
            ' an asterisk.
            Assert.Contains("* 一般", e.Out.ToString())
            ' The answer runs when the font dialog opens: it types into the dialog's last text box
            ' and presses its accept button.
            host.Answer = Sub(form)
                              form.Controls.OfType(Of System.Windows.Forms.TextBox)().Last().Text = "Meiryo"
                              CType(form.AcceptButton, System.Windows.Forms.Button).PerformClick()
                          End Sub
            host.Run("click", "XM8_FontSetup")
            host.Run("click", "XM8_Translation1Overwrite")
            ' The next overwrite uses the typed font. The inspector gives no size, and the run
            ' comes out at 10.
            Assert.Equal("<p><start /><r font=""Meiryo"" size=""10"">心臓</r></p>", Shown(host)(2))
        End Using
    End Sub

    <Fact>
    Public Sub PairChange_RedrawsTheButtonsWhenAvailabilityTurns()
        Using e As New Engine("Outlook")
            ' Each pairs.txt line is a pair name followed by a tab and a 1 or 0. Picks are
            ' numbered from 0, so the pick ending 01 is the second pair, which is marked 0.
            e.Write("pairs.txt", "English to Japanese" & vbTab & "1", "Japanese to English" & vbTab & "0")
            Dim host As Host = Start(e, "")
            host.Run("pick", "XM8_EnginePair_01")
            ' Switching to a pair marked 0 makes the add-in invalidate the dependent buttons, and
            ' the overwrite button then reports enabled False.
            host.Run("state", "XM8_Translation1Overwrite")
            Dim printed As String = e.Out.ToString()
            Assert.Contains("InvalidateControl XM8_Translation1Overwrite", printed)
            Assert.Contains("InvalidateControl XM8_StyleManager", printed)
            Assert.Contains("enabled: False", printed)
        End Using
    End Sub

    <Fact>
    Public Sub Choices_SavedAtShutdownComeBackAtTheNextStart()
        Using e As New Engine("Outlook")
            Dim host As Host = Start(e, "")
            host.Run("pick", "XM8_EnginePair_01")
            host.Run("menu", "XM8_LookupDictionaryMenu")
            host.Run("pick", "XM8_LookupDictionary_01")
            ' Shutdown stores the picked pair and dictionary, and the next Start on the same
            ' engine reads them back.
            host.Shutdown()

            host = Start(e, "")
            ' State prints each menu's label, which now shows the second pair and the second
            ' dictionary.
            host.Run("state", "XM8_SelectEnginePair")
            host.Run("state", "XM8_LookupDictionaryMenu")
            Dim printed As String = e.Out.ToString()
            Assert.Contains("label: 日本語→英語", printed)
            Assert.Contains("label: 一般辞典", printed)
        End Using
    End Sub

End Class
