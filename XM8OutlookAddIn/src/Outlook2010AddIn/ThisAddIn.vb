' Outlook add-in class that answers the host's ribbon request, sets up the add-in and translates
' Outlook items or selected text through the shared library held in AddinLib. RequestService
' creates AddinLib and the OutlookRibbon the first time Office asks for ribbon extensibility.
' Initialize then wires the Application object and the task pane collection, and shutdown saves
' the engine settings. Most public members forward ribbon callbacks for engine pair, source,
' target, style and dictionary choices unchanged to AddinLib. Whole-item translation either opens
' a viewer on the text selected inside an item or saves a translated copy of the item. In-editor
' translation walks the Word selection of the active inspector one character at a time, building
' blocks in the shared state m_myTransRange, m_strSource, m_lTransCount, m_wdSelection and
' m_bInsert; InitTransBlock resets that state and TermTransBlock flushes it.
Imports Outlook = Microsoft.Office.Interop.Outlook
Imports Word = Microsoft.Office.Interop.Word
Imports Office = Microsoft.Office.Core
Imports System.Windows.Forms

Namespace Outlook2010AddIn
<Global.Microsoft.VisualStudio.Tools.Applications.Runtime.StartupObjectAttribute(0), _
 Global.System.Security.Permissions.PermissionSetAttribute(Global.System.Security.Permissions.SecurityAction.Demand, Name:="FullTrust")> _
Public NotInheritable Class ThisAddIn
    Inherits Global.Microsoft.Office.Tools.Outlook.OutlookAddInBase

#Region "Ribbon customization for Word"
    ''' <summary>
    ''' Created once, on the first ribbon request, and returned on every later request, so Office
    ''' always works with the same ribbon object.
    ''' </summary>
    Private ribbon As OutlookRibbon

    Protected Overrides Function RequestService _
        (ByVal serviceGuid As System.Guid) As Object

        ' Office asks for IRibbonExtensibility when it loads ribbon customizations; every other
        ' service GUID falls through to the base class.
        If serviceGuid = GetType(Office.IRibbonExtensibility).GUID Then
            If ribbon Is Nothing Then
                ' AddinLib is assigned here and nowhere else in this class, so every method below
                ' that calls into it depends on this ribbon request having happened first. It is
                ' created only together with the ribbon, so a second request reuses both.
                AddinLib = New AddinCommonLibrary.CommonLibrary
                ribbon = New OutlookRibbon(Me)
            Else
            End If
            Return ribbon
        End If

        Return MyBase.RequestService(serviceGuid)
    End Function
#End Region

#Region "data declarations"
    ''' <summary>
    ''' Filled by InitializeControls. BeginInitialization, EndInitialization and OnShutdown all
    ''' dereference it, so they must run after Initialize.
    ''' </summary>
    Friend WithEvents CustomTaskPanes As Global.Microsoft.Office.Tools.CustomTaskPaneCollection

    ''' <summary>
    ''' Set from the host item in Initialize; the selection helpers and the inspector translation
    ''' all reach Outlook through it.
    ''' </summary>
    Friend WithEvents Application As Outlook.Application
#End Region

#Region "Add-in host initialization"
    <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Never), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute()> _
    Public Sub New(ByVal factory As Global.Microsoft.Office.Tools.Outlook.Factory, ByVal serviceProvider As Global.System.IServiceProvider)
        MyBase.New(factory, serviceProvider, "AddIn", "ThisAddIn")
        ' Stored globally because InitializeControls builds the task pane collection through
        ' Globals.Factory.
        Globals.Factory = factory
    End Sub

    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Tools.Office.ProgrammingModel.dll", "10.0.0.0"), _
     Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Never)> _
    Protected Overrides Sub Initialize()
        MyBase.Initialize()
        ' Order matters: Application and Globals.ThisAddIn are set before the Initialize steps,
        ' and InitializeControls runs here so that CustomTaskPanes exists by the time
        ' BeginInitialization calls BeginInit on it.
        Me.Application = Me.GetHostItem(Of Outlook.Application)(GetType(Outlook.Application), "Application")
        Globals.ThisAddIn = Me
        Global.System.Windows.Forms.Application.EnableVisualStyles()
        Me.InitializeCachedData()
        Me.InitializeControls()
        Me.InitializeComponents()
        Me.InitializeData()
    End Sub

    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Tools.Office.ProgrammingModel.dll", "10.0.0.0"), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Never)> _
    Protected Overrides Sub FinishInitialization()
        Me.OnStartup()
    End Sub

    <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Never), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Tools.Office.ProgrammingModel.dll", "10.0.0.0")> _
    Protected Overrides Sub InitializeDataBindings()
        ' BeginInit and EndInit bracket data binding in mirror order: the add-in is opened first
        ' and closed last, with the task pane collection nested inside.
        Me.BeginInitialization()
        Me.BindToData()
        Me.EndInitialization()
    End Sub

    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Never), _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Tools.Office.ProgrammingModel.dll", "10.0.0.0")> _
    Private Sub InitializeCachedData()
        ' Without a data host there is nothing to restore; with one, cached members are filled
        ' only once the host reports its cache initialized.
        If (Me.DataHost Is Nothing) Then
            Return
        End If
        If Me.DataHost.IsCacheInitialized Then
            Me.DataHost.FillCachedData(Me)
        End If
    End Sub

    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Tools.Office.ProgrammingModel.dll", "10.0.0.0"), _
     Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Never), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute()> _
    Private Sub InitializeData()
    End Sub

    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Never), _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Tools.Office.ProgrammingModel.dll", "10.0.0.0")> _
    Private Sub BindToData()
    End Sub

    <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute()> _
    Private Sub StartCaching(ByVal MemberName As String)
        ' StartCaching, StopCaching, IsCached and NeedsFill all pass this add-in instance, so the
        ' data host looks up the named member on it.
        Me.DataHost.StartCaching(Me, MemberName)
    End Sub

    <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute()> _
    Private Sub StopCaching(ByVal MemberName As String)
        Me.DataHost.StopCaching(Me, MemberName)
    End Sub

    <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute()> _
    Private Function IsCached(ByVal MemberName As String) As Boolean
        Return Me.DataHost.IsCached(Me, MemberName)
    End Function

    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Tools.Office.ProgrammingModel.dll", "10.0.0.0"), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Never)> _
    Private Sub BeginInitialization()
        Me.BeginInit()
        Me.CustomTaskPanes.BeginInit()
    End Sub

    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Tools.Office.ProgrammingModel.dll", "10.0.0.0"), _
     Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Never), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute()> _
    Private Sub EndInitialization()
        Me.CustomTaskPanes.EndInit()
        Me.EndInit()
    End Sub

    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Tools.Office.ProgrammingModel.dll", "10.0.0.0"), _
     Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Never), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute()> _
    Private Sub InitializeControls()
        Me.CustomTaskPanes = Globals.Factory.CreateCustomTaskPaneCollection(Nothing, Nothing, "CustomTaskPanes", "CustomTaskPanes", Me)
    End Sub

    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Tools.Office.ProgrammingModel.dll", "10.0.0.0"), _
     Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Never)> _
    Private Sub InitializeComponents()
    End Sub

    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
    Private Function NeedsFill(ByVal MemberName As String) As Boolean
        Return Me.DataHost.NeedsFill(Me, MemberName)
    End Function

    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Tools.Office.ProgrammingModel.dll", "10.0.0.0"), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Never)> _
    Protected Overrides Sub OnShutdown()
        ' The task pane collection is disposed before the base shutdown runs.
        Me.CustomTaskPanes.Dispose()
        MyBase.OnShutdown()
    End Sub
#End Region

#Region "Methods"
    Private Sub ThisAddIn_Startup() Handles Me.Startup
    End Sub

    Private Sub ThisAddIn_Shutdown() Handles Me.Shutdown
        ' Persists engine selections under fRegistrySubkey; LoadSettings reads them back from the
        ' same subkey, so both must keep using the same key.
        AddinLib.SaveEngineStatus(fRegistrySubkey)
    End Sub

    ''' <summary>
    ''' Reports only whether Outlook has an active explorer window; an open inspector is not
    ''' considered.
    ''' </summary>
    Private Function IsDocumentOpen() As Boolean
        If Me.Application.ActiveExplorer() Is Nothing Then
            Return False
        Else
            Return True
        End If
    End Function

    ''' <summary>
    ''' True for the mail, appointment, contact, task and note class codes; posts are rejected here
    ''' but accepted by IsTranslateItem_InToolbar.
    ''' </summary>
    Private Function IsTranslateItem(ByVal nType As Long) As Boolean
        'if number of item type is setteed at key or table, 
        'It will caused on runtime error by document type .
        IsTranslateItem = (nType = Outlook.OlObjectClass.olMail Or nType = Outlook.OlObjectClass.olAppointment Or _
                           nType = Outlook.OlObjectClass.olContact Or nType = Outlook.OlObjectClass.olTask Or _
                           nType = Outlook.OlObjectClass.olNote)
    End Function

    ''' <summary>
    ''' Same check as IsTranslateItem plus olPost. It gates explorer selections before whole-item
    ''' translation and dictionary lookup; a distribution list, for example, matches none of the
    ''' codes and is rejected.
    ''' </summary>
    Private Function IsTranslateItem_InToolbar(ByVal nType As Long) As Boolean
        IsTranslateItem_InToolbar = _
            (nType = Outlook.OlObjectClass.olMail Or nType = Outlook.OlObjectClass.olAppointment Or _
             nType = Outlook.OlObjectClass.olContact Or nType = Outlook.OlObjectClass.olTask Or _
             nType = Outlook.OlObjectClass.olNote Or nType = Outlook.OlObjectClass.olPost)
    End Function

    ''' <summary>
    ''' Reads the Word selection inside the one item selected in the explorer, reaching it through
    ''' that item's inspector and WordEditor. It returns an empty string, without any message, for
    ''' several selected items, an unsupported item class, no Word text or a collapsed selection; On
    ''' Error Resume Next keeps errors from reaching the caller.
    ''' </summary>
    Private Function GetSelectedText_Dictionary() As String
        On Error Resume Next
        Dim selItems As Outlook.Selection
        Dim insItem As Outlook.Inspector
        Dim wdApp As Word.Application

        GetSelectedText_Dictionary = ""

        selItems = Me.Application.ActiveExplorer.Selection
        If selItems.Count > 1 Then
            GetSelectedText_Dictionary = ""
            Exit Function
        End If

        If Not (IsTranslateItem_InToolbar(selItems.Item(1).Class)) Then
            GetSelectedText_Dictionary = ""
            Exit Function
        End If

        insItem = selItems.Item(1).GetInspector
        wdApp = insItem.WordEditor.Application
        If wdApp.Selection.Text Is Nothing Then
            GetSelectedText_Dictionary = ""
            Exit Function
        End If

        ' Start equal to End is a bare insertion point. Word still reports a character for it in
        ' Selection.Text, so this test, not the text, decides that nothing is selected.
        If wdApp.Selection.Start = wdApp.Selection.End Then
            GetSelectedText_Dictionary = ""
        Else
            GetSelectedText_Dictionary = wdApp.Selection.Text
        End If

    End Function
    ''' <summary>
    ''' Works on the active inspector, an opened item window, rather than the explorer. Unlike
    ''' GetSelectedText_Dictionary, it shows ERROR_NO_TEXT before returning an empty string when
    ''' there is no active document or the selection is collapsed.
    ''' </summary>
    Private Function GetSelectedText() As String
        On Error Resume Next
        GetSelectedText = ""

        If Me.Application.ActiveInspector.WordEditor.Application.ActiveDocument Is Nothing Then
            MsgBox(ERROR_NO_TEXT, _
                MsgBoxStyle.OkOnly + MsgBoxStyle.Information, AddinName)
            Exit Function
        Else

            Dim wdApp As Word.Application
            wdApp = Me.Application.ActiveInspector.WordEditor.Application
            If wdApp.Selection.Start = wdApp.Selection.End Then
                MsgBox(ERROR_NO_TEXT, _
                    MsgBoxStyle.OkOnly + MsgBoxStyle.Information, AddinName)
                Exit Function
            Else
                GetSelectedText = wdApp.Selection.Text
            End If
        End If

    End Function

#End Region

#Region "Commom Lib Method"

    ''' <summary>
    ''' Loads engine status from fRegistrySubkey, the same subkey ThisAddIn_Shutdown saves to.
    ''' </summary>
    Public Sub LoadSettings()
        AddinLib.LoadEngineStatus(fRegistrySubkey)
    End Sub

    ''' <summary>
    ''' False is passed straight to the library; each Initialize wrapper returns the library's own
    ''' success flag.
    ''' </summary>
    Public Function InitializeEngines() As Boolean
        Return AddinLib.InitializeEngines(False)
    End Function

    Public Function InitializeStyles() As Boolean
        Return AddinLib.InitializeStyles()
    End Function

    Public Function InitializeLookupDictionary() As Boolean
        Return AddinLib.InitializeLookupDictionary()
    End Function

    'overall status initialization
    Public Function IsEngineAvailable() As Boolean
        IsEngineAvailable = AddinLib.EngineAvailable
    End Function

    Public Function IsAgentSpeech() As Boolean
        IsAgentSpeech = AddinLib.AgentSpeechEnabled
    End Function

    'engine pair name and index
    Public Function GetEnginePairCount() As Integer
        ' Each engine list (pair, source, target and style) is exposed as a count, a name by
        ' index, the selected index and a setter, all forwarded unchanged to AddinLib, so index
        ' ranges and bounds are whatever the library enforces.
        GetEnginePairCount = AddinLib.EnginePairCount
    End Function
    Public Function GetEnginePairName(ByVal index As Integer) As String
        GetEnginePairName = AddinLib.GetEnginePairName(index)
    End Function
    Public Function GetSelectedEnginePair() As Integer
        GetSelectedEnginePair = AddinLib.SelectedEnginePair
    End Function
    Public Sub SetEnginePairIndex(ByVal selectedIndex As Integer)
        AddinLib.SetEnginePairIndex(selectedIndex)
    End Sub
    'engine source name and index
    Public Function GetEngineSourceCount() As Integer
        GetEngineSourceCount = AddinLib.EngineSourceCount
    End Function
    Public Function GetEngineSourceName(ByVal index As Integer) As String
        GetEngineSourceName = AddinLib.GetEngineSourceName(index)
    End Function
    Public Function GetSelectedEngineSource() As Integer
        GetSelectedEngineSource = AddinLib.SelectedEngineSource
    End Function
    Public Sub SetEngineSourceIndex(ByVal selectedIndex As Integer)
        AddinLib.SetEngineSourceIndex(selectedIndex)
    End Sub
    'engine target name and index
    Public Function GetEngineTargetCount() As Integer
        GetEngineTargetCount = AddinLib.EngineTargetCount
    End Function
    Public Function GetEngineTargetName(ByVal index As Integer) As String
        GetEngineTargetName = AddinLib.GetEngineTargetName(index)
    End Function
    Public Function GetSelectedEngineTarget() As Integer
        GetSelectedEngineTarget = AddinLib.SelectedEngineTarget
    End Function
    Public Sub SetEngineTargetIndex(ByVal selectedIndex As Integer)
        AddinLib.SetEngineTargetIndex(selectedIndex)
    End Sub


    ''' <summary>
    ''' Menu labels and menu content strings come from the library ready for use; this class neither
    ''' builds nor parses them.
    ''' </summary>
    Public Function GetSelectEnginePairMenuLabel() As String
        Return AddinLib.GetSelectEnginePairMenuLabel()
    End Function
    Public Function GetSelectEnginePairMenuContent() As String
        Return AddinLib.GetEnginePairDynamicMenuString()
    End Function
    Public Function GetSelectEngineSourceMenuLabel() As String
        Return AddinLib.GetSelectEngineSourceMenuLabel()
    End Function
    Public Function GetSelectEngineSourceMenuContent() As String
        Return AddinLib.GetEngineSourceDynamicMenuString()
    End Function
    Public Function GetSelectEngineTargetMenuLabel() As String
        Return AddinLib.GetSelectEngineTargetMenuLabel()
    End Function
    Public Function GetSelectEngineTargetMenuContent() As String
        Return AddinLib.GetEngineTargetDynamicMenuString()
    End Function

    ''' <summary>
    ''' The toggle button id is forwarded as is; the library decides which entry it names and
    ''' whether that entry shows as pressed.
    ''' </summary>
    Public Function GetEnginePairToggleButtonPressed(ByVal id As String) As Boolean
        Return AddinLib.GetEnginePairToggleButtonPressed(id)
    End Function
    Public Function GetEngineSourceToggleButtonPressed(ByVal id As String) As Boolean
        Return AddinLib.GetEngineSourceToggleButtonPressed(id)
    End Function
    Public Function GetEngineTargetToggleButtonPressed(ByVal id As String) As Boolean
        Return AddinLib.GetEngineTargetToggleButtonPressed(id)
    End Function

    Public Sub OnEnginePairToggleButtonClicked(ByVal id As String)
        AddinLib.OnEnginePairToggleButtonClicked(id)
    End Sub
    Public Sub OnEngineSourceToggleButtonClicked(ByVal id As String)
        AddinLib.OnEngineSourceToggleButtonClicked(id)
    End Sub
    Public Sub OnEngineTargetToggleButtonClicked(ByVal id As String)
        AddinLib.OnEngineTargetToggleButtonClicked(id)
    End Sub
    'engine style
    Public Function GetEngineStyleCount() As Integer
        GetEngineStyleCount = AddinLib.EngineStyleCount
    End Function
    Public Function GetEngineStyleName(ByVal index As Integer) As String
        GetEngineStyleName = AddinLib.GetEngineStyleName(index)
    End Function
    Public Function GetSelectedEngineStyle() As Integer
        GetSelectedEngineStyle = AddinLib.SelectedEngineStyle
    End Function
    Public Sub SetEngineStyleIndex(ByVal selectedIndex As Integer)
        AddinLib.SetEngineStyleIndex(selectedIndex)
    End Sub
    Public Function GetSelectEngineStyleMenuLabel() As String
        Return AddinLib.GetSelectEngineStyleMenuLabel()
    End Function
    Public Function GetSelectEngineStyleMenuContent() As String
        Return AddinLib.GetEngineStyleDynamicMenuString()
    End Function
    Public Function GetEngineStyleToggleButtonPressed(ByVal id As String) As Boolean
        Return AddinLib.GetEngineStyleToggleButtonPressed(id)
    End Function
    Public Sub OnEngineStyleToggleButtonClicked(ByVal id As String)
        AddinLib.OnEngineStyleToggleButtonClicked(id)
    End Sub

#End Region

#Region "Translation Handling"
    ''' <summary>
    ''' Resets the block state to no range, a count of zero and an empty source, so the next
    ''' character accepted by EntryTransBlock starts a new block.
    ''' </summary>
    Private Sub InitTransBlock()
        m_myTransRange = Nothing
        m_lTransCount = 0
        m_strSource = ""
    End Sub
    ''' <summary>
    ''' Flushes the current block. Any non-empty range forces the count to 1, so a block with both a
    ''' range and text goes to NormalTranslate. A missing range or empty text returns 1 without
    ''' translating, which TranslateSentences treats as success and keeps walking.
    ''' </summary>
    Private Function TermTransBlock() As Long
        TermTransBlock = 0
        If (m_myTransRange Is Nothing) Then
        Else
            m_lTransCount = 1
        End If

        If ((m_lTransCount = 0) Or (m_strSource = "")) Then
            TermTransBlock = 1
            Exit Function
        End If

        If (m_lTransCount = 1) Then
            TermTransBlock = NormalTranslate()
            Exit Function
        End If

    End Function

    ''' <summary>
    ''' Translates the text gathered in m_strSource and types the result at m_myTransRange. It uses
    ''' m_wdSelection, the Word selection captured by TranslationInpector, and the mode in
    ''' m_bInsert, and always returns 1.
    ''' </summary>
    Private Function NormalTranslate() As Long
        Dim strTransRes As String
        Dim myChar As Word.Range


        ' Synchronous call: the character walk waits here until the library returns the
        ' translation.
        strTransRes = AddinLib.SyncTranslate(m_strSource)

        ' For a target that is not a double-byte language a space is appended, so the next block
        ' does not run into this one; a result of "Hello" is typed as "Hello ".
        If (AddinLib.IsDoubleBytesLanguage(AddinLib.CurrentEngineTarget) = False) Then
            strTransRes = strTransRes + " "
        End If

        ' Selecting the block range moves the live Word selection held in m_wdSelection onto the
        ' source text, which the TypeText calls below either follow or replace.
        m_myTransRange.Select()

        ' The library supplies the shared source and destination font names; the selection's own
        ' font name, when it is not empty, takes precedence as the destination font.
        AddinLib.GetSharedFontName(m_strSrcFont, m_strDstFont)
        Dim strFontName As String
        strFontName = m_wdSelection.Font.Name


        If (strFontName <> "") Then
            m_strDstFont = strFontName
        End If

        ' Applies the size of the first printable character to the whole selection, so a leading
        ' tab or line break does not set the size of the typed translation.
        For Each myChar In m_wdSelection.Characters
            If (Asc(myChar.Text) >= 32) Or (Asc(myChar.Text) < 0) Then
                m_wdSelection.Font.Size = myChar.Font.Size
                Exit For
            End If
        Next
        ' Insert mode keeps the source and adds a manual line break, vbVerticalTab, then the
        ' translation after it. Overwrite mode types over the selected source.
        If (m_bInsert) Then
            m_wdSelection.Collapse(Word.WdCollapseDirection.wdCollapseEnd)
            m_wdSelection.Font.Name = m_strDstFont
            m_wdSelection.TypeText(vbVerticalTab & strTransRes)
            m_wdSelection.Font.Name = strFontName
        Else
            m_wdSelection.Font.Name = m_strDstFont
            m_wdSelection.TypeText(strTransRes)
            m_wdSelection.Font.Name = strFontName
        End If

        NormalTranslate = 1 'normal return
    End Function

    ''' <summary>
    ''' Feeds one character into the current block and returns 1, or the flush result when the
    ''' character ends the block. Printable characters join the block: Asc of 32 or more, or a
    ''' negative Asc, which Asc gives for double-byte characters. Tabs and the ralnonoCodeCR
    ''' character join it too, and any other control character ends it. Example: "A", a tab, then
    ''' "B" give m_strSource "A B" and a range covering A through B.
    ''' </summary>
    Private Function EntryTransBlock(ByVal myChar As Word.Range) As Long
        ' Pumps pending window messages on every character so the cancel dialog stays responsive;
        ' fAppBase must already exist, as TranslationOverwrite and TranslationInsert ensure.
        fAppBase.DoEvents()
        EntryTransBlock = 1
        Dim strChar As String
        Dim bIn As Boolean
        Dim bDone As Boolean

        If (Asc(myChar.Text) >= 32) Or (Asc(myChar.Text) < 0) Then
            bDone = False
            bIn = True

            If (AddinLib.IsDoubleBytesLanguage(AddinLib.CurrentEngineSource) = False) Then 'If not a Japanese translate
                If (myChar.Text = ChrW(12288)) Then  'replace general kanji space for Asian input 
                    strChar = " "
                ElseIf (myChar.Text = ChrW(8217)) Then 'replace right sing quatation to single quatate
                    strChar = "'"
                Else
                    strChar = myChar.Text
                End If
            Else
                strChar = myChar.Text
            End If

        ElseIf (Asc(myChar.Text) = 9) Then
            ' A tab is sent to the engine as one space but still extends the block range, so in
            ' overwrite mode the tab is replaced along with the text.
            bDone = False
            bIn = True
            strChar = " "

        ElseIf (Asc(myChar.Text) = ralnonoCodeCR) Then
            bDone = False
            bIn = True

            ' For a single-byte source the break is passed on as vbCrLf; for a double-byte source
            ' it is dropped from the text, while its character still stays inside the block range.
            If (AddinLib.IsDoubleBytesLanguage(AddinLib.CurrentEngineSource) = False) Then 'If not a Japanese translate
                strChar = vbCrLf
            Else
                strChar = ""
            End If

        Else
            ' The terminating character is never added to the block, so it stays in the document
            ' untouched after translation.
            bDone = True
            bIn = True
            'translate cureent buffer

        End If

        If (bDone) Then
            EntryTransBlock = TermTransBlock()
            InitTransBlock()
            Exit Function
        End If


        If (bIn) Then
            If (m_myTransRange Is Nothing) Then
                m_myTransRange = myChar
            Else
                ' Only the end moves, so the range starts at the block's first character and
                ' covers everything through the latest one, including tabs and breaks.
                m_myTransRange.End = myChar.End
            End If


        End If
        m_strSource = m_strSource & strChar 'save source for translation

    End Function
#End Region


#Region "Handling for Reading Window in Inspector translation "
    ''' <summary>
    ''' Walks SelectRange one character at a time, shrinking LastRange from the front, and feeds
    ''' each character to EntryTransBlock. It returns -1 when the user cancels, -2 on any error, and
    ''' any result of 0 or less from a block, which stops the walk. Otherwise it returns the result
    ''' of flushing the final block.
    ''' </summary>
    Private Function TranslateSentences(ByVal SelectRange As Word.Range) As Long
        On Error GoTo ErrorHandling
        Dim myChar As Word.Range

        Dim LastRange As Word.Range

        TranslateSentences = 1
        LastRange = SelectRange
        InitTransBlock()


        Do While (LastRange.Start < LastRange.End)
            If AddinLib.IsCancel Then
                TranslateSentences = -1
                Exit Function
            End If
            ' Characters(1) is read before MoveStart, so myChar still names the character being
            ' removed from the front of LastRange.
            myChar = LastRange.Characters(1)

            ' Stop before a trailing character with code ralnonoCodeCRLF when it is the last one left,
            ' so that mark is never added to a block and never replaced by a translation.
            If (Asc(myChar.Text) = ralnonoCodeCRLF) And (LastRange.Start = LastRange.End - 1) Then
                Exit Do
            End If

            LastRange.MoveStart(Word.WdUnits.wdCharacter, 1)

            TranslateSentences = EntryTransBlock(myChar)

            If (TranslateSentences <= 0) Then
                Exit Do
            End If

        Loop

        ' Text after the last terminating control character has not been translated yet, and this
        ' call flushes it. It is skipped when a block already returned 0 or less.
        If (TranslateSentences > 0) Then
            TranslateSentences = TermTransBlock()
        End If
        Exit Function
ErrorHandling:
        TranslateSentences = -2
        Exit Function
    End Function

    ''' <summary>
    ''' Entry point for in-editor translation in the active inspector. An empty selection shows
    ''' ERROR_NO_TEXT and returns False. Otherwise the cancel dialog is shown around
    ''' TranslateSentences, and True is returned whatever result lResult holds.
    ''' </summary>
    Private Function TranslationInpector(ByVal bInsert As Boolean) As Boolean

        On Error Resume Next
        Dim lResult As Long
        Dim wdSelectRange As Word.Range
        Dim wdApp As Word.Application


        TranslationInpector = False
        ' NormalTranslate reads this flag for every block to choose between insert and overwrite.
        m_bInsert = bInsert


        wdApp = Me.Application.ActiveInspector.WordEditor.Application
        If wdApp.Selection.Text.Length = 0 Then
            MsgBox(ERROR_NO_TEXT, _
                MsgBoxStyle.OkOnly + MsgBoxStyle.Information, AddinName)
            Exit Function
        End If
        ' Captured first because NormalTranslate selects each block range and types through this
        ' same selection object.
        m_wdSelection = wdApp.Selection
        wdSelectRange = wdApp.Selection.Range
        AddinLib.ShowCancelDialog()

        ' Only a normal text selection is translated; other Word selection types skip the walk but
        ' still hide the dialog, restore the cursor and return True.
        If (wdApp.Selection.Type = Word.WdSelectionType.wdSelectionNormal) Then
            Dim myRange As Word.Range
            myRange = wdApp.Selection.Range
            lResult = TranslateSentences(myRange)
        End If

        AddinLib.HideCancelDialog()
        ' Collapse with no argument collapses to the start, leaving the cursor at the beginning of
        ' the originally selected text.
        wdSelectRange.Collapse()
        wdSelectRange.Select()

        TranslationInpector = True

    End Function
#End Region

#Region "implemention of function used by toolbar and menu in Outlook"

    ''' <summary>
    ''' translate item of outlook
    ''' </summary>
    ''' <param name="itemSource">Source item provided with Outlook object model.</param>
    ''' <remarks></remarks>
    Public Sub TranslateItem(ByVal itemSource As Object, ByVal bBoth As Boolean)
        ' Translates one Outlook item, reached late bound so any supported item class works. If
        ' text is selected in the item's Word editor, only that text goes to
        ' LaunchTranslationViewerQT. Otherwise the whole body is translated into a copy of the
        ' item that is saved and displayed. With bBoth the copy's body is the trimmed original,
        ' two line breaks and the translation; without it, only the translation.
        On Error GoTo ErrorHandling

        Dim strDst As String
        Dim strSrc As String
        Dim nTrbar As Integer
        Dim pos As Integer
        Dim bIsSelected As Boolean


        strDst = ""
        strSrc = itemSource.Body

        bIsSelected = False
        ' nTrbar is the viewer mode: 1 when bBoth asks for source and translation, 2 for
        ' translation only.
        nTrbar = 1      'Merge Source and Destination, if the destination is TRTextBox
        If (bBoth = False) Then
            nTrbar = 2  'Only destination, if the destination is TRTextBox
        End If


        ' Notes skip the selection check and are always translated from their whole body.
        If (itemSource.Class <> Outlook.OlObjectClass.olNote) Then
            'without saving .oft template, it'll be failed to translate by Trtool
            'when deside if an item is selected  
            Dim insItem As Outlook.Inspector
            Dim wdApp1 As Word.Application

            insItem = itemSource.GetInspector


            wdApp1 = insItem.WordEditor.Application
            If wdApp1.Selection Is Nothing Then
                strSrc = itemSource.Body  'It is not selected.
            Else

                If wdApp1.Selection.Text Is Nothing Then
                    strSrc = itemSource.Body  'It is not selected.
                Else
                    ' A collapsed selection, where Start equals End, counts as no selection, so
                    ' the whole body is used.
                    If (wdApp1.Selection.Start = wdApp1.Selection.End) Then
                        strSrc = itemSource.Body  'It is not selected.
                    Else
                        strSrc = wdApp1.Selection.Text
                        bIsSelected = True
                    End If
                End If
            End If

        End If

        ' An empty source skips translation and leaves strDst empty; a copy is still made, holding
        ' an empty translation.
        If (strSrc <> "") Then
            strDst = AddinLib.SyncTranslate(strSrc)
            ' Cancel is checked right after translating, so a cancelled item produces neither a
            ' copy nor a viewer.
            If AddinLib.IsCancel Then
                Exit Sub
            End If
        End If


        If bIsSelected Then
            AddinLib.LaunchTranslationViewerQT(strSrc, nTrbar)
        Else
            Dim MyNewItem As Object

            ' Only the copy is modified below; the source item is only read.
            MyNewItem = itemSource.Copy


            If (itemSource.Class = Outlook.OlObjectClass.olNote) Then
                If (bBoth) Then
                    MyNewItem.Body = Trim(itemSource.Body) + vbCrLf + vbCrLf + strDst
                Else
                    MyNewItem.Body = strDst
                End If
            Else
                ' The subject prefix is the first character after " to " in the current engine
                ' pair name. Example: "English to Japanese" gives pos 8, Mid from 12 returns "J",
                ' and subject "Meeting" becomes "[J]Meeting". If " to " is absent, pos is 0 and
                ' the fourth character of the name is used.
                pos = InStr(1, AddinLib.CurrentEnginePair, " to ", CompareMethod.Text)

                MyNewItem.Subject = "[" + Mid(AddinLib.CurrentEnginePair, pos + 4, 1) + "]" + Trim(itemSource.Subject)
                If (bBoth) Then
                    MyNewItem.Body = Trim(itemSource.Body) + vbCrLf + vbCrLf + strDst
                Else
                    MyNewItem.Body = strDst
                End If
            End If

            ' The copy is saved before it is displayed.
            MyNewItem.Save()

            MyNewItem.Display()
            MyNewItem = Nothing
        End If
Done:
        Exit Sub
' Errors end the method silently through Done. Nothing is reported to the caller.
ErrorHandling:
        Resume Done
    End Sub

    ''' <summary>
    ''' translate selected items of outlook
    ''' </summary>
    ''' <param name="selItems">Selection of Outlook</param>
    ''' <remarks></remarks>
    Public Sub TranslateSelItems(ByVal selItems As Outlook.Selection, ByVal bBoth As Boolean)

        ' Checks every selected item before translating any, so one unsupported item stops the
        ' whole run with ERROR_NOT_TRANS_ITEM. Items are then translated one by one under a single
        ' cancel dialog.
        On Error Resume Next

        Dim nIndex As Long


        'if no item is selected
        If (selItems Is Nothing) Or (selItems.Count = 0) Then
            MsgBox(ERROR_NO_SELITEM, _
                MsgBoxStyle.OkOnly + MsgBoxStyle.Information, AddinName)
            Exit Sub
        End If

        For nIndex = 1 To selItems.Count Step 1
            If Not (IsTranslateItem_InToolbar(selItems.Item(nIndex).Class)) Then
                MsgBox(ERROR_NOT_TRANS_ITEM, _
                    MsgBoxStyle.OkOnly + MsgBoxStyle.Information, AddinName)
                Exit Sub
            End If
        Next
        AddinLib.ShowCancelDialog()

        For nIndex = 1 To selItems.Count Step 1
            TranslateItem(selItems.Item(nIndex), bBoth)
            ' TranslateItem returns on cancel without signalling it, so the flag is checked again
            ' here to stop after the current item.
            If AddinLib.IsCancel Then
                Exit For
            End If
        Next
        AddinLib.HideCancelDialog()
    End Sub

#End Region

#Region "Action taken when used click the menu or button in Word"
    Public Function TranslationOverwrite() As Boolean
        ' A fresh WindowsFormsApplicationBase is created for each run because EntryTransBlock
        ' calls fAppBase.DoEvents on every character.
        fAppBase = New Microsoft.VisualBasic.ApplicationServices.WindowsFormsApplicationBase
        Return TranslationInpector(False)
    End Function

    ''' <summary>
    ''' Same as TranslationOverwrite, but the source stays and the translation is added after it.
    ''' </summary>
    Public Function TranslationInsert() As Boolean
        fAppBase = New Microsoft.VisualBasic.ApplicationServices.WindowsFormsApplicationBase
        Return TranslationInpector(True)
    End Function


#End Region

#Region "Action taken when used click the menu or button in Drop-down dictionary menu"

    Public Function GetCurrentLookupDictionaryName() As String
        Return AddinLib.GetCurrentLookupDictionaryName()
    End Function

    Public Function GetLookupDynamicMenuString() As String
        Return AddinLib.GetLookupDynamicMenuString()
    End Function
    Public Function GetLookupDictionaryToggleButtonPressed(ByVal id As String) As Boolean
        Return AddinLib.GetLookupDictionaryToggleButtonPressed(id)
    End Function
    Public Sub OnLookupDictionarytoggleButtonClicked(ByVal id As String)
        AddinLib.OnLookupDictionaryToggleButtonClicked(id)
    End Sub
    ''' <summary>
    ''' Takes text from the open inspector and shows a message when nothing is selected;
    ''' OnDictionaryLookup2 reads the explorer's single selected item instead and stays silent. Both
    ''' pass the text to the library even when it is empty.
    ''' </summary>
    Public Sub OnDictionaryLookup()
        Dim seltext As String
        seltext = GetSelectedText()
        AddinLib.OnDictionaryLookup(seltext)
    End Sub

    Public Sub OnDictionaryLookup2()
        Dim seltext As String
        seltext = GetSelectedText_Dictionary()
        AddinLib.OnDictionaryLookup(seltext)
    End Sub

    Public Function GetLookupDictionaryInfo() As Long
        Return AddinLib.GetLookupDictionaryInfo()
    End Function
#End Region

#Region "Action taken when used click the menu or button in tools menu (external application)"
    ''' <summary>
    ''' The Launch methods without a suffix read text through GetSelectedText from the active
    ''' inspector. The variants ending in 2 read the explorer selection through
    ''' GetSelectedText_Dictionary, except LaunchTranslationViewer2, which takes the text from its
    ''' caller.
    ''' </summary>
    Public Function LaunchTranslationViewer() As Boolean
        Dim seltext As String
        seltext = GetSelectedText()
        Return AddinLib.LaunchTranslationViewer(seltext)
    End Function

    Public Function LaunchTranslationViewer2(ByVal txt As String) As Boolean
        Return AddinLib.LaunchTranslationViewer(txt)
    End Function

    ''' <summary>
    ''' nMode is passed through unchanged; TranslateItem calls the same library method with 1 or 2
    ''' in this position.
    ''' </summary>
    Public Function LaunchTranslationViewerQT(ByVal nMode As Integer) As Boolean
        Dim seltext As String
        seltext = GetSelectedText()
        Return AddinLib.LaunchTranslationViewerQT(seltext, nMode)
    End Function

    Public Function LaunchDictionaryViewer() As Boolean
        Dim seltext As String
        seltext = GetSelectedText()
        Return AddinLib.LaunchDictionaryViewer(seltext)
    End Function


    Public Function LaunchSearchTranslation() As Boolean
        Dim seltext As String
        seltext = GetSelectedText()
        Return AddinLib.LaunchSearchTranslation(seltext)
    End Function
    Public Function LaunchSearchTranslation2() As Boolean
        Dim seltext As String
        seltext = GetSelectedText_Dictionary()
        Return AddinLib.LaunchSearchTranslation(seltext)
    End Function
    Public Function LaunchEDXBrowser() As Boolean
        Dim seltext As String
        seltext = GetSelectedText()
        Return AddinLib.LaunchEDXBrowser(seltext)
    End Function
    Public Function LaunchEDXBrowser2() As Boolean
        Dim seltext As String
        seltext = GetSelectedText_Dictionary()
        Return AddinLib.LaunchEDXBrowser(seltext)
    End Function
    Public Function LaunchStyleManager() As Boolean
        Return AddinLib.LaunchStyleManager("")
    End Function
    Public Function LaunchFontSetup() As Boolean
        Return AddinLib.LaunchFontSetup()
    End Function

    ''' <summary>
    ''' The help file and topic come from fHtmlHelpFile and fHelpContents_item.
    ''' </summary>
    Public Function LaunchHtmlHelp() As Boolean
        Return AddinLib.LaunchHtmlHelp(fHtmlHelpFile, fHelpContents_item)
    End Function

    Public Function GetIsVistaEaro() As Integer
        Return AddinLib.GetIsVistaEaro()
    End Function
#End Region

End Class
End Namespace
