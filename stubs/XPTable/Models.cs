// Stand-in for the XPTable grid control (XPTable.Models): a table of rows and cells drawn over a
// Windows Forms control, with text, image, progress-bar and button columns. Only the members the
// callers use.
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using XPTable.Editors;
using XPTable.Events;

namespace XPTable.Models
{
    public partial class Table : Control, ISupportInitialize
    {
        private const int HeaderHeight = 20;
        private ColumnModel columnModel;
        private TableModel tableModel;
        private int topRow;
        private readonly ToolTip toolTip = new ToolTip();
        private Cell toolTipCell;

        public Table()
        {
            SetStyle(ControlStyles.AllPaintingInWmPaint | ControlStyles.OptimizedDoubleBuffer | ControlStyles.ResizeRedraw | ControlStyles.UserPaint, true);
            BackColor = SystemColors.Window;
        }

        public event CellButtonEventHandler CellButtonClicked;

        public ColumnModel ColumnModel
        {
            get { return columnModel; }
            set { columnModel = value; Changed(); }
        }

        public TableModel TableModel
        {
            get { return tableModel; }
            set
            {
                tableModel = value;
                if (value != null) value.Table = this;
                Changed();
            }
        }

        public bool ColumnResizing { get; set; }
        public EditStartAction EditStartAction { get; set; }
        public bool EnableToolTips { get; set; }
        public ColumnHeaderStyle HeaderStyle { get; set; }
        public int HoverTime { get; set; }
        public int ToolTipAutoPopDelay { get; set; }
        public int ToolTipInitialDelay { get; set; }
        public bool ToolTipShowAlways { get; set; }

        /// <summary>
        /// While false the first rows stay in view; while true the mouse wheel scrolls the rows.
        /// </summary>
        public bool Scrollable
        {
            get { return scrollable; }
            set { scrollable = value; if (!value) topRow = 0; Changed(); }
        }
        private bool scrollable;

        void ISupportInitialize.BeginInit() { }
        void ISupportInitialize.EndInit() { Changed(); }

        internal void Changed()
        {
            if (!IsHandleCreated) return;
            if (InvokeRequired) BeginInvoke((MethodInvoker)Invalidate);
            else Invalidate();
        }

        private int RowHeight
        {
            get { return tableModel != null && tableModel.RowHeight > 0 ? tableModel.RowHeight : 19; }
        }

        protected override void OnMouseWheel(MouseEventArgs e)
        {
            if (scrollable && tableModel != null)
            {
                int rows = tableModel.Rows.Count;
                topRow = Math.Max(0, Math.Min(rows - 1, topRow - Math.Sign(e.Delta)));
                Invalidate();
            }
            base.OnMouseWheel(e);
        }

        protected override void OnMouseClick(MouseEventArgs e)
        {
            base.OnMouseClick(e);
            Cell cell = CellAt(e.Location);
            if (cell != null && cell.Enabled && cell.Column is ButtonColumn && CellButtonClicked != null)
            {
                CellButtonClicked(this, new CellButtonEventArgs(cell));
            }
        }

        protected override void OnMouseMove(MouseEventArgs e)
        {
            base.OnMouseMove(e);
            Cell cell = EnableToolTips ? CellAt(e.Location) : null;
            if (cell == toolTipCell) return;
            toolTipCell = cell;
            toolTip.InitialDelay = ToolTipInitialDelay;
            toolTip.AutoPopDelay = ToolTipAutoPopDelay;
            toolTip.ShowAlways = ToolTipShowAlways;
            toolTip.SetToolTip(this, cell != null ? cell.ToolTipText : null);
        }

        private Cell CellAt(Point p)
        {
            if (columnModel == null || tableModel == null || p.Y < HeaderHeight) return null;
            int r = topRow + (p.Y - HeaderHeight) / RowHeight;
            if (r >= tableModel.Rows.Count) return null;
            Row row = tableModel.Rows[r];
            int x = 0;
            for (int c = 0; c < columnModel.Columns.Count && c < row.Cells.Count; c++)
            {
                x += columnModel.Columns[c].Width;
                if (p.X < x) return row.Cells[c];
            }
            return null;
        }

        protected override void OnPaint(PaintEventArgs e)
        {
            base.OnPaint(e);
            if (columnModel == null) return;
            Graphics g = e.Graphics;
            int x = 0;
            foreach (Column column in columnModel.Columns)
            {
                Rectangle h = new Rectangle(x, 0, column.Width, HeaderHeight);
                ControlPaint.DrawButton(g, h, ButtonState.Flat);
                TextRenderer.DrawText(g, column.Text, Font, h, ForeColor, TextFormatFlags.VerticalCenter | TextFormatFlags.Left);
                x += column.Width;
            }
            if (tableModel == null) return;
            int y = HeaderHeight;
            for (int r = topRow; r < tableModel.Rows.Count && y < Height; r++, y += RowHeight)
            {
                Row row = tableModel.Rows[r];
                x = 0;
                for (int c = 0; c < columnModel.Columns.Count && c < row.Cells.Count; c++)
                {
                    Column column = columnModel.Columns[c];
                    PaintCell(g, column, row.Cells[c], new Rectangle(x, y, column.Width, RowHeight));
                    x += column.Width;
                }
            }
        }

        private void PaintCell(Graphics g, Column column, Cell cell, Rectangle b)
        {
            Color fore = cell.Enabled ? ForeColor : SystemColors.GrayText;
            if (column is ProgressBarColumn)
            {
                Rectangle bar = Rectangle.Inflate(b, -2, -3);
                g.DrawRectangle(SystemPens.ControlDark, bar);
                int percent = Math.Max(0, Math.Min(100, Convert.ToInt32(cell.Data)));
                g.FillRectangle(SystemBrushes.Highlight, bar.X + 1, bar.Y + 1, (bar.Width - 1) * percent / 100, bar.Height - 1);
                TextRenderer.DrawText(g, percent + "%", Font, bar, ForeColor, TextFormatFlags.HorizontalCenter | TextFormatFlags.VerticalCenter);
            }
            else if (column is ButtonColumn)
            {
                if (string.IsNullOrEmpty(cell.Text)) return;
                Rectangle button = Rectangle.Inflate(b, -2, -1);
                ControlPaint.DrawButton(g, button, cell.Enabled ? ButtonState.Normal : ButtonState.Inactive);
                TextRenderer.DrawText(g, cell.Text, Font, button, fore, TextFormatFlags.HorizontalCenter | TextFormatFlags.VerticalCenter);
            }
            else
            {
                if (cell.Image != null)
                {
                    g.DrawImage(cell.Image, b.X + 2, b.Y + (b.Height - cell.Image.Height) / 2, cell.Image.Width, cell.Image.Height);
                    b = new Rectangle(b.X + cell.Image.Width + 4, b.Y, Math.Max(0, b.Width - cell.Image.Width - 4), b.Height);
                }
                TextRenderer.DrawText(g, cell.Text, Font, b, fore, TextFormatFlags.VerticalCenter | TextFormatFlags.EndEllipsis);
            }
        }
    }

    public partial class ColumnModel : Component
    {
        private readonly ColumnCollection columns = new ColumnCollection();

        public ColumnCollection Columns
        {
            get { return columns; }
        }
    }

    public class ColumnCollection : List<Column>
    {
    }

    public abstract partial class Column : Component
    {
        protected Column()
        {
            Width = 75;
            Text = string.Empty;
        }

        public string Text { get; set; }
        public int Width { get; set; }
    }

    public partial class TextColumn : Column { }
    public partial class ImageColumn : Column { }
    public class ProgressBarColumn : Column { }
    public class ButtonColumn : Column { }

    public partial class TableModel : Component
    {
        private readonly RowCollection rows;

        public TableModel()
        {
            rows = new RowCollection(this);
            RowHeight = 19;
        }

        public int RowHeight { get; set; }
        public Table Table { get; internal set; }

        public RowCollection Rows
        {
            get { return rows; }
        }

        internal void Changed()
        {
            if (Table != null) Table.Changed();
        }
    }

    public partial class RowCollection : IEnumerable
    {
        private readonly TableModel owner;
        private readonly List<Row> rows = new List<Row>();

        internal RowCollection(TableModel owner)
        {
            this.owner = owner;
        }

        public int Count
        {
            get { lock (rows) return rows.Count; }
        }

        /// <summary>Nothing (null) for an index out of range, as XPTable's collections do.</summary>
        public Row this[int index]
        {
            get { lock (rows) return index >= 0 && index < rows.Count ? rows[index] : null; }
        }

        public void Add(Row row)
        {
            lock (rows) rows.Add(row);
            row.TableModel = owner;
            owner.Changed();
        }

        public void Remove(Row row)
        {
            lock (rows) rows.Remove(row);
            row.TableModel = null;
            owner.Changed();
        }

        public IEnumerator GetEnumerator()
        {
            lock (rows) return rows.ToArray().GetEnumerator();
        }
    }

    public partial class Row
    {
        private readonly CellCollection cells;

        public Row()
        {
            cells = new CellCollection(this);
        }

        public CellCollection Cells
        {
            get { return cells; }
        }

        public TableModel TableModel { get; internal set; }

        internal void Changed()
        {
            if (TableModel != null) TableModel.Changed();
        }
    }

    public class CellCollection : List<Cell>
    {
        private readonly Row owner;

        internal CellCollection(Row owner)
        {
            this.owner = owner;
        }

        /// <summary>Nothing (null) for an index out of range, as XPTable's collections do.</summary>
        public new Cell this[int index]
        {
            get { return index >= 0 && index < Count ? base[index] : null; }
            set { base[index] = value; }
        }

        public new void Add(Cell cell)
        {
            cell.Row = owner;
            base.Add(cell);
            owner.Changed();
        }

        public new void AddRange(IEnumerable<Cell> cells)
        {
            foreach (Cell cell in cells)
            {
                cell.Row = owner;
                Add(cell);
            }
            owner.Changed();
        }
    }

    public partial class Cell
    {
        private string text = string.Empty;
        private object data;
        private bool enabled = true;
        private Image image;

        public Row Row { get; internal set; }

        /// <summary>
        /// The column the cell stands under, found by its place in the row.
        /// </summary>
        internal Column Column
        {
            get
            {
                if (Row == null || Row.TableModel == null || Row.TableModel.Table == null || Row.TableModel.Table.ColumnModel == null) return null;
                int index = Row.Cells.IndexOf(this);
                ColumnCollection columns = Row.TableModel.Table.ColumnModel.Columns;
                return index >= 0 && index < columns.Count ? columns[index] : null;
            }
        }

        public string Text
        {
            get { return text; }
            set { text = value; Changed(); }
        }

        public object Data
        {
            get { return data; }
            set { data = value; Changed(); }
        }

        public bool Enabled
        {
            get { return enabled; }
            set { enabled = value; Changed(); }
        }

        public Image Image
        {
            get { return image; }
            set { image = value; Changed(); }
        }

        public string ToolTipText { get; set; }

        private void Changed()
        {
            if (Row != null) Row.Changed();
        }
    }
}

namespace XPTable.Events
{
    public delegate void CellButtonEventHandler(object sender, CellButtonEventArgs e);

    public class CellButtonEventArgs : EventArgs
    {
        public CellButtonEventArgs(XPTable.Models.Cell cell)
        {
            Cell = cell;
        }

        public XPTable.Models.Cell Cell { get; private set; }
    }
}

namespace XPTable.Editors
{
    public enum EditStartAction
    {
        DoubleClick,
        Click
    }
}
