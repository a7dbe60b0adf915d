// Stand-in for the ComponentOne-style reporting library (C1), which cannot be had here.
// It holds only the members the project calls, as a plain document model that keeps
// what code puts into it so a run can read it back. Nothing is laid out or rendered.
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Drawing;
using System.Drawing.Printing;
using System.Globalization;
using System.IO;
using System.Text;

namespace C1.C1Preview
{
    public enum UnitTypeEnum
    {
        Point,
        Inch,
        Mm,
        Cm,
        Twips
    }

    public enum SplitBehaviorEnum
    {
        SplitIfNeeded,
        SplitIfLarge
    }

    public enum TableSizingModeEnum
    {
        DefinedByContent
    }

    public enum AlignHorzEnum
    {
        Left,
        Center,
        Right,
        Justify
    }

    public enum AlignVertEnum
    {
        Top,
        Center,
        Bottom
    }

    public enum BreakEnum
    {
        None,
        Page
    }

    /// <summary>A length written as text, such as "2pt" or "25mm".</summary>
    public class Unit
    {
        private readonly string mText;
        private readonly double mValue;
        private readonly UnitTypeEnum mUnits;

        public Unit(string text)
        {
            mText = text;
            string t = text.Trim();
            int i = 0;
            while (i < t.Length && (char.IsDigit(t[i]) || t[i] == '.' || t[i] == '-' || t[i] == '+'))
                i++;
            mValue = double.Parse(t.Substring(0, i), CultureInfo.InvariantCulture);
            mUnits = ParseUnits(t.Substring(i).Trim().ToLowerInvariant(), text);
        }

        public Unit(double value, UnitTypeEnum units)
        {
            mValue = value;
            mUnits = units;
            mText = value.ToString(CultureInfo.InvariantCulture) + units.ToString().ToLowerInvariant();
        }

        public static implicit operator Unit(string s)
        {
            return new Unit(s);
        }

        /// <summary>The length expressed in the given unit.</summary>
        public double ConvertUnit(UnitTypeEnum unitType)
        {
            return mValue * PointsPer(mUnits) / PointsPer(unitType);
        }

        public override string ToString()
        {
            return mText;
        }

        private static UnitTypeEnum ParseUnits(string suffix, string text)
        {
            switch (suffix)
            {
                case "pt": return UnitTypeEnum.Point;
                case "mm": return UnitTypeEnum.Mm;
                default: throw new FormatException("Unknown unit in \"" + text + "\".");
            }
        }

        // 1in = 2.54cm = 25.4mm = 72pt = 1440 twips.
        private static double PointsPer(UnitTypeEnum unitType)
        {
            switch (unitType)
            {
                case UnitTypeEnum.Point: return 1.0;
                case UnitTypeEnum.Inch: return 72.0;
                case UnitTypeEnum.Mm: return 72.0 / 25.4;
                case UnitTypeEnum.Cm: return 72.0 / 2.54;
                case UnitTypeEnum.Twips: return 72.0 / 1440.0;
                default: throw new ArgumentOutOfRangeException(nameof(unitType));
            }
        }
    }

    public class Offsets
    {
        public Unit Left { get; set; } = "0pt";
        public Unit Right { get; set; } = "0pt";
    }

    /// <summary>A line: its width and colour.</summary>
    public class LineDef
    {
        public LineDef(Unit width, Color color)
        {
            Width = width;
            Color = color;
        }

        public Unit Width { get; }
        public Color Color { get; }
    }

    public class Borders
    {
        public LineDef Top { get; set; }
    }

    public class Style
    {
        private StyleCollection mChildren;
        private Offsets mPadding;
        private Borders mBorders;

        public StyleCollection Children
        {
            get
            {
                if (mChildren == null) mChildren = new StyleCollection(this);
                return mChildren;
            }
        }

        public Style Parent { get; set; }
        public Style AmbientParent { get; set; }
        // A value not set on this style is taken from its parent.
        private AlignHorzEnum? mTextAlignHorz;
        private AlignVertEnum? mTextAlignVert;
        private double? mTextAngle;
        private bool? mWordWrap;
        private Color? mBackColor;
        private Font mFont;
        private Color? mTextColor;

        public AlignHorzEnum TextAlignHorz { get { return mTextAlignHorz ?? (Parent == null ? AlignHorzEnum.Left : Parent.TextAlignHorz); } set { mTextAlignHorz = value; } }
        public AlignVertEnum TextAlignVert { get { return mTextAlignVert ?? (Parent == null ? AlignVertEnum.Top : Parent.TextAlignVert); } set { mTextAlignVert = value; } }
        public double TextAngle { get { return mTextAngle ?? (Parent == null ? 0 : Parent.TextAngle); } set { mTextAngle = value; } }
        public bool WordWrap { get { return mWordWrap ?? (Parent == null || Parent.WordWrap); } set { mWordWrap = value; } }
        public Color BackColor { get { return mBackColor ?? (Parent == null ? Color.Empty : Parent.BackColor); } set { mBackColor = value; } }
        public Font Font { get { return mFont ?? (Parent == null ? null : Parent.Font); } set { mFont = value; } }
        public Color TextColor { get { return mTextColor ?? (Parent == null ? Color.Black : Parent.TextColor); } set { mTextColor = value; } }

        public Offsets Padding
        {
            get
            {
                if (mPadding == null) mPadding = new Offsets();
                return mPadding;
            }
        }

        public Borders Borders
        {
            get
            {
                if (mBorders == null) mBorders = new Borders();
                return mBorders;
            }
        }
    }

    public class StyleCollection
    {
        private readonly Style mOwner;

        internal StyleCollection(Style owner)
        {
            mOwner = owner;
        }

        /// <summary>Creates a child style of the owning style.</summary>
        public Style Add()
        {
            Style s = new Style();
            s.Parent = mOwner;
            return s;
        }
    }

    public class RenderObject
    {
        private Style mStyle;

        public Style Style
        {
            get
            {
                if (mStyle == null) mStyle = new Style();
                return mStyle;
            }
        }

        public BreakEnum BreakBefore { get; set; }
        public SplitBehaviorEnum SplitVertBehavior { get; set; } = SplitBehaviorEnum.SplitIfNeeded;
    }

    public class RenderObjectCollection : Collection<RenderObject>
    {
    }

    public class RenderText : RenderObject
    {
        public RenderText(string text)
        {
            Text = text;
        }

        /// <summary>The object's own style takes <paramref name="style"/> as its parent, so it can
        /// still be changed without changing the shared style.</summary>
        public RenderText(string text, Style style)
        {
            Text = text;
            Style.Parent = style;
        }

        public string Text { get; }
    }

    /// <summary>A piece of a paragraph with its own style.</summary>
    public class ParagraphObject
    {
        public Style Style { get; protected set; }
    }

    public class ParagraphText : ParagraphObject
    {
        public ParagraphText(string text, Style style)
        {
            Text = text;
            Style = style;
        }

        public string Text { get; }
    }

    public class ParagraphObjectCollection : Collection<ParagraphObject>
    {
    }

    /// <summary>Text made of pieces, each with its own style; saved as one line.</summary>
    public class RenderParagraph : RenderObject
    {
        public ParagraphObjectCollection Content { get; } = new ParagraphObjectCollection();
    }

    public class RenderArea : RenderObject
    {
        public RenderObjectCollection Children { get; } = new RenderObjectCollection();
    }

    public class RenderToc : RenderObject
    {
    }

    public class C1Anchor
    {
    }

    public class IndexEntry
    {
    }

    public class RenderTable : RenderObject
    {
        public RenderTable()
        {
            Cells = new TableCellCollection(this);
            Rows = new TableRowCollection(this);
            Cols = new TableColCollection();
            RowGroups = new TableVectorGroupCollection();
        }

        public TableCellCollection Cells { get; }
        public TableRowCollection Rows { get; }
        public TableColCollection Cols { get; }
        public TableVectorGroupCollection RowGroups { get; }
        public TableSizingModeEnum RowSizingMode { get; set; }
    }

    public class TableCell
    {
        private Style mStyle;
        private Style mCellStyle;

        public RenderObject RenderObject { get; set; }

        public Style Style
        {
            get
            {
                if (mStyle == null) mStyle = new Style();
                return mStyle;
            }
        }

        public Style CellStyle
        {
            get
            {
                if (mCellStyle == null) mCellStyle = new Style();
                return mCellStyle;
            }
        }

        public int SpanCols { get; set; } = 1;
    }

    /// <summary>Cells by (row, column); a cell is created when first asked for, and the table's
    /// row and column counts grow to cover it.</summary>
    public class TableCellCollection
    {
        private readonly RenderTable mTable;
        private Dictionary<(int, int), TableCell> mCells = new Dictionary<(int, int), TableCell>();

        internal TableCellCollection(RenderTable table)
        {
            mTable = table;
        }

        public TableCell this[int row, int col]
        {
            get
            {
                TableCell cell;
                if (!mCells.TryGetValue((row, col), out cell))
                {
                    cell = new TableCell();
                    cell.Style.Parent = mTable.Cols[col].Style;
                    mCells[(row, col)] = cell;
                }
                mTable.Rows.Cover(row);
                mTable.Cols.Cover(col);
                return cell;
            }
        }

        /// <summary>Tells whether a cell exists, without creating it.</summary>
        internal TableCell Find(int row, int col)
        {
            TableCell cell;
            mCells.TryGetValue((row, col), out cell);
            return cell;
        }

        internal void ShiftRows(int index, int count)
        {
            var moved = new Dictionary<(int, int), TableCell>();
            foreach (var pair in mCells)
            {
                int row = pair.Key.Item1;
                if (row >= index) row += count;
                moved[(row, pair.Key.Item2)] = pair.Value;
            }
            mCells = moved;
        }
    }

    public class TableRow
    {
        public SplitBehaviorEnum SplitBehavior { get; set; }
    }

    public class TableRowCollection
    {
        private readonly RenderTable mTable;
        private Dictionary<int, TableRow> mRows = new Dictionary<int, TableRow>();
        private int mCount;

        internal TableRowCollection(RenderTable table)
        {
            mTable = table;
        }

        public TableRow this[int index]
        {
            get
            {
                TableRow row;
                if (!mRows.TryGetValue(index, out row))
                {
                    row = new TableRow();
                    mRows[index] = row;
                }
                Cover(index);
                return row;
            }
        }

        public int Count { get { return mCount; } }

        /// <summary>Inserts <paramref name="count"/> empty rows at <paramref name="index"/>; rows and
        /// cells at or after it move down.</summary>
        public void Insert(int index, int count)
        {
            var moved = new Dictionary<int, TableRow>();
            foreach (var pair in mRows)
                moved[pair.Key >= index ? pair.Key + count : pair.Key] = pair.Value;
            mRows = moved;
            mTable.Cells.ShiftRows(index, count);
            mCount = Math.Max(mCount, index) + count;
        }

        internal void Cover(int index)
        {
            if (index + 1 > mCount) mCount = index + 1;
        }
    }

    public class TableCol
    {
        private Style mStyle;

        public Style Style
        {
            get
            {
                if (mStyle == null) mStyle = new Style();
                return mStyle;
            }
        }

        public Unit Width { get; set; }
    }

    public class TableColCollection
    {
        private readonly Dictionary<int, TableCol> mCols = new Dictionary<int, TableCol>();
        private int mCount;

        public TableCol this[int index]
        {
            get
            {
                TableCol col;
                if (!mCols.TryGetValue(index, out col))
                {
                    col = new TableCol();
                    mCols[index] = col;
                }
                Cover(index);
                return col;
            }
        }

        public int Count { get { return mCount; } }

        internal void Cover(int index)
        {
            if (index + 1 > mCount) mCount = index + 1;
        }
    }

    public class TableVectorGroup
    {
        private Style mStyle;

        public Style Style
        {
            get
            {
                if (mStyle == null) mStyle = new Style();
                return mStyle;
            }
        }
    }

    /// <summary>Groups by (first index, count); the same pair always gives the same group.</summary>
    public class TableVectorGroupCollection
    {
        private readonly Dictionary<(int, int), TableVectorGroup> mGroups = new Dictionary<(int, int), TableVectorGroup>();

        public TableVectorGroup this[int index, int count]
        {
            get
            {
                TableVectorGroup group;
                if (!mGroups.TryGetValue((index, count), out group))
                {
                    group = new TableVectorGroup();
                    mGroups[(index, count)] = group;
                }
                return group;
            }
        }
    }

    public class C1PageSettings
    {
        // A4 portrait in millimetres. Landscape does not swap the width.
        public Unit Width { get; } = "210mm";
        public Unit LeftMargin { get; set; } = "25mm";
        public Unit RightMargin { get; set; } = "25mm";
        public Unit TopMargin { get; set; } = "25mm";
        public Unit BottomMargin { get; set; } = "25mm";
        public bool Landscape { get; set; }
        public System.Drawing.Printing.PaperKind PaperKind { get; set; } = System.Drawing.Printing.PaperKind.A4;
    }

    public class PageLayout
    {
        public C1PageSettings PageSettings { get; } = new C1PageSettings();
        public RenderObject PageHeader { get; set; }
        public RenderObject PageFooter { get; set; }
    }

    /// <summary>The document's body: the render objects of the document, in order.</summary>
    public class DocumentBody
    {
        public RenderObjectCollection Children { get; } = new RenderObjectCollection();
    }

    public enum PageScalingEnum
    {
        ActualSize,
        FitToPrintableArea
    }

    public class C1PrintOptions
    {
        public PageScalingEnum PageScaling { get; set; }
    }

    /// <summary>Prints a document with its print options on a printer's settings. Nothing is printed
    /// here: Print keeps the settings and hands itself to the document's LastPrint.</summary>
    public class C1PrintManager
    {
        public C1PrintDocument Document { get; set; }
        public C1PrintOptions PrintOptions { get; } = new C1PrintOptions();

        /// <summary>Stand-in only: the printer settings Print was given.</summary>
        public PrinterSettings PrinterSettings { get; private set; }

        public void Print(PrinterSettings printerSettings)
        {
            PrinterSettings = printerSettings;
            Document.LastPrint = this;
        }
    }

    public class C1PrintDocument
    {
        public Style Style { get; } = new Style();
        public PageLayout PageLayout { get; } = new PageLayout();
        public DocumentBody Body { get; } = new DocumentBody();

        /// <summary>Stand-in only: the print manager that last printed the document.</summary>
        public C1PrintManager LastPrint { get; internal set; }

        /// <summary>Writes the document's plain text: each RenderText's text on a line, each
        /// paragraph's pieces on one line, and each table row by row with cells separated by tabs.</summary>
        public void Save(string fileName)
        {
            var sb = new StringBuilder();
            foreach (RenderObject ro in Body.Children)
                WriteText(sb, ro);
            File.WriteAllText(fileName, sb.ToString());
        }

        private static void WriteText(StringBuilder sb, RenderObject ro)
        {
            if (ro is RenderText)
            {
                sb.AppendLine(((RenderText)ro).Text);
            }
            else if (ro is RenderParagraph)
            {
                foreach (ParagraphObject po in ((RenderParagraph)ro).Content)
                    sb.Append(((ParagraphText)po).Text);
                sb.AppendLine();
            }
            else if (ro is RenderTable)
            {
                var table = (RenderTable)ro;
                for (int r = 0; r < table.Rows.Count; r++)
                {
                    var cells = new List<string>();
                    for (int c = 0; c < table.Cols.Count; c++)
                    {
                        TableCell cell = table.Cells.Find(r, c);
                        var rt = cell == null ? null : cell.RenderObject as RenderText;
                        cells.Add(rt == null ? "" : rt.Text);
                    }
                    sb.AppendLine(string.Join("\t", cells));
                }
            }
            else if (ro is RenderArea)
            {
                foreach (RenderObject child in ((RenderArea)ro).Children)
                    WriteText(sb, child);
            }
        }
    }
}
