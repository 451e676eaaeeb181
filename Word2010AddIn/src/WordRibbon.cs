/*
 * Serves the Word ribbon for the add-in: Office asks GetCustomUI for the ribbon XML, then calls
 * back into the public methods named in that XML. Almost every callback forwards to the ThisAddIn
 * instance passed to the constructor, which holds the engine, style and dictionary state. This
 * class itself keeps only the IRibbonUI handle and a cached engine-availability flag. Ribbon_Load
 * must run before any toggle callback, because those use the stored handle to invalidate controls
 * so Office asks again for their labels, contents and pressed or enabled states. Engine pair,
 * source and target changes also go through ChangeEnginePair, which refreshes the style menu and,
 * when availability flips, the action buttons.
 */
using System;
using System.Drawing;
using System.IO;
using System.Reflection;
using System.Windows.Forms;
using System.Text;

using Office = Microsoft.Office.Core;

namespace Word2010AddIn
{
    /// <summary>
    /// リボンのメニューやボタンの処理を行う
    /// </summary>
    [System.Runtime.InteropServices.ComVisible(true)]
    public class WordRibbon : Office.IRibbonExtensibility
    {
        // XMLインポートの置き換え文字列
        private const string fXmlReplaseString = "###SELECT_ENGINE_PAIR###";
        // XMLリソースファイル名
        private const string fWordXMLBaseFile = "Word2010AddIn.WordRibbon.xml";
        // XMLリソースファイル名（BIエンジン切り替えメニュー付き）
        private const string fWordXMLBIFile = "Word2010AddIn.Resources.WordEngine_BI.xml";
        // XMLリソースファイル名（MLエンジン切り替えメニュー付き）
        private const string fWordXMLMLFile = "Word2010AddIn.Resources.WordEngine_ML.xml";

        /// <summary>
        /// IDs of the selection menus that the toggle callbacks refresh. InvalidateControl reaches
        /// a control only by its exact id, so these must match the ids used in the ribbon XML.
        /// </summary>
        private const string fSelectEnginePairMenuID = "XM7_SelectEnginePair";
        private const string fSelectEngineSourceMenuID = "XM7_SelectEngineSource";
        private const string fSelectEngineTargetMenuID = "XM7_SelectEngineTarget";
        private const string fSelectEngineStyleMenuID = "XM7_SelectEngineStyle";

        /// <summary>
        /// IDs of the nine action buttons that ChangeEnginePair invalidates when engine
        /// availability changes. fLookupDictionaryMenuID is refreshed only after a dictionary
        /// toggle.
        /// </summary>
        private const string fTranslationOverwriteItemID = "XM7_TranslationOverwrite";
        private const string fTranslationInsertItemID = "XM7_TranslationInsert";
        private const string fSendToTAItemID = "XM7_SendToTA";
        private const string fGetFromTAItemID = "XM7_GetFromTA";
        private const string fTradosTransItemID = "XM7_TradosTrans";
        private const string fLookupDictionaryMenuID = "XM7_LookupDictionaryMenu";
        private const string fDictionaryViewerItemID = "XM7_DictionaryViewer";
        private const string fSearchTranslationItemID = "XM7_SearchTranslation";
        private const string fEDXBrowserItemID = "XM7_EDXBrowser";
        private const string fStyleManagerItemID = "XM7_StyleManager";

        /// <summary>
        /// Set in Ribbon_Load and null until then. Every toggle callback and ChangeEnginePair call
        /// InvalidateControl on it, so they depend on Office having called Ribbon_Load first.
        /// </summary>
        private Office.IRibbonUI ribbon;
        /// <summary>
        /// Add-in instance that owns the engine, style and dictionary state. The ribbon class only
        /// reads from it and forwards clicks to it.
        /// </summary>
        private ThisAddIn fThisAddin;

        /// <summary>
        /// Engine availability as this class last saw it. It is set in the constructor and updated
        /// only in ChangeEnginePair, which detects a change by comparing it with a fresh
        /// IsEngineAvailable result.
        /// </summary>
        private bool IsEngineEnable;

        /// <summary>
        /// Loads the add-in state before Office asks for the ribbon XML. GetCustomUI reads the
        /// engine pair count, and the callbacks read the engine, style and dictionary state loaded
        /// here.
        /// </summary>
        public WordRibbon(ThisAddIn addin)
        {
            fThisAddin = addin;
            fThisAddin.LoadSettings();
            fThisAddin.InitializeEngines();
            fThisAddin.InitializeStyles();              // エンジンを初期化してからスタイルを初期化する
            fThisAddin.InitializeLookupDictionary();

            // Baseline for ChangeEnginePair. It is taken after all initialization so that it
            // reflects the configured engines.
            IsEngineEnable = fThisAddin.IsEngineAvailable();
        }

        /// <summary>
        /// Builds the ribbon XML by replacing the placeholder in the base resource with one of two
        /// menu fragments. The ribbonID argument is not consulted, so every ribbon gets the same
        /// XML.
        /// </summary>
        public string GetCustomUI(string ribbonID)
        {
            // All three resources are read on every call, although only one fragment is used.
            // GetResourceText returns null for a name it cannot find, and a null base string makes
            // the Replace call below throw a NullReferenceException.
            string baseResourceString = GetResourceText(fWordXMLBaseFile);
            string biResourceString = GetResourceText(fWordXMLBIFile);
            string mlResourceString = GetResourceText(fWordXMLMLFile);

            // エンジンが３つ以上登録されている場合は、エンジン切り替えメニューを含むXMLを使用する
            string resultString;
            // Example: with 3 engine pairs, 2 < 3 selects the ML fragment; with 2, 1 or 0 pairs
            // the BI fragment is used. If the chosen fragment is null, string.Replace removes the
            // placeholder and inserts nothing.
            if (2 < fThisAddin.GetEnginePairCount())
            {
                resultString = baseResourceString.Replace(fXmlReplaseString, mlResourceString);
            }
            else
            {
                resultString = baseResourceString.Replace(fXmlReplaseString, biResourceString);
            }

            return resultString;
        }

        #region リボンのコールバック
        public void Ribbon_Load(Office.IRibbonUI ribbonUI)
        {
            // This handle is what all later InvalidateControl calls in this class use.
            this.ribbon = ribbonUI;
        }

        /// <summary>
        /// Image callback keyed by the requested name. Names are compared exactly and with case,
        /// and any unmatched name returns null, which leaves that control without an image. Each
        /// match converts the resource bitmap through ConvertImage into the COM picture type that
        /// Office expects.
        /// </summary>
        public stdole.IPictureDisp getImages(string resourceName)
        {
            if ("TransInsert" == resourceName)
            {
                return ConvertImage.Convert(Word2010AddIn.Properties.Resources.TransInsert);
            }
            if ("TransOver" ==  resourceName)
            {
                return ConvertImage.Convert(Word2010AddIn.Properties.Resources.TransOver);
            }
            if ("SendToTA" == resourceName)
            {
                return ConvertImage.Convert(Word2010AddIn.Properties.Resources.SendToTA);
            }
            if ("GetFromTA" == resourceName)
            {
                return ConvertImage.Convert(Word2010AddIn.Properties.Resources.GetFromTA);
            }
            if ("DictionaryViewer" == resourceName)
            {
                return ConvertImage.Convert(Word2010AddIn.Properties.Resources.DictionaryViewer);
            }
            if ("SearchTranslation" == resourceName)
            {
                return ConvertImage.Convert(Word2010AddIn.Properties.Resources.SearchTranslation);
            }
            if ("AddinSpeech" == resourceName)
            {
                return ConvertImage.Convert(Word2010AddIn.Properties.Resources.AddinSpeech);
            }
            if ("StyleManager" == resourceName)
            {
                return ConvertImage.Convert(Word2010AddIn.Properties.Resources.StyleManager);
            }
            if ("AddinHelp" == resourceName)
            {
                return ConvertImage.Convert(Word2010AddIn.Properties.Resources.AddinHelp);
            }
            if ("AddinPinyin" == resourceName)
            {
                return ConvertImage.Convert(Word2010AddIn.Properties.Resources.AddinPinyin);
            }
            if ("EDXBrowser" == resourceName)
            {
                return ConvertImage.Convert(Word2010AddIn.Properties.Resources.EDXBrowser);
            }
            if ("FontSetup" == resourceName)
            {
                return ConvertImage.Convert(Word2010AddIn.Properties.Resources.FontSetup);
            }
            if ("GroupSetup" == resourceName)
            {
                return ConvertImage.Convert(Word2010AddIn.Properties.Resources.GroupSetup);
            }
            if ("TradosTrans" == resourceName)
            {
                return ConvertImage.Convert(Word2010AddIn.Properties.Resources.TradosTrans);
            }
            return null;
        }

        /// <summary>
        /// エンジンペア選択欄のトグルボタン文字列取得
        /// </summary>
        /// <param name="control">このメソッドをリボンコントロールから呼び出された場合、
        ///     呼び出し元を特定するために使用されます</param>
        /// <returns>トグルボタン文字列</returns>
        public string GetSelectEnginePairMenuLabel(Office.IRibbonControl control)
        {
            return fThisAddin.GetSelectEnginePairMenuLabel();
        }

        /// <summary>
        /// エンジンペア設定からメニューを作成するコールバック
        /// </summary>
        /// <param name="control"></param>
        /// <returns></returns>
        public string GetSelectEnginePairMenuContent(Office.IRibbonControl control)
        {
            return fThisAddin.GetSelectEnginePairMenuContent();
        }

        /// <summary>
        /// ボタンが押された状態かを取得する
        /// </summary>
        /// <param name="control">リボンコントロール</param>
        /// <returns>トグルボタンの状態(trueが押された状態)</returns>
        public bool GetEnginePairToggleButtonPressed(Office.IRibbonControl control)
        {
            // control.Id tells the add-in which toggle in the menu is asking. The pressed state
            // comes from the add-in, not from this class.
            return fThisAddin.GetEnginePairToggleButtonPressed(control.Id);
        }

        /// <summary>
        /// ソース選択欄のトグルボタン文字列取得
        /// </summary>
        /// <param name="control">このメソッドをリボンコントロールから呼び出された場合、
        /// 呼び出し元を特定するために使用されます</param>
        /// <returns>ソースのトグルボタン文字列</returns>
        public string GetSelectEngineSourceMenuLabel(Office.IRibbonControl control)
        {
            return fThisAddin.GetSelectEngineSourceMenuLabel();
        }

        /// <summary>
        /// ソース設定からメニューを作成するコールバック
        /// </summary>
        /// <param name="control"></param>
        /// <returns></returns>
        public string GetSelectEngineSourceMenuContent(Office.IRibbonControl control)
        {
            return fThisAddin.GetSelectEngineSourceMenuContent();
        }

        public bool GetEngineTargetToggleButtonPressed(Office.IRibbonControl control)
        {
            // Pressed state of a target toggle, looked up by control id in the same way as the
            // pair and source toggles.
            return fThisAddin.GetEngineTargetToggleButtonPressed(control.Id);
        }

        /// <summary>
        /// ターゲット選択欄のトグルボタン文字列取得
        /// </summary>
        /// <param name="control">このメソッドをリボンコントロールから呼び出された場合、
        /// 呼び出し元を特定するために使用されます</param>
        /// <returns>ターゲットのトグルボタン文字列</returns>
        public string GetSelectEngineTargetMenuLabel(Office.IRibbonControl control)
        {
            return fThisAddin.GetSelectEngineTargetMenuLabel();
        }

        /// <summary>
        /// ターゲット設定からメニューを作成するコールバック
        /// </summary>
        /// <param name="control"></param>
        /// <returns></returns>
        public string GetSelectEngineTargetMenuContent(Office.IRibbonControl control)
        {
            return fThisAddin.GetSelectEngineTargetMenuContent();
        }

        /// <summary>
        /// エンジン入力元が選択されているか
        /// </summary>
        public bool GetEngineSourceToggleButtonPressed(Office.IRibbonControl control)
        {
            return fThisAddin.GetEngineSourceToggleButtonPressed(control.Id);
        }


        /// <summary>
        /// スタイル選択欄のトグルボタン文字列取得
        /// </summary>
        /// <param name="control">このメソッドをリボンコントロールから呼び出された場合、
        /// 呼び出し元を特定するために使用されます</param>
        /// <returns>スタイルのトグルボタン文字列</returns>
        public string GetSelectEngineStyleMenuLabel(Office.IRibbonControl control)
        {
            // InitializeStyles runs before each read. The label is therefore built from freshly
            // initialized style data whenever Office asks again, for example after
            // ChangeEnginePair invalidates the style menu.
            fThisAddin.InitializeStyles();
            return fThisAddin.GetSelectEngineStyleMenuLabel();
        }

        /// <summary>
        /// スタイル設定からメニューを作成するコールバック
        /// </summary>
        /// <param name="control"></param>
        /// <returns></returns>
        public string GetSelectEngineStyleMenuContent(Office.IRibbonControl control)
        {
            // Styles are initialized here independently of the label callback, so the menu content
            // does not depend on the order in which Office calls the two.
            fThisAddin.InitializeStyles();
            return fThisAddin.GetSelectEngineStyleMenuContent();
        }

        /// <summary>
        /// スタイルが選択されているか
        /// </summary>
        public bool GetEngineStyleToggleButtonPressed(Office.IRibbonControl control)
        {
            return fThisAddin.GetEngineStyleToggleButtonPressed(control.Id);
        }

        /// <summary>
        /// リボンのボタンが有効かどうかを取得する
        /// </summary>
        public bool GetButtonEnabled(Office.IRibbonControl control)
        {
            // Queries availability live instead of using IsEngineEnable. When ChangeEnginePair
            // invalidates the buttons, this callback then returns the new state.
            return fThisAddin.IsEngineAvailable();
        }

        /// <summary>
        /// 最初に表示する辞書の名前を取得するコールバック
        /// </summary>
        /// <param name="control"></param>
        /// <returns></returns>
        public string GetLookupDictionaryMenuLabel(Office.IRibbonControl control)
        {
            return fThisAddin.GetCurrentLookupDictionaryName();
        }

        /// <summary>
        /// 辞書選択ドロップダウンメニューのコンテンツを取得するコールバック
        /// </summary>
        /// <param name="control"></param>
        /// <returns></returns>
        public string GetLookupDictionaryMenuContent(Office.IRibbonControl control)
        {
            return fThisAddin.GetLookupDynamicMenuString();
        }

        /// <summary>
        /// 辞書選択のトグルボタン状態取得
        /// </summary>
        public bool GetLookupDictionaryToggleButtonPressed(Office.IRibbonControl control)
        {
            // Pressed state of each dictionary item, keyed by control id. It is asked for again
            // when OnLookupDictionaryToggleButtonClicked invalidates the dictionary menu.
            return fThisAddin.GetLookupDictionaryToggleButtonPressed(control.Id);
        }





        /// <summary>
        /// エンジンペアのトグルボタンが押された際のコールバック
        /// </summary>
        /// <param name="control">リボンコントロール</param>
        /// <param name="pressed">トグルボタンの状態</param>
        public void OnEnginePairToggleButtonClicked(Office.IRibbonControl control, bool pressed)
        {
            // 選択されたボタンに応じてエンジンペアを切り替える
            fThisAddin.OnEnginePairToggleButtonClicked(control.Id);

            // リボン上のエンジンペア選択欄を再描画
            ribbon.InvalidateControl(fSelectEnginePairMenuID);

            // Runs after the pair menu refresh. It also redraws the style menu, and the action
            // buttons if availability changed. Like the line above, it needs ribbon to be set.
            ChangeEnginePair();
        }

        /// <summary>
        /// エンジン入力元のトグルボタンが押された際のコールバック
        /// </summary>
        /// <param name="control">リボンコントロール</param>
        /// <param name="pressed">トグルボタンの状態</param>
        public void OnEngineSourceToggleButtonClicked(Office.IRibbonControl control, bool pressed)
        {
            // 選択されたボタンに応じてエンジンペアを切り替える
            fThisAddin.OnEngineSourceToggleButtonClicked(control.Id);

            // リボン上のエンジンペア選択欄を再描画
            ribbon.InvalidateControl(fSelectEngineSourceMenuID);

            // リボンのボタンを再描画
            ChangeEnginePair();
        }

        /// <summary>
        /// エンジンターゲットのトグルボタンが押された際のコールバック
        /// </summary>
        /// <param name="control">リボンコントロール</param>
        /// <param name="pressed">トグルボタンの状態</param>
        public void OnEngineTargetToggleButtonClicked(Office.IRibbonControl control, bool pressed)
        {
            // 選択されたボタンに応じてエンジンペアを切り替える
            fThisAddin.OnEngineTargetToggleButtonClicked(control.Id);

            // リボン上のエンジンペア選択欄を再描画
            ribbon.InvalidateControl(fSelectEngineTargetMenuID);

            // Same refresh path as pair and source changes.
            ChangeEnginePair();
        }

        /// <summary>
        /// エンジンスタイルのトグルボタンが押された際のコールバック
        /// </summary>
        /// <param name="control"></param>
        /// <param name="pressed"></param>
        public void OnEngineStyleToggleButtonClicked(Office.IRibbonControl control, bool pressed)
        {
            // 選択されたボタンに応じてスタイルを切り替える
            fThisAddin.OnEngineStyleToggleButtonClicked(control.Id);

            // リボン上のスタイル選択欄を再描画
            ribbon.InvalidateControl(fSelectEngineStyleMenuID);
        }

        /// <summary>
        /// 辞書が変更されたら
        /// </summary>
        /// <param name="control"></param>
        /// <param name="pressed"></param>
        public void OnLookupDictionaryToggleButtonClicked(Office.IRibbonControl control, bool pressed)
        {
            // Unlike the engine callbacks, this does not call ChangeEnginePair. Only the
            // dictionary menu is redrawn, and the engine-dependent buttons keep their state.
            fThisAddin.OnLookupDictionaryToggleButtonClicked(control.Id);

            ribbon.InvalidateControl(fLookupDictionaryMenuID);
        }




        /// <summary>
        /// 訳文上書きボタン押下のコールバック
        /// </summary>
        /// <param name="control">リボンコントロール</param>
        public void OnTranslationOverwrite(Office.IRibbonControl control)
        {
            // The action handlers do no work of their own. Each forwards to the matching add-in
            // method and ignores the control argument.
            fThisAddin.TranslationOverwrite();
        }

        /// <summary>
        /// 訳文挿入ボタン押下のコールバック
        /// </summary>
        /// <param name="control">リボンコントロール</param>
        public void OnTranslationInsert(Office.IRibbonControl control)
        {
            fThisAddin.TranslationInsert();
        }

        /// <summary>
        /// 訳語集へ登録ボタン押下のコールバック
        /// </summary>
        /// <param name="control">リボンコントロール</param>
        public void OnSendToTA(Office.IRibbonControl control)
        {
            fThisAddin.SendToTA();
        }

        /// <summary>
        /// 訳語集を取得して挿入ボタン押下のコールバック
        /// </summary>
        /// <param name="control">リボンコントロール</param>
        public void OnGetFromTA(Office.IRibbonControl control)
        {
            fThisAddin.GetFromTA();
        }

        public void OnDictionaryViewer(Office.IRibbonControl control)
        {
            // This handler and the ones below follow the same forwarding pattern and never touch
            // the ribbon handle.
            fThisAddin.OnDictionaryLookup();
        }

        public void OnSearchTranslation(Office.IRibbonControl control)
        {
            fThisAddin.LaunchSearchTranslation();
        }

        public void OnEDXBrowser(Office.IRibbonControl control)
        {
            fThisAddin.LaunchEDXBrowser();
        }

        public void OnStyleManager(Office.IRibbonControl control)
        {
            fThisAddin.LaunchStyleManager();
        }

        public void OnFontSetup(Office.IRibbonControl control)
        {
            fThisAddin.LaunchFontSetup();
        }

        public void OnGroupSetup(Office.IRibbonControl control)
        {
            fThisAddin.LaunchGroupSetup();
        }

        public void OnAddinHelp(Office.IRibbonControl control)
        {
            fThisAddin.LaunchHtmlHelp();
        }


        #endregion

        #region ヘルパーメソッド
        /// <summary>
        /// エンジンペアが変更されたとき、リボンのの表示を変更する
        /// </summary>
        private void ChangeEnginePair()
        {
            // イベント
            ribbon.InvalidateControl(fSelectEngineStyleMenuID);

            // エンジン設定に変更があれば、メニューを更新する
            bool newIsEngineEnable = fThisAddin.IsEngineAvailable();
            // Example: the constructor saw true, and a new pair makes IsEngineAvailable return
            // false. The nine buttons are invalidated and the flag becomes false. A later change
            // that keeps it false redraws only the style menu.
            if (IsEngineEnable != newIsEngineEnable)
            {
                // リボンを再構築する
                ribbon.InvalidateControl(fTranslationOverwriteItemID);
                ribbon.InvalidateControl(fTranslationInsertItemID);
                ribbon.InvalidateControl(fSendToTAItemID);
                ribbon.InvalidateControl(fGetFromTAItemID);
                ribbon.InvalidateControl(fTradosTransItemID);
                ribbon.InvalidateControl(fDictionaryViewerItemID);
                ribbon.InvalidateControl(fSearchTranslationItemID);
                ribbon.InvalidateControl(fEDXBrowserItemID);
                ribbon.InvalidateControl(fStyleManagerItemID);

                // The flag is updated only here, so the next call compares against the state the
                // buttons were last redrawn for.
                IsEngineEnable = newIsEngineEnable;
            }
        }


        /// <summary>
        /// リソースからテキストを取得する
        /// </summary>
        /// <param name="resourceName">リソース名</param>
        /// <returns>リソースから取得したデータ</returns>
        private static string GetResourceText(string resourceName)
        {
            // Scans the manifest names rather than opening the stream directly, so the match
            // ignores case. The first matching name wins, and null is returned when none matches.
            Assembly asm = Assembly.GetExecutingAssembly();
            string[] resourceNames = asm.GetManifestResourceNames();
            for (int i = 0; i < resourceNames.Length; ++i)
            {
                if (string.Compare(resourceName, resourceNames[i], StringComparison.OrdinalIgnoreCase) == 0)
                {
                    // The whole stream is read as text with StreamReader's default UTF-8 decoding,
                    // which follows a byte order mark if one is present. Disposing the reader also
                    // closes the resource stream.
                    using (StreamReader resourceReader = new StreamReader(asm.GetManifestResourceStream(resourceNames[i])))
                    {
                        if (resourceReader != null)
                        {
                            return resourceReader.ReadToEnd();
                        }
                    }
                }
            }
            return null;
        }
        #endregion

        #region ヘルパークラス
        // アドインのリソースのIconを変換するためのヘルパークラス
        internal sealed class ConvertImage : AxHost
        {
            /// <summary>
            /// Private, so the class is never instantiated. It derives from AxHost only to reach
            /// the protected static GetIPictureDispFromPicture.
            /// </summary>
            private ConvertImage()
                : base(null)
            {
            }

            /// <summary>
            /// Wraps a System.Drawing.Image as the OLE IPictureDisp that the ribbon image callback
            /// returns. getImages uses it for every image it serves.
            /// </summary>
            static public stdole.IPictureDisp Convert(System.Drawing.Image image)
            {
                return (stdole.IPictureDisp)AxHost.GetIPictureDispFromPicture(image);
            }
        }
        #endregion
    }
}
