// Stand-in for Outlook: reads and prints a mailbox of the host runner. The format:
// <outlook version="14.0.0.0"> (explorer="none": no explorer open) holding items <mail>,
// <post>, <appointment>, <contact>, <task>, <note>, <document> with a subject attribute and <p>
// paragraphs of body, selected="1" on those selected in the explorer, and open inspectors
// <inspector item="N" protection="..."> (N counts the items from 1) whose <p> paragraphs, in
// the Word format, hold the editor's text and selection; an inspector without them shows the
// item's body with the cursor at its start.
using System;
using System.Linq;
using System.Xml.Linq;
using Microsoft.Office.Interop.Outlook;

namespace OfficeHost
{
    public static class OutlookDocument
    {
        public static Application Load(XElement root, out Func<string> show)
        {
            Application application = new Application { Version = (string)root.Attribute("version") ?? "14.0.0.0" };
            if ((string)root.Attribute("explorer") != "none")
            {
                application.Explorer = new Explorer();
            }
            foreach (XElement element in root.Elements().Where(e => e.Name != "inspector"))
            {
                OlObjectClass itemClass = (OlObjectClass)Enum.Parse(typeof(OlObjectClass), "ol" + element.Name.LocalName, true);
                OutlookItem item = itemClass == OlObjectClass.olMail ? new MailItem(application) : new OutlookItem(application, itemClass);
                item.Subject = (string)element.Attribute("subject") ?? "";
                item.Body = string.Join("\r\n", element.Elements("p").Select(p => p.Value));
                application.Items.Add(item);
                if ((string)element.Attribute("selected") == "1")
                {
                    application.Explorer?.Selection.Add(item);
                }
            }
            foreach (XElement element in root.Elements("inspector"))
            {
                OutlookItem item = application.Items[(int)element.Attribute("item") - 1];
                Inspector inspector = item.GetInspector;
                if (element.Elements("p").Any())
                {
                    inspector.WordEditor = WordDocument.Load(element, out _).ActiveDocument;
                }
                application.Inspectors.Add(inspector);
            }
            show = () => Save(root, application);
            return application;
        }

        private static string Save(XElement root, Application application)
        {
            string text = new XElement("outlook", root.Attributes()).ToString().Replace(" />", ">");
            foreach (OutlookItem item in application.Items)
            {
                text += "\n  " + new XElement(item.Class.ToString().Substring(2).ToLower(),
                    new XAttribute("subject", item.Subject),
                    application.Explorer?.Selection.Contains(item) == true ? new XAttribute("selected", 1) : null,
                    item.Body.Split(new[] { "\r\n" }, StringSplitOptions.None).Select(line => new XElement("p", line))).ToString(SaveOptions.DisableFormatting);
            }
            foreach (Inspector inspector in application.Inspectors)
            {
                string editor = inspector.WordEditor == null ? "" : WordDocument.Save((Microsoft.Office.Interop.Word.Document)inspector.WordEditor);
                text += "\n  <inspector item=\"" + (application.Items.IndexOf(inspector.CurrentItem) + 1) + "\">"
                    + editor.Replace("\n", "\n  ") + "</inspector>";
            }
            return text + "\n</outlook>";
        }
    }
}
