// Stand-in for the Excel object model (Microsoft.Office.Interop.Excel): a sheet is a set of
// cells with values, read from a CSV file; ranges are rectangles of it.
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Runtime.InteropServices;
using System.Text.RegularExpressions;

namespace Microsoft.Office.Interop.Excel
{
    public enum XlCellType
    {
        xlCellTypeLastCell = 11
    }

    public enum XlReferenceStyle
    {
        xlR1C1 = -4150,
        xlA1 = 1
    }

    public class Application
    {
        public Workbooks Workbooks { get; } = new Workbooks();

        public WorksheetFunction WorksheetFunction { get; } = new WorksheetFunction();
    }

    public class Workbooks
    {
        public Workbook Open(string Filename)
        {
            Worksheet sheet = new Worksheet();
            string[] lines = File.ReadAllLines(Filename);
            for (int row = 0; row < lines.Length; row++)
            {
                string[] values = lines[row].Split(',');
                for (int column = 0; column < values.Length; column++)
                {
                    if (values[column].Length > 0)
                    {
                        sheet.Cells[Tuple.Create(row + 1, column + 1)] = values[column];
                    }
                }
            }
            return new Workbook { ActiveSheet = sheet };
        }
    }

    public class Workbook
    {
        public Worksheet ActiveSheet { get; internal set; }
    }

    public class Worksheet
    {
        internal const int LastRow = 1048576;
        internal const int LastColumn = 16384;
        internal readonly Dictionary<Tuple<int, int>, object> Cells = new Dictionary<Tuple<int, int>, object>();

        // An A1 address: cells ("B3"), blocks ("B3:E10"), whole rows ("2:4"), whole columns
        // ("B:C"), several areas separated by commas.
        public Range Range(string Cell1)
        {
            return new Range(this, Cell1.Split(',').Select(ParseArea).ToList());
        }

        private static int[] ParseArea(string address)
        {
            int[][] ends = address.Split(':').Select(ParseCell).ToArray();
            int[] first = ends[0], last = ends[ends.Length - 1];
            // One end is a cell; two ends are both cells, both rows or both columns. Else Excel refuses it.
            if (ends.Length > 2 || ends.Contains(null) || ends.Length == 1 && (first[0] == 0 || first[1] == 0)
                || (first[0] == 0) != (last[0] == 0) || (first[1] == 0) != (last[1] == 0))
            {
                throw new COMException("The address \"" + address + "\" is not valid.", unchecked((int)0x800A03EC));
            }
            return new[] { first[0] == 0 ? 1 : first[0], first[1] == 0 ? 1 : first[1], last[0] == 0 ? LastRow : last[0], last[1] == 0 ? LastColumn : last[1] };
        }

        // Row and column of a cell, row or column; 0 for the part left out, null when malformed.
        private static int[] ParseCell(string cell)
        {
            Match match = Regex.Match(cell.Replace("$", ""), "^([A-Za-z]{0,3})([0-9]{0,7})$");
            int column = match.Groups[1].Value.ToUpperInvariant().Aggregate(0, (n, c) => n * 26 + c - 'A' + 1);
            int row = match.Groups[2].Value.Length > 0 ? int.Parse(match.Groups[2].Value) : -1;
            bool valid = match.Success && row != 0 && row <= LastRow && column <= LastColumn && (row > 0 || column > 0);
            return valid ? new[] { Math.Max(row, 0), column } : null;
        }

        public Range UsedRange
        {
            get
            {
                if (Cells.Count == 0)
                {
                    return new Range(this, new List<int[]> { new[] { 1, 1, 1, 1 } });
                }
                return new Range(this, new List<int[]> { new[] { Cells.Keys.Min(k => k.Item1), Cells.Keys.Min(k => k.Item2), Cells.Keys.Max(k => k.Item1), Cells.Keys.Max(k => k.Item2) } });
            }
        }
    }

    public class WorksheetFunction
    {
        // The number of cells of the range that hold a value.
        public double CountA(object Arg1)
        {
            Range range = (Range)Arg1;
            return range.fSheet.Cells.Keys.Count(k => range.fAreas.Any(a => k.Item1 >= a[0] && k.Item2 >= a[1] && k.Item1 <= a[2] && k.Item2 <= a[3]));
        }
    }

    public class Areas
    {
        internal Areas(int count)
        {
            Count = count;
        }

        public int Count { get; }
    }

    public class Range
    {
        internal readonly Worksheet fSheet;
        // Each area: first row, first column, last row, last column.
        internal readonly List<int[]> fAreas;

        internal Range(Worksheet sheet, List<int[]> areas)
        {
            fSheet = sheet;
            fAreas = areas;
        }

        public Areas Areas => new Areas(fAreas.Count);

        public int Row => fAreas[0][0];

        public int Column => fAreas[0][1];

        public object Value => fSheet.Cells.TryGetValue(Tuple.Create(Row, Column), out object value) ? value : null;

        // The cell at row and column counted from the range's top-left cell.
        public Range this[object RowIndex, object ColumnIndex]
        {
            get
            {
                int row = Row + Convert.ToInt32(RowIndex) - 1, column = Column + Convert.ToInt32(ColumnIndex) - 1;
                return new Range(fSheet, new List<int[]> { new[] { row, column, row, column } });
            }
        }

        // The sheet's last used cell: its last used row and last used column.
        public Range SpecialCells(XlCellType Type, object Value = null)
        {
            int[] used = fSheet.UsedRange.fAreas[0];
            return new Range(fSheet, new List<int[]> { new[] { used[2], used[3], used[2], used[3] } });
        }

        // R1C1 text as Excel gives it: "R3C2", "R3C2:R10C5", whole rows "R2:R4", whole columns "C2:C3".
        public string Address(object RowAbsolute = null, object ColumnAbsolute = null, XlReferenceStyle ReferenceStyle = XlReferenceStyle.xlA1)
        {
            return string.Join(",", fAreas.Select(a =>
            {
                string first, last;
                if (a[1] == 1 && a[3] == Worksheet.LastColumn)
                {
                    first = "R" + a[0];
                    last = "R" + a[2];
                }
                else if (a[0] == 1 && a[2] == Worksheet.LastRow)
                {
                    first = "C" + a[1];
                    last = "C" + a[3];
                }
                else
                {
                    first = "R" + a[0] + "C" + a[1];
                    last = "R" + a[2] + "C" + a[3];
                }
                return first == last ? first : first + ":" + last;
            }));
        }
    }
}
