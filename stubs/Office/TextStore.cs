// Stand-in for the Office hosts: the text of a Word document or of a PowerPoint text frame,
// one format per character, and the live spans (ranges) that follow its edits.
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;

namespace Microsoft.Office.StandIn
{
    public class CharFormat
    {
        public int Bold;
        public int Italic;
        public int Hidden;
        public string Name = "";
        public float Size = 10;

        public CharFormat Clone()
        {
            return (CharFormat)MemberwiseClone();
        }
    }

    public class Span
    {
        public int Start;
        public int End;
    }

    public class TextStore
    {
        public readonly StringBuilder Text = new StringBuilder();
        public readonly List<CharFormat> Formats = new List<CharFormat>();
        private readonly List<WeakReference<Span>> fSpans = new List<WeakReference<Span>>();

        public Span Track(int start, int end)
        {
            Span span = new Span { Start = start, End = end };
            fSpans.Add(new WeakReference<Span>(span));
            return span;
        }

        public void Append(string text, CharFormat format)
        {
            Replace(Text.Length, Text.Length, text, format);
        }

        // Replaces [start, end) with text in the given format; a position after the edited span
        // moves by the change in length, one inside it stays inside the new text.
        public void Replace(int start, int end, string text, CharFormat format)
        {
            Text.Remove(start, end - start).Insert(start, text);
            Formats.RemoveRange(start, end - start);
            Formats.InsertRange(start, text.Select(c => format.Clone()));
            int delta = text.Length - (end - start);
            fSpans.RemoveAll(w => !w.TryGetTarget(out Span _));
            foreach (WeakReference<Span> reference in fSpans)
            {
                reference.TryGetTarget(out Span span);
                span.Start = Move(span.Start, start, end, text.Length, delta);
                span.End = Move(span.End, start, end, text.Length, delta);
            }
        }

        private static int Move(int position, int start, int end, int length, int delta)
        {
            if (position >= end && position > start)
            {
                return position + delta;
            }
            return position > start ? Math.Min(position, start + length) : position;
        }

        public string Slice(Span span)
        {
            return Text.ToString(span.Start, span.End - span.Start);
        }

        // The formats of a span, or of the character before it when it is empty.
        public IEnumerable<CharFormat> FormatsOf(Span span)
        {
            if (span.Start == span.End)
            {
                return Formats.Skip(Math.Max(span.Start - 1, 0)).Take(1);
            }
            return Formats.Skip(span.Start).Take(span.End - span.Start);
        }
    }
}
