/*
 * Wraps the COM translation, VBA and lookup helpers behind a single selection state: the current
 * engine pair, source and target language, translation style and lookup dictionary, each kept both
 * as a name and as an index into the lists built from the helpers. LoadEngineStatus sets defaults
 * and reads the saved pair, style and dictionary index from a per-subkey registry path under the
 * current user, and SaveEngineStatus writes them back. InitializeEngines, InitializeStyles and
 * InitializeLookupDictionary then rebuild the name, display-label and menu-id arrays, matching the
 * loaded names against the fresh lists, so loading has to come first for saved choices to survive.
 * The Get…DynamicMenuString methods turn those arrays into ribbon menu XML whose toggle buttons
 * name the getPressed and onAction callbacks that read and change the same selection fields.
 * Translation, lookup and applet-launch methods pass the current pair and style on to the helpers.
 */
using System;
using System.Text;
using Microsoft.Win32;
using System.Windows.Forms;
using System.Linq;
using System.Runtime.InteropServices;

namespace AddinCommonLibrary
{
    /// <summary>
    /// Each instance owns its own helper objects and selection state, so two instances loaded from
    /// different registry subkeys keep independent settings.
    /// </summary>
    public class CommonLibrary
    {
        // common registry string 
        private const string fStatusRegistryKey = @"Software\DalleTia_Corp\XMedicalV8\Addin2007";
        /// <summary>
        /// Only the pair, style and lookup-dictionary values are read and written under the status
        /// key; the current source and target are rebuilt from the pair by InitializeEngines.
        /// </summary>
        private const string fCurrentEnginePairName = "CurrentEnginePair";
        private const string fCurrentEngineSourceName = "CurrentEngineSource";
        private const string fCurrentEngineTargetName = "CurrentEngineTarget";
        private const string fCurrentEngineStyleName = "CurrentEngineStyle";
        private const string fCurrentLookupDictionaryName = "CurrentLookupDictionary";

        // product for current mark 
        private const string CurrentProduct = @"Software\DalleTia_Corp\Common";
        private const string CurrentProductName = "CurrentMark";

        // help data info
        private const string fHelpInfoKey = @"SOFTWARE\DalleTia_Corp\XMedicalV8";
        /// <summary>
        /// Value under the machine-wide key whose text is the install folder that LaunchHtmlHelp
        /// builds help file paths from.
        /// </summary>
        private const string fHelpInfoName = "InstallFolder";
             
        // COM Object of API
        private LVXHELPERLib.XlateHelper fXlateHelper;
        /// <summary>
        /// The VBA helper owns the cancel dialog and the cancel flag that ShowCancelDialog,
        /// HideCancelDialog and IsCancel work with.
        /// </summary>
        private LVXHELPERLib.VBAHelper fVBAHelper;
        private LOOKUPHELPERLib.HelperCom fLookupHelper;

        // COM Object for launching a Korya applet
        private static string fProgID_DictionaryBrowserLight = "XM8DictionaryBrowserLight.Application"; 
        private static string fProgID_SearchTranslator = "XM8SearchTranslator.Application"; 
        /// <summary>
        /// Used two ways: AgentSpeechEnabled only checks that this ProgID resolves to a registered
        /// type, while the speech and pinyin launchers pass it to LaunchKoryaApplet.
        /// </summary>
        private static string fProgID_Agent = "XM8Agent.LVSpeech"; 
        /// <summary>
        /// Used both to create the translation assistant COM object in SendToTA and as the applet
        /// id for LaunchKoryaAppletEx; also exposed through TranslationAssistantProgID.
        /// </summary>
        private static string fProgID_TranslationAssistant = "XM8TranslationAssistant.Application"; 
        private static string fProgID_EDXBrowser = "XM8EDXBrowser.Application";
        /// <summary>
        /// Applet id used only by LaunchTranslationViewerQT.
        /// </summary>
        private static string fProgID_TranslationAssistantQ = "XM8QuickTrans.Application";

        // COM Object of Translation Assistant
        private TranslatorAssistantLib.IMTWorkbenchApplication3 fTranslatorAssistant;

        // Translation Assistant result status
        private bool g_TranslationOK;

        // Engine Status
        private string fEnginePair = null;
        /// <summary>
        /// The source and target names are split from fEnginePair by EnginePairToSourceTarget, or
        /// joined back into it by SourceTargetToEnginePair.
        /// </summary>
        private string fSourceLanguage = null;
        private string fTargetLanguage = null;
        private string fEngineStyle = null;
        /// <summary>
        /// Engine-side names as the helper returns them; the matching …UI arrays hold display
        /// labels at the same index, and every pair of arrays must stay the same length for the
        /// index fields to address both.
        /// </summary>
        private Array fEnginePairs = null;
        private Array fSourceLanguages = null;
        private Array fTargetLanguages = null;
        private Array fEngineStyles = null;
        private Array fEnginePairsUI = null;
        private Array fSourceLanguagesUI = null;
        private Array fTargetLanguagesUI = null;
        private Array fEngineStylesUI = null;
        /// <summary>
        /// Positions of the current selections in the arrays above; the setters and menu callbacks
        /// update the name and the index together.
        /// </summary>
        private int fCurrentEnginePair = 0;
        private int fCurrentEngineSource = 0;
        private int fCurrentEngineTarget = 0;
        private int fCurrentEngineStyle = 0;

        // string list for menu item ID in dynamic menu
        private Array fEnginePairsKey = null;
        /// <summary>
        /// Ribbon control ids, one per list entry at the same index, built as prefix plus a
        /// two-digit index, e.g. source index 3 gives "XM8_EngineSource_03".
        /// </summary>
        private Array fEngineSourcesKey = null;
        private Array fEngineTargetsKey = null;
        private Array fEngineStylesKey = null;

        private static string fEnginePairsKeyBase = "XM8_EnginePair_";
        private static string fEngineSourcesKeyBase = "XM8_EngineSource_";
        private static string fEngineTargetsKeyBase = "XM8_EngineTarget_";
        private static string fEngineStylesKeyBase = "XM8_EngineStyle_";
        private static string fLookupDictionaryKeyBase = "XM8_LookupDictionary_";

        // Lookup Status
        private int fCurrentLookupDictionary = 0;
        /// <summary>
        /// Count reported by the lookup helper; it, not the array lengths, bounds the lookup menu
        /// loops.
        /// </summary>
        private int fLookupDictionaryCount = 0;
        private Array fLookupDictionaryKey = null;
        private Array fLookupDictionaryName = null;

        /// <summary>
        /// constructor
        /// </summary>
        /// 
        public CommonLibrary()
        {
            // Creates the three helper COM objects; if one fails, the exception text is shown in a
            // message box and that helper and any after it stay null, so later calls through them
            // throw inside each caller's own catch.
            try
            {
                // Initialize the members
                fXlateHelper = new LVXHELPERLib.XlateHelper();
                fVBAHelper = new LVXHELPERLib.VBAHelper();
                fLookupHelper = new LOOKUPHELPERLib.HelperCom();

                // No translation assistant object exists until SendToTA first needs one; the
                // translation status starts as OK.
                fTranslatorAssistant = null;
                g_TranslationOK = true;
            }
            catch (Exception ex)
            {
                System.Windows.Forms.MessageBox.Show(ex.ToString());
            }
        }

        // Util methods
        private void EnginePairToSourceTarget()
        {
            // Splits a pair such as "English to Japanese" at its first and last space, giving
            // source "English" and target "Japanese"; the pair must contain a space. The index
            // fields are left as they are.
            int i;

            i = fEnginePair.IndexOf(' ');
            fSourceLanguage = fEnginePair.Substring(0, i);
            i = fEnginePair.LastIndexOf(' ');
            fTargetLanguage = fEnginePair.Substring(i + 1); 
        }

        // Util methods
        private void SourceTargetToEnginePair()
        {
            int i;

            // Rebuilds the pair text, e.g. "Japanese" and "English" give "Japanese to English".
            fEnginePair = fSourceLanguage + " to " + fTargetLanguage;

            // Only when an engine exists for the rebuilt pair is its index looked up and the style
            // list reloaded; otherwise fCurrentEnginePair and the style arrays keep their old
            // values. A pair missing from the list also leaves the index unchanged.
            if (this.EngineAvailable)
            {
                // The loop is bounded by the key array, which InitializeEngines builds at the same
                // length as fEnginePairs, so it must be built before this method runs.
                for (i = 0; i < fEnginePairsKey.Length; i++)
                {
                    string lang = (string)fEnginePairs.GetValue(i);

                    if (lang == fEnginePair)
                    {
                        fCurrentEnginePair = i;
                        break;
                    }
                } // end of for

                // SetEngineStyleIndex reads the style list that InitializeStyles has just rebuilt
                // for the new pair, so this order is required.
                InitializeStyles();
                SetEngineStyleIndex(0);

            }
        }

        // Public methods for Engine
        public bool InitializeEngines(bool isExJonly)
        {
            int i, j, k;

            try
            {
                // With isExJonly the lists are two fixed English/Japanese entries and no helper
                // call is made; source and target lists then hold the same two names in the same
                // order. Otherwise the helper supplies every pair, source and target with
                // cross-engine pairs allowed.
                if (isExJonly == true)
                {
                    fEnginePairs = Array.CreateInstance(typeof(string), 2);
                    fSourceLanguages = Array.CreateInstance(typeof(string), 2);
                    fTargetLanguages = Array.CreateInstance(typeof(string), 2);

                    fEnginePairs.SetValue("English to Japanese", 0);
                    fEnginePairs.SetValue("Japanese to English", 1);

                    fSourceLanguages.SetValue("English",  0);
                    fSourceLanguages.SetValue("Japanese", 1);

                    fTargetLanguages.SetValue("English",  0);
                    fTargetLanguages.SetValue("Japanese", 1);
                }
                else
                {
                    fEnginePairs = (Array)fXlateHelper.GetAllLanguagePairs(LVXHELPERLib.ALLOWCROSSENGINE.ALLOW_CROSS_TRUE);
                    fSourceLanguages = (Array)fXlateHelper.GetAllSourceLanguages(LVXHELPERLib.ALLOWCROSSENGINE.ALLOW_CROSS_TRUE);
                    fTargetLanguages = (Array)fXlateHelper.GetAllTargetLanguages(LVXHELPERLib.ALLOWCROSSENGINE.ALLOW_CROSS_TRUE);
                }

                // The pair name loaded from the registry sets the index when the list holds it,
                // so the saved pair is kept rather than replaced by the first one.
                int savedPair = Array.IndexOf(fEnginePairs, fEnginePair);
                if (savedPair != -1)
                {
                    fCurrentEnginePair = savedPair;
                }

                // The index may come from a saved pair or from earlier state; when no saved pair
                // matched and the index is still 0, the first pair in the list becomes current.
                if (fCurrentEnginePair < fEnginePairs.Length)
                {
                    fEnginePair = (string)fEnginePairs.GetValue(fCurrentEnginePair);

                }

                EnginePairToSourceTarget();


                // The lists are built differently by pair count: more than two gives full source,
                // target and pair menus; exactly two gives fixed pair ids 00 and 01; one gives
                // single-entry ids; none gives empty arrays and empty names.
                if (fEnginePairs.Length > 2)
                {
                    i = 0;
                    j = 0;
                    k = 0;
                    fSourceLanguagesUI = Array.CreateInstance(typeof(string), fSourceLanguages.Length);
                    fEngineSourcesKey = Array.CreateInstance(typeof(string), fSourceLanguages.Length);

                    foreach (string lang in fSourceLanguages)
                    {
                        // The "d2" format pads to two digits, so index 7 gives "_07"; an index of
                        // 100 or more gives three digits.
                        fEngineSourcesKey.SetValue(fEngineSourcesKeyBase + i.ToString("d2"), i);
                        fSourceLanguagesUI.SetValue(fXlateHelper.GetUILanguageName(lang, LVXHELPERLib.UILANGUAGETYPE.UILANGUAGE_LANGUAGE_ONLY, LVXHELPERLib.UILANGUAGESHORTCUT.UILANGUAGE_SHORTCUT_FALSE), i);
                        // The current source index is set only on a name match; with no match it
                        // keeps its previous value.
                        if (fSourceLanguage == lang)
                        {
                            fCurrentEngineSource = i;
                        }
                        i++;
                    }

                    fTargetLanguagesUI = Array.CreateInstance(typeof(string), fTargetLanguages.Length);
                    fEngineTargetsKey = Array.CreateInstance(typeof(string), fTargetLanguages.Length);

                    foreach (string lang in fTargetLanguages)
                    {
                        fEngineTargetsKey.SetValue(fEngineTargetsKeyBase + j.ToString("d2"), j);
                        fTargetLanguagesUI.SetValue(fXlateHelper.GetUILanguageName(lang, LVXHELPERLib.UILANGUAGETYPE.UILANGUAGE_LANGUAGE_ONLY, LVXHELPERLib.UILANGUAGESHORTCUT.UILANGUAGE_SHORTCUT_FALSE), j);
                        if (fTargetLanguage == lang)
                        {
                            fCurrentEngineTarget = j;
                        }
                        j++;
                    }


                    fEnginePairsUI = Array.CreateInstance(typeof(string), fEnginePairs.Length);
                    fEnginePairsKey = Array.CreateInstance(typeof(string), fEnginePairs.Length);
                    k = 0;
                    foreach (string lang in fEnginePairs)
                    {
                        fEnginePairsKey.SetValue(fEnginePairsKeyBase + k.ToString("d2"), k);
                        // Each pair's display label comes from the helper, at the same index as
                        // its key.
                        fEnginePairsUI.SetValue(fXlateHelper.GetUILanguagePair(lang, LVXHELPERLib.UILANGUAGESHORTCUT.UILANGUAGE_SHORTCUT_FALSE), k);
                        k++;
                    }

                    // When the saved pair has no installed engine, every source and target
                    // combination is tried in order, and the first one with an engine becomes
                    // current, with its source and target selected, and ends initialization early.
                    // SourceTargetToEnginePair also reloads the styles and selects style 0 for each
                    // combination tried.
                    if (fXlateHelper.IsEngineAvailable(fEnginePair) == 0)
                    {
                        // The pair keys above are already filled, which SourceTargetToEnginePair
                        // needs to find the index of each combination tried. If no combination has
                        // an engine, the last one tried is left in fSourceLanguage,
                        // fTargetLanguage and fEnginePair.
                        foreach (string src in fSourceLanguages)
                        {
                            foreach (string trg in fTargetLanguages)
                            {
                                fSourceLanguage = src;
                                fTargetLanguage = trg;
                                this.SourceTargetToEnginePair();
                                if (fXlateHelper.IsEngineAvailable(fEnginePair) != 0)
                                {
                                    fCurrentEngineSource = Array.IndexOf(fSourceLanguages, src);
                                    fCurrentEngineTarget = Array.IndexOf(fTargetLanguages, trg);
                                    return true;
                                }
                            }
                        }
                    }
                }
                else if (fEnginePairs.Length == 2)
                {
                    // In the two-pair case the source and target lists are built, but the current
                    // source and target indexes are not matched against the current pair here.
                    i = 0;
                    j = 0;
                    fSourceLanguagesUI = Array.CreateInstance(typeof(string), fSourceLanguages.Length);
                    fEngineSourcesKey = Array.CreateInstance(typeof(string), fSourceLanguages.Length);

                    foreach (string lang in fSourceLanguages)
                    {
                        fEngineSourcesKey.SetValue(fEngineSourcesKeyBase + i.ToString("d2"), i);
                        fSourceLanguagesUI.SetValue(fXlateHelper.GetUILanguageName(lang, LVXHELPERLib.UILANGUAGETYPE.UILANGUAGE_LANGUAGE_ONLY, LVXHELPERLib.UILANGUAGESHORTCUT.UILANGUAGE_SHORTCUT_FALSE), i);

                        i++;
                    }

                    fTargetLanguagesUI = Array.CreateInstance(typeof(string), fTargetLanguages.Length);
                    fEngineTargetsKey = Array.CreateInstance(typeof(string), fTargetLanguages.Length);

                    foreach (string lang in fTargetLanguages)
                    {
                        fEngineTargetsKey.SetValue(fEngineTargetsKeyBase + j.ToString("d2"), j);
                        fTargetLanguagesUI.SetValue(fXlateHelper.GetUILanguageName(lang, LVXHELPERLib.UILANGUAGETYPE.UILANGUAGE_LANGUAGE_ONLY, LVXHELPERLib.UILANGUAGESHORTCUT.UILANGUAGE_SHORTCUT_FALSE), j);

                        j++;
                    }

                    fEnginePairsUI = Array.CreateInstance(typeof(string), 2);
                    fEnginePairsUI.SetValue(fXlateHelper.GetUILanguagePair((string)(fEnginePairs.GetValue(0)), LVXHELPERLib.UILANGUAGESHORTCUT.UILANGUAGE_SHORTCUT_FALSE), 0);
                    fEnginePairsUI.SetValue(fXlateHelper.GetUILanguagePair((string)(fEnginePairs.GetValue(1)), LVXHELPERLib.UILANGUAGESHORTCUT.UILANGUAGE_SHORTCUT_FALSE), 1);

                    fEnginePairsKey = Array.CreateInstance(typeof(string), 2);
                    fEnginePairsKey.SetValue(fEnginePairsKeyBase + "00", 0);
                    fEnginePairsKey.SetValue(fEnginePairsKeyBase + "01", 1);

                    // When the current pair has no engine, the first listed pair that has one
                    // becomes current, with its source and target split from it; if neither has an
                    // engine, the selection stays as it was.
                    if (fXlateHelper.IsEngineAvailable(fEnginePair) == 0)
                    {
                        foreach (string lang in fEnginePairs)
                        {
                            if (fXlateHelper.IsEngineAvailable(lang) != 0)
                            {
                                fEnginePair = lang;
                                fCurrentEnginePair = Array.IndexOf(fEnginePairs, lang);
                                this.EnginePairToSourceTarget();
                                break;
                            }
                        }
                    }
                } 
                else if (fEnginePairs.Length == 1)
                {
                    // A single pair always becomes current, whatever was saved; the source and
                    // target display arrays are not rebuilt in this case.
                    fEnginePairsUI = Array.CreateInstance(typeof(string), 1);
                    fEnginePairsUI.SetValue(fXlateHelper.GetUILanguagePair((string)fEnginePairs.GetValue(0), LVXHELPERLib.UILANGUAGESHORTCUT.UILANGUAGE_SHORTCUT_FALSE), 0);
                    fEnginePair = (string)fEnginePairs.GetValue(0);

                    fEnginePairsKey = Array.CreateInstance(typeof(string), 1);
                    fEngineSourcesKey = Array.CreateInstance(typeof(string), 1);
                    fEngineTargetsKey = Array.CreateInstance(typeof(string), 1);
                    fEnginePairsKey.SetValue(fEnginePairsKeyBase + "00", 0);
                    fEngineSourcesKey.SetValue(fEngineSourcesKeyBase + "00", 0);
                    fEngineTargetsKey.SetValue(fEngineTargetsKeyBase + "00", 0);
                    this.EnginePairToSourceTarget();
                }
                else
                {
                    // With no pairs, all key arrays are empty, so every engine menu string holds
                    // no buttons.
                    fEnginePairsUI = Array.CreateInstance(typeof(string), 0);
                    fEnginePairsKey = Array.CreateInstance(typeof(string), 0);
                    fEngineSourcesKey = Array.CreateInstance(typeof(string), 0);
                    fEngineTargetsKey = Array.CreateInstance(typeof(string), 0);
                    fEnginePair = "";
                    fSourceLanguage = "";
                    fTargetLanguage = "";
                }
            } 
            catch
            {
                // Any helper failure returns false, and the arrays may be left partly rebuilt.
                return false;
            }
            return true;
        }

        public  bool InitializeStyles()
        {
            try
            {
                // Without an engine for the current pair, all three style arrays are emptied, so
                // the style menu has no buttons and EngineStyleCount is 0.
                if (fXlateHelper.IsEngineAvailable(this.fEnginePair) == 0)
                {
                    fEngineStyles = Array.CreateInstance(typeof(string), 0);
                    fEngineStylesUI = Array.CreateInstance(typeof(string), 0);
                    fEngineStylesKey = Array.CreateInstance(typeof(string), 0);
                }
                else
                {
                    // Engine-side style names, plus display names the helper derives from them,
                    // paired by index.
                    fEngineStyles = (Array)fXlateHelper.GetPrefsNames(fEnginePair);
                    fEngineStylesUI = (Array)fXlateHelper.GetUIPrefsNames2(fEnginePair, fEngineStyles);

                    // An empty style name, as left by the defaults or by a pair change, takes the
                    // first style of the new list.
                    if (fEngineStyle == "")
                    {
                        fEngineStyle = (string)fEngineStyles.GetValue(0);
                    }

                    // One menu id per style, e.g. style 2 gives "XM8_EngineStyle_02".
                    int i = fEngineStyles.Length;
                    fEngineStylesKey = Array.CreateInstance(typeof(string), i);
                    for (int j = 0; j < i; j++)
                    {
                        // Style menu ids have a prefix of their own, so they never repeat the
                        // lookup dictionary menu's ids; ribbon control ids must be unique.
                        fEngineStylesKey.SetValue(fEngineStylesKeyBase + j.ToString("d2"), j);
                    }

                    // fCurrentEngineStyle is reset to 0 on pair changes but not on load, so the
                    // stored style name sets the index when the pair has it; a style loaded from
                    // the registry is then kept rather than replaced by the style at index 0.
                    int savedStyle = Array.IndexOf(fEngineStyles, fEngineStyle);
                    if (savedStyle != -1)
                    {
                        fCurrentEngineStyle = savedStyle;
                    }
                    // The range check keeps a stale index from a longer list from being used on a
                    // shorter one; when it is out of range the style name is left as it was.
                    if (fCurrentEngineStyle < fEngineStyles.Length)
                    {
                        fEngineStyle = (string)fEngineStyles.GetValue(fCurrentEngineStyle);
                    }
                }
            }
            catch
            {
                return false;
            }
            return true;
        }

        public bool InitializeLookupDictionary()
        {
            // The count is reset first, so if the helper call fails the lookup menu loops run zero
            // times.
            fLookupDictionaryCount = 0;
            try
            {
                this.fLookupDictionaryCount = (int)this.fLookupHelper.GetDictionaryInfo();

                fLookupDictionaryKey = Array.CreateInstance(typeof(string), this.fLookupDictionaryCount);
                fLookupDictionaryName = Array.CreateInstance(typeof(string), this.fLookupDictionaryCount);

                for (int i = 0; i < this.fLookupDictionaryCount; i++)
                {
                    // Key i pairs with the helper's dictionary name at index i, e.g. dictionary 1
                    // gets "XM8_LookupDictionary_01".
                    fLookupDictionaryKey.SetValue(fLookupDictionaryKeyBase + i.ToString("d2"), i);
                    fLookupDictionaryName.SetValue(fLookupHelper.GetDictionaryName(i), i);
                }

                // A saved index beyond the current list falls back to the first dictionary, e.g. a
                // saved 5 with 3 dictionaries gives 0.
                if (fCurrentLookupDictionary >= fLookupDictionaryCount)
                {
                    fCurrentLookupDictionary = 0;
                }
            }
            catch
            {
                return false;
            }

            return true;
        }

        // Public methods common
        public void LoadEngineStatus(string subkey)
        {
            // default setting
            this.fEnginePair = "English to Japanese";
            this.fSourceLanguage = "English";
            this.fTargetLanguage = "Japanese";
            this.fEngineStyle = "";
            this.fCurrentEnginePair = 0;
            this.fCurrentEngineSource = 0;
            this.fCurrentEngineTarget = 0;
            this.fCurrentEngineStyle = 0;

            this.fCurrentLookupDictionary = 0;

            // Each value below falls back to the default just set when it is absent; if the
            // registry access fails, the defaults stay in place.
            try
            {
                string strBase = fStatusRegistryKey + @"\" + subkey;
                RegistryKey rk = Registry.CurrentUser;
                // CreateSubKey opens the key or creates it if missing, so even loading leaves the
                // key in place under the current user.
                RegistryKey skrk = rk.CreateSubKey(strBase, RegistryKeyPermissionCheck.ReadWriteSubTree);

                fEnginePair = (string)skrk.GetValue(fCurrentEnginePairName, fEnginePair);

                this.fEngineStyle = (string)skrk.GetValue(fCurrentEngineStyleName, fEngineStyle);

                // The cast needs a DWORD value; any other type throws, which is swallowed, keeping
                // the pair and style already read and the default dictionary 0, and skipping the
                // Close.
                this.fCurrentLookupDictionary = (int)skrk.GetValue(fCurrentLookupDictionaryName, fCurrentLookupDictionary);

                skrk.Close();
            }
            catch
            {
            }
        }

        public void SaveEngineStatus(string subkey)
        {
            try
            {
                // Writes to the same path LoadEngineStatus reads, so the same subkey has to be
                // passed to both; the integer index is stored as a DWORD, and any failure is
                // silently ignored.
                string strBase = fStatusRegistryKey + @"\" + subkey;
                RegistryKey rk = Registry.CurrentUser;
                RegistryKey skrk = rk.CreateSubKey(strBase, RegistryKeyPermissionCheck.ReadWriteSubTree);

                skrk.SetValue(fCurrentEnginePairName, fEnginePair);
                skrk.SetValue(fCurrentEngineStyleName, fEngineStyle);
                skrk.SetValue(fCurrentLookupDictionaryName, fCurrentLookupDictionary);

                skrk.Close();
            }
            catch
            {
            }
        }

        public string TranslationAssistantProgID
        {
            get { return fProgID_TranslationAssistant; }
        }

        // Public methods for Engine

        public bool EngineAvailable
        {
            // The helper reports availability as an integer where any nonzero value means an
            // engine is installed for the pair.
            get { return fXlateHelper.IsEngineAvailable(fEnginePair) != 0; }
        }

        // Public methods for Agent

        public bool AgentSpeechEnabled
        {
            get
            {
                // Only checks that the ProgID is registered; no agent object is created.
                Type oType = Type.GetTypeFromProgID(fProgID_Agent);
                return (oType != null);
            }
        }

        public bool IsDoubleBytesLanguage(string strLang)
        {
            // Exact, case-sensitive comparison against five names; any other string, including
            // null, returns false.
            if (   strLang == "Japanese" 
                || strLang == "Chinese" 
                || strLang == "ChineseS" 
                || strLang == "ChineseT" 
                || strLang == "Korean"
                )
            {
                return true;
            }

            return false;
        }


        public bool IsTranslationOK()
        {
            // False from a successful ShowCancelDialog until HideCancelDialog succeeds or IsCancel
            // returns true.
            return this.g_TranslationOK;
        }

        // Public methods for font

        public bool GetSharedFontName(out string SrcFont, out string DstFont)
        {
            // The out values are set to empty first, so callers get empty strings when the helper
            // call fails.
            SrcFont = "";
            DstFont = "";

            try
            {
                fXlateHelper.GetDefaultFontName(fEnginePair, out SrcFont, out DstFont);
            }
            catch
            {
                return false;
            }
            return true;
        }

        // Public methods for VB API

        public int GetIsVistaEaro()
        {
            // Passed straight through; unlike most methods here, helper exceptions are not caught.
            return fVBAHelper.GetIsVistaEaro();
        }

        // Public methods for Engine Count
        public int EnginePairCount
        {
            // The count properties read arrays that are only set by LoadEngineStatus-independent
            // initialization, so InitializeEngines must have run first.
            get { return fEnginePairs.Length; }
        }

        public int SelectedEnginePair
        {
            get { return fCurrentEnginePair; }
        }

        public string CurrentEnginePair
        {
            get { return fEnginePair; }
            set
            {
                // Names not in the list are ignored. Unlike SetEnginePairIndex, this setter does
                // not re-split source and target or reset the style.
                int index = Array.IndexOf(fEnginePairs, value);

                if (index != -1)
                {
                    fEnginePair = value;
                    fCurrentEnginePair = index;
                }
            }
        }

        // Public methods for Source Language Count
        public int EngineSourceCount
        {
            get { return fSourceLanguages.Length; }
        }

        public int SelectedEngineSource
        {
            get { return fCurrentEngineSource; }
        }

        public string CurrentEngineSource
        {
            get { return fSourceLanguage; }
            set 
            {
                // Updates only the source name and index; the pair text is not rebuilt from it.
                int index = Array.IndexOf(fSourceLanguages, value);

                if (index != -1)
                {
                    fSourceLanguage = value;
                    fCurrentEngineSource = index;
                }

            }
        }

        // Public methods for Target Language Count
        public int EngineTargetCount
        {
            get { return fTargetLanguages.Length; }
        }

        public int SelectedEngineTarget
        {
            get { return fCurrentEngineTarget; }
        }

        public string CurrentEngineTarget
        {
            get { return fTargetLanguage; }
            set
            {
                int index = Array.IndexOf(fTargetLanguages, value);

                if (index != -1)
                {
                    fTargetLanguage = value;
                    fCurrentEngineTarget = index;
                }
            }
        }

        // Public methods for Engine Pair
        public string GetEnginePairName(int index)
        {
            // Returns the display label, not the engine-side name; an index outside the array
            // makes GetValue throw.
            return (string)fEnginePairsUI.GetValue(index);
        }
        public void SetEnginePairIndex(int selectedIndex)
        {
            // Styles are not reloaded here: the cleared name makes the next InitializeStyles
            // choose the first style of the new pair, so callers should call it after this.
            fEnginePair = (string)fEnginePairs.GetValue(selectedIndex);
            fCurrentEnginePair = selectedIndex;
            fEngineStyle = "";
            fCurrentEngineStyle = 0;

            this.EnginePairToSourceTarget();
        }

        // Public methods for Source Language
        public string GetEngineSourceName(int index)
        {
            return (string)fSourceLanguagesUI.GetValue(index);
        }
        public void SetEngineSourceIndex(int selectedIndex)
        {
            fSourceLanguage = (string)fSourceLanguages.GetValue(selectedIndex);
            fCurrentEngineSource = selectedIndex;


            // The pair is rebuilt first, which may reload styles and select style 0; the style
            // name is then cleared, and the pair index is looked up again, giving -1 when "source
            // to target" is not a listed pair.
            SourceTargetToEnginePair();
            fEngineStyle = "";
            fCurrentEngineStyle = 0;
            fCurrentEnginePair = Array.IndexOf(fEnginePairs, fEnginePair);
        }

        // Public methods for Target Language
        public string GetEngineTargetName(int index)
        {
            return (string)fTargetLanguagesUI.GetValue(index);
        }
        public void SetEngineTargetIndex(int selectedIndex)
        {
            fTargetLanguage = (string)fTargetLanguages.GetValue(selectedIndex);
            fCurrentEngineTarget = selectedIndex;

            // Same sequence as SetEngineSourceIndex, starting from the target side.
            SourceTargetToEnginePair();
            fEngineStyle = "";
            fCurrentEngineStyle = 0;
            fCurrentEnginePair = Array.IndexOf(fEnginePairs, fEnginePair);
        }

        // Public methods for Engine Pair dynamic Menu
        public string GetSelectEnginePairMenuLabel()
        {
            return (string)fEnginePairsUI.GetValue(fCurrentEnginePair);
        }
        /// <summary>
        /// Uses the long overload of Array.GetValue, matching the long index the ribbon passes.
        /// </summary>
        public string GetIndexEnginePairName(long lDct)
        {
            return (string)fEnginePairsUI.GetValue(lDct);
        }
        public string GetEnginePairDynamicMenuString()
        {
            // Builds ribbon menu XML with one toggleButton per pair key, for example an id of
            // "XM8_EnginePair_00" with that pair's display label; the callback names inside refer
            // to public methods of this class by name, and labels are inserted as given.
            StringBuilder sb = new StringBuilder("<menu xmlns=\"http://schemas.microsoft.com/office/2006/01/customui\" >");
            for (int i = 0; i < fEnginePairsKey.Length; i++)
            {
                sb.Append("<toggleButton id=\"");
                sb.Append((string)fEnginePairsKey.GetValue(i));
                sb.Append("\" label=\"");
                sb.Append((string)fEnginePairsUI.GetValue(i));
                sb.Append("\" getPressed=\"GetEnginePairToggleButtonPressed\" onAction=\"OnEnginePairToggleButtonClicked\" />");
            }
            sb.Append("</menu>");
            return sb.ToString();
        }
        public bool GetEnginePairToggleButtonPressed(string id)
        {
            // Only the button whose id equals the key at the current pair index reports pressed,
            // so exactly one pair appears checked.
            string key = (string)fEnginePairsKey.GetValue(fCurrentEnginePair);

            if (key == id)
            {
                return true;
            }

            return false;
        }

        public void OnEnginePairToggleButtonClicked(string id)
        {
            // Finds the clicked button by a linear search over the keys; unknown ids change
            // nothing. Styles are not reloaded here, only cleared.
            for (int i = 0; i < fEnginePairsKey.Length; i++)
            {
                string key = (string)fEnginePairsKey.GetValue(i);
                if (key == id)
                {
                    fCurrentEnginePair = i;
                    fEnginePair = (string)fEnginePairs.GetValue(i);

                    fEngineStyle = "";
                    fCurrentEngineStyle = 0;
                    
                    
                    this.EnginePairToSourceTarget();
                    return;
                }
            }
        }

        // Public methods for Source Language dynamic Menu
        public string GetSelectEngineSourceMenuLabel()
        {
            return (string)fSourceLanguagesUI.GetValue(fCurrentEngineSource);
        }
        public string GetIndexEngineSourceName(long lDct)
        {
            return (string)fSourceLanguagesUI.GetValue(lDct);
        }
        public string GetEngineSourceDynamicMenuString()
        {
            StringBuilder sb = new StringBuilder("<menu xmlns=\"http://schemas.microsoft.com/office/2006/01/customui\" >");
            for (int i = 0; i < fEngineSourcesKey.Length; i++)
            {
                sb.Append("<toggleButton id=\"");
                sb.Append((string)fEngineSourcesKey.GetValue(i));
                sb.Append("\" label=\"");
                sb.Append((string)fSourceLanguagesUI.GetValue(i));
                sb.Append("\" getPressed=\"GetEngineSourceToggleButtonPressed\" onAction=\"OnEngineSourceToggleButtonClicked\" />");
            }
            sb.Append("</menu>");
            return sb.ToString();
        }
        public bool GetEngineSourceToggleButtonPressed(string id)
        {
            string key = (string)fEngineSourcesKey.GetValue(fCurrentEngineSource);

            if (key == id)
            {
                return true;
            }

            return false;
        }

        public void OnEngineSourceToggleButtonClicked(string id)
        {
            for (int i = 0; i < fEngineSourcesKey.Length; i++)
            {
                string key = (string)fEngineSourcesKey.GetValue(i);
                if (key == id)
                {
                    // Clicking the source already selected does nothing, whereas the target
                    // callback always rebuilds the pair.
                    if (fCurrentEngineSource != i)
                    {
                        fCurrentEngineSource = i;
                        fSourceLanguage = (string)fSourceLanguages.GetValue(i);
                        this.SourceTargetToEnginePair();
                    }
                    return;
                }
            }
        }
        
        // Public methods for Target Language dynamic Menu
        public string GetSelectEngineTargetMenuLabel()
        {
            return (string)fTargetLanguagesUI.GetValue(fCurrentEngineTarget);
        }
        public string GetIndexEngineTargetName(long lDct)
        {
            return (string)fTargetLanguagesUI.GetValue(lDct);
        }
        public string GetEngineTargetDynamicMenuString()
        {
            StringBuilder sb = new StringBuilder("<menu xmlns=\"http://schemas.microsoft.com/office/2006/01/customui\" >");
            for (int i = 0; i < fEngineTargetsKey.Length; i++)
            {
                sb.Append("<toggleButton id=\"");
                sb.Append((string)fEngineTargetsKey.GetValue(i));
                sb.Append("\" label=\"");
                sb.Append((string)fTargetLanguagesUI.GetValue(i));
                sb.Append("\" getPressed=\"GetEngineTargetToggleButtonPressed\" onAction=\"OnEngineTargetToggleButtonClicked\" />");
            }
            sb.Append("</menu>");
            return sb.ToString();
        }
        public bool GetEngineTargetToggleButtonPressed(string id)
        {
            string key = (string)fEngineTargetsKey.GetValue(fCurrentEngineTarget);

            if (key == id)
            {
                return true;
            }

            return false;
        }

        public void OnEngineTargetToggleButtonClicked(string id)
        {
            for (int i = 0; i < fEngineTargetsKey.Length; i++)
            {
                string key = (string)fEngineTargetsKey.GetValue(i);
                if (key == id)
                {
                    // Always rebuilds the pair, even when the clicked target is already current.
                    fCurrentEngineTarget = i;
                    fTargetLanguage = (string)fTargetLanguages.GetValue(i);
                    this.SourceTargetToEnginePair();
                    return;
                }
            }
        }

        // Public methods for Engine Style dynamic Menu
        public int EngineStyleCount
        {
            get { return fEngineStyles.Length; }
        }

        public int SelectedEngineStyle
        {
            get
            {
                // Derived from the style name rather than fCurrentEngineStyle; a name not in the
                // list, such as the empty name after a pair change, reports 0.
                int index = Array.IndexOf(fEngineStyles, fEngineStyle);
                if (index == -1)
                {
                    return 0;
                }
                return index;
            }
        }

        public string CurrentEngineStyle
        {
            get { return fEngineStyle; }
            // Stores any text without checking it against the list and leaves fCurrentEngineStyle
            // unchanged.
            set { fEngineStyle = value; }
        }

        public string GetEngineStyleName(int index)
        {
            return (string)fEngineStylesUI.GetValue(index);
        }
        /// <summary>
        /// Sets name and index together from the style list; the index must be within that list.
        /// </summary>
        public void SetEngineStyleIndex(int selectedIndex)
        {
            fEngineStyle = (string)fEngineStyles.GetValue(selectedIndex);
            fCurrentEngineStyle = selectedIndex;
        }
        public string GetSelectEngineStyleMenuLabel()
        {
            return (string)fEngineStylesUI.GetValue(fCurrentEngineStyle);
        }
        public string GetIndexEngineStyleName(long lDct)
        {
            return (string)fEngineStylesUI.GetValue(lDct);
        }
        public string GetEngineStyleDynamicMenuString()
        {
            StringBuilder sb = new StringBuilder("<menu xmlns=\"http://schemas.microsoft.com/office/2006/01/customui\" >");
            for (int i = 0; i < fEngineStylesKey.Length; i++)
            {
                sb.Append("<toggleButton id=\"");
                sb.Append((string)fEngineStylesKey.GetValue(i));
                sb.Append("\" label=\"");
                sb.Append((string)fEngineStylesUI.GetValue(i));
                sb.Append("\" getPressed=\"GetEngineStyleToggleButtonPressed\" onAction=\"OnEngineStyleToggleButtonClicked\" />");
            }
            sb.Append("</menu>");
            return sb.ToString();
        }
        public bool GetEngineStyleToggleButtonPressed(string id)
        {
            // Compares against the key at fCurrentEngineStyle, so the pressed button follows the
            // stored index rather than SelectedEngineStyle.
            string key = (string)fEngineStylesKey.GetValue(fCurrentEngineStyle);

            if (key == id)
            {
                return true;
            }

            return false;
        }

        public void OnEngineStyleToggleButtonClicked(string id)
        {
            for (int i = 0; i < fEngineStylesKey.Length; i++)
            {
                string key = (string)fEngineStylesKey.GetValue(i);

                if (key == id)
                {
                    fCurrentEngineStyle = i;
                    fEngineStyle = (string)fEngineStyles.GetValue(fCurrentEngineStyle);
                    return;
                }
            }
        }

        // Public methods for text translation
        public string SyncTranslate(string strSrc)
        {
            // Empty input returns "" without calling the helper; any exception, including one from
            // a null input, also gives "", so callers cannot tell a failure from an empty result.
            try
            {
                if (strSrc.Length > 0)
                {
                    // The pair and style are pushed to the shared helper before every call, since
                    // another method may have changed them in between.
                    this.fXlateHelper.SetEnginePairAndPrefs(this.fEnginePair, this.fEngineStyle);
                    return this.fXlateHelper.SyncTranslate(strSrc);
                }
                else
                {
                    return "";
                }
            }
            catch
            {
                return "";
            }
        }

        /// <summary>
        /// Same guards as SyncTranslate; product and the POS text are passed through unchanged.
        /// </summary>
        public string SyncTranslateWithPos(string product, string strSrc, string strPos)
        {
            try
            {
                if (strSrc.Length > 0)
                {
                    this.fXlateHelper.SetEnginePairAndPrefs(fEnginePair, fEngineStyle);
                    return this.fXlateHelper.SyncTranslateWithPOS(product, strSrc, strPos);
                }
                else
                {
                    return "";
                }
            }
            catch
            {
                return "";
            }
        }

        // Public methods for translation assistant

        public bool ShowCancelDialog()
        {
            try
            {
                // Looks up the display label for the current pair by name, so a pair missing from
                // the list makes GetValue throw and the method return false with the status
                // unchanged.
                int index = Array.IndexOf(fEnginePairs, fEnginePair);
                string strPair = (string)fEnginePairsUI.GetValue(index);
                fVBAHelper.ShowCancelDialog(strPair);
 
            }
            catch
            {
                return false;
            }

            // The status is marked not OK only once the dialog has actually been shown.
            this.g_TranslationOK = false;

            return true;
        }

        public bool HideCancelDialog()
        {
            try
            {
                fVBAHelper.HideCancelDialog();
            }
            catch
            {
                return false;
            }

            // The status returns to OK only when hiding the dialog succeeds.
            this.g_TranslationOK = true;

            return true;
        }

        public bool IsCancel()
        {
            bool bRet;

            try
            {
                // IsCancel returns true when the helper's bCancel is 0, meaning the Cancel button
                // was pressed; any other value returns false and translation carries on. If
                // reading the flag fails, it also returns true and translation stops.
                bRet = fVBAHelper.bCancel == 0 ? true : false;
            }
            catch
            {
                bRet = true;
            }

            // Whenever IsCancel returns true, the translation status is reset to OK.
            if (bRet == true)
            {
                this.g_TranslationOK = true;
            }

            return bRet;
        }

        public bool IsGroup(string product)
        {
            try
            {
                // The helper's integer answer becomes a bool with zero as false; any failure also
                // gives false.
                return (this.fXlateHelper.IsGroup(product) == 0 ? false : true);
            }
            catch
            {
                return false;
            }
        }

        // work for TranslationAssisntant
        public bool SendToTA(string product, string src, string pos)
        {
            try
            {
                // The assistant object is created once and reused by later calls and by GetFromTA;
                // it is created here even when the POS branch is not taken.
                if (this.fTranslatorAssistant == null)
                {
                    Type t = Type.GetTypeFromProgID(fProgID_TranslationAssistant);
                    this.fTranslatorAssistant = (TranslatorAssistantLib.IMTWorkbenchApplication3)Activator.CreateInstance(t);
                }

                // With POS text the helper drives the assistant object directly; without it the
                // assistant is launched as an applet with the source text, pair and style.
                if (pos.Length > 0)
                {

                    this.fXlateHelper.TranslateAssistantWithPOS(this.fTranslatorAssistant, this.fEnginePair, this.fEngineStyle, product, src, pos);
                }
                else
                {
                    this.fXlateHelper.LaunchKoryaAppletEx(fProgID_TranslationAssistant, 0, src, this.fEnginePair, this.fEngineStyle);
                }
            }
            catch
            {
                return false;
            }

            return true;
        }

        public bool GetFromTA(out string dst)
        {
            dst = "";

            try
            {
                // Before SendToTA has created the assistant, this returns true with an empty
                // result.
                if (this.fTranslatorAssistant == null)
                    return true;
                dst = this.fTranslatorAssistant.GetTranslatedText();
            }
            catch
            {
                return false;
            }

            return true;
        }

        // Public methods for Lookup
        public long GetLookupDictionaryInfo()
        {
            // Asks the helper again rather than returning the cached count, so the value can
            // differ from what InitializeLookupDictionary stored.
            return this.fLookupHelper.GetDictionaryInfo();
        }

        public long GetCurrentLookupDictionaryIndex()
        {
            return fCurrentLookupDictionary;
        }

        public string GetCurrentLookupDictionaryName()
        {
            // Reads the name array built by InitializeLookupDictionary, which must have run first.
            return (string)fLookupDictionaryName.GetValue(fCurrentLookupDictionary);
        }

        public string GetIndexLookupDictionaryName(long lDct)
        {
            return (string)fLookupDictionaryName.GetValue(lDct);
        }

        public string GetLookupDynamicMenuString()
        {
            StringBuilder sb = new StringBuilder("<menu xmlns=\"http://schemas.microsoft.com/office/2006/01/customui\" >");
            // Bounded by the cached count, so a failed initialization yields a menu with no
            // buttons.
            for (int i = 0; i < fLookupDictionaryCount; i++)
            {
                sb.Append("<toggleButton id=\"");
                sb.Append((string)fLookupDictionaryKey.GetValue(i));
                sb.Append("\" label=\"");
                sb.Append((string)fLookupDictionaryName.GetValue(i));
                sb.Append("\" getPressed=\"GetLookupDictionaryToggleButtonPressed\" onAction=\"OnLookupDictionaryToggleButtonClicked\" />");
            }
            sb.Append("</menu>");
            return sb.ToString();
        }

        public bool GetLookupDictionaryToggleButtonPressed(string id)
        {
            // Only the dictionary at the current index reports pressed.
            string key = (string)fLookupDictionaryKey.GetValue(fCurrentLookupDictionary);

            if (key == id)
            {
                return true;
            }

            return false;
        }

        public void OnLookupDictionaryToggleButtonClicked(string id)
        {
            for (int i = 0; i < fLookupDictionaryCount; i++)
            {
                string key = (string)fLookupDictionaryKey.GetValue(i);
                if (key == id)
                {
                    fCurrentLookupDictionary = i;
                    return;
                }
            }
        }

        public void OnLookupDictionarySubCommand(long index)
        {
            // Stores the index as given, narrowed to int and without a range check.
            fCurrentLookupDictionary = (int)index;
        }

        public void OnDictionaryLookup(string s)
        {
            // When the current dictionary has one particular fixed name, a viewer object is
            // created from a fixed class id, shown and sent command 0 with the text; every other
            // dictionary goes through the lookup helper with its index and the current pair and
            // style. Exceptions here are not caught.
            string strDct = (string)fLookupDictionaryName.GetValue(fCurrentLookupDictionary);

            // launch dictionary locally
            if(strDct == "DalleTia電子辞典")
            {
                LVDictionaryViewerLib.CLVDictionaryViewer dict = (LVDictionaryViewerLib.CLVDictionaryViewer)Activator.CreateInstance(Type.GetTypeFromCLSID(new Guid("599E1BBD-23DE-42A0-A835-BC622AD37B8F")));
                dict.Show();
                dict.Command(0, s);
                return;
            }

            this.fLookupHelper.DoDictionaryLookup(fCurrentLookupDictionary, s, this.fEnginePair, this.fEngineStyle);
        }

        public bool LaunchTranslationViewer(string s)
        {
            try
            {
                // Mode 0 is passed, while the quick variant below takes its mode from the caller.
                this.fXlateHelper.LaunchKoryaAppletEx(fProgID_TranslationAssistant, 0 , s, this.fEnginePair, this.fEngineStyle);
            }
            catch
            {
                return false;
            }
            return true;
        }

        public bool LaunchTranslationViewerQT(string s, int both)
        {
            try
            {
                // The caller's both value is passed through as the applet mode.
                this.fXlateHelper.LaunchKoryaAppletEx(fProgID_TranslationAssistantQ, both, s, this.fEnginePair, this.fEngineStyle);
            }
            catch
            {
                return false;
            }
            return true;
        }

        public bool LaunchDictionaryViewer(string s)
        {
            try
            {
                this.fXlateHelper.LaunchKoryaAppletEx(fProgID_DictionaryBrowserLight, 0 , s, this.fEnginePair, this.fEngineStyle);
            }
            catch
            {
                return false;
            }
            return true;
        }

        public bool LaunchSearchTranslation(string s)
        {
            try
            {
                this.fXlateHelper.LaunchKoryaAppletEx(fProgID_SearchTranslator, 0, s, this.fEnginePair, this.fEngineStyle);
            }
            catch
            {
                return false;
            }
            return true;
        }

        public bool LaunchEDXBrowser(string s)
        {
            try
            {
                // The EDX browser is launched with the pair only; no style is passed.
                this.fXlateHelper.LaunchKoryaApplet(fProgID_EDXBrowser, 0, s, this.fEnginePair);
            }
            catch
            {
                return false;
            }
            return true;
        }

        /// <summary>
        /// Launches the agent to read the text aloud, with the plain mode 0 where pinyin uses 2.
        /// </summary>
        public bool LaunchAddinSpeech(string s)
        {
            try
            {
                this.fXlateHelper.LaunchKoryaApplet(fProgID_Agent, 0, s, this.fEnginePair);
            }
            catch
            {
                return false;
            }
            return true;
        }

        public bool LaunchAddinPinyin(string s)
        {
            try
            {
                // Same agent ProgID and launcher as LaunchAddinSpeech, differing only in the mode
                // argument.
                this.fXlateHelper.LaunchKoryaApplet(fProgID_Agent, 2, s, this.fEnginePair);
            }
            catch
            {
                return false;
            }
            return true;
        }

        public bool LaunchStyleManager(string s)
        {
            try
            {
                // Opens the style manager for the current pair and style, with two zero arguments
                // passed as given.
                this.fXlateHelper.ShowTranslationStyleManager(0, 0, this.fEnginePair, this.fEngineStyle);
            }
            catch
            {
                return false;
            }
            return true;
        }

        public bool LaunchFontSetup()
        {
            try
            {
                this.fXlateHelper.EditProductPreferences();
            }
            catch
            {
                return false;
            }
            return true;
        }

        public bool LaunchGroupSetup(string product)
        {
            try
            {
                this.fVBAHelper.ShowGroupingOptionDialog(product);
            }
            catch
            {
                return false;
            }

            return true;
        }


        public bool LaunchHtmlHelp(string file, string contents)
        {
            try
            {
                string helpFile;

                // Reads the install folder from the local-machine key; a missing key or value
                // throws and is caught, returning false.
                RegistryKey rk = Registry.LocalMachine.OpenSubKey(fHelpInfoKey);
                string strFolder = rk.GetValue(fHelpInfoName).ToString();
                rk.Close();
                // The file name is appended directly, so it must begin with a separator, e.g.
                // folder "C:\X" and file "\help.chm" give "C:\X\AddinFiles\help.chm".
                helpFile = strFolder + @"\AddinFiles" + file;

                // Opens the help file at the topic named by contents, with no parent window.
                Help.ShowHelp(null, helpFile, HelpNavigator.Topic, contents);
            }
            catch
            {
                return false;
            }
            return true;
        }
    }
}
