// Stand-in for the Word object model (Microsoft.Office.Interop.Word): a document is a run of
// characters, each carrying its font, with a selection and live ranges that follow edits.
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using Microsoft.Office.StandIn;

namespace Microsoft.Office.Interop.Word
{
    public enum WdCollapseDirection
    {
        wdCollapseEnd = 0,
        wdCollapseStart = 1
    }

    public enum WdUnits
    {
        wdCharacter = 1
    }

    public enum WdSelectionType
    {
        wdSelectionIP = 1,
        wdSelectionNormal = 2
    }

    public enum WdProtectionType
    {
        wdNoProtection = -1,
        wdAllowOnlyRevisions = 0,
        wdAllowOnlyComments = 1,
        wdAllowOnlyFormFields = 2,
        wdAllowOnlyReading = 3
    }

    public class Application
    {
        public Document ActiveDocument { get; set; }

        public Selection Selection => ActiveDocument?.Selection;
    }

    public class Document
    {
        public readonly TextStore Store = new TextStore();

        public Document()
        {
            // Each document makes its own Application here, while in Word every open document
            // shares one Application.
            Application = new Application { ActiveDocument = this };
            Selection = new Selection(this, 0, 0);
        }

        public Application Application { get; }

        public Selection Selection { get; }

        public WdProtectionType ProtectionType { get; set; } = WdProtectionType.wdNoProtection;

        public Words Words => new Words(this);
    }

    public class Range
    {
        internal readonly Document fDocument;
        internal readonly Span fSpan;

        public Range(Document document, int start, int end)
        {
            fDocument = document;
            fSpan = document.Store.Track(start, end);
        }

        public int Start
        {
            get => fSpan.Start;
            set => fSpan.Start = value;
        }

        public int End
        {
            get => fSpan.End;
            set => fSpan.End = value;
        }

        public string Text => fDocument.Store.Slice(fSpan);

        public virtual Font Font => new Font(this);

        public Characters Characters => new Characters(fDocument, Start, End);

        public void Select()
        {
            Selection selection = fDocument.Selection;
            selection.Start = Start;
            selection.End = End;
            selection.fFormat = fDocument.Store.FormatsOf(fSpan).DefaultIfEmpty(new CharFormat()).First().Clone();
        }

        public int MoveStart(WdUnits Unit = WdUnits.wdCharacter, int Count = 1)
        {
            // Start moves by the full Count with no limit and Count comes back unchanged, while
            // Word stops at the document's ends and returns the units actually moved.
            Start += Count;
            return Count;
        }

        public void Collapse(WdCollapseDirection Direction = WdCollapseDirection.wdCollapseStart)
        {
            if (Direction == WdCollapseDirection.wdCollapseStart)
            {
                End = Start;
            }
            else
            {
                Start = End;
            }
        }
    }

    public class Selection : Range
    {
        // The font that typed text takes.
        internal CharFormat fFormat = new CharFormat();

        public Selection(Document document, int start, int end) : base(document, start, end)
        {
        }

        public WdSelectionType Type => Start == End ? WdSelectionType.wdSelectionIP : WdSelectionType.wdSelectionNormal;

        public Range Range => new Range(fDocument, Start, End);

        public override Font Font => new Font(this, fFormat);

        public void TypeText(string Text)
        {
            int start = Start;
            // Typed text always replaces a non-empty selection here, while Word does so only when
            // its option to let typing replace the selection is on.
            fDocument.Store.Replace(start, End, Text, fFormat);
            Start = End = start + Text.Length;
        }
    }

    public class Characters : IEnumerable
    {
        private readonly Document fDocument;
        private readonly int fStart;
        private readonly int fEnd;

        internal Characters(Document document, int start, int end)
        {
            fDocument = document;
            fStart = start;
            fEnd = end;
        }

        public int Count => fEnd - fStart;

        public Range this[int index] => new Range(fDocument, fStart + index - 1, fStart + index);

        public IEnumerator GetEnumerator()
        {
            return Enumerable.Range(1, Count).Select(i => this[i]).GetEnumerator();
        }
    }

    // Word's words: a word with its trailing spaces, each punctuation or paragraph mark on its own.
    public class Words
    {
        private readonly Document fDocument;
        private readonly List<int> fStarts = new List<int>();

        internal Words(Document document)
        {
            fDocument = document;
            string text = document.Store.Text.ToString();
            for (int i = 0; i < text.Length; i++)
            {
                bool word = char.IsLetterOrDigit(text[i]);
                if (i == 0 || !(word && char.IsLetterOrDigit(text[i - 1]) || text[i] == ' ' && text[i - 1] != '\r' && text[i - 1] != '\v'))
                {
                    fStarts.Add(i);
                }
            }
            fStarts.Add(text.Length);
        }

        public int Count => fStarts.Count - 1;

        public Range this[int index] => new Range(fDocument, fStarts[index - 1], fStarts[index]);
    }

    public class Font
    {
        private readonly Range fRange;
        private readonly CharFormat fTyping;

        internal Font(Range range, CharFormat typing = null)
        {
            fRange = range;
            fTyping = typing;
        }

        private List<CharFormat> Formats()
        {
            return fTyping != null && fRange.Start == fRange.End ? new List<CharFormat> { fTyping } : fRange.fDocument.Store.FormatsOf(fRange.fSpan).ToList();
        }

        private void Set(System.Action<CharFormat> set)
        {
            Formats().ForEach(set);
            if (fTyping != null)
            {
                set(fTyping);
            }
        }

        public int Bold
        {
            // Gives the first character's value where the range mixes bold and plain text, and 0
            // when there is no character, while Word gives wdUndefined (9999999) for a mix;
            // Italic, Hidden and Size below do the same.
            get => Formats().Select(f => f.Bold).FirstOrDefault();
            set => Set(f => f.Bold = value);
        }

        public int Italic
        {
            get => Formats().Select(f => f.Italic).FirstOrDefault();
            set => Set(f => f.Italic = value);
        }

        public int Hidden
        {
            get => Formats().Select(f => f.Hidden).FirstOrDefault();
            set => Set(f => f.Hidden = value);
        }

        // "" where the range mixes fonts, as Word gives it.
        public string Name
        {
            get
            {
                List<string> names = Formats().Select(f => f.Name).Distinct().ToList();
                return names.Count == 1 ? names[0] : "";
            }
            set => Set(f => f.Name = value);
        }

        public float Size
        {
            get => Formats().Select(f => f.Size).FirstOrDefault();
            set => Set(f => f.Size = value);
        }
    }
}
