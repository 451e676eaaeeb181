/*
 * Connects Word to a shared translation library held in AddinLib, which
 * CreateRibbonExtensibilityObject creates and every other use of it relies on. Most public methods
 * pass ribbon menu, engine, style and dictionary callbacks straight to it. Translating a selection
 * stores the selection, the insert flag and a helper in fields, then walks the text one character
 * at a time. EntryTransBlock gathers printable characters into a block, made of a Word range and
 * the text sent to the engine. Each control character, or the end of the range, hands the block to
 * NormalTranslate, which types the translation into the document before the block is reset. The
 * remaining commands pass the selected text to the translation assistant, the dictionary and other
 * tools, or type the assistant's result at the selection.
 */
using System;
using System.Windows.Forms;
using Office = Microsoft.Office.Core;
using Word = Microsoft.Office.Interop.Word;

namespace Word2010AddIn
{
    /// <summary>
    /// WordのVSTOアドインで作成されたプロジェクトに対し、拡張機能を提供します。
    /// </summary>
    public partial class ThisAddIn
    {
        #region 定数

        // 製品名（グループ設定と翻訳アシスタントに渡す）
        private const string fProductName = "Word";
        // エンジン設定を保存するレジストリのサブキー
        private const string fRegistrySubkey = "Word";
        // ヘルプファイルとトピック
        private const string fHtmlHelpFile = @"\XMedicalAddin.chm";
        /// <summary>
        /// The help topic path, passed together with fHtmlHelpFile to LaunchHtmlHelp.
        /// </summary>
        private const string fHelpContents = "html/office/word/item_2010.htm";

        /// <summary>
        /// Caption of every message box the add-in shows; the three strings below are the message
        /// texts.
        /// </summary>
        private const string ralnonoAddinName = "DalleTia Medical 2015 for Word";
        private const string ERROR_NO_TEXT = "翻訳するテキストを選択してください。";
        private const string ERROR_SEND_TA = "翻訳アシスタントの起動に失敗しました。";
        private const string ERROR_GET_TA = "翻訳アシスタントからの訳文の取得に失敗しました。";

        // 任意指定の行区切りと段落記号の文字コード
        private const int ralnonoCodeCR = 0xB;
        /// <summary>
        /// Word stores a manual line break as 0xB and a paragraph mark as 0xD. EntryTransBlock
        /// keeps a manual line break inside a block, and NormalTranslate types one before inserted
        /// text. 0xD is tested only for the range's last character; any other paragraph mark ends a
        /// block through EntryTransBlock's control-character branch.
        /// </summary>
        private const int ralnonoCodeCRLF = 0xD;

        #endregion

        #region データメンバ

        /// <summary>
        /// Cached so that Office gets the same ribbon object on every call.
        /// </summary>
        private WordRibbon ribbon;
        /// <summary>
        /// Assigned only in CreateRibbonExtensibilityObject, together with the ribbon.
        /// </summary>
        private AddinCommonLibrary.CommonLibrary AddinLib;
        /// <summary>
        /// A new helper is made by TranslateSelection and by SendToTA before each use of
        /// AdjustRangeString.
        /// </summary>
        private OfficeHelperLibrary.OfficeHelperLib fOfficeHelper;

        // 翻訳ブロック（TranslateSentences で使用）
        private Word.Selection m_wdSelection;
        /// <summary>
        /// Starts as the block's first character, and its End is moved to each later character, so
        /// it spans the whole block in the document.
        /// </summary>
        private Word.Range m_myTransRange;
        /// <summary>
        /// The engine text of the block; it can differ from the range's text, because tabs and
        /// manual breaks are rewritten and, for single-byte sources, two characters are replaced.
        /// </summary>
        private string m_strSource;
        private bool m_bInsert;
        private string m_strSrcFont;
        /// <summary>
        /// Filled by GetSharedFontName before each block is typed; an empty name falls back to the
        /// block's own font.
        /// </summary>
        private string m_strDstFont;

        #endregion

        /// <summary>
        /// Builds the ribbon only once; AddinLib exists before WordRibbon's constructor uses it.
        /// </summary>
        protected override Office.IRibbonExtensibility CreateRibbonExtensibilityObject()
        {
            if (ribbon == null)
            {
                // If either constructor throws, the exception is swallowed and ribbon stays null,
                // so null is returned and a later call tries again.
                try
                {
                    AddinLib = new AddinCommonLibrary.CommonLibrary();
                    ribbon = new WordRibbon(this);
                }
                catch (Exception)
                {
                }
            }
            return ribbon;
        }

        #region イベント処理

        // VSTOアドインスタート 
        private void ThisAddIn_Startup(object sender, System.EventArgs e)
        {
        }

        // VSTOアドイン終了  
        private void ThisAddIn_Shutdown(object sender, System.EventArgs e)
        {
            // Saves the engine selection under the same registry subkey that LoadSettings reads from.
            AddinLib.SaveEngineStatus(fRegistrySubkey);
        }

        #endregion

        #region AddinCommonLibrary

        /// <summary>
        /// From here to the region's end, each method forwards to AddinLib and returns its result,
        /// except LoadSettings, which always reports true. LoadSettings reads the same registry
        /// subkey that Shutdown writes.
        /// </summary>
        public bool LoadSettings()
        {
            AddinLib.LoadEngineStatus(fRegistrySubkey);
            return true;
        }

        public bool InitializeEngines()
        {
            return AddinLib.InitializeEngines(false);
        }

        public bool InitializeStyles()
        {
            return AddinLib.InitializeStyles();
        }

        public bool InitializeLookupDictionary()
        {
            return AddinLib.InitializeLookupDictionary();
        }

        public bool IsEngineAvailable()
        {
            return AddinLib.EngineAvailable;
        }

        public int GetEnginePairCount()
        {
            return AddinLib.EnginePairCount;
        }

        public string GetSelectEnginePairMenuLabel()
        {
            return AddinLib.GetSelectEnginePairMenuLabel();
        }

        public string GetSelectEnginePairMenuContent()
        {
            return AddinLib.GetEnginePairDynamicMenuString();
        }

        public string GetSelectEngineSourceMenuLabel()
        {
            return AddinLib.GetSelectEngineSourceMenuLabel();
        }

        public string GetSelectEngineSourceMenuContent()
        {
            return AddinLib.GetEngineSourceDynamicMenuString();
        }

        public string GetSelectEngineTargetMenuLabel()
        {
            return AddinLib.GetSelectEngineTargetMenuLabel();
        }

        public string GetSelectEngineTargetMenuContent()
        {
            return AddinLib.GetEngineTargetDynamicMenuString();
        }

        /// <summary>
        /// The ribbon control id is passed on unchanged; the library alone decides the pressed
        /// state of pair, source, target, style and dictionary buttons.
        /// </summary>
        public bool GetEnginePairToggleButtonPressed(string id)
        {
            return AddinLib.GetEnginePairToggleButtonPressed(id);
        }

        public bool GetEngineSourceToggleButtonPressed(string id)
        {
            return AddinLib.GetEngineSourceToggleButtonPressed(id);
        }

        public bool GetEngineTargetToggleButtonPressed(string id)
        {
            return AddinLib.GetEngineTargetToggleButtonPressed(id);
        }

        public void OnEnginePairToggleButtonClicked(string id)
        {
            AddinLib.OnEnginePairToggleButtonClicked(id);
        }

        public void OnEngineSourceToggleButtonClicked(string id)
        {
            AddinLib.OnEngineSourceToggleButtonClicked(id);
        }

        public void OnEngineTargetToggleButtonClicked(string id)
        {
            AddinLib.OnEngineTargetToggleButtonClicked(id);
        }

        public string GetSelectEngineStyleMenuLabel()
        {
            return AddinLib.GetSelectEngineStyleMenuLabel();
        }

        public string GetSelectEngineStyleMenuContent()
        {
            return AddinLib.GetEngineStyleDynamicMenuString();
        }

        public bool GetEngineStyleToggleButtonPressed(string id)
        {
            return AddinLib.GetEngineStyleToggleButtonPressed(id);
        }

        public void OnEngineStyleToggleButtonClicked(string id)
        {
            AddinLib.OnEngineStyleToggleButtonClicked(id);
        }

        public string GetCurrentLookupDictionaryName()
        {
            return AddinLib.GetCurrentLookupDictionaryName();
        }

        public string GetLookupDynamicMenuString()
        {
            return AddinLib.GetLookupDynamicMenuString();
        }

        public bool GetLookupDictionaryToggleButtonPressed(string id)
        {
            return AddinLib.GetLookupDictionaryToggleButtonPressed(id);
        }

        public void OnLookupDictionaryToggleButtonClicked(string id)
        {
            AddinLib.OnLookupDictionaryToggleButtonClicked(id);
        }

        #endregion

        #region 翻訳

        /// <summary>
        /// Empties the block, but keeps m_bInsert and m_wdSelection. It runs before a walk and
        /// after every block that a control character ends.
        /// </summary>
        private void InitTransBlock()
        {
            m_myTransRange = null;
            m_strSource = "";
        }

        /// <summary>
        /// Translates the block collected so far; an empty block is skipped and counts as success.
        /// </summary>
        private int TermTransBlock()
        {
            // Returns 1, the success value; callers stop only on a result of zero or less.
            if (m_myTransRange == null || m_strSource == "")
            {
                return 1;
            }
            return NormalTranslate();
        }

        /// <summary>
        /// Types the block's translation over it, or after it behind a manual line break when
        /// inserting, in the target font and the size of the block's first printable character.
        /// With grouping on, the block's text and style codes go to the engine together.
        /// </summary>
        private int NormalTranslate()
        {
            string strTrans;
            // The grouped path rebuilds text and positions from the range itself, so the
            // substitutions EntryTransBlock made to m_strSource do not reach the engine. The wait
            // form stays up only while AdjustRangeString runs.
            if (AddinLib.IsGroup(fProductName))
            {
                string strText = "";
                string strPos = "";
                FrmWaiting waiting = new FrmWaiting();
                waiting.Show();
                fOfficeHelper.AdjustRangeString(m_myTransRange, ref strText, ref strPos);
                waiting.Close();
                strTrans = AddinLib.SyncTranslateWithPos(fProductName, strText, strPos);
            }
            else
            {
                strTrans = AddinLib.SyncTranslate(m_strSource);
            }
            // A trailing space keeps a single-byte translation from running into the next text.
            if (!AddinLib.IsDoubleBytesLanguage(AddinLib.CurrentEngineTarget))
            {
                strTrans += " ";
            }

            // m_wdSelection is Word's Selection object, so selecting the block makes the Font and
            // TypeText calls below act on it.
            m_myTransRange.Select();
            AddinLib.GetSharedFontName(out m_strSrcFont, out m_strDstFont);
            // Kept so that the font can be restored after typing; otherwise text typed later would
            // stay in the target font.
            string strOrgFont = m_wdSelection.Font.Name;
            if (m_strDstFont == "")
            {
                m_strDstFont = strOrgFont;
            }

            // The first character with a code of 32 or more sets the size. For a block "\tAbc",
            // the tab (code 9) is passed over and the size of 'A' is used.
            foreach (Word.Range myChar in m_wdSelection.Characters)
            {
                if (myChar.Text[0] >= 32)
                {
                    m_wdSelection.Font.Size = myChar.Font.Size;
                    break;
                }
            }

            // Insert collapses to the block's end, which keeps the source and puts a manual line
            // break between it and the translation. Overwrite types over the selected block.
            if (m_bInsert)
            {
                m_wdSelection.Collapse(Word.WdCollapseDirection.wdCollapseEnd);
                m_wdSelection.Font.Name = m_strDstFont;
                m_wdSelection.TypeText((char)ralnonoCodeCR + strTrans);
            }
            else
            {
                m_wdSelection.Font.Name = m_strDstFont;
                m_wdSelection.TypeText(strTrans);
            }
            m_wdSelection.Font.Name = strOrgFont;
            // Returns 1 on every path.
            return 1;
        }

        /// <summary>
        /// Adds one character to the block; a paragraph mark or other control code ends the block
        /// and translates it.
        /// </summary>
        private int EntryTransBlock(Word.Range myChar)
        {
            // Lets Word handle pending messages between characters, so that the cancel dialog
            // shown by TranslateSelection can record a click that IsCancel then reads.
            System.Windows.Forms.Application.DoEvents();

            string strChar = myChar.Text;
            bool bSingleByte = !AddinLib.IsDoubleBytesLanguage(AddinLib.CurrentEngineSource);
            // Printable characters are kept, a tab becomes a space, and a manual line break
            // becomes CRLF for a single-byte source and nothing for a double-byte one. For a
            // single-byte source, "Hi\vyo" followed by a paragraph mark gives "Hi\r\nyo" and a
            // range over those five characters.
            if (strChar[0] >= 32)
            {
                // For single-byte sources a full-width space and a right single quote go to the
                // engine as an ASCII space and an apostrophe.
                if (bSingleByte && strChar == "　")
                {
                    strChar = " ";
                }
                else if (bSingleByte && strChar == "’")
                {
                    strChar = "'";
                }
            }
            else if (strChar[0] == '\t')
            {
                strChar = " ";
            }
            else if (strChar[0] == ralnonoCodeCR)
            {
                strChar = bSingleByte ? "\r\n" : "";
            }
            else
            {
                // The control character itself joins neither block, and the block state is reset
                // here. Two control characters in a row leave an empty block, which TermTransBlock
                // passes over with 1.
                int lResult = TermTransBlock();
                InitTransBlock();
                return lResult;
            }

            if (m_myTransRange == null)
            {
                m_myTransRange = myChar;
            }
            else
            {
                // Characters arrive in document order, so moving End alone keeps the range
                // contiguous over every character added.
                m_myTransRange.End = myChar.End;
            }
            m_strSource += strChar;
            return 1;
        }

        /// <summary>
        /// Walks the range a character at a time. Returns -1 when the user cancels, -2 on an
        /// error, and otherwise the result of the last block.
        /// </summary>
        private int TranslateSentences(Word.Range myRange)
        {
            try
            {
                int lResult = 1;
                InitTransBlock();
                while (myRange.Start < myRange.End)
                {
                    if (AddinLib.IsCancel())
                    {
                        return -1;
                    }
                    // Characters is 1-based; this is the range's first remaining character, and
                    // MoveStart below consumes it.
                    Word.Range myChar = myRange.Characters[1];
                    // The range's last paragraph mark is never added to a block or retyped.
                    if (myChar.Text[0] == ralnonoCodeCRLF && myRange.Start == myRange.End - 1)
                    {
                        break;
                    }
                    myRange.MoveStart(Word.WdUnits.wdCharacter, 1);
                    lResult = EntryTransBlock(myChar);
                    if (lResult <= 0)
                    {
                        return lResult;
                    }
                }
                // Translates the last block, which no control character has closed.
                return TermTransBlock();
            }
            catch
            {
                return -2;
            }
        }

        private bool TranslateSelection(bool bInsert)
        {
            // Stored in fields because NormalTranslate and EntryTransBlock read them for every
            // block of this walk.
            m_bInsert = bInsert;
            fOfficeHelper = new OfficeHelperLibrary.OfficeHelperLib();
            Word.Selection selection = Application.Selection;
            // A selection whose text is empty gets the message, and nothing is translated.
            if (selection.Text.Length == 0)
            {
                MessageBox.Show(ERROR_NO_TEXT, ralnonoAddinName, MessageBoxButtons.OK, MessageBoxIcon.Information);
                return false;
            }
            m_wdSelection = selection;
            Word.Range myOrgRange = selection.Range;

            // Shown before the walk so that IsCancel can report the user's cancel from inside
            // TranslateSentences.
            AddinLib.ShowCancelDialog();
            // Only a normal text selection is translated. Other selection types, a cancel (-1) and
            // an error (-2) all still reach the restore step, and the method returns true.
            if (selection.Type == Word.WdSelectionType.wdSelectionNormal)
            {
                TranslateSentences(selection.Range);
            }
            AddinLib.HideCancelDialog();

            // The cursor returns to the start of the original selection.
            myOrgRange.Collapse(Word.WdCollapseDirection.wdCollapseStart);
            myOrgRange.Select();
            return true;
        }

        /// <summary>
        /// Replaces each block of the selection with its translation.
        /// </summary>
        public bool TranslationOverwrite()
        {
            return TranslateSelection(false);
        }

        /// <summary>
        /// Keeps each block and types its translation after it, on a new line.
        /// </summary>
        public bool TranslationInsert()
        {
            return TranslateSelection(true);
        }

        #endregion

        #region 翻訳アシスタント・外部アプリケーション

        /// <summary>
        /// Any exception while reading the selection yields an empty string, which callers treat as
        /// no selected text.
        /// </summary>
        private string GetSelectedText()
        {
            try
            {
                return Application.Selection.Text;
            }
            catch
            {
                return "";
            }
        }

        public bool SendToTA()
        {
            string strText = "";
            string strPos = "";
            if (GetSelectedText().Length == 0)
            {
                MessageBox.Show(ERROR_NO_TEXT, ralnonoAddinName, MessageBoxButtons.OK, MessageBoxIcon.Information);
                return false;
            }
            fOfficeHelper = new OfficeHelperLibrary.OfficeHelperLib();
            // Produces text and positions in the same way as the grouped path of NormalTranslate,
            // and sends them with the same product name.
            fOfficeHelper.AdjustRangeString(Application.Selection.Range, ref strText, ref strPos);
            if (!AddinLib.SendToTA(fProductName, strText, strPos))
            {
                MessageBox.Show(ERROR_SEND_TA, ralnonoAddinName, MessageBoxButtons.OK, MessageBoxIcon.Information);
                return false;
            }
            return true;
        }

        public bool GetFromTA()
        {
            string strText;
            if (!AddinLib.GetFromTA(out strText))
            {
                MessageBox.Show(ERROR_GET_TA, ralnonoAddinName, MessageBoxButtons.OK, MessageBoxIcon.Information);
                return false;
            }
            // An empty result types nothing, but still counts as success.
            if (strText.Length > 0)
            {
                Application.Selection.TypeText(strText);
            }
            return true;
        }

        public void OnDictionaryLookup()
        {
            AddinLib.OnDictionaryLookup(GetSelectedText());
        }

        public bool LaunchSearchTranslation()
        {
            return AddinLib.LaunchSearchTranslation(GetSelectedText());
        }

        public bool LaunchEDXBrowser()
        {
            return AddinLib.LaunchEDXBrowser(GetSelectedText());
        }

        public bool LaunchStyleManager()
        {
            return AddinLib.LaunchStyleManager("");
        }

        public bool LaunchFontSetup()
        {
            return AddinLib.LaunchFontSetup();
        }

        public bool LaunchGroupSetup()
        {
            // Uses the same product name that the IsGroup check and SendToTA pass.
            return AddinLib.LaunchGroupSetup(fProductName);
        }

        public bool LaunchHtmlHelp()
        {
            return AddinLib.LaunchHtmlHelp(fHtmlHelpFile, fHelpContents);
        }

        #endregion
    }
}
