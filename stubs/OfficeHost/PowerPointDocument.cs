// Stand-in for PowerPoint: reads and prints a presentation of the host runner. The format:
// <powerpoint view="normal|slide|notes|outline|sorter"> (window="none": no presentation open)
// holding <slide> elements of shapes: <textbox>, <autoshape>, <comment>, <placeholder> with <p>
// paragraphs of text, runs <r font="...">, <br/> (line break), <lf/> (a "\n", none right after a break); <picture/>; <table> of <row> of
// <cell>; <group> of shapes. The selection: selected="1" on shapes or else on slides, or
// <start/> and <end/> in one shape's text (a caret when <end/> is left out).
using System;
using System.Collections.Generic;
using System.Linq;
using System.Xml.Linq;
using Microsoft.Office.Core;
using Microsoft.Office.Interop.PowerPoint;
using Microsoft.Office.StandIn;

namespace OfficeHost
{
    public static class PowerPointDocument
    {
        private static readonly Dictionary<string, MsoShapeType> Kinds = new Dictionary<string, MsoShapeType>
        {
            { "textbox", MsoShapeType.msoTextBox }, { "autoshape", MsoShapeType.msoAutoShape }, { "comment", MsoShapeType.msoComment },
            { "placeholder", MsoShapeType.msoPlaceholder }, { "picture", MsoShapeType.msoPicture }, { "table", MsoShapeType.msoTable },
            { "group", MsoShapeType.msoGroup },
        };

        private static readonly Dictionary<string, PpViewType> Views = new Dictionary<string, PpViewType>
        {
            { "normal", PpViewType.ppViewNormal }, { "slide", PpViewType.ppViewSlide }, { "notes", PpViewType.ppViewNotesPage },
            { "outline", PpViewType.ppViewOutline }, { "sorter", PpViewType.ppViewSlideSorter },
        };

        public static Application Load(XElement root, out Func<string> show)
        {
            Application application = new Application();
            List<Slide> slides = new List<Slide>();
            Selection selection = new Selection { ShapeRange = new ShapeRange(), SlideRange = new SlideRange() };
            foreach (XElement element in root.Elements("slide"))
            {
                Slide slide = new Slide();
                slides.Add(slide);
                foreach (XElement child in element.Elements())
                {
                    Shape shape = NewShape(child, selection);
                    slide.Shapes.Add(shape);
                    if ((string)child.Attribute("selected") == "1")
                    {
                        selection.ShapeRange.Add(shape);
                    }
                }
                if ((string)element.Attribute("selected") == "1")
                {
                    selection.SlideRange.Add(slide);
                }
            }
            selection.Type = selection.TextRange != null ? PpSelectionType.ppSelectionText
                : selection.ShapeRange.Count > 0 ? PpSelectionType.ppSelectionShapes
                : selection.SlideRange.Count > 0 ? PpSelectionType.ppSelectionSlides : PpSelectionType.ppSelectionNone;
            if ((string)root.Attribute("window") != "none")
            {
                application.ActiveWindow = new DocumentWindow { ViewType = Views[(string)root.Attribute("view") ?? "normal"], Selection = selection };
            }
            show = () => new XElement("powerpoint", root.Attributes()).ToString().Replace(" />", ">") + string.Concat(slides.Select((slide, i) =>
                "\n  " + new XElement("slide", root.Elements("slide").ElementAt(i).Attributes()).ToString().Replace(" />", ">")
                + string.Concat(slide.Shapes.Select(shape => "\n    " + Save(shape).ToString(SaveOptions.DisableFormatting))) + "\n  </slide>")) + "\n</powerpoint>";
            return application;
        }

        private static Shape NewShape(XElement element, Selection selection)
        {
            Shape shape = new Shape(Kinds[element.Name.LocalName]);
            if (shape.Type == MsoShapeType.msoGroup)
            {
                shape.GroupItems.AddRange(element.Elements().Select(child => NewShape(child, selection)));
            }
            else if (shape.Type == MsoShapeType.msoTable)
            {
                List<XElement> rows = element.Elements("row").ToList();
                shape.Table = new Table(rows.Count, rows.Max(r => r.Elements("cell").Count()));
                for (int r = 0; r < rows.Count; r++)
                {
                    int c = 0;
                    foreach (XElement cell in rows[r].Elements("cell"))
                    {
                        AddText(shape.Table.Cell(r + 1, ++c).Shape.TextFrame, cell, selection);
                    }
                }
            }
            else if (shape.TextFrame != null)
            {
                AddText(shape.TextFrame, element, selection);
            }
            return shape;
        }

        private static void AddText(TextFrame frame, XElement element, Selection selection)
        {
            int[] marks = { -1, -1 };
            List<XElement> paragraphs = element.Elements("p").ToList();
            foreach (XElement paragraph in paragraphs.Count > 0 ? paragraphs : new List<XElement> { element })
            {
                if (frame.Store.Text.Length > 0)
                {
                    frame.Store.Append("\r", new CharFormat());
                }
                AddRuns(frame.Store, paragraph, new CharFormat(), marks);
            }
            if (marks[0] >= 0)
            {
                selection.TextRange = frame.TextRange.Characters(marks[0] + 1, (marks[1] < 0 ? marks[0] : marks[1]) - marks[0]);
            }
        }

        private static void AddRuns(TextStore store, XElement element, CharFormat format, int[] marks)
        {
            foreach (XNode node in element.Nodes())
            {
                XElement child = node as XElement;
                string name = child?.Name.LocalName;
                if (child == null)
                {
                    store.Append(((XText)node).Value, format);
                }
                else if (name == "start" || name == "end")
                {
                    marks[name == "start" ? 0 : 1] = store.Text.Length;
                }
                else if (name == "r")
                {
                    CharFormat run = format.Clone();
                    run.Name = (string)child.Attribute("font") ?? run.Name;
                    AddRuns(store, child, run, marks);
                }
                // A line feed right after a paragraph end or line break is part of that break, as PowerPoint reads CR LF.
                else if (name == "br" || store.Text.Length == 0 || "\r\v".IndexOf(store.Text[store.Text.Length - 1]) < 0)
                {
                    store.Append(name == "br" ? "\v" : "\n", format);
                }
            }
        }

        private static XElement Save(Shape shape)
        {
            string kind = Kinds.First(k => k.Value == shape.Type).Key;
            if (shape.Type == MsoShapeType.msoGroup)
            {
                return new XElement(kind, shape.GroupItems.Select(Save));
            }
            if (shape.Type == MsoShapeType.msoTable)
            {
                return new XElement(kind, Enumerable.Range(1, shape.Table.Rows.Count).Select(r => new XElement("row",
                    Enumerable.Range(1, shape.Table.Columns.Count).Select(c => new XElement("cell", Paragraphs(shape.Table.Cell(r, c).Shape.TextFrame.Store))))));
            }
            return new XElement(kind, shape.TextFrame == null ? null : Paragraphs(shape.TextFrame.Store));
        }

        private static IEnumerable<XElement> Paragraphs(TextStore store)
        {
            XElement paragraph = new XElement("p");
            List<XElement> paragraphs = new List<XElement> { paragraph };
            for (int i = 0; i < store.Text.Length; i++)
            {
                char c = store.Text[i];
                string font = store.Formats[i].Name;
                if (c == '\r')
                {
                    paragraphs.Add(paragraph = new XElement("p"));
                    continue;
                }
                object content = c == '\v' ? new XElement("br") : c == '\n' ? new XElement("lf") : (object)c.ToString();
                XElement last = paragraph.LastNode as XElement;
                if (font == "")
                {
                    paragraph.Add(content);
                }
                else if (last != null && last.Name == "r" && (string)last.Attribute("font") == font)
                {
                    last.Add(content);
                }
                else
                {
                    paragraph.Add(new XElement("r", new XAttribute("font", font), content));
                }
            }
            return store.Text.Length == 0 ? Enumerable.Empty<XElement>() : paragraphs;
        }
    }
}
