// Stand-in for the XPTable grid control, its selection and layout members: the focused cell, cell selections, row tags,
// column flags, cell padding and the progress-bar cell renderer the 24-7 Manager's tables use.
using System;
using System.Drawing;
using System.Windows.Forms;
using XPTable.Events;

namespace XPTable.Models
{
    public enum SelectionStyle { ListView, Grid }

    public enum ImageSizeMode { Normal, Stretched, ScaledToFit }

    /// <summary>A cell's place: row and column index (-1 when none).</summary>
    public struct CellPos
    {
        public CellPos(int row, int column) : this() { Row = row; Column = column; }
        public int Row { get; set; }
        public int Column { get; set; }
    }

    public struct CellPadding
    {
        public CellPadding(int left, int top, int right, int bottom) : this() { Left = left; Top = top; Right = right; Bottom = bottom; }
        public int Left { get; set; }
        public int Top { get; set; }
        public int Right { get; set; }
        public int Bottom { get; set; }
    }

    public partial class Table
    {
        private CellPos focusedCell = new CellPos(-1, -1);

        public new BorderStyle BorderStyle { get; set; }
        public bool FullRowSelect { get; set; }
        public Font HeaderFont { get; set; }
        public string NoItemsText { get; set; }
        public Color SelectionBackColor { get; set; }
        public Color SelectionForeColor { get; set; }
        public Color UnfocusedSelectionBackColor { get; set; }
        public Color UnfocusedSelectionForeColor { get; set; }
        public SelectionStyle SelectionStyle { get; set; }
        public int ToolTipAutomaticDelay { get; set; }

        /// <summary>The cell last clicked (or selected through the table model).</summary>
        public CellPos FocusedCell
        {
            get { return focusedCell; }
            set { focusedCell = value; Changed(); }
        }

        public int RowCount
        {
            get { return tableModel == null ? 0 : tableModel.Rows.Count; }
        }

        public void InvalidateRow(int row) { Changed(); }

        public void InvalidateRow(Row row) { Changed(); }

        /// <summary>The click's cell becomes the focused cell before MouseDown/MouseClick handlers run.</summary>
        protected override void OnMouseDown(MouseEventArgs e)
        {
            Cell cell = CellAt(e.Location);
            if (cell != null && cell.Row != null && tableModel != null)
            {
                int r = 0;
                foreach (Row row in tableModel.Rows) { if (row == cell.Row) break; r++; }
                FocusedCell = new CellPos(r, cell.Row.Cells.IndexOf(cell));
            }
            base.OnMouseDown(e);
        }
    }

    public partial class ColumnModel
    {
        public int HeaderHeight { get; set; }
    }

    public abstract partial class Column
    {
        private bool editable = true, selectable = true, sortable = true;
        public bool Editable { get { return editable; } set { editable = value; } }
        public bool Selectable { get { return selectable; } set { selectable = value; } }
        public bool Sortable { get { return sortable; } set { sortable = value; } }
    }

    public partial class TextColumn { public bool NoWrap { get; set; } }

    public partial class ImageColumn
    {
        private bool drawText = true;
        public bool DrawText { get { return drawText; } set { drawText = value; } }
        public bool ImageOnRight { get; set; }
    }

    public partial class TableModel
    {
        private Selection selections;

        public Selection Selections
        {
            get { return selections ?? (selections = new Selection(this)); }
        }
    }

    /// <summary>Selected cells of a table model; selecting a cell focuses it in the table.</summary>
    public class Selection
    {
        private readonly TableModel owner;

        internal Selection(TableModel owner) { this.owner = owner; }

        public void SelectCell(int row, int column)
        {
            if (owner.Table != null) owner.Table.FocusedCell = new CellPos(row, column);
        }

        public void SelectCells(int anchorRow, int anchorColumn, int shiftRow, int shiftColumn)
        {
            SelectCell(anchorRow, anchorColumn);
        }
    }

    public partial class RowCollection
    {
        public void Clear()
        {
            Row[] all;
            lock (rows) { all = rows.ToArray(); rows.Clear(); }
            foreach (Row row in all) row.TableModel = null;
            owner.Changed();
        }
    }

    public partial class Row
    {
        public object Tag { get; set; }
    }

    public partial class Cell
    {
        public Cell() { }

        public Cell(string text) { this.text = text ?? string.Empty; }

        /// <summary>A cell holding a value (e.g. a progress-bar percentage).</summary>
        public Cell(object data) { this.data = data; }

        public ImageSizeMode ImageSizeMode { get; set; }
        public CellPadding Padding { get; set; }
    }
}

namespace XPTable.Events
{
    public class PaintCellEventArgs : PaintEventArgs
    {
        public PaintCellEventArgs(Graphics g, Rectangle cellRect, XPTable.Models.Cell cell) : base(g, cellRect)
        {
            Cell = cell;
        }

        public XPTable.Models.Cell Cell { get; private set; }
    }
}

namespace XPTable.Renderers
{
    /// <summary>Paints a progress bar of the cell's Data (0..100) percent.</summary>
    public class ProgressBarCellRenderer
    {
        protected virtual void OnPaint(PaintCellEventArgs e)
        {
            Rectangle bar = Rectangle.Inflate(e.ClipRectangle, -2, -3);
            int percent = Math.Max(0, Math.Min(100, Convert.ToInt32(e.Cell.Data)));
            e.Graphics.DrawRectangle(SystemPens.ControlDark, bar);
            e.Graphics.FillRectangle(SystemBrushes.Highlight, bar.X + 1, bar.Y + 1, (bar.Width - 1) * percent / 100, bar.Height - 1);
        }
    }
}
