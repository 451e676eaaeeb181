/*
 * Connects PowerPoint to a shared translation library. The first ribbon request creates AddinLib
 * and the ribbon, and most public methods pass engine, style and lookup-dictionary calls to
 * AddinLib unchanged. The two translation commands first create a fresh OfficeHelperLib.
 * XlateSelected then reads the destination font, classifies the current selection and walks
 * slides, shapes, groups and table cells down to text ranges. XlateTextRange cuts each range at
 * line breaks and sends every run through Xlation, replacing or extending it in place, while
 * failures are reported through fGlobalErrorId and ErrorMsgDisplay.
 */
using System;
using System.Windows.Forms;
using Office = Microsoft.Office.Core;
using Microsoft.Office.Interop.PowerPoint;
using OfficeHelperLibrary;

namespace PowerPoint2010AddIn {
   public partial class ThisAddIn {

      /// <summary>
      /// Caption of every message box raised by ErrorMsgDisplay.
      /// </summary>
      private const string ralnonoAddinName = "DalleTia Medical 2015 for PowerPoint";
      // Registry subkey under which LoadSettings and ThisAddIn_Shutdown keep the engine choices.
      private const string fRegistrySubkey = "PowerPoint";
      /// <summary>
      /// Help file, passed together with the fHelpContents topic to AddinLib.LaunchHtmlHelp.
      /// </summary>
      private const string fHtmlHelpFile = @"\XMedicalAddin.chm";
      private const string fHelpContents = "html/office/powerpoint/item_2010.htm";
      // The manual line break (vertical tab), as OfficeHelperLib's ralnonoCodeCR.
      private const char RALNONOCodeCR = (char)0xB;

      /// <summary>
      /// Created once in CreateRibbonExtensibilityObject and returned on every later call.
      /// </summary>
      private PowerPointRibbon ribbon;
      /// <summary>
      /// Created together with the ribbon. The forwarding methods and the translation code all
      /// dereference it, so they depend on the ribbon having been requested successfully first.
      /// </summary>
      private AddinCommonLibrary.CommonLibrary AddinLib;
      /// <summary>
      /// Replaced by a new instance in TranslationOverwrite and TranslationInsert before each run.
      /// XlateSelected uses it to measure selections, and XlateSlideRange uses it to fetch slide
      /// shapes.
      /// </summary>
      private OfficeHelperLib fOfficeHelper;
      /// <summary>
      /// Chooses the text in ErrorMsgDisplay. It is set just before that call, or by Xlation on
      /// cancel.
      /// </summary>
      private int fGlobalErrorId;
      private string m_strSrcFont;
      /// <summary>
      /// Filled by GetSharedFontName at the start of XlateSelected. XlateTextRange applies it to
      /// translated text whose font name comes back empty.
      /// </summary>
      private string m_strDstFont;

      protected override Office.IRibbonExtensibility CreateRibbonExtensibilityObject() {
         if (ribbon == null) {
            // If either constructor throws, the exception is dropped and ribbon stays null. Null
            // is then returned, and the next call tries to build both objects again.
            try {
               AddinLib = new AddinCommonLibrary.CommonLibrary();
               ribbon = new PowerPointRibbon(this);
            } catch (Exception) {
            }
         }
         return ribbon;
      }

      private void ThisAddIn_Startup(object sender, System.EventArgs e) {
      }

      private void ThisAddIn_Shutdown(object sender, System.EventArgs e) {
         // Persists the engine choices under fRegistrySubkey, the key that LoadSettings reads
         // back.
         AddinLib.SaveEngineStatus(fRegistrySubkey);
      }

      /// <summary>
      /// Returns text only for a non-empty text selection outside slide sorter view. No selection,
      /// shapes, slides, an empty range or any exception all give an empty string, so callers never
      /// get null.
      /// </summary>
      private string GetSelectedText() {
         try {
            if (Application.ActiveWindow.ViewType == PpViewType.ppViewSlideSorter) {
               return "";
            }
            PpSelectionType ppSelectionType = Application.ActiveWindow.Selection.Type;
            switch (ppSelectionType) {
               case PpSelectionType.ppSelectionNone:
                  return "";
               case PpSelectionType.ppSelectionText:
                  TextRange txtRange = Application.ActiveWindow.Selection.TextRange;
                  if (txtRange.Text.Length == 0) {
                     return "";
                  } else {
                     return txtRange.Text;
                  }
               default:
                  return "";
            }
         } catch {
            return "";
         }
      }

      /// <summary>
      /// Counts open document windows, not presentations.
      /// </summary>
      private bool IsDocumentOpen() {
         if (Application.Windows.Count > 0) {
            return true;
         } else {
            return false;
         }
      }

      /* AddinCommonLibraryクラス  - start */
      public bool LoadSettings() {
         //--------------------
         // レジストリからロードします。
         //--------------------
         AddinLib.LoadEngineStatus(fRegistrySubkey);
         // Reports success whatever LoadEngineStatus did, since its outcome is not examined.
         return true;
      }
      public bool InitializeEngines() {
         return AddinLib.InitializeEngines(false);
      }

      public bool InitializeStyles() {
         return AddinLib.InitializeStyles();
      }

      public bool InitializeLookupDictionary() {
         return AddinLib.InitializeLookupDictionary();
      }

      public bool IsEngineAvailable() {
         return AddinLib.EngineAvailable;
      }

      public bool IsAgentSpeech() {
         return AddinLib.AgentSpeechEnabled;
      }

      /// <summary>
      /// Count, name and index methods hand their index straight to AddinLib, with no range check
      /// here.
      /// </summary>
      public int GetEnginePairCount() {
         return AddinLib.EnginePairCount;
      }

      public string GetEnginePairName(int index) {
         return AddinLib.GetEnginePairName(index);
      }

      public void SetEnginePairIndex(int selectedIndex) {
         AddinLib.SetEnginePairIndex(selectedIndex);
      }

      public string GetEngineSourceName(int index) {
         return AddinLib.GetEngineSourceName(index);
      }

      public void SetEngineSourceIndex(int selectedIndex) {
         AddinLib.SetEngineSourceIndex(selectedIndex);
      }

      public string GetEngineTargetName(int index) {
         return AddinLib.GetEngineTargetName(index);
      }

      public void SetEngineTargetIndex(int selectedIndex) {
         AddinLib.SetEngineTargetIndex(selectedIndex);
      }


      /// <summary>
      /// Each label/content pair returns AddinLib's label text and dynamic menu string unchanged.
      /// </summary>
      public string GetSelectEnginePairMenuLabel() {
         return AddinLib.GetSelectEnginePairMenuLabel();
      }

      public string GetSelectEnginePairMenuContent() {
         return AddinLib.GetEnginePairDynamicMenuString();
      }

      public string GetSelectEngineSourceMenuLabel() {
         return AddinLib.GetSelectEngineSourceMenuLabel();
      }

      public string GetSelectEngineSourceMenuContent() {
         return AddinLib.GetEngineSourceDynamicMenuString();
      }

      public string GetSelectEngineTargetMenuLabel() {
         return AddinLib.GetSelectEngineTargetMenuLabel();
      }

      public string GetSelectEngineTargetMenuContent() {
         return AddinLib.GetEngineTargetDynamicMenuString();
      }


      /// <summary>
      /// Toggle queries and click handlers take a control id and leave its meaning to AddinLib.
      /// </summary>
      public bool GetEnginePairToggleButtonPressed(string id) {
         return AddinLib.GetEnginePairToggleButtonPressed(id);
      }

      public bool GetEngineSourceToggleButtonPressed(string id) {
         return AddinLib.GetEngineSourceToggleButtonPressed(id);
      }

      public bool GetEngineTargetToggleButtonPressed(string id) {
         return AddinLib.GetEngineTargetToggleButtonPressed(id);
      }

      public void OnEnginePairToggleButtonClicked(string id) {
         AddinLib.OnEnginePairToggleButtonClicked(id);
      }

      public void OnEngineSourceToggleButtonClicked(string id) {
         AddinLib.OnEngineSourceToggleButtonClicked(id);
      }

      public void OnEngineTargetToggleButtonClicked(string id) {
         AddinLib.OnEngineTargetToggleButtonClicked(id);
      }

      /// <summary>
      /// Style counterparts of the engine pair methods above, forwarded one to one.
      /// </summary>
      public int GetEngineStyleCount() {
         return AddinLib.EngineStyleCount;
      }

      public string GetEngineStyleName(int index) {
         return AddinLib.GetEngineStyleName(index);
      }

      public void SetEngineStyleIndex(int selectedIndex) {
         AddinLib.SetEngineStyleIndex(selectedIndex);
      }

      public string GetSelectEngineStyleMenuLabel() {
         return AddinLib.GetSelectEngineStyleMenuLabel();
      }

      public string GetSelectEngineStyleMenuContent() {
         return AddinLib.GetEngineStyleDynamicMenuString();
      }

      public bool GetEngineStyleToggleButtonPressed(string id) {
         return AddinLib.GetEngineStyleToggleButtonPressed(id);
      }

      public void OnEngineStyleToggleButtonClicked(string id) {
         AddinLib.OnEngineStyleToggleButtonClicked(id);
      }
      /* AddinCommonLibraryクラス  - end */

      /* PowerPointClass - start　*/
      private void ErrorMsgDisplay() {
         string errorMsg;
         // In this class, ids 0, 1 and 4 are set by XlateSelected and 7 by Xlation. Ids 3 and 4
         // share one text, and any id outside 0 to 9 gets the same text as 6.
         switch (fGlobalErrorId) {
            case 0:
               errorMsg = "開かれているプレゼンテーションがありません。";
               break;
            case 1:
               errorMsg = "翻訳したい文章を選択してください。";
               break;
            case 2:
               errorMsg = "キャレット置いているだけで、０バイトが選択されています。";
               break;
            case 3:
               errorMsg = "選択されたものは翻訳することができません。";
               break;
            case 4:
               errorMsg = "選択されたものは翻訳することができません。";
               break;
            case 5:
               errorMsg = "翻訳モジュールの起動に失敗しました。\r\nDalleTia メディカル 2015が正しくインストールされていることを確認してください｡ ";
               break;
            case 6:
               errorMsg = "翻訳処理中にエラーが発生しました。処理を中断します。";
               break;
            case 7:
               errorMsg = "ユーザにより中断されました。";
               break;
            case 8:
               errorMsg = "文章だけを選択してください。";
               break;
            case 9:
               errorMsg = "スライド一覧表示モードでは、ポップアップ翻訳は実行できません。\r\nポップアップ翻訳は以下の表示モードで実行できます。\r\n標準表示、アウトライン表示、スライド表示、ノート表示";
               break;
            default:
               errorMsg = "翻訳処理中にエラーが発生しました。処理を中断します。";
               break;
         }
         // Modal information box with a single OK button, so the caller resumes only after it is
         // closed.
         MessageBox.Show(errorMsg, ralnonoAddinName, MessageBoxButtons.OK, MessageBoxIcon.Information);
      }

      /**
       * Check the Shape has TextFrame which contains valid string 
       * Not only Shape.HasTextFrame 
       */
      private bool HasTextShapeInShape(Shape theShape) {
         // TextFrame is read only when HasTextFrame is msoTrue. Empty text is rejected because
         // XlateTextRange reads the first character without checking the length.
         if (theShape.HasTextFrame == Office.MsoTriState.msoTrue) {
            if (theShape.TextFrame.TextRange.Text.Length > 0) {
               return true;
            }
         }
         return false;
      }

      /* Translate  */
      private bool Xlation(String srcStr, ref String xlateStr) {
         // Checked before every run, so a cancel takes effect between runs. Runs already replaced
         // stay translated, and fGlobalErrorId becomes 7.
         if (AddinLib.IsCancel()) {
            fGlobalErrorId = 7;
            return false;
         }
         // xlateStr is written only on this path; after a cancel the caller's value is left as it
         // was.
         xlateStr = AddinLib.SyncTranslate(srcStr);
         return true;
      }

      /// <summary>
      /// Splits the range at line breaks ("\r", "\n" or RALNONOCodeCR) and translates each run of
      /// text between them separately. Each run is either replaced by its translation or kept and
      /// followed by "\n" plus the translation. The do-while reads a character before testing the
      /// length, so the range must hold at least one character. Callers check for non-empty text
      /// before calling.
      /// </summary>
      private bool XlateTextRange(TextRange thisTextRange, bool bInsert) {
         // rangeLen follows the text length as replacements change it, and iBias2 is the scan
         // index. rangeStart marks the start of the current run, and iBias1 is subtracted from
         // rangeStart to form Replace's After argument.
         int rangeLen, rangeStart, deltaLen, iBias1, iBias2;
         bool bNL, bText;

         // bNL means the last character read was a break; bText means the current run holds text
         // not yet translated.
         bNL = bText = false;

         rangeLen = thisTextRange.Length;
         rangeStart = 0;
         iBias1 = rangeStart;

         iBias2 = 0;
         // Text is read again on every pass, so indexes refer to the text after earlier
         // replacements. Example in overwrite mode: with "ab", a carriage return, then "cd", and
         // "ab" translated to "XYZ", at index 2 deltaLen is 1. rangeLen goes from 5 to 6 and
         // iBias2 to 3, so the scan resumes at index 4 on "c".
         do {
            string charStr = thisTextRange.Text.Substring(iBias2, 1);
            if (charStr == "\r" || charStr == "\n" || charStr[0] == RALNONOCodeCR) {
               // Only the first break of a series closes a run; further breaks go to the else
               // branch below.
               if (!bNL) {
                  bNL = true;

                  // A break with no text before it, such as a leading break, closes nothing.
                  if (bText) {
                     string iniStr = thisTextRange.Text.Substring(rangeStart, iBias2 - rangeStart);
                     string xlatedStr = "";
                     string newStr = "";
                     if (Xlation(iniStr, ref xlatedStr)) {
                        if (bInsert) {
                           /* inserting */
                           newStr = iniStr + "\n" + xlatedStr;
                        } else {
                           newStr = xlatedStr;
                        }
                     } else {
                        return false;
                     }
                     // Looks for iniStr after position rangeStart - iBias1 and swaps in newStr,
                     // with case and whole-word matching both off.
                     thisTextRange.Replace(iniStr, newStr, rangeStart - iBias1, Office.MsoTriState.msoFalse, Office.MsoTriState.msoFalse);
                     // Characters is 1-based while rangeStart is a 0-based string index.
                     TextRange xlatedTextRange;
                     if (bInsert) {
                        // In insert mode the translation follows the original plus the added line
                        // feed. For "ab" at rangeStart 0 it begins at 1-based position 4.
                        xlatedTextRange = thisTextRange.Characters(rangeStart + iniStr.Length + 2, xlatedStr.Length);
                     } else {
                        xlatedTextRange = thisTextRange.Characters(rangeStart + 1, newStr.Length);
                     }
                     // Only text whose font name comes back empty gets the destination font; a run
                     // with a concrete font keeps it.
                     if (xlatedTextRange.Font.Name == "") {
                        xlatedTextRange.Font.Name = m_strDstFont;
                     }
                     // Shifting rangeLen and iBias2 by the size change moves the scan past the new
                     // text, so a translation is never scanned or translated again. In insert mode
                     // for "ab" to "XYZ", iBias2 moves from 2 to 6, onto the break that follows.
                     deltaLen = newStr.Length - iniStr.Length;
                     rangeLen += deltaLen;
                     iBias2 += deltaLen;
                     bText = false;
                  }

               } else {
                  // A further break changes the counters only when it is a line feed; a carriage
                  // return or vertical tab leaves them alone.
                  if (charStr == "\n") {
                     rangeLen++;
                     iBias1++;
                  }
               }
            } else {
               // The first text character after a break starts a new run at the current index.
               bText = true;
               if (bNL) {
                  rangeStart = iBias2;
                  bNL = false;
               }
            }
            iBias2++;
         } while (iBias2 < rangeLen);

         // A range ending in text still holds an untranslated last run, and text with no break at
         // all is handled here as one run from index 0. A range ending in a break was finished
         // inside the loop.
         if (!bNL) {
            string iniStr = thisTextRange.Text.Substring(rangeStart, iBias2 - rangeStart);
            string xlatedStr = "";
            string newStr = "";
            if (Xlation(iniStr, ref xlatedStr)) {
               if (!bInsert) {
                  newStr = xlatedStr;
               } else {
                  newStr = iniStr + "\n" + xlatedStr;
               }
            } else {
               return false;
            }
            thisTextRange.Replace(iniStr, newStr, rangeStart - iBias1, Office.MsoTriState.msoFalse, Office.MsoTriState.msoFalse);
            TextRange xlatedTextRange;
            if (!bInsert) {
               // Same placement and font rules as inside the loop, with the branches in the
               // opposite order.
               xlatedTextRange = thisTextRange.Characters(rangeStart + 1, newStr.Length);
            } else {
               xlatedTextRange = thisTextRange.Characters(rangeStart + iniStr.Length + 2, xlatedStr.Length);
            }
            if (xlatedTextRange.Font.Name == "") {
               xlatedTextRange.Font.Name = m_strDstFont;
            }
         }
         return true;
      }

      private bool XlateShape(Shape theShape, bool bInsert) {
         int igroup;
         // Returns false only when a nested translation fails; shape types not listed are skipped
         // and count as success.
         switch (theShape.Type) {
            case Office.MsoShapeType.msoAutoShape:
            case Office.MsoShapeType.msoComment:
            case Office.MsoShapeType.msoTextBox:
               if (HasTextShapeInShape(theShape)) {
                  if (!XlateTextRange(theShape.TextFrame.TextRange, bInsert)) {
                     return false;
                  }
               }
               break;
            case Office.MsoShapeType.msoPlaceholder:
               // In notes page view, placeholders are left untranslated.
               if (Application.ActiveWindow.ViewType != PpViewType.ppViewNotesPage) {
                  if (HasTextShapeInShape(theShape) && !XlateTextRange(theShape.TextFrame.TextRange, bInsert)) {
                     return false;
                  }
               }
               break;
            case Office.MsoShapeType.msoGroup:
               // Group members are 1-based, and each is wrapped in its own ShapeRange, so nested
               // groups recurse through XlateShapeRange and XlateShape.
               for (igroup = 1; igroup <= theShape.GroupItems.Count; igroup++) {
                  if (!XlateShapeRange(theShape.GroupItems.Range(igroup), bInsert)) {
                     return false;
                  }
               }
               break;
            case Office.MsoShapeType.msoTable:
               // Cells are visited row by row, and HasTextShapeInShape skips empty ones.
               for (int r = 1; r <= theShape.Table.Rows.Count; r++) {
                  for (int c = 1; c <= theShape.Table.Columns.Count; c++) {
                     if (HasTextShapeInShape(theShape.Table.Cell(r, c).Shape)) {
                        if (!XlateTextRange(theShape.Table.Cell(r, c).Shape.TextFrame.TextRange, bInsert)) {
                           return false;
                        }
                     }
                  }
               }
               break;
            default:
               break;
         }
         return true;
      }

      private bool XlateShapeRange(ShapeRange theShapeRange, bool bInsert) {
         // Stops at the first failing shape; shapes already handled keep their new text.
         for (int ish = 1; ish <= theShapeRange.Count; ish++) {
            if (!XlateShape(theShapeRange[ish], bInsert)) {
               return false;
            }
         }
         return true;
      }

      private bool XlateSlideRange(SlideRange theSlideRange, bool bInsert) {

         for (int isl = 1; isl <= theSlideRange.Count; isl++) {
            Slide myslide = theSlideRange[isl];
            for (int ish = 1; ish <= myslide.Shapes.Count; ish++) {
               // Shapes come through fOfficeHelper, so one of the two translation commands must
               // have created it first.
               if (!XlateShape(fOfficeHelper.GetShapeInShapes(myslide.Shapes, ish), bInsert)) {
                  return false;
               }
            }
         }
         return true;
      }


      /*
       *  selected translate sub routine  
       */
      private bool XlateSelected(bool bInsert) {
         // Reported as id 0 before the selection is read.
         if (IsDocumentOpen() == false) {
            fGlobalErrorId = 0;
            ErrorMsgDisplay();
            return false;
         }

         // Read before any branch, so that XlateTextRange finds m_strDstFont set.
         AddinLib.GetSharedFontName(out m_strSrcFont, out m_strDstFont);

         bool bRet;

         TextRange txtRange;
         ShapeRange shpRange;

         TextFrame txtFrame;
         //--------------------------------------------------- 選択領域の判定
         PpSelectionType ppSelectionType = Application.ActiveWindow.Selection.Type;
         switch (ppSelectionType) {
            case PpSelectionType.ppSelectionNone:
               fGlobalErrorId = 1;
               ErrorMsgDisplay();
               return false;
            case PpSelectionType.ppSelectionText:
               txtRange = Application.ActiveWindow.Selection.TextRange;
               // A bare caret selects zero characters. The whole text of the enclosing frame,
               // reached through the range's Parent, is translated instead.
               if (txtRange.Text.Length == 0) {
                  txtFrame = (TextFrame)txtRange.Parent;
                  txtRange = txtFrame.TextRange;
               }

               // If the frame is empty too, the method returns false without a message.
               if (txtRange.Text.Length <= 0) {
                  return false;
               }
               //----------------------------------------- 翻訳
               AddinLib.ShowCancelDialog();
               // The cancel dialog is hidden before the result is checked, so it closes on failure
               // and on cancel as well.
               bRet = XlateTextRange(txtRange, bInsert);
               AddinLib.HideCancelDialog();
               if (bRet == false) {
                  return false;
               }
               //-----------------------------------------
               break;
            case PpSelectionType.ppSelectionShapes:
               shpRange = Application.ActiveWindow.Selection.ShapeRange;
               // A shape selection the helper measures as empty ends here without a message; the
               // slide branch below does the same.
               if (fOfficeHelper.GetShapeRangeLength(Application, shpRange) <= 0) {
                  return false;
               }
               //----------------------------------------- 翻訳
               AddinLib.ShowCancelDialog();
               bRet = XlateShapeRange(shpRange, bInsert);
               AddinLib.HideCancelDialog();
               if (bRet == false) {
                  return false;
               }
               //-----------------------------------------
               break;
            case PpSelectionType.ppSelectionSlides:
               if (fOfficeHelper.GetSlideRangeLength(Application, Application.ActiveWindow.Selection.SlideRange) <= 0) {
                  return false;
               }
               //----------------------------------------- 翻訳
               AddinLib.ShowCancelDialog();
               bRet = XlateSlideRange(Application.ActiveWindow.Selection.SlideRange, bInsert);
               AddinLib.HideCancelDialog();
               if (bRet == false) {
                  return false;
               }
               //-----------------------------------------//-----------------------------------------
               break;
            default:
               // Any other selection type is reported with id 4.
               fGlobalErrorId = 4;
               ErrorMsgDisplay();
               return false;
         }
         return true;
      }

      public bool TranslationOverwrite() {
         // A new helper for each command; XlateSelected and the slide walk rely on it.
         fOfficeHelper = new OfficeHelperLibrary.OfficeHelperLib();
         return XlateSelected(false);
      }

      public bool TranslationInsert() {
         fOfficeHelper = new OfficeHelperLibrary.OfficeHelperLib();
         return XlateSelected(true);
      }
      /* PowerPointClass - end*/

      // LookupDictionary
      //--------------------------------
      public string GetCurrentLookupDictionaryName() {
         return AddinLib.GetCurrentLookupDictionaryName();
      }

      public string GetLookupDynamicMenuString() {
         return AddinLib.GetLookupDynamicMenuString();
      }

      public bool GetLookupDictionayToggleButtonPressed(string id) {
         return AddinLib.GetLookupDictionaryToggleButtonPressed(id);
      }

      public void OnLookupDictionaryToggleButtonClicked(string id) {
         AddinLib.OnLookupDictionaryToggleButtonClicked(id);
      }

      public void OnDictionaryLookup() {
         // The lookup and viewer launchers pass whatever GetSelectedText returns, which is an
         // empty string when nothing usable is selected.
         string strText = GetSelectedText();
         AddinLib.OnDictionaryLookup(strText);
      }

      public bool LaunchTranslationViewer() {
         string strText = GetSelectedText();
         return AddinLib.LaunchTranslationViewer(strText);
      }

      public bool LaunchDictionaryViewer() {
         string strText = GetSelectedText();
         return AddinLib.LaunchDictionaryViewer(strText);
      }

      public bool LaunchSearchTranslation() {
         string strText = GetSelectedText();
         return AddinLib.LaunchSearchTranslation(strText);
      }

      public bool LaunchEDXBrowser() {
         String strText = GetSelectedText();
         return AddinLib.LaunchEDXBrowser(strText);
      }

      public bool LaunchStyleManager() {
         // The style manager opens with an empty argument, not with the selection.
         return AddinLib.LaunchStyleManager("");
      }

      public bool LaunchFontSetup() {
         return AddinLib.LaunchFontSetup();
      }

      public bool LaunchHtmlHelp() {
         return AddinLib.LaunchHtmlHelp(fHtmlHelpFile, fHelpContents);
      }

      private void InternalStartup() {
         // Called from FinishInitialization before OnStartup, so both handlers are attached before
         // startup runs. The Shutdown handler saves the engine settings.
         this.Startup += new System.EventHandler(ThisAddIn_Startup);
         this.Shutdown += new System.EventHandler(ThisAddIn_Shutdown);
      }
   }
}
