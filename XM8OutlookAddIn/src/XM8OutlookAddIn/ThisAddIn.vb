' Hosts an Outlook add-in that sends translation, dictionary lookup, viewer and speech requests to
' one shared AddinCommonLibrary.CommonLibrary instance held in AddinLib. It offers these features
' through a ribbon object created on demand and, when the Outlook major version is 12, through a
' command bar built in code. The generated section sets up the host Application, the task panes
' and the cached data before Startup fires. Startup then builds the toolbar, and Shutdown saves
' the engine status and deletes the bar. Toolbar combo boxes and buttons forward their events to
' the same library members the ribbon callbacks use, converting between the combos' 1-based list
' positions and the library's 0-based indices. In-place translation walks the Word selection one
' character at a time, collects blocks in shared m_ fields and types each block's translation over
' or after it, while whole-item translation writes the translated body into a copy of the item.
Imports Microsoft.Office.Core
Imports Outlook = Microsoft.Office.Interop.Outlook
Imports Word = Microsoft.Office.Interop.Word

Namespace XM8OutlookAddIn
<Global.Microsoft.VisualStudio.Tools.Applications.Runtime.StartupObjectAttribute(0), _
 Global.System.Security.Permissions.PermissionSetAttribute(Global.System.Security.Permissions.SecurityAction.Demand, Name:="FullTrust")> _
Partial Public NotInheritable Class ThisAddIn
    Inherits Global.Microsoft.Office.Tools.Outlook.OutlookAddInBase

    ''' <summary>
    ''' Task pane collection created by InitializeControls. BeginInitialization, EndInitialization
    ''' and OnShutdown all use it without a check, so it must be assigned before data binding or
    ''' shutdown runs.
    ''' </summary>
    Friend WithEvents CustomTaskPanes As Global.Microsoft.Office.Tools.CustomTaskPaneCollection

    ''' <summary>
    ''' Host Outlook application, assigned in Initialize from the host item named "Application".
    ''' Every toolbar, selection and inspector helper below reaches ActiveExplorer or Inspectors
    ''' through it.
    ''' </summary>
    Friend WithEvents Application As Global.Microsoft.Office.Interop.Outlook.Application

    <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Never), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute()> _
    Public Sub New(ByVal factory As Global.Microsoft.Office.Tools.Outlook.Factory, ByVal serviceProvider As Global.System.IServiceProvider)
        ' Registers this instance with the base under the names "AddIn" and "ThisAddIn". It then
        ' publishes the factory through Globals, which InitializeControls later needs to create
        ' the task pane collection.
        MyBase.New(factory, serviceProvider, "AddIn", "ThisAddIn")
        Globals.Factory = factory
    End Sub

    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Never), _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Tools.Office.ProgrammingModel.dll", "10.0.0.0")> _
    Protected Overrides Sub Initialize()
        ' Order matters here. Application must be fetched and Globals.ThisAddIn set before any
        ' step that goes through Globals, and InitializeControls must run before anything touches
        ' CustomTaskPanes.
        MyBase.Initialize()
        Me.Application = Me.GetHostItem(Of Global.Microsoft.Office.Interop.Outlook.Application)(GetType(Global.Microsoft.Office.Interop.Outlook.Application), "Application")
        Globals.ThisAddIn = Me
        Global.System.Windows.Forms.Application.EnableVisualStyles()
        Me.InitializeCachedData()
        Me.InitializeControls()
        Me.InitializeComponents()
        Me.InitializeData()
    End Sub

    <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Never), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Tools.Office.ProgrammingModel.dll", "10.0.0.0")> _
    Protected Overrides Sub FinishInitialization()
        ' Calling OnStartup raises the Startup event, so ThisAddIn_Startup, and with it the
        ' toolbar build, runs only after Initialize has finished.
        Me.OnStartup()
    End Sub

    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Tools.Office.ProgrammingModel.dll", "10.0.0.0"), _
     Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Never), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute()> _
    Protected Overrides Sub InitializeDataBindings()
        ' BindToData runs between BeginInit and EndInit. The two objects are closed in the reverse
        ' of the order they were opened: task panes first, then the add-in itself.
        Me.BeginInitialization()
        Me.BindToData()
        Me.EndInitialization()
    End Sub

    <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Never), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Tools.Office.ProgrammingModel.dll", "10.0.0.0")> _
    Private Sub InitializeCachedData()
        ' With no data host there is nothing to restore. When a host exists, cached members are
        ' filled only if its cache is already initialized.
        If (Me.DataHost Is Nothing) Then
            Return
        End If
        If Me.DataHost.IsCacheInitialized Then
            Me.DataHost.FillCachedData(Me)
        End If
    End Sub

    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Tools.Office.ProgrammingModel.dll", "10.0.0.0"), _
     Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Never)> _
    Private Sub InitializeData()
    End Sub

    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Never), _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Tools.Office.ProgrammingModel.dll", "10.0.0.0")> _
    Private Sub BindToData()
    End Sub

    ''' <summary>
    ''' StartCaching, StopCaching, IsCached and NeedsFill pass this instance and the member name
    ''' straight to DataHost. Unlike InitializeCachedData, they expect DataHost to be set.
    ''' </summary>
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
    Private Sub StartCaching(ByVal MemberName As String)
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

    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Never), _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Tools.Office.ProgrammingModel.dll", "10.0.0.0")> _
    Private Sub BeginInitialization()
        Me.BeginInit()
        Me.CustomTaskPanes.BeginInit()
    End Sub

    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Never), _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Tools.Office.ProgrammingModel.dll", "10.0.0.0")> _
    Private Sub EndInitialization()
        Me.CustomTaskPanes.EndInit()
        Me.EndInit()
    End Sub

    <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Never), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Tools.Office.ProgrammingModel.dll", "10.0.0.0")> _
    Private Sub InitializeControls()
        ' Creates the collection with no host item or container, named "CustomTaskPanes" and owned
        ' by this add-in. Globals.Factory must already have been set by the constructor.
        Me.CustomTaskPanes = Globals.Factory.CreateCustomTaskPaneCollection(Nothing, Nothing, "CustomTaskPanes", "CustomTaskPanes", Me)
    End Sub

    <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Never), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Tools.Office.ProgrammingModel.dll", "10.0.0.0")> _
    Private Sub InitializeComponents()
    End Sub

    <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute()> _
    Private Function NeedsFill(ByVal MemberName As String) As Boolean
        Return Me.DataHost.NeedsFill(Me, MemberName)
    End Function

    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Never), _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Tools.Office.ProgrammingModel.dll", "10.0.0.0")> _
    Protected Overrides Sub OnShutdown()
        ' Task panes are disposed before the base shutdown runs.
        Me.CustomTaskPanes.Dispose()
        MyBase.OnShutdown()
    End Sub

    Protected Overrides Function RequestService(ByVal serviceGuid As Guid) As Object

        ' Outlook asks for the ribbon interface by its GUID. The first such request creates a new
        ' library in AddinLib and the OutlookRibbon, and later requests return the same ribbon
        ' object. Any other service GUID goes to the base class.
        If serviceGuid = GetType(IRibbonExtensibility).GUID Then
            If ribbon Is Nothing Then
                AddinLib = New AddinCommonLibrary.CommonLibrary()
                ribbon = New OutlookRibbon(Me)
            End If
            Return ribbon
        End If
        Return MyBase.RequestService(serviceGuid)

    End Function

    Private Sub ThisAddIn_Startup() Handles Me.Startup

        ' Application.Version is split on dots and the first part parsed as the major version, so
        ' "12.0.0.4518" gives 12. Only that value, marked as Office 2007 by the existing note,
        ' builds the command bar. Every other version relies on the ribbon alone.
        Dim MajorVersion As String() = Application.Version.Split(".")
        If Int32.Parse(MajorVersion(0)) = 12 Then  'Office2007
            AddToolbar()
        End If

    End Sub

    Private Sub ThisAddIn_Shutdown() Handles Me.Shutdown

        ' Saves engine status under fRegistrySubkey. AddinLib must already exist here, created by
        ' either RequestService or AddToolbar. The toolbar is then deleted if one was built or
        ' found.
        AddinLib.SaveEngineStatus(fRegistrySubkey)
        If g_CommandBar IsNot Nothing Then
            g_CommandBar.Delete()
        End If

    End Sub

    ''' <summary>
    ''' Toolbar controls are held WithEvents so their Change and Click handlers further down fire.
    ''' The controls AddToolbar creates are assigned there, and ChangeEnginePair later toggles the
    ''' engine-dependent ones.
    ''' </summary>
    Private WithEvents g_ComboEngine As CommandBarComboBox
    Private WithEvents g_BtnTransOver As CommandBarButton
    Private WithEvents g_BtnTransInsert As CommandBarButton

    Private WithEvents g_ComboSource As CommandBarComboBox
    Private WithEvents g_ComboTarget As CommandBarComboBox
    Private WithEvents g_ComboStyle As CommandBarComboBox
    Private WithEvents g_BtnTransViewer As CommandBarButton
    Private WithEvents g_BtnDictViewer As CommandBarButton
    Private WithEvents g_BtnSrchTrans As CommandBarButton
    Private WithEvents g_BtnEDXBrowser As CommandBarButton
    Private WithEvents g_BtnAgentSpeech As CommandBarButton
    Private WithEvents g_BtnAgentPinyin As CommandBarButton
    Private WithEvents g_BtnStyleManager As CommandBarButton
    Private WithEvents g_BtnFontSet As CommandBarButton
    Private WithEvents g_BtnAddinHelp As CommandBarButton

    ' LookUp Dictionary
    Private WithEvents p_mySubBtnRALNONOLookup_00 As CommandBarButton
    Private WithEvents p_mySubBtnRALNONOLookup_01 As CommandBarButton
    Private WithEvents p_mySubBtnRALNONOLookup_02 As CommandBarButton
    Private WithEvents p_mySubBtnRALNONOLookup_03 As CommandBarButton
    Private WithEvents p_mySubBtnRALNONOLookup_04 As CommandBarButton
    Private WithEvents p_mySubBtnRALNONOLookup_05 As CommandBarButton
    Private WithEvents p_mySubBtnRALNONOLookup_06 As CommandBarButton
    Private WithEvents p_mySubBtnRALNONOLookup_07 As CommandBarButton
    Private WithEvents p_mySubBtnRALNONOLookup_08 As CommandBarButton
    Private WithEvents p_mySubBtnRALNONOLookup_09 As CommandBarButton

    Private Sub AddToolbar() ' toolbar add-in for Office 2007

        ' The library is created here only if a ribbon request has not already done so. Engine,
        ' style and dictionary lists must be loaded before the combos and lookup buttons are
        ' filled further down.
        If AddinLib Is Nothing Then
            AddinLib = New AddinCommonLibrary.CommonLibrary()
        End If
        ' Toolbar settings are read from the fRegistrySubkey_InToolbar key before the engine,
        ' style and dictionary lists are initialized.
        AddinLib.LoadEngineStatus(fRegistrySubkey_InToolbar)
        InitializeEngines_InToolbar()
        InitializeStyles_InToolbar()
        InitializeLookupDictionary_InToolbar()
        ' Engine availability and the speech flag are captured once here. IsEngineEnable sets the
        ' Enabled state of the engine-dependent buttons created below and is refreshed by
        ' ChangeEnginePair.
        IsEngineEnable = AddinLib.EngineAvailable
        IsAgentSpeech_ToolBar = AddinLib.AgentSpeechEnabled

        Dim myCmdBar As CommandBar
        Dim myCmdBarCtrl As CommandBarControl

        Dim myToolBarAttr As ToolBarAtribute = New ToolBarAtribute

        g_CommandBars = Application.ActiveExplorer.CommandBars

        ' Reuses an existing bar named fToolBarName and deletes all its controls, so a repeated
        ' startup does not duplicate buttons. A new bar is added at the top only when no bar
        ' matches.
        For Each myCmdBar In g_CommandBars
            If myCmdBar.Name = fToolBarName Then
                g_CommandBar = myCmdBar
                For Each myCmdBarCtrl In g_CommandBar.Controls
                    myCmdBarCtrl.Delete()
                Next
            End If
        Next

        If g_CommandBar Is Nothing Then
            g_CommandBar = g_CommandBars.Add(fToolBarName, MsoBarPosition.msoBarTop)
        End If

        Dim nShortCutStyle As Integer
        ' nShortCutStyle halves the combo widths when GetIsVistaEaro reports nonzero. Each combo
        ' is then 120 / 2 = 60 wide, and 120 wide otherwise; the drop-down list stays 120 wide in
        ' both cases.
        If AddinLib.GetIsVistaEaro <> 0 Then
            nShortCutStyle = 2
        Else
            nShortCutStyle = 1
        End If

        ' With more than eight engine pairs the toolbar gets separate source and target combos
        ' (attribute slots 1 and 2); with eight or fewer it gets one combined pair combo (slot 0).
        ' For example, 9 pairs give two combos and 8 give one. The same test is repeated when the
        ' lists are filled, so both tests must stay in step.
        If (GetEnginePairCount_InToolbar() > 8) Then
            ' Each control takes its type and parameter from its ToolBarAtribute slot, then its
            ' caption, tag, style, parameter and group break from the same slot index. When
            ' changing a control, keep all of its slot indices the same.
            g_ComboSource = g_CommandBar.Controls.Add(type:=myToolBarAttr.ControlTypes(1), _
                                                   Id:=Reflection.Missing.Value, _
                                                   Parameter:=myToolBarAttr.ControlKeys(1), _
                                                   Temporary:=Reflection.Missing.Value)

            With g_ComboSource
                .Caption = myToolBarAttr.ControlCaptions(1)
                .Tag = myToolBarAttr.ControlKeys(1)
                .Style = CType(myToolBarAttr.ControlStyles(1), MsoComboStyle)
                .Parameter = myToolBarAttr.ControlParams(1)
                .BeginGroup = myToolBarAttr.ControlBeginGroups(1)
                .Width = 120 / nShortCutStyle
                .DropDownWidth = 120
            End With

            g_ComboTarget = g_CommandBar.Controls.Add(type:=myToolBarAttr.ControlTypes(2), _
                                                   Id:=Reflection.Missing.Value, _
                                                   Parameter:=myToolBarAttr.ControlKeys(2), _
                                                   Temporary:=Reflection.Missing.Value)

            With g_ComboTarget
                .Caption = myToolBarAttr.ControlCaptions(2)
                .Tag = myToolBarAttr.ControlKeys(2)
                .Style = CType(myToolBarAttr.ControlStyles(2), MsoComboStyle)
                .Parameter = myToolBarAttr.ControlParams(2)
                .BeginGroup = myToolBarAttr.ControlBeginGroups(2)
                .Width = 120 / nShortCutStyle
                .DropDownWidth = 120
            End With
        Else
            g_ComboEngine = g_CommandBar.Controls.Add(type:=myToolBarAttr.ControlTypes(0), _
                                                   Id:=Reflection.Missing.Value, _
                                                   Parameter:=myToolBarAttr.ControlKeys(0), _
                                                   Temporary:=Reflection.Missing.Value)

            With g_ComboEngine
                .Caption = myToolBarAttr.ControlCaptions(0)
                .Tag = myToolBarAttr.ControlKeys(0)
                .Style = CType(myToolBarAttr.ControlStyles(0), MsoComboStyle)
                .Parameter = myToolBarAttr.ControlParams(0)
                .BeginGroup = myToolBarAttr.ControlBeginGroups(0)
                .Width = 120 / nShortCutStyle
                .DropDownWidth = 120
            End With
        End If

        ' The style combo (slot 3) is created whichever engine layout was chosen.
        ' SetStyleList_InToolbar may hide it later when there are no styles.
        g_ComboStyle = g_CommandBar.Controls.Add(type:=myToolBarAttr.ControlTypes(3), _
                                               Id:=Reflection.Missing.Value, _
                                               Parameter:=myToolBarAttr.ControlKeys(3), _
                                               Temporary:=Reflection.Missing.Value)

        With g_ComboStyle
            .Caption = myToolBarAttr.ControlCaptions(3)
            .Tag = myToolBarAttr.ControlKeys(3)
            .Style = CType(myToolBarAttr.ControlStyles(3), MsoComboStyle)
            .Parameter = myToolBarAttr.ControlParams(3)
            .BeginGroup = myToolBarAttr.ControlBeginGroups(3)
            .Width = 120 / nShortCutStyle
            .DropDownWidth = 120
        End With

        ' Controls appear in the order they are added, which differs from slot order: slots 4, 5
        ' and 6, then the lookup popup in slot 12, then slots 7, 9, 8, 10, 13 and 11.
        g_BtnTransOver = g_CommandBar.Controls.Add(type:=myToolBarAttr.ControlTypes(4), _
                                               Id:=Reflection.Missing.Value, _
                                               Parameter:=myToolBarAttr.ControlKeys(4), _
                                               Temporary:=Reflection.Missing.Value)

        With g_BtnTransOver
            .Caption = myToolBarAttr.ControlCaptions(4)
            .Tag = myToolBarAttr.ControlKeys(4)
            .Style = CType(myToolBarAttr.ControlStyles(4), MsoButtonStyle)
            .Parameter = myToolBarAttr.ControlParams(4)
            .BeginGroup = myToolBarAttr.ControlBeginGroups(4)
            ' Button images come from named resources through PictureConverter. Enabled follows
            ' the engine availability captured above.
            .Picture = PictureConverter.ResourcePictureDisp("TransOver")
            .Enabled = IsEngineEnable
        End With

        g_BtnTransInsert = g_CommandBar.Controls.Add(type:=myToolBarAttr.ControlTypes(5), _
                                               Id:=Reflection.Missing.Value, _
                                               Parameter:=myToolBarAttr.ControlKeys(5), _
                                               Temporary:=Reflection.Missing.Value)

        With g_BtnTransInsert
            .Caption = myToolBarAttr.ControlCaptions(5)
            .Tag = myToolBarAttr.ControlKeys(5)
            .Style = CType(myToolBarAttr.ControlStyles(5), MsoButtonStyle)
            .Parameter = myToolBarAttr.ControlParams(5)
            .BeginGroup = myToolBarAttr.ControlBeginGroups(5)
            .Picture = PictureConverter.ResourcePictureDisp("TransInsert")
            .Enabled = IsEngineEnable
        End With

        g_BtnTransViewer = g_CommandBar.Controls.Add(type:=myToolBarAttr.ControlTypes(6), _
                                               Id:=Reflection.Missing.Value, _
                                               Parameter:=myToolBarAttr.ControlKeys(6), _
                                               Temporary:=Reflection.Missing.Value)

        With g_BtnTransViewer
            .Caption = myToolBarAttr.ControlCaptions(6)
            .Tag = myToolBarAttr.ControlKeys(6)
            .Style = CType(myToolBarAttr.ControlStyles(6), MsoButtonStyle)
            .Parameter = myToolBarAttr.ControlParams(6)
            .BeginGroup = myToolBarAttr.ControlBeginGroups(6)
            .Picture = PictureConverter.ResourcePictureDisp("SendToTA")
            .Enabled = IsEngineEnable
        End With

        ' LookUp Dictionary
        p_myPopupSelectDict = g_CommandBar.Controls.Add(type:=myToolBarAttr.ControlTypes(12), _
                                               Id:=Reflection.Missing.Value, _
                                               Parameter:=myToolBarAttr.ControlKeys(12), _
                                               Temporary:=Reflection.Missing.Value)

        ' The lookup popup (slot 12) holds the per-dictionary sub-buttons, which are created after
        ' all the top-level controls. CreateLookupSubCommand replaces its caption with the name of
        ' the current dictionary.
        With p_myPopupSelectDict
            .Caption = myToolBarAttr.ControlCaptions(12)
            .Tag = myToolBarAttr.ControlKeys(12)
            .Parameter = myToolBarAttr.ControlParams(12)
            .BeginGroup = myToolBarAttr.ControlBeginGroups(12)
            .Enabled = IsEngineEnable
        End With

        g_BtnDictViewer = g_CommandBar.Controls.Add(type:=myToolBarAttr.ControlTypes(7), _
                                               Id:=Reflection.Missing.Value, _
                                               Parameter:=myToolBarAttr.ControlKeys(7), _
                                               Temporary:=Reflection.Missing.Value)

        With g_BtnDictViewer
            .Caption = myToolBarAttr.ControlCaptions(7)
            .Tag = myToolBarAttr.ControlKeys(7)
            .Style = CType(myToolBarAttr.ControlStyles(7), MsoButtonStyle)
            .Parameter = myToolBarAttr.ControlParams(7)
            .BeginGroup = myToolBarAttr.ControlBeginGroups(7)
            .Picture = PictureConverter.ResourcePictureDisp("DictionaryViewer")
            .Enabled = IsEngineEnable
        End With

        g_BtnEDXBrowser = g_CommandBar.Controls.Add(type:=myToolBarAttr.ControlTypes(9), _
                                               Id:=Reflection.Missing.Value, _
                                               Parameter:=myToolBarAttr.ControlKeys(9), _
                                               Temporary:=Reflection.Missing.Value)

        With g_BtnEDXBrowser
            .Caption = myToolBarAttr.ControlCaptions(9)
            .Tag = myToolBarAttr.ControlKeys(9)
            .Style = CType(myToolBarAttr.ControlStyles(9), MsoButtonStyle)
            .Parameter = myToolBarAttr.ControlParams(9)
            .BeginGroup = myToolBarAttr.ControlBeginGroups(9)
            .Picture = PictureConverter.ResourcePictureDisp("EDXBrowser")
            .Enabled = IsEngineEnable
        End With

        g_BtnSrchTrans = g_CommandBar.Controls.Add(type:=myToolBarAttr.ControlTypes(8), _
                                               Id:=Reflection.Missing.Value, _
                                               Parameter:=myToolBarAttr.ControlKeys(8), _
                                               Temporary:=Reflection.Missing.Value)

        With g_BtnSrchTrans
            .Caption = myToolBarAttr.ControlCaptions(8)
            .Tag = myToolBarAttr.ControlKeys(8)
            .Style = CType(myToolBarAttr.ControlStyles(8), MsoButtonStyle)
            .Parameter = myToolBarAttr.ControlParams(8)
            .BeginGroup = myToolBarAttr.ControlBeginGroups(8)
            .Picture = PictureConverter.ResourcePictureDisp("SearchTranslation")
            .Enabled = IsEngineEnable
        End With

        g_BtnStyleManager = g_CommandBar.Controls.Add(type:=myToolBarAttr.ControlTypes(10), _
                                               Id:=Reflection.Missing.Value, _
                                               Parameter:=myToolBarAttr.ControlKeys(10), _
                                               Temporary:=Reflection.Missing.Value)

        With g_BtnStyleManager
            .Caption = myToolBarAttr.ControlCaptions(10)
            .Tag = myToolBarAttr.ControlKeys(10)
            .Style = CType(myToolBarAttr.ControlStyles(10), MsoButtonStyle)
            .Parameter = myToolBarAttr.ControlParams(10)
            .BeginGroup = myToolBarAttr.ControlBeginGroups(10)
            .Picture = PictureConverter.ResourcePictureDisp("StyleManager")
            .Enabled = IsEngineEnable
        End With

        g_BtnFontSet = g_CommandBar.Controls.Add(type:=myToolBarAttr.ControlTypes(13), _
                                               Id:=Reflection.Missing.Value, _
                                               Parameter:=myToolBarAttr.ControlKeys(13), _
                                               Temporary:=Reflection.Missing.Value)

        ' The font setup and help buttons get no Enabled value here, and ChangeEnginePair does not
        ' touch them, so engine availability never affects them.
        With g_BtnFontSet
            .Caption = myToolBarAttr.ControlCaptions(13)
            .Tag = myToolBarAttr.ControlKeys(13)
            .Style = CType(myToolBarAttr.ControlStyles(13), MsoButtonStyle)
            .Parameter = myToolBarAttr.ControlParams(13)
            .BeginGroup = myToolBarAttr.ControlBeginGroups(13)
            .Picture = PictureConverter.ResourcePictureDisp("FontSetup")
        End With

        g_BtnAddinHelp = g_CommandBar.Controls.Add(type:=myToolBarAttr.ControlTypes(11), _
                                               Id:=Reflection.Missing.Value, _
                                               Parameter:=myToolBarAttr.ControlKeys(11), _
                                               Temporary:=Reflection.Missing.Value)

        With g_BtnAddinHelp
            .Caption = myToolBarAttr.ControlCaptions(11)
            .Tag = myToolBarAttr.ControlKeys(11)
            .Style = CType(myToolBarAttr.ControlStyles(11), MsoButtonStyle)
            .Parameter = myToolBarAttr.ControlParams(11)
            .BeginGroup = myToolBarAttr.ControlBeginGroups(11)
            .Picture = PictureConverter.ResourcePictureDisp("AddinHelp")
        End With

        ' Creates up to ten sub-buttons, for dictionary indices 0 to 9. CreateLookupSubCommand
        ' returns Nothing for indices at or beyond the dictionary count. With three dictionaries,
        ' fields 00 to 02 are set and 03 to 09 stay Nothing, which DoLookupSubCommand checks for.
        If (p_myPopupSelectDict IsNot Nothing) Then
            p_mySubBtnRALNONOLookup_00 = CreateLookupSubCommand(p_myPopupSelectDict, myToolBarAttr, 0)
            p_mySubBtnRALNONOLookup_01 = CreateLookupSubCommand(p_myPopupSelectDict, myToolBarAttr, 1)
            p_mySubBtnRALNONOLookup_02 = CreateLookupSubCommand(p_myPopupSelectDict, myToolBarAttr, 2)
            p_mySubBtnRALNONOLookup_03 = CreateLookupSubCommand(p_myPopupSelectDict, myToolBarAttr, 3)
            p_mySubBtnRALNONOLookup_04 = CreateLookupSubCommand(p_myPopupSelectDict, myToolBarAttr, 4)
            p_mySubBtnRALNONOLookup_05 = CreateLookupSubCommand(p_myPopupSelectDict, myToolBarAttr, 5)
            p_mySubBtnRALNONOLookup_06 = CreateLookupSubCommand(p_myPopupSelectDict, myToolBarAttr, 6)
            p_mySubBtnRALNONOLookup_07 = CreateLookupSubCommand(p_myPopupSelectDict, myToolBarAttr, 7)
            p_mySubBtnRALNONOLookup_08 = CreateLookupSubCommand(p_myPopupSelectDict, myToolBarAttr, 8)
            p_mySubBtnRALNONOLookup_09 = CreateLookupSubCommand(p_myPopupSelectDict, myToolBarAttr, 9)
        End If

        ' The bar is shown and limited to non-vertical docking before its lists are filled.
        g_CommandBar.Visible = True
        g_CommandBar.Protection = MsoBarProtection.msoBarNoVerticalDock

        ' Combo items are 1-based, while the library counts from 0. Item i shows name i - 1, and
        ' the saved selection is shown by adding 1, so saved source index 0 selects the first
        ' item. Source names and target names each get their own fixed suffix.
        If (GetEnginePairCount_InToolbar() > 8) Then
            For i = 1 To GetEngineSourceCount_InToolbar()
                g_ComboSource.AddItem(GetEngineSourceName_InToolbar(i - 1) & "から", i)
            Next

            For i = 1 To GetEngineTargetCount_InToolbar()
                g_ComboTarget.AddItem(GetEngineTargetName_InToolbar(i - 1) & "へ", i)
            Next

            g_ComboSource.ListIndex = GetSelectedEngineSource_InToolbar() + 1
            g_ComboTarget.ListIndex = GetSelectedEngineTarget_InToolbar() + 1
        Else
            For i = 1 To GetEnginePairCount_InToolbar()
                g_ComboEngine.AddItem(GetEnginePairName_InToolbar(i - 1), i)
            Next

            g_ComboEngine.ListIndex = GetSelectedEnginePair_InToolbar() + 1
        End If

        ' Rebuilding the style list selects item 1. That choice is then replaced by the saved
        ' style index plus 1.
        SetStyleList_InToolbar()
        g_ComboStyle.ListIndex = GetSelectedEngineStyle_InToolbar() + 1

    End Sub

    ' Function for Toolbar and Ribbon
    Private Function IsDocumentOpen() As Boolean

        ' Returns True whenever an explorer window is active. It does not check for an open item
        ' or document.
        IsDocumentOpen = True
        If (Me.Application.ActiveExplorer Is Nothing) Then
            IsDocumentOpen = False
        End If

    End Function

    Private Function IsExplorerOpen_InToolbar() As Boolean

        ' Returns False silently when no explorer is active. It returns False with the
        ' ERROR_NO_SELITEM message when the explorer has no selected items. The translate buttons
        ' stop in either case.
        IsExplorerOpen_InToolbar = True
        If Application.ActiveExplorer Is Nothing Then
            IsExplorerOpen_InToolbar = False
            Exit Function
        End If
        On Error Resume Next
        If Application.ActiveExplorer.Selection Is Nothing Or _
                    Application.ActiveExplorer.Selection.Count = 0 Then
            MsgBox(ERROR_NO_SELITEM, MsgBoxStyle.Information, AddinName)
            IsExplorerOpen_InToolbar = False
        End If

    End Function

    Private Function IsDocumentOpen_InToolbar() As Boolean

        ' Same explorer test as IsDocumentOpen.
        IsDocumentOpen_InToolbar = True
        If (Me.Application.ActiveExplorer Is Nothing) Then
            IsDocumentOpen_InToolbar = False
        End If

    End Function

    Private Function IsTranslateItem(ByVal nType As Long) As Boolean

        ' Accepts mail, appointment, contact, task and note items by their OlObjectClass value.
        ' Any other class gives False.
        IsTranslateItem = False

        If (nType = Outlook.OlObjectClass.olMail) Or _
           (nType = Outlook.OlObjectClass.olAppointment) Or _
           (nType = Outlook.OlObjectClass.olContact) Or _
           (nType = Outlook.OlObjectClass.olTask) Or _
           (nType = Outlook.OlObjectClass.olNote) Then
            IsTranslateItem = True
        End If

    End Function

    Private Function IsTranslateItem_InToolbar(ByVal nType As Long) As Boolean

        IsTranslateItem_InToolbar = False

        ' Also accepts post items, in addition to the classes IsTranslateItem allows. Every
        ' toolbar selection check uses this version.
        If (nType = Outlook.OlObjectClass.olMail) Or _
           (nType = Outlook.OlObjectClass.olAppointment) Or _
           (nType = Outlook.OlObjectClass.olContact) Or _
           (nType = Outlook.OlObjectClass.olTask) Or _
           (nType = Outlook.OlObjectClass.olNote) Or _
           (nType = Outlook.OlObjectClass.olPost) Then
            IsTranslateItem_InToolbar = True
        End If

    End Function

    Private Function GetSelectedText_Dictionary() As String

        ' Returns an empty string, with no message, when more than one item is selected, the
        ' item's class is not accepted, or its editor has no selection. Callers check the length
        ' before launching anything. The text is read from the Word editor of the selected item's
        ' inspector.
        On Error Resume Next

        Dim myWordApp As Word.Application
        GetSelectedText_Dictionary = ""

        Dim myItems As Outlook.Selection = Application.ActiveExplorer.Selection
        If (myItems.Count > 1) Then
            GetSelectedText_Dictionary = ""
            Exit Function
        End If

        ' Once more than one item has been ruled out, Item(1) is the item checked and read.
        If (True <> IsTranslateItem_InToolbar(myItems.Item(1).Class)) Then
            GetSelectedText_Dictionary = ""
            Exit Function
        End If

        Dim myInspector As Outlook.Inspector = myItems.Item(1).GetInspector
        myWordApp = myInspector.WordEditor.Application

        If (myWordApp.Selection.Text Is Nothing) Then
            GetSelectedText_Dictionary = ""
            Exit Function
        End If

        ' A caret with Start equal to End counts as empty, even when Text is not Nothing.
        If (myWordApp.Selection.Start = myWordApp.Selection.End) Then
            GetSelectedText_Dictionary = ""
            Exit Function
        Else
            GetSelectedText_Dictionary = myWordApp.Selection.Text
        End If

    End Function

    ' Function for Toolbar and Ribbon
    Private Function GetSelectedText() As String

        ' Reads the selection from the Word editor of the first inspector in the Inspectors
        ' collection, not from the explorer. It shows ERROR_NO_SELTEXT and returns an empty string
        ' when there is no active document or the selection is collapsed.
        On Error Resume Next

        GetSelectedText = ""
        If (Me.Application.Inspectors.Item(1).WordEditor.Application.ActiveDocument Is Nothing) Then
            MsgBox(ERROR_NO_SELTEXT, MsgBoxStyle.Information, AddinName)
            Exit Function
        End If

        Dim myWordApp As Word.Application
        myWordApp = Me.Application.Inspectors.Item(1).WordEditor.Application

        If myWordApp.Selection.Start = myWordApp.Selection.End Then
            MsgBox(ERROR_NO_SELTEXT, MsgBoxStyle.Information, AddinName)
            Exit Function
        End If

        GetSelectedText = myWordApp.Selection.Text

    End Function

    ' Function for Toolbar and Ribbon
    Private Function GetSelectedText_InToolbar(ByVal noItem As String, ByVal manyItems As String, ByVal notItems As String) As String

        ' The three message arguments let each caller choose the wording: noItem for an empty
        ' selection, manyItems for more than one item, notItems for an unsupported class. The
        ' result joins the subject and body with a blank line, so subject "Hi" and body "Text"
        ' give "Hi", CRLF, CRLF, "Text".
        On Error Resume Next
        GetSelectedText_InToolbar = ""

        Dim myItems As Outlook.Selection = Application.ActiveExplorer.Selection

        If myItems Is Nothing Or myItems.Count = 0 Then
            MsgBox(noItem, MsgBoxStyle.Information, AddinName)
            Exit Function
        End If

        If (myItems.Count > 1) Then
            MsgBox(manyItems, MsgBoxStyle.Information, AddinName)
            Exit Function
        End If

        If (True <> IsTranslateItem_InToolbar(myItems.Item(1).Class)) Then
            MsgBox(notItems, MsgBoxStyle.Information, AddinName)
            Exit Function
        End If

        GetSelectedText_InToolbar = myItems.Item(1).Subject & vbCrLf & vbCrLf & myItems.Item(1).Body

    End Function

    ' Function for Toolbar and Ribbon
    Public Sub LoadSettings()

        ' Reads engine status from fRegistrySubkey, the same key ThisAddIn_Shutdown saves to.
        AddinLib.LoadEngineStatus(fRegistrySubkey)

    End Sub

    ' Function for Toolbar and Ribbon
    Public Function InitializeEngines() As Boolean

        ' The plain initializers and their _InToolbar copies call the same library members with
        ' the same arguments. Engines are always initialized with False.
        Return AddinLib.InitializeEngines(False)

    End Function

    ' Function for Toolbar and Ribbon
    Public Function InitializeStyles() As Boolean

        Return AddinLib.InitializeStyles()

    End Function

    ' Function for Toolbar and Ribbon
    Public Function InitializeLookupDictionary() As Boolean

        Return AddinLib.InitializeLookupDictionary()

    End Function

    ' Function for Toolbar and Ribbon
    Public Function IsEngineAvailable() As Boolean

        ' Availability and the speech flag are read from the library on each call. IsEngineEnable,
        ' by contrast, changes only in AddToolbar and ChangeEnginePair.
        IsEngineAvailable = AddinLib.EngineAvailable()

    End Function

    ' Function for Toolbar and Ribbon
    Public Function IsAgentSpeech() As Boolean

        Return AddinLib.AgentSpeechEnabled()

    End Function

    Public Function InitializeEngines_InToolbar() As Boolean

        Return AddinLib.InitializeEngines(False)

    End Function

    Public Function InitializeStyles_InToolbar() As Boolean

        Return AddinLib.InitializeStyles()

    End Function

    Public Function InitializeLookupDictionary_InToolbar() As Boolean

        Return AddinLib.InitializeLookupDictionary()

    End Function

    Public Function IsAgentSpeech_InToolbar() As Boolean

        Return AddinLib.AgentSpeechEnabled()

    End Function

    ' Extension Functions for Ribbon
    ' Function for Toolbar and Ribbon
    Public Function GetEnginePairCount() As Integer

        ' The pair, source and target accessors use 0-based indices. Their _InToolbar copies call
        ' the same library members, so a selection made through one set is what the other reports.
        GetEnginePairCount = AddinLib.EnginePairCount()

    End Function

    Public Function GetEnginePairName(ByVal index As Integer) As String

        GetEnginePairName = AddinLib.GetEnginePairName(index)

    End Function

    Public Function GetSelectedEnginePair() As Integer

        GetSelectedEnginePair = AddinLib.SelectedEnginePair()

    End Function

    ''' <summary>
    ''' Setting an index here only updates the library. Unlike the toolbar combo handlers, it does
    ''' not rebuild the style list or refresh button states.
    ''' </summary>
    Public Sub SetEnginePairIndex(ByVal selectedIndex As Integer)

        AddinLib.SetEnginePairIndex(selectedIndex)

    End Sub

    ' Function for Toolbar and Ribbon
    Public Function GetEngineSourceCount() As Integer

        GetEngineSourceCount = AddinLib.EngineSourceCount()

    End Function

    Public Function GetEngineSourceName(ByVal index As Integer) As String

        GetEngineSourceName = AddinLib.GetEngineSourceName(index)

    End Function

    Public Function GetSelectedEngineSource() As Integer

        GetSelectedEngineSource = AddinLib.SelectedEngineSource()

    End Function

    Public Sub SetEngineSourceIndex(ByVal selectedIndex As Integer)

        AddinLib.SetEngineSourceIndex(selectedIndex)

    End Sub

    ' Function for Toolbar and Ribbon
    Public Function GetEngineTargetCount() As Integer

        GetEngineTargetCount = AddinLib.EngineTargetCount()

    End Function

    Public Function GetEngineTargetName(ByVal index As Integer) As String

        GetEngineTargetName = AddinLib.GetEngineTargetName(index)

    End Function

    Public Function GetSelectedEngineTarget() As Integer

        GetSelectedEngineTarget = AddinLib.SelectedEngineTarget()

    End Function

    Public Sub SetEngineTargetIndex(ByVal selectedIndex As Integer)

        AddinLib.SetEngineTargetIndex(selectedIndex)

    End Sub


    ' Callback Functions for Ribbon
    ' Function for Toolbar and Ribbon
    Public Function GetSelectEnginePairMenuLabel() As String

        ' Menu callbacks return the labels and dynamic menu strings the library builds. Toggle
        ' callbacks pass the control id through unchanged, so the library decides the id format.
        GetSelectEnginePairMenuLabel = AddinLib.GetSelectEnginePairMenuLabel()

    End Function

    Public Function GetSelectEnginePairMenuContent() As String

        GetSelectEnginePairMenuContent = AddinLib.GetEnginePairDynamicMenuString()

    End Function

    Public Function GetSelectEngineSourceMenuLabel() As String

        GetSelectEngineSourceMenuLabel = AddinLib.GetSelectEngineSourceMenuLabel()

    End Function

    Public Function GetSelectEngineSourceMenuContent() As String

        GetSelectEngineSourceMenuContent = AddinLib.GetEngineSourceDynamicMenuString()

    End Function

    Public Function GetSelectEngineTargetMenuLabel() As String

        GetSelectEngineTargetMenuLabel = AddinLib.GetSelectEngineTargetMenuLabel()

    End Function

    Public Function GetSelectEngineTargetMenuContent() As String

        GetSelectEngineTargetMenuContent = AddinLib.GetEngineTargetDynamicMenuString()

    End Function

    Public Function GetEnginePairToggleButtonPressed(ByVal id As String) As Boolean

        GetEnginePairToggleButtonPressed = AddinLib.GetEnginePairToggleButtonPressed(id)

    End Function

    Public Function GetEngineSourceToggleButtonPressed(ByVal id As String) As Boolean

        GetEngineSourceToggleButtonPressed = AddinLib.GetEngineSourceToggleButtonPressed(id)

    End Function

    Public Function GetEngineTargetToggleButtonPressed(ByVal id As String) As Boolean

        GetEngineTargetToggleButtonPressed = AddinLib.GetEngineTargetToggleButtonPressed(id)

    End Function

    ''' <summary>
    ''' Click callbacks forward the control id to the library. The library updates the selection
    ''' that the matching Get...ToggleButtonPressed callbacks then report.
    ''' </summary>
    Public Sub OnEnginePairToggleButtonClicked(ByVal id As String)

        AddinLib.OnEnginePairToggleButtonClicked(id)

    End Sub

    Public Sub OnEngineSourceToggleButtonClicked(ByVal id As String)

        AddinLib.OnEngineSourceToggleButtonClicked(id)

    End Sub

    Public Sub OnEngineTargetToggleButtonClicked(ByVal id As String)

        AddinLib.OnEngineTargetToggleButtonClicked(id)

    End Sub


    ' This Callback Functions are for V4 ComboBox
    ' Function for Toolbar and Ribbon
    Public Function GetEnginePairCount_InToolbar() As Integer

        ' AddToolbar uses this both to choose the combo layout (more than eight pairs) and to
        ' bound the loop that fills the pair list.
        GetEnginePairCount_InToolbar = AddinLib.EnginePairCount()

    End Function

    Public Function GetEnginePairName_InToolbar(ByVal index As Integer) As String

        GetEnginePairName_InToolbar = AddinLib.GetEnginePairName(index)

    End Function

    Public Function GetSelectedEnginePair_InToolbar() As Integer

        GetSelectedEnginePair_InToolbar = AddinLib.SelectedEnginePair()

    End Function

    Public Sub SetEnginePairIndex_InToolbar(ByVal selectedIndex As Integer)

        AddinLib.SetEnginePairIndex(selectedIndex)

    End Sub

    ' Function for Toolbar and Ribbon
    Public Function GetEngineSourceCount_InToolbar() As Integer

        GetEngineSourceCount_InToolbar = AddinLib.EngineSourceCount()

    End Function

    Public Function GetEngineSourceName_InToolbar(ByVal index As Integer) As String

        GetEngineSourceName_InToolbar = AddinLib.GetEngineSourceName(index)

    End Function

    Public Function GetSelectedEngineSource_InToolbar() As Integer

        GetSelectedEngineSource_InToolbar = AddinLib.SelectedEngineSource()

    End Function

    Public Sub SetEngineSourceIndex_InToolbar(ByVal selectedIndex As Integer)

        AddinLib.SetEngineSourceIndex(selectedIndex)

    End Sub

    ' Function for Toolbar and Ribbon
    Public Function GetEngineTargetCount_InToolbar() As Integer

        GetEngineTargetCount_InToolbar = AddinLib.EngineTargetCount()

    End Function

    Public Function GetEngineTargetName_InToolbar(ByVal index As Integer) As String

        GetEngineTargetName_InToolbar = AddinLib.GetEngineTargetName(index)

    End Function

    Public Function GetSelectedEngineTarget_InToolbar() As Integer

        GetSelectedEngineTarget_InToolbar = AddinLib.SelectedEngineTarget()

    End Function

    Public Sub SetEngineTargetIndex_InToolbar(ByVal selectedIndex As Integer)

        AddinLib.SetEngineTargetIndex(selectedIndex)

    End Sub

    ''' <summary>
    ''' Runs after every engine selection change from the toolbar. It rebuilds the style list for
    ''' the new engine, applies the library's current availability to the seven engine-dependent
    ''' buttons, and stores it in IsEngineEnable. Those buttons must already exist, so AddToolbar
    ''' must have run.
    ''' </summary>
    Private Sub ChangeEnginePair()

        SetStyleList_InToolbar()

        Dim isEnabled As Boolean = AddinLib.EngineAvailable()

        g_BtnTransOver.Enabled = isEnabled
        g_BtnTransInsert.Enabled = isEnabled
        g_BtnTransViewer.Enabled = isEnabled
        g_BtnDictViewer.Enabled = isEnabled
        g_BtnSrchTrans.Enabled = isEnabled
        g_BtnEDXBrowser.Enabled = isEnabled
        g_BtnStyleManager.Enabled = isEnabled
        IsEngineEnable = isEnabled

    End Sub

    ' Function for Toolbar and Ribbon
    Public Function GetEngineStyleCount() As Integer

        ' Style accessors work like the pair accessors, with 0-based indices.
        GetEngineStyleCount = AddinLib.EngineStyleCount()

    End Function

    Public Function GetEngineStyleName(ByVal index As Integer) As String

        GetEngineStyleName = AddinLib.GetEngineStyleName(index)

    End Function

    Public Function GetSelectedEngineStyle() As Integer

        GetSelectedEngineStyle = AddinLib.SelectedEngineStyle()

    End Function

    Public Sub SetEngineStyleIndex(ByVal selectedIndex As Integer)

        AddinLib.SetEngineStyleIndex(selectedIndex)

    End Sub

    ' Function for Toolbar and Ribbon
    Public Function GetSelectEngineStyleMenuLabel() As String

        GetSelectEngineStyleMenuLabel = AddinLib.GetSelectEngineStyleMenuLabel()

    End Function

    Public Function GetSelectEngineStyleMenuContent() As String

        GetSelectEngineStyleMenuContent = AddinLib.GetEngineStyleDynamicMenuString()

    End Function

    Public Function GetEngineStyleToggleButtonPressed(ByVal id As String) As Boolean

        GetEngineStyleToggleButtonPressed = AddinLib.GetEngineStyleToggleButtonPressed(id)

    End Function

    Public Sub OnEngineStyleToggleButtonClicked(ByVal id As String)

        AddinLib.OnEngineStyleToggleButtonClicked(id)

    End Sub

    Public Function GetEngineStyleCount_InToolbar() As Integer

        ' Unlike GetEngineStyleCount, this reinitializes the library's styles before counting.
        ' Each rebuild of the toolbar style list therefore reflects the engine selected at that
        ' moment.
        InitializeStyles_InToolbar()
        GetEngineStyleCount_InToolbar = AddinLib.EngineStyleCount()

    End Function

    Public Function GetEngineStyleName_InToolbar(ByVal index As Integer) As String

        GetEngineStyleName_InToolbar = AddinLib.GetEngineStyleName(index)

    End Function

    Public Function GetSelectedEngineStyle_InToolbar() As Integer

        GetSelectedEngineStyle_InToolbar = AddinLib.SelectedEngineStyle()

    End Function

    Public Sub SetEngineStyleIndex_InToolbar(ByVal selectedIndex As Integer)

        AddinLib.SetEngineStyleIndex(selectedIndex)

    End Sub

    Private Sub SetStyleList_InToolbar()

        ' Clears and refills the style combo, placing 0-based style names at 1-based item
        ' positions. When at least one style exists it shows the combo and selects item 1;
        ' otherwise it hides the combo. For example, two styles give items 1 and 2, with item 1
        ' selected.
        g_ComboStyle.Clear()
        Dim maxI As Integer = GetEngineStyleCount_InToolbar()
        For i = 1 To maxI
            g_ComboStyle.AddItem(GetEngineStyleName_InToolbar(i - 1), i)
        Next
        If maxI > 0 Then
            g_ComboStyle.Visible = True
            g_ComboStyle.ListIndex = 1
        Else
            g_ComboStyle.Visible = False
        End If

    End Sub

    Private Sub InitTransBlock()

        ' Resets the block accumulator shared by EntryTransBlock, TermTransBlock and
        ' NormalTranslate: no range, a count of zero and empty source text.
        m_myTransRange = Nothing
        m_lTransCount = 0
        m_strSource = ""

    End Sub

    Private Function TermTransBlock() As Long

        ' A block that has a range gets a count of 1 and is translated by NormalTranslate. With no
        ' range or no collected text it returns 1 without touching the document, so empty runs
        ' between control characters are skipped and the walk goes on.
        TermTransBlock = 0
        If m_myTransRange IsNot Nothing Then
            m_lTransCount = 1
        End If

        If m_lTransCount = 0 Or m_strSource = "" Then
            TermTransBlock = 1
        ElseIf m_lTransCount = 1 Then
            TermTransBlock = NormalTranslate()
        End If

    End Function

    Private Function NormalTranslate() As Long

        On Error GoTo ErrorHandling

        Dim myChar As Word.Range
        ' Translates the collected text synchronously. For a target language that is not
        ' double-byte, a trailing space is added so the typed translation does not run into the
        ' text after it.
        Dim strTrans As String = AddinLib.SyncTranslate(m_strSource)
        If Not AddinLib.IsDoubleBytesLanguage(AddinLib.CurrentEngineTarget) Then
            strTrans &= " "
        End If

        ' Selecting the block's range makes m_wdSelection cover exactly the source characters.
        ' Overwrite mode then replaces them by typing, while insert mode first collapses to their
        ' end.
        m_myTransRange.Select()
        ' Shared font names are fetched. An empty destination font falls back to the selection's
        ' current font, so the typed text keeps the original face.
        AddinLib.GetSharedFontName(m_strSrcFont, m_strDstFont)
        Dim strOrgFont As String = m_wdSelection.Font.Name
        If m_strDstFont = "" Then
            m_strDstFont = strOrgFont
        End If

        ' Applies the size of the first character whose code is at least 32, or negative, to the
        ' whole selection. The translation then matches the text size rather than the size of a
        ' leading control character.
        For Each myChar In m_wdSelection.Characters
            If Asc(myChar.Text) >= 32 Or Asc(myChar.Text) < 0 Then
                m_wdSelection.Font.Size = myChar.Font.Size
                Exit For
            End If
        Next

        ' Insert mode keeps the source and types the translation after it. Both modes switch to
        ' the destination font only while typing and then restore the original font name.
        If m_bInsert Then
            m_wdSelection.Collapse(Word.WdCollapseDirection.wdCollapseEnd)
            m_wdSelection.Font.Name = m_strDstFont
            ' The vertical tab typed first starts the translation on a new line inside the same
            ' Word paragraph.
            m_wdSelection.TypeText(vbVerticalTab & strTrans)
            m_wdSelection.Font.Name = strOrgFont
        Else
            m_wdSelection.Font.Name = m_strDstFont
            m_wdSelection.TypeText(strTrans)
            m_wdSelection.Font.Name = strOrgFont
        End If
        GoTo Done

ErrorHandling:
        ' If any font step fails, the translation is typed again in the same mode without font
        ' changes. The function returns 1 on both paths.
        If m_bInsert Then
            m_wdSelection.Collapse(Word.WdCollapseDirection.wdCollapseEnd)
            m_wdSelection.TypeText(vbVerticalTab & strTrans)
        Else
            m_wdSelection.TypeText(strTrans)
        End If

Done:
        NormalTranslate = 1

    End Function

    Private Function EntryTransBlock(ByVal myChar As Word.Range) As Long

        ' Lets pending window messages run between characters through fAppBase.
        ' TranslationOverwrite or TranslationInsert must create it before this walk starts.
        fAppBase.DoEvents()

        Dim bAppend As Boolean
        Dim bTerm As Boolean
        EntryTransBlock = 1
        Dim strChar As String

        ' Characters with a code of at least 32, or a negative code, are text. For a source
        ' language that is not double-byte, the full-width space becomes an ordinary space and the
        ' typographic apostrophe a plain one before the text reaches the engine.
        If Asc(myChar.Text) >= 32 Or Asc(myChar.Text) < 0 Then
            bTerm = False
            bAppend = True
            If Not AddinLib.IsDoubleBytesLanguage(AddinLib.CurrentEngineSource) Then
                If myChar.Text = "　" Then
                    strChar = " "
                ElseIf myChar.Text = "’" Then
                    strChar = "'"
                Else
                    strChar = myChar.Text
                End If
            Else
                strChar = myChar.Text
            End If
        ElseIf Asc(myChar.Text) = 9 Then
            ' A tab joins the block as a single space.
            bTerm = False
            bAppend = True
            strChar = " "
        ElseIf Asc(myChar.Text) = ralnonoCodeCR Then
            ' A ralnonoCodeCR character stays inside the block range. For a single-byte source it
            ' adds a CRLF to the text; for a double-byte source it adds nothing, so the lines are
            ' joined.
            bTerm = False
            bAppend = True
            If Not AddinLib.IsDoubleBytesLanguage(AddinLib.CurrentEngineSource) Then
                strChar = vbCrLf
            Else
                strChar = ""
            End If
        Else
            ' Any other control character ends the current block: the block is translated and the
            ' accumulator reset. The character itself is in neither the range nor the text, so it
            ' stays in the document between translations.
            EntryTransBlock = TermTransBlock()
            InitTransBlock()
            Exit Function
        End If

        If bAppend Then
            ' The first accepted character starts the range, and each later one moves its End
            ' forward. A block of five text characters therefore spans exactly those five.
            If m_myTransRange Is Nothing Then
                m_myTransRange = myChar
            Else
                m_myTransRange.End = myChar.End
            End If
        End If

        ' In the double-byte CR case strChar is empty, so this leaves m_strSource unchanged while
        ' the range still grows.
        m_strSource &= strChar

    End Function

    Private Function TranslateSentences(ByVal SelectRange As Word.Range) As Long

        ' Returns -1 when the cancel dialog was used, -2 when an error reached the handler, and
        ' otherwise the result for the final block. Any error ends the walk at once.
        On Error GoTo ErrorHandling

        Dim myRange As Word.Range
        Dim lResult As Long = 1

        myRange = SelectRange
        InitTransBlock()

        ' Consumes the range one character at a time by moving Start forward before handling each
        ' character. The loop ends when Start reaches End.
        Do While myRange.Start < myRange.End
            If AddinLib.IsCancel() Then
                TranslateSentences = -1
                Exit Function
            End If
            ' Characters(1) is always the first character still left in the shrinking range.
            Dim myChar As Word.Range = myRange.Characters(1)
            ' Stop before the last character of the range when its code equals ralnonoCodeCRLF,
            ' so that character is never added to a block or retyped.
            If Asc(myChar.Text) = ralnonoCodeCRLF And myRange.Start = myRange.End - 1 Then
                Exit Do
            End If
            myRange.MoveStart(Word.WdUnits.wdCharacter, 1)
            lResult = EntryTransBlock(myChar)
            ' A result of zero or less stops the walk and is returned as it is, skipping the final
            ' TermTransBlock.
            If lResult <= 0 Then
                Exit Do
            End If
        Loop

        ' The last block has no control character after it to end it, so it is flushed here.
        If lResult > 0 Then
            TranslateSentences = TermTransBlock()
            Exit Function
        End If
        TranslateSentences = lResult
        Exit Function

ErrorHandling:
        TranslateSentences = -2

    End Function

    Private Function TranslationInpector(ByVal bInsert As Boolean) As Boolean

        ' Stores the mode in m_bInsert for NormalTranslate and the live Word selection in
        ' m_wdSelection. Both must be set before TranslateSentences runs. It works on the first
        ' inspector's Word editor and shows ERROR_NO_SELTEXT when that editor's selection text is
        ' empty.
        On Error Resume Next

        Dim lResult As Long
        Dim myOrgRange As Word.Range
        TranslationInpector = False
        m_bInsert = bInsert

        Dim myWordApp As Word.Application = Application.Inspectors(1).WordEditor.Application
        If myWordApp.Selection.Text.Length = 0 Then
            MsgBox(ERROR_NO_SELTEXT, MsgBoxStyle.Information, AddinName)
            Exit Function
        End If

        m_wdSelection = myWordApp.Selection
        ' The original range is kept so the caret can be restored afterwards. Collapse with no
        ' argument puts it at the start of the original selection.
        myOrgRange = myWordApp.Selection.Range

        AddinLib.ShowCancelDialog()
        Dim myRange As Word.Range
        ' Only a normal text selection is translated. Other selection types still close the
        ' dialog, restore the caret and return True without changing the text.
        If myWordApp.Selection.Type = Word.WdSelectionType.wdSelectionNormal Then
            myRange = myWordApp.Selection.Range
            lResult = TranslateSentences(myRange)
        End If
        AddinLib.HideCancelDialog()

        myOrgRange.Collapse()
        myOrgRange.Select()
        TranslationInpector = True

    End Function

    Public Sub TranslateItem(ByVal itemSource As Object, ByVal bBoth As Boolean)

        ' nMode is 1 when both source and translation are kept and 2 when only the translation is
        ' kept. The same flag decides whether the copy's body appends the translation or is
        ' replaced by it. Any error jumps to Done, which ends the call with no message.
        On Error GoTo ErrorHandling

        Dim nMode As Integer
        Dim bSelected As Boolean
        Dim strTrans As String = ""
        Dim strSource As String = itemSource.Body

        bSelected = False
        nMode = 1
        If Not bBoth Then
            nMode = 2
        End If

        ' Notes are always translated whole. For other items, a non-empty selection in the item's
        ' Word editor is used instead of the body and marks the call as a selection translation.
        If itemSource.Class <> Outlook.OlObjectClass.olNote Then
            Dim myWordApp As Word.Application
            Dim myInspector As Outlook.Inspector
            myInspector = itemSource.GetInspector
            myWordApp = myInspector.WordEditor.Application
            ' Falls back to the whole body when there is no selection, no text or only a collapsed
            ' caret.
            If myWordApp.Selection Is Nothing Then
                strSource = itemSource.Body
            ElseIf myWordApp.Selection.Text Is Nothing Then
                strSource = itemSource.Body
            ElseIf myWordApp.Selection.Start = myWordApp.Selection.End Then
                strSource = itemSource.Body
            Else
                strSource = myWordApp.Selection.Text
                bSelected = True
            End If
        End If

        ' An empty source skips the engine. Cancelling during translation returns before any
        ' viewer opens or any copy is made.
        If strSource <> "" Then
            strTrans = AddinLib.SyncTranslate(strSource)
            If AddinLib.IsCancel() Then
                Exit Sub
            End If
        End If

        ' A selection goes to the quick viewer together with the mode instead of being written
        ' into a new item.
        If bSelected Then
            AddinLib.LaunchTranslationViewerQT(strSource, nMode)
        Else
            ' Otherwise the item is copied, and only the copy gets the translated body. The copy
            ' is saved and opened, and the original stays as it was.
            Dim myNewItem As Object = itemSource.Copy
            Dim nPos As Integer
            With myNewItem
                If itemSource.Class = Outlook.OlObjectClass.olNote Then
                    If bBoth Then
                        .Body = Trim(itemSource.Body) & vbCrLf & vbCrLf & strTrans
                    Else
                        .Body = strTrans
                    End If
                Else
                    ' The subject gets a one-letter tag: the character four positions after the
                    ' start of " to " in CurrentEnginePair. For "English to Japanese", InStr gives
                    ' 8 and Mid takes position 12, "J", so the subject "Hello" becomes "[J]Hello".
                    ' Notes get no subject change.
                    nPos = InStr(1, AddinLib.CurrentEnginePair, " to ", CompareMethod.Text)
                    .Subject = "[" & Mid(AddinLib.CurrentEnginePair, nPos + 4, 1) & "]" & Trim(itemSource.Subject)
                    If bBoth Then
                        .Body = Trim(itemSource.Body) & vbCrLf & vbCrLf & strTrans
                    Else
                        .Body = strTrans
                    End If
                End If
                .Save()
                .Display()
            End With
        End If

Done:
        Exit Sub
ErrorHandling:
        Resume Done

    End Sub

    Public Sub TranslateSelItems(ByVal selItems As Outlook.Selection, ByVal bBoth As Boolean)

        On Error Resume Next

        ' Every selected item is checked before any is translated. A single unsupported item stops
        ' the whole batch with ERROR_NOT_TRANS_ITEM, and nothing is copied.
        If selItems Is Nothing Or selItems.Count = 0 Then
            MsgBox(ERROR_NO_SELITEM, MsgBoxStyle.Information, AddinName)
            Exit Sub
        End If

        Dim i As Long
        For i = 1 To selItems.Count
            If Not IsTranslateItem_InToolbar(selItems(i).Class) Then
                MsgBox(ERROR_NOT_TRANS_ITEM, MsgBoxStyle.Information, AddinName)
                Exit Sub
            End If
        Next

        ' One cancel dialog covers the whole batch. The cancel state is checked after each item,
        ' so the remaining items are skipped once it is set.
        AddinLib.ShowCancelDialog()
        For i = 1 To selItems.Count
            TranslateItem(selItems(i), bBoth)
            If AddinLib.IsCancel() Then
                Exit For
            End If
        Next
        AddinLib.HideCancelDialog()

    End Sub

    Public Function TranslationOverwrite() As Boolean

        ' Each call creates a new application base because EntryTransBlock pumps messages through
        ' fAppBase during the character walk. Overwrite passes False as the mode, and insert
        ' passes True.
        fAppBase = New Microsoft.VisualBasic.ApplicationServices.WindowsFormsApplicationBase()
        Return TranslationInpector(False)

    End Function

    Public Function TranslationInsert() As Boolean

        fAppBase = New Microsoft.VisualBasic.ApplicationServices.WindowsFormsApplicationBase()
        Return TranslationInpector(True)

    End Function

    Public Function GetCurrentLookupDictionaryName() As String

        GetCurrentLookupDictionaryName = AddinLib.GetCurrentLookupDictionaryName()

    End Function

    Public Function GetLookupDynamicMenuString() As String

        GetLookupDynamicMenuString = AddinLib.GetLookupDynamicMenuString()

    End Function

    Public Function GetLookupDictionaryToggleButtonPressed(ByVal id As String) As Boolean

        GetLookupDictionaryToggleButtonPressed = AddinLib.GetLookupDictionaryToggleButtonPressed(id)

    End Function

    Public Sub OnLookupDictionarytoggleButtonClicked(ByVal id As String)

        AddinLib.OnLookupDictionaryToggleButtonClicked(id)

    End Sub

    Public Sub OnDictionaryLookup()

        ' Looks up the inspector selection and shows a message if there is none.
        ' OnDictionaryLookup2 instead reads the explorer item's editor silently. Both pass the
        ' text, which may be empty, to the library.
        Dim txt As String = GetSelectedText()
        AddinLib.OnDictionaryLookup(txt)

    End Sub

    Public Sub OnDictionaryLookup2()

        Dim txt As String = GetSelectedText_Dictionary()
        AddinLib.OnDictionaryLookup(txt)

    End Sub

    Public Function GetLookupDictionaryInfo() As Long

        GetLookupDictionaryInfo = AddinLib.GetLookupDictionaryInfo()

    End Function

    Public Function CreateLookupSubCommand(ByVal MyParentPopup As CommandBarPopup, ByVal tbAttr As Object, ByVal index As Integer) As CommandBarButton

        Dim myButton As CommandBarButton
        ' A button is created only when the index is below the count from GetLookupDictionaryInfo;
        ' otherwise Nothing is returned. The tag comes from tbAttr.SubButtonControlKeys through
        ' late binding and the caption is the dictionary name. The current dictionary's button
        ' starts pressed and also gives its name to the parent popup.
        If index < AddinLib.GetLookupDictionaryInfo() Then
            myButton = MyParentPopup.Controls.Add(MsoControlType.msoControlButton)
            With myButton
                .BeginGroup = False
                .Style = MsoButtonStyle.msoButtonAutomatic
                .State = MsoButtonState.msoButtonUp
                .Tag = tbAttr.SubButtonControlKeys(index)
                .Parameter = ""
                .Caption = AddinLib.GetIndexLookupDictionaryName(index)
                If index = AddinLib.GetCurrentLookupDictionaryIndex() Then
                    .State = MsoButtonState.msoButtonDown
                    MyParentPopup.Caption = .Caption
                End If
            End With
        Else
            myButton = Nothing
        End If
        CreateLookupSubCommand = myButton

    End Function

    Private Sub DoLookupSubCommand(ByRef Ctrl As CommandBarButton, ByVal dict As Long)

        ' Releases every lookup button that exists, then presses the clicked one, so exactly one
        ' appears pressed. It copies that button's caption to the popup and tells the library
        ' which dictionary index is now active.
        If p_mySubBtnRALNONOLookup_00 IsNot Nothing Then
            p_mySubBtnRALNONOLookup_00.State = MsoButtonState.msoButtonUp
        End If
        If p_mySubBtnRALNONOLookup_01 IsNot Nothing Then
            p_mySubBtnRALNONOLookup_01.State = MsoButtonState.msoButtonUp
        End If
        If p_mySubBtnRALNONOLookup_02 IsNot Nothing Then
            p_mySubBtnRALNONOLookup_02.State = MsoButtonState.msoButtonUp
        End If
        If p_mySubBtnRALNONOLookup_03 IsNot Nothing Then
            p_mySubBtnRALNONOLookup_03.State = MsoButtonState.msoButtonUp
        End If
        If p_mySubBtnRALNONOLookup_04 IsNot Nothing Then
            p_mySubBtnRALNONOLookup_04.State = MsoButtonState.msoButtonUp
        End If
        If p_mySubBtnRALNONOLookup_05 IsNot Nothing Then
            p_mySubBtnRALNONOLookup_05.State = MsoButtonState.msoButtonUp
        End If
        If p_mySubBtnRALNONOLookup_06 IsNot Nothing Then
            p_mySubBtnRALNONOLookup_06.State = MsoButtonState.msoButtonUp
        End If
        If p_mySubBtnRALNONOLookup_07 IsNot Nothing Then
            p_mySubBtnRALNONOLookup_07.State = MsoButtonState.msoButtonUp
        End If
        If p_mySubBtnRALNONOLookup_08 IsNot Nothing Then
            p_mySubBtnRALNONOLookup_08.State = MsoButtonState.msoButtonUp
        End If
        If p_mySubBtnRALNONOLookup_09 IsNot Nothing Then
            p_mySubBtnRALNONOLookup_09.State = MsoButtonState.msoButtonUp
        End If

        Ctrl.State = MsoButtonState.msoButtonDown
        p_myPopupSelectDict.Caption = Ctrl.Caption
        AddinLib.OnLookupDictionarySubCommand(dict)

    End Sub

    Public Function LaunchTranslationViewer() As Boolean

        ' Launchers without a suffix read the inspector selection through GetSelectedText. The 2
        ' variants either take the text as an argument or read the explorer item's editor through
        ' GetSelectedText_Dictionary.
        Dim txt As String = GetSelectedText()
        Return AddinLib.LaunchTranslationViewer(txt)

    End Function

    Public Function LaunchTranslationViewer2(ByVal txt As String) As Boolean

        Return AddinLib.LaunchTranslationViewer(txt)

    End Function

    ''' <summary>
    ''' The selected text to the quick viewer: mode 2 for the translation only, 1 for both.
    ''' </summary>
    Public Function LaunchTranslationViewerQT(ByVal nMode As Integer) As Boolean

        ' Reads the text from the first inspector's selection and shows a message when it is
        ' empty.
        Dim txt As String = GetSelectedText()
        Return AddinLib.LaunchTranslationViewerQT(txt, nMode)

    End Function

    Public Function LaunchDictionaryViewer() As Boolean

        Dim txt As String = GetSelectedText()
        Return AddinLib.LaunchDictionaryViewer(txt)

    End Function

    Public Function LaunchSearchTranslation() As Boolean

        Dim txt As String = GetSelectedText()
        Return AddinLib.LaunchSearchTranslation(txt)

    End Function

    Public Function LaunchSearchTranslation2() As Boolean

        Dim txt As String = GetSelectedText_Dictionary()
        Return AddinLib.LaunchSearchTranslation(txt)

    End Function

    Public Function LaunchEDXBrowser() As Boolean

        Dim txt As String = GetSelectedText()
        Return AddinLib.LaunchEDXBrowser(txt)

    End Function

    Public Function LaunchEDXBrowser2() As Boolean

        Dim txt As String = GetSelectedText_Dictionary()
        Return AddinLib.LaunchEDXBrowser(txt)

    End Function

    Public Function LaunchAddinSpeech() As Boolean

        Dim txt As String = GetSelectedText()
        Return AddinLib.LaunchAddinSpeech(txt)

    End Function

    Public Function LaunchAddinSpeech2(ByVal txt As String) As Boolean

        Return AddinLib.LaunchAddinSpeech(txt)

    End Function

    Public Function LaunchAddinPinyin() As Boolean

        Dim txt As String = GetSelectedText()
        Return AddinLib.LaunchAddinPinyin(txt)

    End Function

    Public Function LaunchStyleManager() As Boolean

        ' Opens the style manager with an empty string, the same call the toolbar button makes.
        Return AddinLib.LaunchStyleManager("")

    End Function

    Public Function LaunchFontSetup() As Boolean

        Return AddinLib.LaunchFontSetup()

    End Function

    Public Function LaunchHtmlHelp() As Boolean

        ' Opens the help file at a fixed topic path, which the toolbar help button also uses.
        Return AddinLib.LaunchHtmlHelp(fHtmlHelpFile, "html/office/outlook/item_2007.htm")

    End Function

    Public Function GetIsVistaEaro() As Integer

        Return AddinLib.GetIsVistaEaro()

    End Function

    Private Sub g_ComboEngine_Change(ByVal Ctrl As CommandBarComboBox) Handles g_ComboEngine.Change

        ' Converts the 1-based list position back to the library's 0-based index, so choosing item
        ' 3 sets pair index 2. ChangeEnginePair then rebuilds the styles and refreshes the button
        ' states.
        SetEnginePairIndex_InToolbar(Ctrl.ListIndex - 1)
        ChangeEnginePair()

    End Sub

    Private Sub g_ComboSource_Change(ByVal Ctrl As CommandBarComboBox) Handles g_ComboSource.Change

        ' Same conversion for the source list: item 1 sets source index 0.
        SetEngineSourceIndex_InToolbar(Ctrl.ListIndex - 1)
        ChangeEnginePair()

    End Sub

    Private Sub g_ComboTarget_Change(ByVal Ctrl As CommandBarComboBox) Handles g_ComboTarget.Change

        ' Same conversion for the target list, followed by the same style and button refresh.
        SetEngineTargetIndex_InToolbar(Ctrl.ListIndex - 1)
        ChangeEnginePair()

    End Sub

    Private Sub g_ComboStyle_Change(ByVal Ctrl As CommandBarComboBox) Handles g_ComboStyle.Change

        ' Style changes only update the library. Button states do not depend on the style.
        SetEngineStyleIndex_InToolbar(Ctrl.ListIndex - 1)

    End Sub

    Private Sub g_BtnTransOver_Click(ByVal Ctrl As CommandBarButton, ByRef CancelDefault As Boolean) Handles g_BtnTransOver.Click

        ' The explorer and its selection are checked first. This overwrite button passes False, so
        ' the copies hold only the translation; the insert button passes True, which keeps both
        ' source and translation.
        If Not IsExplorerOpen_InToolbar() Then
            Exit Sub
        End If
        TranslateSelItems(Application.ActiveExplorer.Selection, False)

    End Sub

    Private Sub g_BtnTransInsert_Click(ByVal Ctrl As CommandBarButton, ByRef CancelDefault As Boolean) Handles g_BtnTransInsert.Click

        If Not IsExplorerOpen_InToolbar() Then
            Exit Sub
        End If
        TranslateSelItems(Application.ActiveExplorer.Selection, True)

    End Sub

    Private Sub g_BtnTransViewer_Click(ByVal Ctrl As CommandBarButton, ByRef CancelDefault As Boolean) Handles g_BtnTransViewer.Click

        ' Uses the explorer item's subject and body, with the three messages for no items, several
        ' items or an unsupported item. Nothing is launched when the text is empty.
        Dim txt As String = GetSelectedText_InToolbar(ERROR_NO_SELITEM, ERROR_NOT_ITEMS, ERROR_NOT_TRANS_ITEM)
        If txt.Length > 0 Then
            AddinLib.LaunchTranslationViewer(txt)
        End If

    End Sub

    Private Sub g_BtnDictViewer_Click(ByVal Ctrl As CommandBarButton, ByRef CancelDefault As Boolean) Handles g_BtnDictViewer.Click

        ' The dictionary viewer and EDX browser read the selection inside the selected item's
        ' editor and silently do nothing when it is empty.
        Dim txt As String = GetSelectedText_Dictionary()
        If txt.Length > 0 Then
            AddinLib.OnDictionaryLookup(txt)
        End If

    End Sub

    Private Sub g_BtnSrchTrans_Click(ByVal Ctrl As CommandBarButton, ByRef CancelDefault As Boolean) Handles g_BtnSrchTrans.Click

        ' Search always opens with an empty string, whatever is selected.
        AddinLib.LaunchSearchTranslation("")

    End Sub

    Private Sub g_BtnEDXBrowser_Click(ByVal Ctrl As CommandBarButton, ByRef CancelDefault As Boolean) Handles g_BtnEDXBrowser.Click

        Dim txt As String = GetSelectedText_Dictionary()
        If txt.Length > 0 Then
            AddinLib.LaunchEDXBrowser(txt)
        End If

    End Sub

    Private Sub g_BtnAgentSpeech_Click(ByVal Ctrl As CommandBarButton, ByRef CancelDefault As Boolean) Handles g_BtnAgentSpeech.Click

        ' Speech and pinyin use the same subject-plus-body text as the viewer, with their own
        ' speech messages.
        Dim txt As String = GetSelectedText_InToolbar(ERROR_NO_SELITEM_SP, ERROR_NOT_SPEECH_ITEMS, ERROR_NOT_SPEECH_TEXT)
        If txt.Length > 0 Then
            AddinLib.LaunchAddinSpeech(txt)
        End If

    End Sub

    Private Sub g_BtnAgentPinyin_Click(ByVal Ctrl As CommandBarButton, ByRef CancelDefault As Boolean) Handles g_BtnAgentPinyin.Click

        Dim txt As String = GetSelectedText_InToolbar(ERROR_NO_SELITEM_SP, ERROR_NOT_SPEECH_ITEMS, ERROR_NOT_SPEECH_TEXT)
        If txt.Length > 0 Then
            AddinLib.LaunchAddinPinyin(txt)
        End If

    End Sub

    Private Sub g_BtnStyleManager_Click(ByVal Ctrl As CommandBarButton, ByRef CancelDefault As Boolean) Handles g_BtnStyleManager.Click

        AddinLib.LaunchStyleManager("")

    End Sub

    Private Sub g_BtnFontSet_Click(ByVal Ctrl As CommandBarButton, ByRef CancelDefault As Boolean) Handles g_BtnFontSet.Click

        AddinLib.LaunchFontSetup()

    End Sub

    Private Sub g_BtnAddinHelp_Click(ByVal Ctrl As CommandBarButton, ByRef CancelDefault As Boolean) Handles g_BtnAddinHelp.Click

        AddinLib.LaunchHtmlHelp(fHtmlHelpFile, "html/office/outlook/item_2007.htm")

    End Sub

    Private Sub p_mySubBtnRALNONOLookup_00_Click(ByVal Ctrl As CommandBarButton, ByRef CancelDefault As Boolean) Handles p_mySubBtnRALNONOLookup_00.Click

        ' Each lookup handler passes a fixed index that matches the index used when its button was
        ' created.
        DoLookupSubCommand(Ctrl, 0)

    End Sub

    Private Sub p_mySubBtnRALNONOLookup_01_Click(ByVal Ctrl As CommandBarButton, ByRef CancelDefault As Boolean) Handles p_mySubBtnRALNONOLookup_01.Click

        DoLookupSubCommand(Ctrl, 1)

    End Sub

    Private Sub p_mySubBtnRALNONOLookup_02_Click(ByVal Ctrl As CommandBarButton, ByRef CancelDefault As Boolean) Handles p_mySubBtnRALNONOLookup_02.Click

        DoLookupSubCommand(Ctrl, 2)

    End Sub

    Private Sub p_mySubBtnRALNONOLookup_03_Click(ByVal Ctrl As CommandBarButton, ByRef CancelDefault As Boolean) Handles p_mySubBtnRALNONOLookup_03.Click

        DoLookupSubCommand(Ctrl, 3)

    End Sub

    Private Sub p_mySubBtnRALNONOLookup_04_Click(ByVal Ctrl As CommandBarButton, ByRef CancelDefault As Boolean) Handles p_mySubBtnRALNONOLookup_04.Click

        DoLookupSubCommand(Ctrl, 4)

    End Sub

    Private Sub p_mySubBtnRALNONOLookup_05_Click(ByVal Ctrl As CommandBarButton, ByRef CancelDefault As Boolean) Handles p_mySubBtnRALNONOLookup_05.Click

        DoLookupSubCommand(Ctrl, 5)

    End Sub

    Private Sub p_mySubBtnRALNONOLookup_06_Click(ByVal Ctrl As CommandBarButton, ByRef CancelDefault As Boolean) Handles p_mySubBtnRALNONOLookup_06.Click

        DoLookupSubCommand(Ctrl, 6)

    End Sub

    Private Sub p_mySubBtnRALNONOLookup_07_Click(ByVal Ctrl As CommandBarButton, ByRef CancelDefault As Boolean) Handles p_mySubBtnRALNONOLookup_07.Click

        DoLookupSubCommand(Ctrl, 7)

    End Sub

    Private Sub p_mySubBtnRALNONOLookup_08_Click(ByVal Ctrl As CommandBarButton, ByRef CancelDefault As Boolean) Handles p_mySubBtnRALNONOLookup_08.Click

        DoLookupSubCommand(Ctrl, 8)

    End Sub

    Private Sub p_mySubBtnRALNONOLookup_09_Click(ByVal Ctrl As CommandBarButton, ByRef CancelDefault As Boolean) Handles p_mySubBtnRALNONOLookup_09.Click

        DoLookupSubCommand(Ctrl, 9)

    End Sub

End Class
End Namespace
