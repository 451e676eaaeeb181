' Builds the Outlook ribbon XML from embedded resources and answers the ribbon's callbacks, mostly
' by forwarding them to the ThisAddIn instance passed to the constructor. The constructor prepares
' the add-in's settings, engines, styles and lookup dictionary before Office asks GetCustomUI for
' XML, and GetCustomUI relies on that state to pick the engine menu fragment. Ribbon_Load stores
' the IRibbonUI, which every click handler then uses to invalidate menus so Office re-queries
' their labels, contents and pressed states. IsEngineEnable caches engine availability, and
' ChangeEnginePair compares it with the current value to decide which buttons need refreshing.
Imports Microsoft.Office.Core
Imports Office = Microsoft.Office.Core
Imports Outlook = Microsoft.Office.Interop.Outlook
Imports Word = Microsoft.Office.Interop.Word

Namespace XM8OutlookAddIn
<System.Runtime.InteropServices.ComVisible(True)> _
Partial Public Class OutlookRibbon
    Implements Office.IRibbonExtensibility

    ''' <summary>
    ''' Placeholder token inside both base ribbon XML resources; GetCustomUI replaces it with the
    ''' text of the BI or ML engine fragment.
    ''' </summary>
    Private Const fXmlReplaseString As String = "###SELECT_ENGINE_PAIR###"
    ''' <summary>
    ''' Manifest resource names read through GetResourceText, which matches them without regard to
    ''' case.
    ''' </summary>
    Private Const fOutlookXMLBaseFile As String = "XM8OutlookAddIn.OutlookRibbon.xml"
    Private Const fOutlookXMLBaseFile2 As String = "XM8OutlookAddIn.OutlookRibbon2.xml"
    Private Const fOutlookXMLBIFile As String = "XM8OutlookAddIn.OutlookEngine_BI.xml"
    Private Const fOutlookXMLMLFile As String = "XM8OutlookAddIn.OutlookEngine_ML.xml"

    ''' <summary>
    ''' Control IDs passed to InvalidateControl; each must equal an id in the ribbon XML, or the
    ''' refresh has no visible effect.
    ''' </summary>
    Private Const fSelectEnginePairMenuID As String = "XM8_SelectEnginePair"
    Private Const fSelectEngineSourceMenuID As String = "XM8_SelectEngineSource"
    Private Const fSelectEngineTargetMenuID As String = "XM8_SelectEngineTarget"
    Private Const fSelectEngineStyleMenuID As String = "XM8_SelectEngineStyle"
    Private Const fLookupDictionaryMenuID As String = "XM8_LookupDictionaryMenu"
    Private Const fTranslation1OverwriteItemID As String = "XM8_Translation1Overwrite"
    Private Const fTranslationInsertItemID As String = "XM8_TranslationInsert"
    Private Const fTranslationViewerItemID As String = "XM8_TranslationViewer"
    Private Const fDictionaryViewerItemID As String = "XM8_DictionaryViewer"
    Private Const fSearchTranslationItemID As String = "XM8_SearchTranslation"
    Private Const fEDXBrowserItemID As String = "XM8_EDXBrowser"
    Private Const fStyleManagerItemID As String = "XM8_StyleManager"

    ''' <summary>
    ''' Assigned only in Ribbon_Load; the click handlers and ChangeEnginePair call InvalidateControl
    ''' on it, so they depend on Office having called Ribbon_Load first.
    ''' </summary>
    Dim ribbon As IRibbonUI
    Private fThisAddin As ThisAddIn

    ''' <summary>
    ''' Settings are loaded before engines, styles and the lookup dictionary are initialised, and
    ''' engine availability is cached last, so GetCustomUI and the getEnabled callbacks see a
    ''' prepared add-in.
    ''' </summary>
    Public Sub New(ByRef Addin As ThisAddIn)
        fThisAddin = Addin
        fThisAddin.LoadSettings()
        fThisAddin.InitializeEngines()
        fThisAddin.InitializeStyles()
        fThisAddin.InitializeLookupDictionary()
        IsEngineEnable = fThisAddin.IsEngineAvailable()
    End Sub

    ''' <summary>
    ''' Compose, read and RSS ribbons get OutlookRibbon.xml and every other ribbon ID gets
    ''' OutlookRibbon2.xml. In both branches the placeholder is filled the same way: with 3 engine
    ''' pairs the ML fragment is used, and with 2 or fewer the BI fragment is used.
    ''' </summary>
    Public Function GetCustomUI(ByVal ribbonID As String) As String Implements Office.IRibbonExtensibility.GetCustomUI
        Dim XmlBase As String
        Dim XmlString As String = ""
        Dim EnginePairString_BI As String
        Dim EnginePairString_ML As String

        If ribbonID = "Microsoft.Outlook.Mail.Compose" Or _
                ribbonID = "Microsoft.Outlook.Mail.Read" Or _
                ribbonID = "Microsoft.Outlook.RSS" Then
            XmlBase = GetResourceText(fOutlookXMLBaseFile)
            EnginePairString_BI = GetResourceText(fOutlookXMLBIFile)
            EnginePairString_ML = GetResourceText(fOutlookXMLMLFile)

            If (fThisAddin.GetEnginePairCount > 2) Then
                XmlString = XmlBase.Replace(fXmlReplaseString, EnginePairString_ML)
            Else
                XmlString = XmlBase.Replace(fXmlReplaseString, EnginePairString_BI)
            End If
        Else
            XmlBase = GetResourceText(fOutlookXMLBaseFile2)
            EnginePairString_BI = GetResourceText(fOutlookXMLBIFile)
            EnginePairString_ML = GetResourceText(fOutlookXMLMLFile)

            If (fThisAddin.GetEnginePairCount > 2) Then
                XmlString = XmlBase.Replace(fXmlReplaseString, EnginePairString_ML)
            Else
                XmlString = XmlBase.Replace(fXmlReplaseString, EnginePairString_BI)
            End If
        End If
        Return XmlString
    End Function

    ''' <summary>
    ''' Office calls this once the ribbon XML is loaded; the stored reference is what later
    ''' invalidation calls go through.
    ''' </summary>
    Public Sub Ribbon_Load(ByVal ribbonUI As Office.IRibbonUI)
        ribbon = ribbonUI
    End Sub

    ''' <summary>
    ''' Image callback; imageName is the image name given in the ribbon XML, converted to a picture
    ''' by PictureConverter.
    ''' </summary>
    Public Function getImages(ByVal imageName As String) As stdole.IPictureDisp

        Return PictureConverter.ResourcePictureDisp(imageName)

    End Function

    Public Function GetSelectEnginePairMenuLabel(ByVal control As Office.IRibbonControl) As String
        Return fThisAddin.GetSelectEnginePairMenuLabel
    End Function

    Public Function GetSelectEnginePairMenuContent(ByVal control As Office.IRibbonControl) As String
        Return fThisAddin.GetSelectEnginePairMenuContent
    End Function

    ''' <summary>
    ''' Engine pair, source, target and style toggle buttons all share one pressed callback per
    ''' menu; control.Id tells the add-in which entry Office is asking about.
    ''' </summary>
    Public Function GetEnginePairToggleButtonPressed(ByVal control As Office.IRibbonControl) As Boolean
        Return fThisAddin.GetEnginePairToggleButtonPressed(control.Id)
    End Function

    Public Function GetSelectEngineSourceMenuLabel(ByVal control As Office.IRibbonControl) As String
        Return fThisAddin.GetSelectEngineSourceMenuLabel
    End Function

    Public Function GetSelectEngineSourceMenuContent(ByVal control As Office.IRibbonControl) As String
        Return fThisAddin.GetSelectEngineSourceMenuContent
    End Function

    Public Function GetEngineSourceToggleButtonPressed(ByVal control As Office.IRibbonControl) As Boolean
        Return fThisAddin.GetEngineSourceToggleButtonPressed(control.Id)
    End Function

    Public Function GetSelectEngineTargetMenuLabel(ByVal control As Office.IRibbonControl) As String
        Return fThisAddin.GetSelectEngineTargetMenuLabel
    End Function

    Public Function GetSelectEngineTargetMenuContent(ByVal control As Office.IRibbonControl) As String
        Return fThisAddin.GetSelectEngineTargetMenuContent
    End Function

    Public Function GetEngineTargetToggleButtonPressed(ByVal control As Office.IRibbonControl) As Boolean
        Return fThisAddin.GetEngineTargetToggleButtonPressed(control.Id)
    End Function

    ''' <summary>
    ''' Styles are initialised again each time Office asks for this label or the content below, for
    ''' example after ChangeEnginePair invalidates the style menu, so the menu is rebuilt from
    ''' current style data.
    ''' </summary>
    Public Function GetSelectEngineStyleMenuLabel(ByVal control As Office.IRibbonControl) As String
        fThisAddin.InitializeStyles()
        Return fThisAddin.GetSelectEngineStyleMenuLabel
    End Function

    Public Function GetSelectEngineStyleMenuContent(ByVal control As Office.IRibbonControl) As String
        fThisAddin.InitializeStyles()
        Return fThisAddin.GetSelectEngineStyleMenuContent
    End Function

    Public Function GetEngineStyleToggleButtonPressed(ByVal control As Office.IRibbonControl) As Boolean
        Return fThisAddin.GetEngineStyleToggleButtonPressed(control.Id)
    End Function

    ''' <summary>
    ''' Cached engine availability, first set in the constructor and updated only by
    ''' ChangeEnginePair after it has invalidated the dependent buttons.
    ''' </summary>
    Dim IsEngineEnable As Boolean
    ''' <summary>
    ''' Checks the Word editor of the active inspector: a document with any protection gives False,
    ''' and an unprotected one gives the cached engine availability.
    ''' </summary>
    Private Function GetTranslationButtonEnabled() As Boolean
        On Error Resume Next

        Dim ActiveWord As Word.Application
        Dim WordDoc As Word.Document

        ActiveWord = fThisAddin.Application.ActiveInspector.WordEditor.Application
        WordDoc = ActiveWord.ActiveDocument

        If WordDoc.ProtectionType = Word.WdProtectionType.wdNoProtection Then
            GetTranslationButtonEnabled = IsEngineEnable
            Exit Function
        End If
        GetTranslationButtonEnabled = False

    End Function

    ''' <summary>
    ''' Same test as GetTranslationButtonEnabled, but it reads the first open inspector (the
    ''' collection is 1-based) rather than the active one; OnTranslationOverwrite falls back to the
    ''' quick viewer when this returns False.
    ''' </summary>
    Public Function GetTranslationOverwriteEnabled() As Boolean
        On Error Resume Next

        Dim ActiveWord As Word.Application
        Dim WordDoc As Word.Document

        ActiveWord = fThisAddin.Application.Inspectors(1).WordEditor.Application
        WordDoc = ActiveWord.ActiveDocument

        If WordDoc.ProtectionType = Word.WdProtectionType.wdNoProtection Then
            GetTranslationOverwriteEnabled = IsEngineEnable
            Exit Function
        End If
        GetTranslationOverwriteEnabled = False

    End Function

    ''' <summary>
    ''' Same check as GetTranslationOverwriteEnabled; OnTranslationInsert uses it to choose between
    ''' inserting and the quick viewer fallback.
    ''' </summary>
    Public Function GetTranslationInsertEnabled() As Boolean
        On Error Resume Next

        Dim ActiveWord As Word.Application
        Dim WordDoc As Word.Document

        ActiveWord = fThisAddin.Application.Inspectors(1).WordEditor.Application
        WordDoc = ActiveWord.ActiveDocument

        If WordDoc.ProtectionType = Word.WdProtectionType.wdNoProtection Then
            GetTranslationInsertEnabled = IsEngineEnable
            Exit Function
        End If
        GetTranslationInsertEnabled = False

    End Function

    ''' <summary>
    ''' Returns False silently when there is no explorer window, and returns False with an
    ''' information message when nothing is selected; the explorer translation handlers stop on
    ''' either case.
    ''' </summary>
    Private Function IsExplorerOpen_InToolbar() As Boolean

        If (fThisAddin.Application.ActiveExplorer Is Nothing) Then
            Return False
        End If
        Dim bRet As Boolean = True

        On Error Resume Next

        If (fThisAddin.Application.ActiveExplorer.Selection Is Nothing Or fThisAddin.Application.ActiveExplorer.Selection.Count = 0) Then
            MsgBox(ERROR_NO_SELITEM, MsgBoxStyle.Information, AddinName)
            bRet = False
        End If

        Return bRet

    End Function

    Private Function IsDocumentOpen_InToolbar() As Boolean

        If (fThisAddin.Application.ActiveExplorer Is Nothing) Then
            Return False
        End If
        Return True

    End Function

    ''' <summary>
    ''' nType is the item's Outlook object class; mail, post, contact, task, appointment and note
    ''' items are accepted, and anything else, such as a meeting request, is rejected.
    ''' </summary>
    Private Function IsTranslateItem_InToolbar(ByVal nType As Long) As Boolean

        If nType = Outlook.OlObjectClass.olMail Or
            nType = Outlook.OlObjectClass.olPost Or
            nType = Outlook.OlObjectClass.olContact Or
            nType = Outlook.OlObjectClass.olTask Or
            nType = Outlook.OlObjectClass.olAppointment Or
            nType = Outlook.OlObjectClass.olNote Then
            Return True
        Else
            Return False
        End If

    End Function

    ''' <summary>
    ''' Returns the text of one selected explorer item, or an empty string after showing one of the
    ''' caller-supplied messages when there is no selection, more than one item, or an unsupported
    ''' item type. Callers pass different wording for translation and speech, and they test the
    ''' length of the result before acting.
    ''' </summary>
    Private Function GetSelectedText_InToolbar(ByVal noItem As String, ByVal manyItems As String, ByVal notItems As String) As String
        On Error Resume Next

        Dim ActiveWord As Word.Application
        Dim ActiveDoc As Outlook.Inspector
        Dim text As String = ""

        Dim sel As Outlook.Selection = fThisAddin.Application.ActiveExplorer.Selection
        If (sel Is Nothing Or sel.Count = 0) Then
            MsgBox(noItem, MsgBoxStyle.Information, AddinName)
            Return text
        End If

        If (sel.Count > 1) Then
            MsgBox(manyItems, MsgBoxStyle.Information, AddinName)
            Return text
        End If

        If (Not IsTranslateItem_InToolbar(sel.Item(1).Class)) Then
            MsgBox(notItems, MsgBoxStyle.Information, AddinName)
            Return text
        End If

        ' The item's inspector gives a Word editor, and its current selection decides whether part
        ' of the item or the whole body is used.
        ActiveDoc = sel.Item(1).GetInspector
        ActiveWord = ActiveDoc.WordEditor.Application

        If (ActiveWord.Selection.Text Is Nothing) Then
            text = sel.Item(1).Body
            Return text
        End If
        ' A collapsed selection, for example Start 10 and End 10, holds no text, so the item's
        ' whole Body is returned; otherwise only the selected text is returned.
        If (ActiveWord.Selection.Start = ActiveWord.Selection.End) Then
            text = sel.Item(1).Body
        Else
            text = ActiveWord.Selection.Text
        End If
        Return text

    End Function

    ''' <summary>
    ''' Shared getEnabled callback for the buttons ChangeEnginePair invalidates; it returns the
    ''' cached flag, which is already updated when Office re-queries.
    ''' </summary>
    Public Function GetButtonEnabled(ByVal control As Office.IRibbonControl) As Boolean
        Return IsEngineEnable
    End Function

    Public Function GetLookupDictionaryMenuLabel(ByVal control As Office.IRibbonControl) As String
        Return fThisAddin.GetCurrentLookupDictionaryName
    End Function

    Public Function GetLookupDictionaryMenuContent(ByVal control As Office.IRibbonControl) As String
        Return fThisAddin.GetLookupDynamicMenuString
    End Function

    Public Function GetLookupDictionaryToggleButtonPressed(ByVal control As Office.IRibbonControl) As Boolean
        Return fThisAddin.GetLookupDictionaryToggleButtonPressed(control.Id)
    End Function

    ''' <summary>
    ''' The add-in records the chosen dictionary; invalidating the menu makes Office re-read its
    ''' label and the pressed state of each entry.
    ''' </summary>
    Public Sub OnLookupDictionarytoggleButtonClicked(ByVal control As Office.IRibbonControl, ByVal pressed As Boolean)
        fThisAddin.OnLookupDictionarytoggleButtonClicked(control.Id)
        ribbon.InvalidateControl(fLookupDictionaryMenuID)
    End Sub

    Public Function GetAddinSpeechEnabled(ByVal control As Office.IRibbonControl) As Boolean
        Return fThisAddin.IsAgentSpeech
    End Function

    ''' <summary>
    ''' Returns the same speech flag as GetAddinSpeechEnabled, so pinyin and speech are enabled
    ''' together.
    ''' </summary>
    Public Function GetAddinPinyinEnabled(ByVal control As Office.IRibbonControl) As Boolean
        Return fThisAddin.IsAgentSpeech
    End Function

    ''' <summary>
    ''' The pair menu is refreshed first, then ChangeEnginePair refreshes the style menu and, if
    ''' availability changed, the translation buttons.
    ''' </summary>
    Public Sub OnEnginePairToggleButtonClicked(ByVal control As Office.IRibbonControl, ByVal pressed As Boolean)
        fThisAddin.OnEnginePairToggleButtonClicked(control.Id)
        ribbon.InvalidateControl(fSelectEnginePairMenuID)

        ChangeEnginePair()
    End Sub

    Public Sub OnEngineSourceToggleButtonClicked(ByVal control As Office.IRibbonControl, ByVal pressed As Boolean)
        fThisAddin.OnEngineSourceToggleButtonClicked(control.Id)
        ribbon.InvalidateControl(fSelectEngineSourceMenuID)

        ChangeEnginePair()
    End Sub

    ''' <summary>
    ''' The target menu is refreshed, then ChangeEnginePair runs as it does for pair and source
    ''' changes.
    ''' </summary>
    Public Sub OnEngineTargetToggleButtonClicked(ByVal control As Office.IRibbonControl, ByVal pressed As Boolean)
        fThisAddin.OnEngineTargetToggleButtonClicked(control.Id)
        ribbon.InvalidateControl(fSelectEngineTargetMenuID)

        ChangeEnginePair()
    End Sub

    ''' <summary>
    ''' Style changes refresh only the style menu and do not call ChangeEnginePair, so
    ''' engine-dependent buttons stay as they are.
    ''' </summary>
    Public Sub OnEngineStyleToggleButtonClicked(ByVal control As Office.IRibbonControl, ByVal pressed As Boolean)
        fThisAddin.OnEngineStyleToggleButtonClicked(control.Id)
        ribbon.InvalidateControl(fSelectEngineStyleMenuID)
    End Sub

    Public Sub OnTranslationOverwrite(ByVal control As Office.IRibbonControl)
        ' When overwriting is not allowed, the selected text goes to the quick viewer instead, with
        ' mode 2 (translation only). Insert uses mode 1 (both) for the same fallback.
        If (GetTranslationOverwriteEnabled()) Then
            fThisAddin.TranslationOverwrite()
        Else
            fThisAddin.LaunchTranslationViewerQT(2)
        End If
    End Sub

    ''' <summary>
    ''' Explorer variant: translates every selected item, passing False here and True in
    ''' OnTranslationInsert2, after IsExplorerOpen_InToolbar confirms a selection exists.
    ''' </summary>
    Public Sub OnTranslationOverwrite2(ByVal control As Office.IRibbonControl)
        If (Not IsExplorerOpen_InToolbar()) Then
            Return
        End If
        fThisAddin.TranslateSelItems(fThisAddin.Application.ActiveExplorer.Selection, False)
    End Sub

    Public Sub OnTranslationInsert(ByVal control As Office.IRibbonControl)
        If (GetTranslationInsertEnabled()) Then
            fThisAddin.TranslationInsert()
        Else
            fThisAddin.LaunchTranslationViewerQT(1)
        End If
    End Sub

    Public Sub OnTranslationInsert2(ByVal control As Office.IRibbonControl)
        If (Not IsExplorerOpen_InToolbar()) Then
            Return
        End If
        fThisAddin.TranslateSelItems(fThisAddin.Application.ActiveExplorer.Selection, True)
    End Sub

    Public Sub OnTranslationViewer(ByVal control As Office.IRibbonControl)
        fThisAddin.LaunchTranslationViewer()
    End Sub

    ''' <summary>
    ''' Uses translation-specific messages; the viewer opens only when a non-empty text came back
    ''' from the selected item.
    ''' </summary>
    Public Sub OnTranslationViewer2(ByVal control As Office.IRibbonControl)
        Dim str As String = GetSelectedText_InToolbar(ERROR_NO_SELITEM, ERROR_NOT_ITEMS, ERROR_NOT_TRANS_ITEM)
        If (str.Length > 0) Then
            fThisAddin.LaunchTranslationViewer2(str)
        End If
    End Sub

    Public Sub OnDictionaryViewer(ByVal control As Office.IRibbonControl)
        fThisAddin.OnDictionaryLookup()
    End Sub

    Public Sub OnDictionaryViewer2(ByVal control As Office.IRibbonControl)
        fThisAddin.OnDictionaryLookup2()
    End Sub

    Public Sub OnSearchTranslation(ByVal control As Office.IRibbonControl)
        fThisAddin.LaunchSearchTranslation()
    End Sub

    Public Sub OnSearchTranslation2(ByVal control As Office.IRibbonControl)
        fThisAddin.LaunchSearchTranslation2()
    End Sub

    Public Sub OnEDXBrowser(ByVal control As Office.IRibbonControl)
        fThisAddin.LaunchEDXBrowser()
    End Sub

    Public Sub OnEDXBrowser2(ByVal control As Office.IRibbonControl)
        fThisAddin.LaunchEDXBrowser2()
    End Sub

    Public Sub OnAddinSpeech(ByVal control As Office.IRibbonControl)
        fThisAddin.LaunchAddinSpeech()
    End Sub

    ''' <summary>
    ''' Same flow as OnTranslationViewer2, with speech-specific messages.
    ''' </summary>
    Public Sub OnAddinSpeech2(ByVal control As Office.IRibbonControl)
        Dim str As String = GetSelectedText_InToolbar(ERROR_NO_SELITEM_SP, ERROR_NOT_SPEECH_ITEMS, ERROR_NOT_SPEECH_TEXT)
        If (str.Length > 0) Then
            fThisAddin.LaunchAddinSpeech2(str)
        End If
    End Sub

    Public Sub OnAddinPinyin(ByVal control As Office.IRibbonControl)
        fThisAddin.LaunchAddinPinyin()
    End Sub

    Public Sub OnStyleManager(ByVal control As Office.IRibbonControl)
        fThisAddin.LaunchStyleManager()
    End Sub

    Public Sub OnFontSetup(ByVal control As Office.IRibbonControl)
        fThisAddin.LaunchFontSetup()
    End Sub

    Public Sub OnAddinHelp(ByVal control As Office.IRibbonControl)
        fThisAddin.LaunchHtmlHelp()
    End Sub

    ''' <summary>
    ''' The style menu is always invalidated. The seven engine-dependent buttons are invalidated
    ''' only when availability differs from the cached value: if the cache says True and the add-in
    ''' now reports False, all seven are refreshed and the cache becomes False. If it is unchanged,
    ''' none of them is touched.
    ''' </summary>
    Private Sub ChangeEnginePair()

        ribbon.InvalidateControl(fSelectEngineStyleMenuID)

        Dim CurrentEngineEnable As Boolean = fThisAddin.IsEngineAvailable
        If IsEngineEnable <> CurrentEngineEnable Then
            ribbon.InvalidateControl(fTranslation1OverwriteItemID)
            ribbon.InvalidateControl(fTranslationInsertItemID)
            ribbon.InvalidateControl(fTranslationViewerItemID)
            ribbon.InvalidateControl(fDictionaryViewerItemID)
            ribbon.InvalidateControl(fSearchTranslationItemID)
            ribbon.InvalidateControl(fEDXBrowserItemID)
            ribbon.InvalidateControl(fStyleManagerItemID)

            IsEngineEnable = CurrentEngineEnable
        End If

    End Sub

    ''' <summary>
    ''' Scans the assembly's manifest resources in order and returns the full text of the first one
    ''' whose name matches; it returns Nothing when no name matches.
    ''' </summary>
    Private Shared Function GetResourceText(ByVal resourceName As String) As String

        Dim asm As System.Reflection.Assembly = System.Reflection.Assembly.GetExecutingAssembly()
        Dim resourceNames() As String = asm.GetManifestResourceNames()
        For i As Integer = 0 To resourceNames.Length - 1
            ' The comparison ignores case, so a constant whose casing differs from the embedded
            ' resource name still finds it.
            If String.Compare(resourceName, resourceNames(i), StringComparison.OrdinalIgnoreCase) = 0 Then
                Using resourceReader As IO.StreamReader = New IO.StreamReader(asm.GetManifestResourceStream(resourceNames(i)))
                    If resourceReader IsNot Nothing Then
                        Return resourceReader.ReadToEnd()
                    End If
                End Using
            End If
        Next
        Return Nothing

    End Function

End Class
End Namespace
