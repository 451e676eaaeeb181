' Builds a fixed table of fifteen Office command bar control descriptions and ten sub-button tags
' in the constructor, then hands them out read-only through index-based accessor functions. Each
' descriptor records a control type, a caption, a tag string, a style, a parameter, a group-start
' flag and a state. All of these are set once in New, and nothing in this class changes them
' afterward. Both arrays are instance fields, so each instance builds and keeps its own copy.
' Option Strict Off matters here because several accessors return a field through an implicit
' conversion to a different declared type.
Option Strict Off
Option Explicit On

Imports Microsoft.Office.Core

Namespace XM8OutlookAddIn
'================================================================================
' クラス名       ToolBarAtribute
'================================================================================
Public Class ToolBarAtribute
    '===プライベート定数===
    Const fToobarEngiePairItemID As String = "XM8_ToobarEngie"
    ''' <summary>
    ''' Each of these private constants is written as the Tag of one descriptor in New, and the
    ''' fifteen tags placed in p_RalnonoButtons are all distinct, so a tag identifies exactly one
    ''' slot.
    ''' </summary>
    Const fToobarEngieSourceItemID As String = "XM8_ToobarSource"
    Const fToobarEngieTargetItemID As String = "XM8_ToobarTarget"
    Const fToobarEngieStyleItemID As String = "XM8_ToobarStyle"
    Const fToobarSelectStyleItemID As String = "XM8_ToobarSelectStyle"
    Const fToobarTransOverButtonItemID As String = "XM8_ToobarTransOver"
    Const fToobarTransInsertButtonItemID As String = "XM8_ToobarTransInsert"
    Const fToobarTransViewerButtonItemID As String = "XM8_ToobarTransViewer"
    Const fToobarDictViewerButtonItemID As String = "XM8_ToobarDictViewer"
    Const fToobarSrchTransButtonItemID As String = "XM8_ToobarSrchTrans"
    Const fToobarEDXBrowserButtonItemID As String = "XM8_ToobarEDXBrowser"
    Const fToobarAgentSpeechButtonItemID As String = "XM8_ToobarAgentSpeech"
    Const fToobarAgentPinyinButtonItemID As String = "XM8_ToobarAgentPinyin"
    Const fToobarStyleManagerButtonItemID As String = "XM8_ToobarStyleManager"
    Const fToobarAddinHelpButtonItemID As String = "XM8_ToobarAddinHelp"
    Const fToolbarAddinSelectDictString As String = "XM8_ToolbarAddinSelectDict"
    Const fToolbarAddinFontSetString As String = "XM8_ToolbarAddinFontSetString"
    '===マスター共用体===
    Public Const fToolbarAddinSubButtonString_00 As String = "XM8_ToolbarAddinSubButtonString10_00"
    ''' <summary>
    ''' New copies these public tags, one per index, into p_RalnonoSubButtons(0) through (9), and
    ''' each two-digit suffix matches its slot; for example _03 lands in slot 3.
    ''' </summary>
    Public Const fToolbarAddinSubButtonString_01 As String = "XM8_ToolbarAddinSubButtonString10_01"
    Public Const fToolbarAddinSubButtonString_02 As String = "XM8_ToolbarAddinSubButtonString10_02"
    Public Const fToolbarAddinSubButtonString_03 As String = "XM8_ToolbarAddinSubButtonString10_03"
    Public Const fToolbarAddinSubButtonString_04 As String = "XM8_ToolbarAddinSubButtonString10_04"
    Public Const fToolbarAddinSubButtonString_05 As String = "XM8_ToolbarAddinSubButtonString10_05"
    Public Const fToolbarAddinSubButtonString_06 As String = "XM8_ToolbarAddinSubButtonString10_06"
    Public Const fToolbarAddinSubButtonString_07 As String = "XM8_ToolbarAddinSubButtonString10_07"
    Public Const fToolbarAddinSubButtonString_08 As String = "XM8_ToolbarAddinSubButtonString10_08"
    Public Const fToolbarAddinSubButtonString_09 As String = "XM8_ToolbarAddinSubButtonString10_09"
    '==================================================================
    ' 型名     RALNONO_BUTTON
    '==================================================================
    Private Structure RALNONO_BUTTON
        ''' <summary>
        ''' Declared Object so it can hold a boxed MsoControlType value, which ControlTypes returns
        ''' without a cast.
        ''' </summary>
        Dim Type As System.Object       'MsoControlType
        Dim Caption As String
        Dim Tag As String
        ''' <summary>
        ''' Holds an MsoComboStyle for the dropdown entries but an MsoButtonStyle for buttons and
        ''' the popup, which is why a single enum type cannot be used.
        ''' </summary>
        Dim Style As System.Object      'MsoButtonStyle
        Dim Param As String
        ''' <summary>
        ''' ControlBeginGroups reports this value; New sets it True for indices 4, 9, 10, 12, 13 and
        ''' 14 and False for all others.
        ''' </summary>
        Dim Begin As Boolean
        ''' <summary>
        ''' ControlState declares a Boolean result, so under Option Strict Off a zero State becomes
        ''' False and any nonzero value becomes True. New sets every State to 0, so ControlState
        ''' returns False for all fifteen indices.
        ''' </summary>
        Dim State As Long
    End Structure
    '===プライベート変数===
    Dim p_RalnonoButtons(14) As RALNONO_BUTTON
    ''' <summary>
    ''' Upper bound 10 gives eleven slots, but New sets tags only for 0 through 9. Slot 10 keeps the
    ''' default Nothing, which SubButtonControlKeys(10) returns, while index 11 or above throws
    ''' IndexOutOfRangeException.
    ''' </summary>
    Dim p_RalnonoSubButtons(10) As RALNONO_BUTTON
    ''' <summary>
    ''' p_RalnonoButtons has upper bound 14, i.e. 15 entries, and New fills all of them. These
    ''' accessors use the index directly with no check, so an index outside 0 to 14 throws
    ''' IndexOutOfRangeException.
    ''' </summary>
    Public Function ControlTypes(ByVal index As Integer) As System.Object
        ' Returns the boxed MsoControlType: msoControlDropdown for indices 0 to 3, msoControlPopup
        ' for 12, and msoControlButton for every other index.
        ControlTypes = p_RalnonoButtons(index).Type
    End Function
    Public Function ControlKeys(ByVal index As Integer) As String
        ' Returns the key string stored for that slot; for example ControlKeys(13) yields the
        ' value of fToolbarAddinFontSetString.
        ControlKeys = p_RalnonoButtons(index).Tag
    End Function
    Public Function ControlCaptions(ByVal index As Integer) As String
        ControlCaptions = p_RalnonoButtons(index).Caption
    End Function
    Public Function ControlStyles(ByVal index As Integer) As System.Object
        ControlStyles = p_RalnonoButtons(index).Style
    End Function
    Public Function ControlParams(ByVal index As Integer) As System.Object
        ' Param is a String that comes back widened to Object, and New assigns it the same empty
        ' literal for every index.
        ControlParams = p_RalnonoButtons(index).Param
    End Function
    Public Function ControlBeginGroups(ByVal index As Integer) As Boolean
        ControlBeginGroups = p_RalnonoButtons(index).Begin
    End Function
    Public Function ControlState(ByVal index As Integer) As Boolean
        ControlState = p_RalnonoButtons(index).State
    End Function
    Public Function SubButtonControlKeys(ByVal index As Integer) As String
        ' Reads only Tag, because sub-button entries get no type, caption or style in this class.
        SubButtonControlKeys = p_RalnonoSubButtons(index).Tag
    End Function
    '==================================================================
    ' プロシージャ名 Sub New
    '==================================================================
    Public Sub New()
        ' The slots are filled out of index order: 12 comes after 6, 14 after 9, and 13 and 11
        ' come last. Each index 0 to 14 is still assigned exactly once, so reordering these blocks
        ' does not change what the accessors return.
        With p_RalnonoButtons(0)                                                'ユーザーインターフェースボタン情報
            .Type = MsoControlType.msoControlDropdown                       'ユーザーインターフェースボタンタイプ
            .Caption = "翻訳方向の切り替え"
            .Tag = fToobarEngiePairItemID
            ' Dropdown entries 0 to 3 store an MsoComboStyle in Style while later entries store
            ' MsoButtonStyle, so a value from ControlStyles has to be read together with
            ' ControlTypes at the same index.
            .Style = MsoComboStyle.msoComboNormal
            .Param = ""
            .Begin = False
            .State = 0
        End With
        With p_RalnonoButtons(1)                                                'ユーザーインターフェースボタン情報
            .Type = MsoControlType.msoControlDropdown                       'ユーザーインターフェースボタンタイプ
            .Caption = "原語を選択"
            .Tag = fToobarEngieSourceItemID
            .Style = MsoComboStyle.msoComboNormal
            .Param = ""
            .Begin = False
            .State = 0
        End With
        With p_RalnonoButtons(2)                                                'ユーザーインターフェースボタン情報
            .Type = MsoControlType.msoControlDropdown                       'ユーザーインターフェースボタンタイプ
            .Caption = "訳語を選択"
            .Tag = fToobarEngieTargetItemID
            .Style = MsoComboStyle.msoComboNormal
            .Param = ""
            .Begin = False
            .State = 0
        End With
        With p_RalnonoButtons(3)                                                'ユーザーインターフェースボタン情報
            .Type = MsoControlType.msoControlDropdown                       'ユーザーインターフェースボタンタイプ
            .Caption = "翻訳スタイルの切り替え"
            .Tag = fToobarEngieStyleItemID
            .Style = MsoComboStyle.msoComboNormal
            .Param = ""
            .Begin = False
            .State = 0
        End With
        With p_RalnonoButtons(4)                                                'ユーザーインターフェースボタン情報
            .Type = MsoControlType.msoControlButton                         'ユーザーインターフェースボタンタイプ
            .Caption = "翻訳（訳文のみ）"
            .Tag = fToobarTransOverButtonItemID
            .Style = MsoButtonStyle.msoButtonIcon
            .Param = ""
            ' Entry 4 is the first button after the four dropdowns and the first entry whose Begin
            ' is True.
            .Begin = True
            .State = 0
        End With
        With p_RalnonoButtons(5)                                                'ユーザーインターフェースボタン情報
            .Type = MsoControlType.msoControlButton                         'ユーザーインターフェースボタンタイプ
            .Caption = "翻訳（対訳）"
            .Tag = fToobarTransInsertButtonItemID
            .Style = MsoButtonStyle.msoButtonIcon
            .Param = ""
            .Begin = False
            .State = 0
        End With
        With p_RalnonoButtons(6)                                                'ユーザーインターフェースボタン情報
            .Type = MsoControlType.msoControlButton                         'ユーザーインターフェースボタンタイプ
            .Caption = "対訳翻訳"
            .Tag = fToobarTransViewerButtonItemID
            .Style = MsoButtonStyle.msoButtonIcon
            .Param = ""
            .Begin = False
            .State = 0
        End With
        ' Slot 12 is the only popup entry and the only one styled msoButtonAutomatic. It is
        ' assigned between slots 6 and 7 and has Begin set True.
        With p_RalnonoButtons(12)                                               'ユーザーインターフェースボタン情報
            .Type = MsoControlType.msoControlPopup                          'ユーザーインターフェースボタンタイプ
            .Caption = "辞書選択"
            .Tag = fToolbarAddinSelectDictString
            .Style = MsoButtonStyle.msoButtonAutomatic
            .Param = ""
            .Begin = True
            .State = 0
        End With

        ' Slot 7 follows the popup in fill order but not in index order; its Begin stays False.
        With p_RalnonoButtons(7)                                                'ユーザーインターフェースボタン情報
            .Type = MsoControlType.msoControlButton                         'ユーザーインターフェースボタンタイプ
            .Caption = "辞書引き"
            .Tag = fToobarDictViewerButtonItemID
            .Style = MsoButtonStyle.msoButtonIcon
            .Param = ""
            .Begin = False
            .State = 0
        End With
        With p_RalnonoButtons(8)                                                'ユーザーインターフェースボタン情報
            .Type = MsoControlType.msoControlButton                         'ユーザーインターフェースボタンタイプ
            .Caption = "文献検索"
            .Tag = fToobarSrchTransButtonItemID
            .Style = MsoButtonStyle.msoButtonIcon
            .Param = ""
            .Begin = False
            .State = 0
        End With
        With p_RalnonoButtons(9)                                                'ユーザーインターフェースボタン情報
            .Type = MsoControlType.msoControlButton                         'ユーザーインターフェースボタンタイプ
            .Caption = "用例アーカイブ"
            .Tag = fToobarEDXBrowserButtonItemID
            .Style = MsoButtonStyle.msoButtonIcon
            .Param = ""
            .Begin = True
            .State = 0
        End With

        ' Slot 14 is assigned before slots 10, 13 and 11, and it starts a group as slots 9, 10 and
        ' 13 also do.
        With p_RalnonoButtons(14)
            .Type = MsoControlType.msoControlButton                         'ユーザーインターフェースボタンタイプ
            .Caption = "読み上げ"
            .Tag = fToobarAgentSpeechButtonItemID
            .Style = MsoButtonStyle.msoButtonIcon
            .Param = ""
            .Begin = True
            .State = 0
        End With

        With p_RalnonoButtons(10)                                               'ユーザーインターフェースボタン情報
            .Type = MsoControlType.msoControlButton                         'ユーザーインターフェースボタンタイプ
            .Caption = "翻訳スタイルマネージャ"
            .Tag = fToobarStyleManagerButtonItemID
            .Style = MsoButtonStyle.msoButtonIcon
            .Param = ""
            .Begin = True
            .State = 0
        End With
        ' Slot 13 takes the font-setting tag, whose constant name ends in String rather than
        ' ItemID, and it also has Begin True.
        With p_RalnonoButtons(13)                                               'ユーザーインターフェースボタン情報
            .Type = MsoControlType.msoControlButton                         'ユーザーインターフェースボタンタイプ
            .Caption = "フォントの設定"
            .Tag = fToolbarAddinFontSetString
            .Style = MsoButtonStyle.msoButtonIcon
            .Param = ""
            .Begin = True
            .State = 0
        End With
        ' Slot 11 is the last descriptor assigned in New and keeps Begin False.
        With p_RalnonoButtons(11)                                               'ユーザーインターフェースボタン情報
            .Type = MsoControlType.msoControlButton                         'ユーザーインターフェースボタンタイプ
            .Caption = "ヘルプ"
            .Tag = fToobarAddinHelpButtonItemID
            .Style = MsoButtonStyle.msoButtonIcon
            .Param = ""
            .Begin = False
            .State = 0
        End With

        ' Sub-button blocks set only Tag, so Type and Style stay Nothing, Caption and Param stay
        ' Nothing, Begin stays False and State stays 0.
        With p_RalnonoSubButtons(0)                                            'ユーザーインターフェースボタン情報
            .Tag = fToolbarAddinSubButtonString_00
        End With
        With p_RalnonoSubButtons(1)                                            'ユーザーインターフェースボタン情報
            .Tag = fToolbarAddinSubButtonString_01
        End With
        With p_RalnonoSubButtons(2)                                            'ユーザーインターフェースボタン情報
            .Tag = fToolbarAddinSubButtonString_02
        End With
        With p_RalnonoSubButtons(3)                                            'ユーザーインターフェースボタン情報
            .Tag = fToolbarAddinSubButtonString_03
        End With
        With p_RalnonoSubButtons(4)                                            'ユーザーインターフェースボタン情報
            .Tag = fToolbarAddinSubButtonString_04
        End With
        With p_RalnonoSubButtons(5)                                            'ユーザーインターフェースボタン情報
            .Tag = fToolbarAddinSubButtonString_05
        End With
        With p_RalnonoSubButtons(6)                                            'ユーザーインターフェースボタン情報
            .Tag = fToolbarAddinSubButtonString_06
        End With
        With p_RalnonoSubButtons(7)                                            'ユーザーインターフェースボタン情報
            .Tag = fToolbarAddinSubButtonString_07
        End With
        With p_RalnonoSubButtons(8)                                            'ユーザーインターフェースボタン情報
            .Tag = fToolbarAddinSubButtonString_08
        End With
        ' Once this block runs, slot 10 of p_RalnonoSubButtons is the only sub-button slot left
        ' unassigned.
        With p_RalnonoSubButtons(9)                                            'ユーザーインターフェースボタン情報
            .Tag = fToolbarAddinSubButtonString_09
        End With

    End Sub
End Class
End Namespace
