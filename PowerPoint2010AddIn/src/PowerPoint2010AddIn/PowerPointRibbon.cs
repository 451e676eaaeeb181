/*
 * Builds the PowerPoint ribbon from embedded XML resources and answers Office's ribbon callbacks
 * by passing each one to the ThisAddIn instance. The constructor sets up the add-in's settings,
 * engines, styles and lookup dictionary before GetCustomUI picks a menu layout from the engine
 * pair count. Ribbon_Load must store the IRibbonUI before any click handler runs, because every
 * toggle handler calls InvalidateControl on it. After a toggle changes the engine selection, the
 * ribbon redraws only the controls whose label, content or enabled state may have changed.
 * IsEngineEnable holds the last availability shown on the ribbon, so the engine buttons are
 * redrawn only when that value flips.
 */
using System;
using System.Drawing;
using System.IO;
using System.Reflection;
using System.Resources;
using System.Windows.Forms;
using Office = Microsoft.Office.Core;

namespace PowerPoint2010AddIn {
   /// <summary>
   /// The ribbon's menus and buttons, as WordRibbon has them for Word.
   /// </summary>
   [System.Runtime.InteropServices.ComVisible(true)]
   public class PowerPointRibbon : Office.IRibbonExtensibility {
      // Placeholder in the base XML that one engine menu fragment replaces.
      private const string fXmlReplaseString = "###SELECT_ENGINE_PAIR###";
      /// <summary>
      /// Resource names are read by exact match in GetResourceText, so each must equal the embedded
      /// resource's full manifest name.
      /// </summary>
      private const string fPowerPointXMLBaseFile = "PowerPoint2010AddIn.PowerPointRibbon.xml";
      /// <summary>
      /// The BI fragment is used when there are at most two engine pairs, and the ML fragment when
      /// there are more.
      /// </summary>
      private const string fPowerPointXMLBIFile = "PowerPoint2010AddIn.Resources.PowerPointEngine_BI.xml";
      private const string fPowerPointXMLMLFile = "PowerPoint2010AddIn.Resources.PowerPointEngine_ML.xml";

      /// <summary>
      /// These IDs must match the id attributes in the ribbon XML, since InvalidateControl finds
      /// controls by id.
      /// </summary>
      private const string fSelectEnginePairMenuID = "XM8_SelectEnginePair";
      private const string fSelectEngineSourceMenuID = "XM8_SelectEngineSource";
      private const string fSelectEngineTargetMenuID = "XM8_SelectEngineTarget";
      private const string fSelectEngineStyleMenuID = "XM8_SelectEngineStyle";
      private const string fLookupDictionaryMenuID = "XM8_LookupDictionaryMenu";

      /// <summary>
      /// IDs of the buttons whose enabled state follows engine availability.
      /// </summary>
      private const string fTranslationOverwriteItemID = "XM8_TranslationOverwrite";
      private const string fTranslationInsertItemID = "XM8_TranslationInsert";
      private const string fTranslationViewerItemID = "XM8_TranslationViewer";
      private const string fDictionaryViewerItemID = "XM8_DictionaryViewer";
      private const string fSearchTranslationItemID = "XM8_SearchTranslation";
      private const string fEDXBrowserItemID = "XM8_EDXBrowser";
      private const string fStyleManagerItemID = "XM8_StyleManager";

      // The add-in's placeholder images, by the names that the ribbon XML gives.
      private static readonly ResourceManager fImages = new ResourceManager("PowerPoint2010AddIn.Properties.Resources", typeof(PowerPointRibbon).Assembly);

      /// <summary>
      /// Stays null until Office calls Ribbon_Load; the toggle handlers and ChangeEnginePair
      /// dereference it.
      /// </summary>
      private Office.IRibbonUI ribbon;
      /// <summary>
      /// Holds all selection and engine state; this class keeps none of its own apart from
      /// IsEngineEnable.
      /// </summary>
      private ThisAddIn fThisAddin;

      // Availability as last shown on the ribbon; ChangeEnginePair compares against it.
      private bool IsEngineEnable;

      /// <summary>
      /// IsEngineEnable is set only after engines, styles and dictionary are initialized, so
      /// ChangeEnginePair's first comparison starts from the availability after startup.
      /// </summary>
      public PowerPointRibbon(ThisAddIn addin) {
         fThisAddin = addin;
         fThisAddin.LoadSettings();
         fThisAddin.InitializeEngines();
         fThisAddin.InitializeStyles();
         fThisAddin.InitializeLookupDictionary();
         IsEngineEnable = fThisAddin.IsEngineAvailable();
      }

      /// <summary>
      /// Splices the BI menu (up to two engine pairs) or the ML menus (more) into the base XML.
      /// </summary>
      public string GetCustomUI(string ribbonID) {
         string baseResourceString = GetResourceText(fPowerPointXMLBaseFile);
         // Example: 3 pairs gives 2 < 3, so the ML menus are used; 2, 1 or 0 pairs use the BI
         // menu. Only the first placeholder match matters if the base XML has just one.
         if (2 < fThisAddin.GetEnginePairCount()) {
            return baseResourceString.Replace(fXmlReplaseString, GetResourceText(fPowerPointXMLMLFile));
         }
         return baseResourceString.Replace(fXmlReplaseString, GetResourceText(fPowerPointXMLBIFile));
      }

      /// <summary>
      /// Office calls this onLoad callback once; the handle it passes is the only way to force
      /// callbacks to run again later.
      /// </summary>
      public void Ribbon_Load(Office.IRibbonUI ribbonUI) {
         this.ribbon = ribbonUI;
      }

      public stdole.IPictureDisp getImages(string resourceName) {
         // ResourceManager.GetObject returns null for an unknown name, and null is then passed
         // back to Office as no image.
         Image image = (Image)fImages.GetObject(resourceName);
         return image == null ? null : ConvertImage.Convert(image);
      }

      public string GetSelectEnginePairMenuLabel(Office.IRibbonControl control) {
         return fThisAddin.GetSelectEnginePairMenuLabel();
      }

      public string GetSelectEnginePairMenuContent(Office.IRibbonControl control) {
         return fThisAddin.GetSelectEnginePairMenuContent();
      }

      /// <summary>
      /// The control id tells the add-in which dynamic menu item Office is asking about. The
      /// source, target, style and dictionary toggles work the same way.
      /// </summary>
      public bool GetEnginePairToggleButtonPressed(Office.IRibbonControl control) {
         return fThisAddin.GetEnginePairToggleButtonPressed(control.Id);
      }

      public string GetSelectEngineSourceMenuLabel(Office.IRibbonControl control) {
         return fThisAddin.GetSelectEngineSourceMenuLabel();
      }

      public string GetSelectEngineSourceMenuContent(Office.IRibbonControl control) {
         return fThisAddin.GetSelectEngineSourceMenuContent();
      }

      public bool GetEngineSourceToggleButtonPressed(Office.IRibbonControl control) {
         return fThisAddin.GetEngineSourceToggleButtonPressed(control.Id);
      }

      public string GetSelectEngineTargetMenuLabel(Office.IRibbonControl control) {
         return fThisAddin.GetSelectEngineTargetMenuLabel();
      }

      public string GetSelectEngineTargetMenuContent(Office.IRibbonControl control) {
         return fThisAddin.GetSelectEngineTargetMenuContent();
      }

      public bool GetEngineTargetToggleButtonPressed(Office.IRibbonControl control) {
         return fThisAddin.GetEngineTargetToggleButtonPressed(control.Id);
      }

      public string GetSelectEngineStyleMenuLabel(Office.IRibbonControl control) {
         // Styles are rebuilt so the label follows the engine pair chosen last.
         fThisAddin.InitializeStyles();
         return fThisAddin.GetSelectEngineStyleMenuLabel();
      }

      public string GetSelectEngineStyleMenuContent(Office.IRibbonControl control) {
         // The style content is rebuilt for the same reason as the label, so the list matches the
         // current pair.
         fThisAddin.InitializeStyles();
         return fThisAddin.GetSelectEngineStyleMenuContent();
      }

      public bool GetEngineStyleToggleButtonPressed(Office.IRibbonControl control) {
         return fThisAddin.GetEngineStyleToggleButtonPressed(control.Id);
      }

      /// <summary>
      /// Every engine-dependent button shares this callback, and it checks availability again each
      /// time the button is invalidated.
      /// </summary>
      public bool GetButtonEnabled(Office.IRibbonControl control) {
         return fThisAddin.IsEngineAvailable();
      }

      public string GetLookupDictionaryMenuLabel(Office.IRibbonControl control) {
         return fThisAddin.GetCurrentLookupDictionaryName();
      }

      public string GetLookupDictionaryMenuContent(Office.IRibbonControl control) {
         return fThisAddin.GetLookupDynamicMenuString();
      }

      public bool GetLookupDictionaryToggleButtonPressed(Office.IRibbonControl control) {
         return fThisAddin.GetLookupDictionayToggleButtonPressed(control.Id);
      }

      /// <summary>
      /// The order matters: the add-in records the choice first, so the invalidated menu shows the
      /// new label and content, and only then are styles and availability checked. The pressed flag
      /// is ignored because the add-in decides by id.
      /// </summary>
      public void OnEnginePairToggleButtonClicked(Office.IRibbonControl control, bool pressed) {
         fThisAddin.OnEnginePairToggleButtonClicked(control.Id);
         ribbon.InvalidateControl(fSelectEnginePairMenuID);
         ChangeEnginePair();
      }

      public void OnEngineSourceToggleButtonClicked(Office.IRibbonControl control, bool pressed) {
         fThisAddin.OnEngineSourceToggleButtonClicked(control.Id);
         ribbon.InvalidateControl(fSelectEngineSourceMenuID);
         ChangeEnginePair();
      }

      public void OnEngineTargetToggleButtonClicked(Office.IRibbonControl control, bool pressed) {
         fThisAddin.OnEngineTargetToggleButtonClicked(control.Id);
         ribbon.InvalidateControl(fSelectEngineTargetMenuID);
         ChangeEnginePair();
      }

      /// <summary>
      /// A style change does not affect engine availability, so only the style menu is redrawn and
      /// ChangeEnginePair is not called.
      /// </summary>
      public void OnEngineStyleToggleButtonClicked(Office.IRibbonControl control, bool pressed) {
         fThisAddin.OnEngineStyleToggleButtonClicked(control.Id);
         ribbon.InvalidateControl(fSelectEngineStyleMenuID);
      }

      public void OnLookupDictionaryToggleButtonClicked(Office.IRibbonControl control, bool pressed) {
         fThisAddin.OnLookupDictionaryToggleButtonClicked(control.Id);
         ribbon.InvalidateControl(fLookupDictionaryMenuID);
      }

      /// <summary>
      /// Action buttons change no ribbon state, so they invalidate nothing.
      /// </summary>
      public void OnTranslationOverwrite(Office.IRibbonControl control) {
         fThisAddin.TranslationOverwrite();
      }

      public void OnTranslationInsert(Office.IRibbonControl control) {
         fThisAddin.TranslationInsert();
      }

      public void OnTranslationViewer(Office.IRibbonControl control) {
         fThisAddin.LaunchTranslationViewer();
      }

      public void OnDictionaryViewer(Office.IRibbonControl control) {
         fThisAddin.OnDictionaryLookup();
      }

      public void OnSearchTranslation(Office.IRibbonControl control) {
         fThisAddin.LaunchSearchTranslation();
      }

      public void OnEDXBrowser(Office.IRibbonControl control) {
         fThisAddin.LaunchEDXBrowser();
      }

      public void OnStyleManager(Office.IRibbonControl control) {
         fThisAddin.LaunchStyleManager();
      }

      public void OnFontSetup(Office.IRibbonControl control) {
         fThisAddin.LaunchFontSetup();
      }

      public void OnAddinHelp(Office.IRibbonControl control) {
         fThisAddin.LaunchHtmlHelp();
      }

      /// <summary>
      /// Redraws the style menu after a pair change, and the engine buttons when availability
      /// turns.
      /// </summary>
      private void ChangeEnginePair() {
         // The style menu is invalidated after every pair, source or target change, so its label
         // and content callbacks rebuild the styles for the new pair.
         ribbon.InvalidateControl(fSelectEngineStyleMenuID);
         bool newIsEngineEnable = fThisAddin.IsEngineAvailable();
         // Example: if it was true and is now false, all seven buttons are invalidated and
         // GetButtonEnabled then returns false for each; if nothing changed, no button is redrawn.
         if (IsEngineEnable != newIsEngineEnable) {
            ribbon.InvalidateControl(fTranslationOverwriteItemID);
            ribbon.InvalidateControl(fTranslationInsertItemID);
            ribbon.InvalidateControl(fTranslationViewerItemID);
            ribbon.InvalidateControl(fDictionaryViewerItemID);
            ribbon.InvalidateControl(fSearchTranslationItemID);
            ribbon.InvalidateControl(fEDXBrowserItemID);
            ribbon.InvalidateControl(fStyleManagerItemID);
            // Set after invalidating, so the next comparison uses the state the ribbon now shows.
            IsEngineEnable = newIsEngineEnable;
         }
      }

      private static string GetResourceText(string resourceName) {
         // Reads the whole resource as text; the using block disposes the reader, which also
         // closes the resource stream.
         using (StreamReader resourceReader = new StreamReader(Assembly.GetExecutingAssembly().GetManifestResourceStream(resourceName))) {
            return resourceReader.ReadToEnd();
         }
      }

      // Converts an image of the add-in for Office, which takes an IPictureDisp.
      internal sealed class ConvertImage : AxHost {
         /// <summary>
         /// Never instantiated; the class derives from AxHost only to reach its protected static
         /// GetIPictureDispFromPicture.
         /// </summary>
         private ConvertImage()
            : base(null) {
         }

         static public stdole.IPictureDisp Convert(System.Drawing.Image image) {
            // Wraps a System.Drawing image as the OLE picture object that Office's getImage
            // callback takes.
            return (stdole.IPictureDisp)AxHost.GetIPictureDispFromPicture(image);
         }
      }
   }
}
