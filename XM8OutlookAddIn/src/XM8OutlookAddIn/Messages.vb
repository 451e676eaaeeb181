Namespace XM8OutlookAddIn
''' <summary>
''' The messages and the add-in's name that OutlookRibbon and ThisAddIn show.
''' </summary>
Friend Module Messages

    ''' <summary>
    ''' Shown by IsExplorerOpen_InToolbar and TranslateSelItems when the explorer has no selected
    ''' item.
    ''' </summary>
    Friend Const ERROR_NO_SELITEM As String = "翻訳するアイテムを選択してください。"
    ''' <summary>
    ''' Shown by GetSelectedText and TranslationInpector when the editor selection is empty.
    ''' </summary>
    Friend Const ERROR_NO_SELTEXT As String = "翻訳するテキストを選択してください。"
    Friend Const ERROR_NOT_ITEMS As String = "複数のアイテムを同時に翻訳することはできません。"
    ''' <summary>
    ''' TranslateSelItems shows this and stops the whole batch if any selected item fails
    ''' IsTranslateItem_InToolbar.
    ''' </summary>
    Friend Const ERROR_NOT_TRANS_ITEM As String = "メッセージ,RSS,投稿,予定,連絡先,仕事,メモ以外は翻訳できません。"
    Friend Const ERROR_NOT_TRANS_TEXT As String = "テキスト形式かリッチテキスト形式以外のテキストは翻訳できません。"
    Friend Const ERROR_TRANSLATION As String = "翻訳に失敗しました。"
    Friend Const ERROR_EXECUTE_ As String = "の起動に失敗しました。"
    Friend Const ERROR_SHOW_ As String = "の表示に失敗しました。"
    ''' <summary>
    ''' The speech and Pinyin buttons pass these three messages to GetSelectedText_InToolbar instead
    ''' of the translation ones.
    ''' </summary>
    Friend Const ERROR_NO_SELITEM_SP As String = "読み上げるアイテムを選択してください。"
    Friend Const ERROR_NOT_SPEECH_TEXT As String = "テキスト形式かリッチテキスト形式以外のテキストは読み上げ／Pinyin表示できません。"
    Friend Const ERROR_NOT_SPEECH_ITEMS As String = "複数のアイテムを同時に読み上げ／Pinyin表示することはできません。"

    ''' <summary>
    ''' Used as the title of each message box that ThisAddIn shows.
    ''' </summary>
    Friend Const AddinName As String = "DalleTia Medical 2015 for Outlook"

End Module
End Namespace
