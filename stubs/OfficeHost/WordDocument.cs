// Stand-in for Word: reads and prints a Word document of the host runner. The format:
// <word font="MS Mincho" size="10.5" protection="-1"> with <p> paragraphs holding text, runs
// <r font= size= b="1" i="1" h="1">, <br/> (manual line break), <tab/>, <lf/> (a line feed,
// which the add-ins type from a translation's CR LF), and the selection as
// <start/> and <end/> (a caret when <end/> is left out).
using System;
using System.Linq;
using System.Xml.Linq;
using Microsoft.Office.Interop.Word;
using Microsoft.Office.StandIn;

namespace OfficeHost
{
    public static class WordDocument
    {
        public static Application Load(XElement root, out Func<string> show)
        {
            Document document = new Document { ProtectionType = (WdProtectionType)((int?)root.Attribute("protection") ?? -1) };
            CharFormat format = Format(root, new CharFormat());
            int[] selection = { -1, -1 };
            foreach (XElement paragraph in root.Elements("p"))
            {
                Add(document, paragraph, format, selection);
                document.Store.Append("\r", format);
            }
            document.Selection.Start = selection[0] < 0 ? 0 : selection[0];
            document.Selection.End = selection[1] < 0 ? document.Selection.Start : selection[1];
            new Range(document, document.Selection.Start, document.Selection.End).Select();
            show = () => Save(document);
            return document.Application;
        }

        private static void Add(Document document, XElement element, CharFormat format, int[] selection)
        {
            foreach (XNode node in element.Nodes())
            {
                XElement child = node as XElement;
                string name = child?.Name.LocalName;
                if (child == null)
                {
                    document.Store.Append(((XText)node).Value, format);
                }
                else if (name == "start" || name == "end")
                {
                    selection[name == "start" ? 0 : 1] = document.Store.Text.Length;
                }
                else if (name == "r")
                {
                    Add(document, child, Format(child, format), selection);
                }
                else
                {
                    document.Store.Append(name == "br" ? "\v" : name == "lf" ? "\n" : "\t", format);
                }
            }
        }

        private static CharFormat Format(XElement element, CharFormat outer)
        {
            CharFormat format = outer.Clone();
            format.Name = (string)element.Attribute("font") ?? format.Name;
            format.Size = (float?)element.Attribute("size") ?? format.Size;
            format.Bold = element.Attribute("b") != null ? -1 : format.Bold;
            format.Italic = element.Attribute("i") != null ? -1 : format.Italic;
            format.Hidden = element.Attribute("h") != null ? -1 : format.Hidden;
            return format;
        }

        // The document in the same format, a paragraph a line, each run with its font and size.
        public static string Save(Document document)
        {
            TextStore store = document.Store;
            string text = "<word protection=\"" + (int)document.ProtectionType + "\">";
            XElement paragraph = new XElement("p");
            for (int i = 0; i <= store.Text.Length; i++)
            {
                if (i == document.Selection.Start)
                {
                    paragraph.Add(new XElement("start"));
                }
                if (i == document.Selection.End && document.Selection.End > document.Selection.Start)
                {
                    paragraph.Add(new XElement("end"));
                }
                if (i == store.Text.Length || store.Text[i] == '\r')
                {
                    text += i < store.Text.Length || !paragraph.IsEmpty ? "\n  " + paragraph.ToString(SaveOptions.DisableFormatting) : "";
                    paragraph = new XElement("p");
                    continue;
                }
                char c = store.Text[i];
                CharFormat f = store.Formats[i];
                object content = c == '\v' ? new XElement("br") : c == '\t' ? new XElement("tab") : c == '\n' ? new XElement("lf") : (object)c.ToString();
                XElement run = new XElement("r", new XAttribute("font", f.Name), new XAttribute("size", f.Size),
                    f.Bold != 0 ? new XAttribute("b", 1) : null,
                    f.Italic != 0 ? new XAttribute("i", 1) : null,
                    f.Hidden != 0 ? new XAttribute("h", 1) : null);
                XElement last = paragraph.LastNode as XElement;
                if (last != null && last.Name == "r" && XNode.DeepEquals(new XElement("r", last.Attributes()), run))
                {
                    last.Add(content);
                }
                else
                {
                    run.Add(content);
                    paragraph.Add(run);
                }
            }
            return text + "\n</word>";
        }
    }
}
