Imports Microsoft.Office.Core
Imports Word = Microsoft.Office.Interop.Word

Namespace XM8OutlookAddIn
Partial Public NotInheritable Class ThisAddIn

    ' Registry subkey of the engine choices; the Office 2007 toolbar loads what Shutdown saves.
    Private Const fRegistrySubkey As String = "Outlook"
    Private Const fRegistrySubkey_InToolbar As String = fRegistrySubkey
    Private Const fToolBarName As String = "DalleTia Medical 2015"
    Private Const fHtmlHelpFile As String = "\XMedicalAddin.chm"

    ' The manual line break and the paragraph mark, as in OfficeHelperLib.
    Private Const ralnonoCodeCR As Integer = &HB
    Private Const ralnonoCodeCRLF As Integer = &HD

    Private AddinLib As AddinCommonLibrary.CommonLibrary
    Private ribbon As OutlookRibbon

    ' The Office 2007 toolbar.
    Private g_CommandBars As CommandBars
    Private g_CommandBar As CommandBar
    Private p_myPopupSelectDict As CommandBarPopup
    Private IsEngineEnable As Boolean
    Private IsAgentSpeech_ToolBar As Boolean

    ' The block of the inspector translation that TranslateSentences collects.
    Private fAppBase As Microsoft.VisualBasic.ApplicationServices.WindowsFormsApplicationBase
    Private m_wdSelection As Word.Selection
    Private m_myTransRange As Word.Range
    Private m_lTransCount As Long
    Private m_strSource As String
    Private m_bInsert As Boolean
    Private m_strSrcFont As String
    Private m_strDstFont As String

End Class
End Namespace
