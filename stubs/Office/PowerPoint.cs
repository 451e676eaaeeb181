// Stand-in for the PowerPoint object model (Microsoft.Office.Interop.PowerPoint): slides of
// shapes whose text frames hold live text, the active window's view and its selection.
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using Microsoft.Office.Core;
using Microsoft.Office.StandIn;

namespace Microsoft.Office.Interop.PowerPoint
{
    public enum PpViewType
    {
        ppViewSlide = 1,
        ppViewNotesPage = 3,
        ppViewOutline = 6,
        ppViewSlideSorter = 7,
        ppViewNormal = 9
    }

    public enum PpSelectionType
    {
        ppSelectionNone = 0,
        ppSelectionSlides = 1,
        ppSelectionShapes = 2,
        ppSelectionText = 3
    }

    public interface Collection : IEnumerable
    {
    }

    public class Application
    {
        public DocumentWindow ActiveWindow { get; set; }

        /// <summary>
        /// Counts the active window only, so Count is at most one, while PowerPoint counts every
        /// open document window.
        /// </summary>
        public DocumentWindows Windows => new DocumentWindows(ActiveWindow == null ? 0 : 1);
    }

    public class DocumentWindows
    {
        internal DocumentWindows(int count)
        {
            Count = count;
        }

        public int Count { get; }
    }

    public class DocumentWindow
    {
        public PpViewType ViewType { get; set; } = PpViewType.ppViewNormal;

        public Selection Selection { get; set; } = new Selection();
    }

    public class Selection
    {
        public PpSelectionType Type { get; set; }

        public TextRange TextRange { get; set; }

        public ShapeRange ShapeRange { get; set; }

        public SlideRange SlideRange { get; set; }
    }

    public class Slide
    {
        public Shapes Shapes { get; } = new Shapes();
    }

    public class Shapes : List<Shape>
    {
        public new Shape this[int index] => base[index - 1];
    }

    public class ShapeRange : List<Shape>
    {
        public new Shape this[int index] => base[index - 1];
    }

    public class GroupShapes : List<Shape>
    {
        public new Shape this[int index] => base[index - 1];

        public ShapeRange Range(int Index)
        {
            return new ShapeRange { this[Index] };
        }
    }

    public class SlideRange : List<Slide>
    {
        public new Slide this[int index] => base[index - 1];

        public Shapes Shapes => this[1].Shapes;
    }

    public class Shape
    {
        public Shape(MsoShapeType type)
        {
            Type = type;
            // Pictures, groups and tables get no text frame, so their TextFrame is null here,
            // where PowerPoint raises an error on reading it.
            if (type != MsoShapeType.msoPicture && type != MsoShapeType.msoGroup && type != MsoShapeType.msoTable)
            {
                TextFrame = new TextFrame();
            }
        }

        public MsoShapeType Type { get; }

        public MsoTriState HasTextFrame => TextFrame == null ? MsoTriState.msoFalse : MsoTriState.msoTrue;

        public TextFrame TextFrame { get; }

        /// <summary>
        /// Table is null for a shape that holds no table, and GroupItems below is an empty list for
        /// a shape that is no group, where PowerPoint raises an error in both cases.
        /// </summary>
        public Table Table { get; set; }

        public GroupShapes GroupItems { get; } = new GroupShapes();
    }

    public class Table
    {
        private readonly Cell[,] fCells;

        public Table(int rows, int columns)
        {
            fCells = new Cell[rows, columns];
            for (int r = 0; r < rows; r++)
            {
                for (int c = 0; c < columns; c++)
                {
                    fCells[r, c] = new Cell();
                }
            }
        }

        public Rows Rows => new Rows { Count = fCells.GetLength(0) };

        public Columns Columns => new Columns { Count = fCells.GetLength(1) };

        public Cell Cell(int Row, int Column)
        {
            return fCells[Row - 1, Column - 1];
        }
    }

    public class Rows
    {
        public int Count { get; internal set; }
    }

    public class Columns
    {
        public int Count { get; internal set; }
    }

    public class Cell
    {
        public Shape Shape { get; } = new Shape(MsoShapeType.msoAutoShape);
    }

    public class TextFrame
    {
        public readonly TextStore Store = new TextStore();

        public MsoTriState HasText => Store.Text.Length > 0 ? MsoTriState.msoTrue : MsoTriState.msoFalse;

        public TextRange TextRange => new TextFrameRange(this, 0, Store.Text.Length);
    }

    public class Font
    {
        private readonly TextFrameRange fRange;

        internal Font(TextFrameRange range)
        {
            fRange = range;
        }

        // "" where the range mixes fonts.
        public string Name
        {
            get
            {
                List<string> names = fRange.Formats().Select(f => f.Name).Distinct().ToList();
                return names.Count == 1 ? names[0] : "";
            }
            set => fRange.Formats().ToList().ForEach(f => f.Name = value);
        }
    }

    // A range of a text frame's live text; it follows the frame's edits.
    internal class TextFrameRange : TextRange
    {
        private readonly TextFrame fFrame;
        private readonly Span fSpan;

        internal TextFrameRange(TextFrame frame, int start, int end)
        {
            fFrame = frame;
            fSpan = frame.Store.Track(start, end);
        }

        internal IEnumerable<CharFormat> Formats()
        {
            return fFrame.Store.FormatsOf(fSpan);
        }

        public object Parent => fFrame;

        public int Length => fSpan.End - fSpan.Start;

        public string Text
        {
            get => fFrame.Store.Slice(fSpan);
            set => fFrame.Store.Replace(fSpan.Start, fSpan.End, value, Formats().DefaultIfEmpty(new CharFormat()).First());
        }

        public Font Font => new Font(this);

        // Start is 1-based; -1 stands for an omitted argument.
        public TextRange Characters(int Start = -1, int Length = -1)
        {
            int start = fSpan.Start + (Start == -1 ? 0 : Start - 1);
            return new TextFrameRange(fFrame, start, start + (Length == -1 ? 1 : Length));
        }

        // Searches from After characters in; returns the range of the replacement, or null.
        public TextRange Replace(string FindWhat, string ReplaceWhat, int After = 0, MsoTriState MatchCase = MsoTriState.msoFalse, MsoTriState WholeWords = MsoTriState.msoFalse)
        {
            // WholeWords is ignored, so a match inside a longer word is replaced too, unlike
            // PowerPoint, which skips such matches when WholeWords is true.
            int found = Text.IndexOf(FindWhat, After, MatchCase == MsoTriState.msoTrue ? System.StringComparison.Ordinal : System.StringComparison.OrdinalIgnoreCase);
            if (found < 0)
            {
                return null;
            }
            int start = fSpan.Start + found;
            CharFormat format = fFrame.Store.Formats.Skip(start).DefaultIfEmpty(new CharFormat()).First();
            fFrame.Store.Replace(start, start + FindWhat.Length, ReplaceWhat, format);
            return new TextFrameRange(fFrame, start, start + ReplaceWhat.Length);
        }

        public IEnumerator GetEnumerator()
        {
            return Enumerable.Range(1, Length).Select(i => Characters(i, 1)).GetEnumerator();
        }
    }
}
