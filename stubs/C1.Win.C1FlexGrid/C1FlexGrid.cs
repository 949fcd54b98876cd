// Stand-in for the commercial grid control C1.Win.C1FlexGrid, which no package registry serves.
// A plain Windows Forms control written from this project's callers (the parameter view of part 007
// and the parameter protection panel of part 006), with only the members they use: it keeps cells,
// rows, columns and styles, paints the cells as text (or a check box for Boolean columns) in rows and
// columns, and raises its cell, edit, scroll and column events from the mouse and the keyboard.
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Text.RegularExpressions;
using System.Windows.Forms;

namespace C1.Win.C1FlexGrid
{
	/// <summary>
	/// alignment of a cell's text
	/// </summary>
	public enum TextAlignEnum { LeftCenter }

	/// <summary>
	/// which cell borders are drawn
	/// </summary>
	public enum BorderDirEnum { }

	public delegate void RowColEventHandler(object sender, RowColEventArgs e);
	public delegate void RangeEventHandler(object sender, RangeEventArgs e);
	public delegate void ValidateEditEventHandler(object sender, ValidateEditEventArgs e);
	public delegate void OwnerDrawCellEventHandler(object sender, OwnerDrawCellEventArgs e);

	/// <summary>
	/// a cell or column event; -1 as Row means the whole column
	/// </summary>
	public class RowColEventArgs : EventArgs
	{
		public readonly int Row;
		public readonly int Col;
		public bool Cancel;
		internal RowColEventArgs(int aRow, int aCol) { Row = aRow; Col = aCol; }
	}

	/// <summary>
	/// asked before an edit is taken; Cancel keeps the editor open
	/// </summary>
	public class ValidateEditEventArgs : RowColEventArgs
	{
		public ValidateEditEventArgs(int aRow, int aCol) : base(aRow, aCol) { }
	}

	/// <summary>
	/// a move of the current cell or of the scroll position
	/// </summary>
	public class RangeEventArgs : EventArgs
	{
		public bool Cancel;
	}

	/// <summary>
	/// raised for every cell before it is painted; a handler may set Image
	/// </summary>
	public class OwnerDrawCellEventArgs : EventArgs
	{
		public readonly int Row;
		public readonly int Col;
		public Image Image;
		internal OwnerDrawCellEventArgs(int aRow, int aCol) { Row = aRow; Col = aCol; }
	}

	/// <summary>
	/// colours, font and alignment of cells; an empty colour or a null font falls back to the
	/// "Normal" style
	/// </summary>
	public class CellStyle
	{
		public Color BackColor = Color.Empty;
		public Color ForeColor = Color.Empty;
		public Font Font;
		public TextAlignEnum TextAlign = TextAlignEnum.LeftCenter;
		internal CellStyle(CellStyle aBasedOn)
		{
			if (aBasedOn != null) {
				BackColor = aBasedOn.BackColor; ForeColor = aBasedOn.ForeColor;
				Font = aBasedOn.Font; TextAlign = aBasedOn.TextAlign;
			}
		}
	}

	public class CellStyleCollection
	{
		private readonly Dictionary<string, CellStyle> m_Styles = new Dictionary<string, CellStyle>(StringComparer.OrdinalIgnoreCase);
		internal CellStyleCollection()
		{
			Add("Normal", null);
			this["Fixed"].BackColor = SystemColors.Control;
		}
		/// <summary>
		/// a new named style with the values of aBasedOn (or none); an existing name is replaced
		/// </summary>
		public CellStyle Add(string aName, CellStyle aBasedOn)
		{
			CellStyle lStyle = new CellStyle(aBasedOn);
			m_Styles[aName] = lStyle;
			return lStyle;
		}
		/// <summary>
		/// the style of this name, created empty when missing
		/// </summary>
		public CellStyle this[string aName]
		{
			get {
				CellStyle lStyle;
				return m_Styles.TryGetValue(aName, out lStyle) ? lStyle : Add(aName, null);
			}
		}
	}

	/// <summary>
	/// a block of cells from (TopRow, LeftCol) to (BottomRow, RightCol)
	/// </summary>
	public class CellRange
	{
		private readonly C1FlexGrid m_Grid;
		private readonly int m_TopRow, m_LeftCol, m_BottomRow, m_RightCol;
		internal CellRange(C1FlexGrid aGrid, int aRow1, int aCol1, int aRow2, int aCol2)
		{
			m_Grid = aGrid;
			m_TopRow = Math.Min(aRow1, aRow2); m_BottomRow = Math.Max(aRow1, aRow2);
			m_LeftCol = Math.Min(aCol1, aCol2); m_RightCol = Math.Max(aCol1, aCol2);
		}
		/// <summary>
		/// gives every cell of the range the style
		/// </summary>
		public CellStyle Style
		{
			set {
				for (int lRow = m_TopRow; lRow <= m_BottomRow; lRow++)
					for (int lCol = m_LeftCol; lCol <= m_RightCol; lCol++)
						m_Grid.SetCellStyle(lRow, lCol, value);
			}
		}
	}

	/// <summary>
	/// a row: its height (negative for the default size), its cells and free user data
	/// </summary>
	public class Row
	{
		public int Height = -1;
		public object UserData;
		internal readonly Dictionary<int, object> m_Data = new Dictionary<int, object>();
		internal readonly Dictionary<int, CellStyle> m_Styles = new Dictionary<int, CellStyle>();
	}

	/// <summary>
	/// a column: its width (negative for the default size) and the type its cells are converted to
	/// </summary>
	public class Column
	{
		public int Width = -1;
		internal Type DataType;
		public CellStyle Style;
	}

	/// <summary>
	/// rows or columns of the grid, the first Fixed of them being headers
	/// </summary>
	public class RowColCollection<T> where T : new()
	{
		private readonly C1FlexGrid m_Grid;
		internal readonly List<T> m_Items = new List<T>();
		private int m_Fixed = 1;
		private int m_DefaultSize;
		internal RowColCollection(C1FlexGrid aGrid, int aDefaultSize) { m_Grid = aGrid; m_DefaultSize = aDefaultSize; }
		public int Count
		{
			get { return m_Items.Count; }
			set {
				while (m_Items.Count < value) m_Items.Add(new T());
				if (m_Items.Count > value) m_Items.RemoveRange(value, m_Items.Count - value);
				m_Grid.LayoutChanged();
			}
		}
		public int Fixed { get { return m_Fixed; } set { m_Fixed = value; m_Grid.LayoutChanged(); } }
		public int DefaultSize { get { return m_DefaultSize; } set { m_DefaultSize = value; m_Grid.LayoutChanged(); } }
		public T this[int aIndex] { get { return m_Items[aIndex]; } }
	}

	/// <summary>
	/// the grid control
	/// </summary>
	public class C1FlexGrid : ScrollableControl, ISupportInitialize
	{
		private const int RESIZE_MARGIN = 3;
		public readonly RowColCollection<Row> Rows;
		public readonly RowColCollection<Column> Cols;
		public readonly CellStyleCollection Styles = new CellStyleCollection();
		private bool m_ExtendLastCol;
		private int m_Row = -1;
		private int m_Col = -1;
		private Control m_Editor;
		private readonly TextBox m_TextEditor = new TextBox();
		private Control m_ActiveEditor;
		private int m_EditRow, m_EditCol;
		private int m_ResizeCol = -1;
		private Point m_ScrollPosition;

		public event OwnerDrawCellEventHandler OwnerDrawCell;
		public event EventHandler EnterCell;
		public event RangeEventHandler BeforeRowColChange;
		public event RangeEventHandler AfterScroll;
		public event RowColEventHandler BeforeAutosizeColumn;
		public event RowColEventHandler AfterResizeColumn;
		public event RowColEventHandler BeforeEdit;
		public event RowColEventHandler StartEdit;
		public event ValidateEditEventHandler ValidateEdit;
		public event RowColEventHandler AfterEdit;

		public C1FlexGrid()
		{
			Rows = new RowColCollection<Row>(this, 18);
			Cols = new RowColCollection<Column>(this, 60);
			Rows.Count = 50;
			Cols.Count = 10;
			SetStyle(ControlStyles.AllPaintingInWmPaint | ControlStyles.OptimizedDoubleBuffer | ControlStyles.ResizeRedraw | ControlStyles.Selectable, true);
			BackColor = SystemColors.Window;
			AutoScroll = true;
			m_TextEditor.Visible = false;
			m_TextEditor.BorderStyle = BorderStyle.None;
			Controls.Add(m_TextEditor);
		}

		public void BeginInit() { }
		public void EndInit() { LayoutChanged(); }

		/// <summary>
		/// the last column takes the width left over by the others
		/// </summary>
		public bool ExtendLastCol { set { m_ExtendLastCol = value; LayoutChanged(); } }

		/// <summary>
		/// columns as text: "count,fixed,...,Columns:" then per column "index{Width:n;...DataType:type;...}"
		/// separated by tabs
		/// </summary>
		public string ColumnInfo
		{
			set {
				string[] lastrHead = value.Split(',');
				int lCount;
				if (lastrHead.Length > 1 && int.TryParse(lastrHead[0], out lCount)) {
					Cols.Count = lCount;
					Cols.Fixed = int.Parse(lastrHead[1]);
				}
				foreach (Match lMatch in Regex.Matches(value, @"(\d+)\{([^\t]*)\}")) {
					int lCol = int.Parse(lMatch.Groups[1].Value);
					if (lCol >= Cols.Count) continue;
					Match lWidth = Regex.Match(lMatch.Groups[2].Value, @"Width:(\d+)");
					if (lWidth.Success) Cols[lCol].Width = int.Parse(lWidth.Groups[1].Value);
					Match lType = Regex.Match(lMatch.Groups[2].Value, @"DataType:([\w.]+)");
					if (lType.Success) Cols[lCol].DataType = Type.GetType(lType.Groups[1].Value);
				}
				LayoutChanged();
			}
		}

		/// <summary>
		/// styles as text: "Name{BackColor:c;ForeColor:c;Font:Family, size;...}" separated by tabs
		/// </summary>
		public string StyleInfo
		{
			set {
				foreach (Match lMatch in Regex.Matches(value, @"(\w+)\{([^\t]*)\}")) {
					CellStyle lStyle = Styles[lMatch.Groups[1].Value];
					foreach (string lstrPart in lMatch.Groups[2].Value.Split(';')) {
						int lColon = lstrPart.IndexOf(':');
						if (lColon < 0) continue;
						string lstrValue = lstrPart.Substring(lColon + 1).Trim();
						switch (lstrPart.Substring(0, lColon)) {
						case "BackColor": lStyle.BackColor = Color.FromName(lstrValue); break;
						case "ForeColor": lStyle.ForeColor = Color.FromName(lstrValue); break;
						case "Font":
							string[] lastrFont = lstrValue.Split(',');
							float lSize;
							if (lastrFont.Length == 2 && float.TryParse(lastrFont[1].Replace("pt", ""), System.Globalization.NumberStyles.Float, System.Globalization.CultureInfo.InvariantCulture, out lSize))
								lStyle.Font = new Font(lastrFont[0], lSize);
							break;
						}
					}
				}
				Invalidate();
			}
		}

		/// <summary>
		/// value of a cell; a column with a DataType converts what is set
		/// </summary>
		public object this[int aRow, int aCol]
		{
			get {
				object lValue;
				return Rows[aRow].m_Data.TryGetValue(aCol, out lValue) ? lValue : null;
			}
			set {
				Type lType = Cols[aCol].DataType;
				if (value != null && lType != null && !(value is string && ((string)value).Length == 0))
					value = Convert.ChangeType(value, lType);
				Rows[aRow].m_Data[aCol] = value;
				Invalidate();
			}
		}

		public CellRange GetCellRange(int aRow1, int aCol1, int aRow2, int aCol2) { return new CellRange(this, aRow1, aCol1, aRow2, aCol2); }

		/// <summary>
		/// the cell's own style, or null when it has none
		/// </summary>
		public CellStyle GetCellStyle(int aRow, int aCol)
		{
			CellStyle lStyle;
			return (aRow < Rows.Count && Rows[aRow].m_Styles.TryGetValue(aCol, out lStyle)) ? lStyle : null;
		}

		public void SetCellStyle(int aRow, int aCol, CellStyle aStyle)
		{
			if (aStyle == null) Rows[aRow].m_Styles.Remove(aCol);
			else Rows[aRow].m_Styles[aCol] = aStyle;
			Invalidate();
		}

		/// <summary>
		/// current cell
		/// </summary>
		public int Row { get { return m_Row; } }

		/// <summary>
		/// the control that edits the next cell; null edits the cell text in the grid's own text box
		/// </summary>
		public Control Editor { get { return m_Editor; } set { m_Editor = value; } }

		/// <summary>
		/// bounds of a cell in client coordinates
		/// </summary>
		private Rectangle GetCellRect(int aRow, int aCol)
		{
			int lY = m_ScrollPosition.Y, lX = m_ScrollPosition.X;
			for (int lRow = 0; lRow < aRow; lRow++) lY += RowHeight(lRow);
			for (int lCol = 0; lCol < aCol; lCol++) lX += ColWidth(lCol);
			return new Rectangle(lX, lY, ColWidth(aCol), RowHeight(aRow));
		}

		/// <summary>
		/// makes a cell current, unless its editor's value is refused or a BeforeRowColChange handler
		/// cancels; raises EnterCell
		/// </summary>
		private void Select(int aRow, int aCol)
		{
			if ((aRow == m_Row && aCol == m_Col) || !FinishEditing(false)) return;
			RangeEventArgs lArgs = new RangeEventArgs();
			if (BeforeRowColChange != null) BeforeRowColChange(this, lArgs);
			if (lArgs.Cancel) return;
			m_Row = aRow;
			m_Col = aCol;
			Invalidate();
			if (EnterCell != null) EnterCell(this, EventArgs.Empty);
		}

		/// <summary>
		/// makes the cell current and opens its editor after BeforeEdit and StartEdit; false if one of them cancels
		/// </summary>
		public bool StartEditing(int aRow, int aCol)
		{
			if (!FinishEditing(false) || aRow < Rows.Fixed || aCol < Cols.Fixed || aRow >= Rows.Count || aCol >= Cols.Count) return false;
			Select(aRow, aCol);
			if (aRow != m_Row || aCol != m_Col) return false;
			RowColEventArgs lArgs = new RowColEventArgs(aRow, aCol);
			if (BeforeEdit != null) BeforeEdit(this, lArgs);
			if (lArgs.Cancel) return false;
			if (StartEdit != null) StartEdit(this, lArgs);
			if (lArgs.Cancel) return false;
			m_EditRow = aRow;
			m_EditCol = aCol;
			m_ActiveEditor = m_Editor ?? m_TextEditor;
			if (m_ActiveEditor == m_TextEditor) m_TextEditor.Text = Convert.ToString(this[aRow, aCol]);
			if (m_ActiveEditor.Parent != this) Controls.Add(m_ActiveEditor);
			m_ActiveEditor.Bounds = GetCellRect(aRow, aCol);
			m_ActiveEditor.KeyDown += Editor_KeyDown;
			m_ActiveEditor.Leave += Editor_Leave;
			m_ActiveEditor.Visible = true;
			m_ActiveEditor.BringToFront();
			m_ActiveEditor.Focus();
			return true;
		}

		/// <summary>
		/// closes the editor: taken after ValidateEdit (false if it cancels) and AfterEdit, or dropped
		/// </summary>
		public bool FinishEditing(bool aCancel)
		{
			Control lEditor = m_ActiveEditor;
			if (lEditor == null) return true;
			if (!aCancel) {
				ValidateEditEventArgs lArgs = new ValidateEditEventArgs(m_EditRow, m_EditCol);
				if (ValidateEdit != null) ValidateEdit(this, lArgs);
				if (lArgs.Cancel) return false;
				if (lEditor == m_TextEditor) this[m_EditRow, m_EditCol] = m_TextEditor.Text;
			}
			m_ActiveEditor = null;
			lEditor.KeyDown -= Editor_KeyDown;
			lEditor.Leave -= Editor_Leave;
			lEditor.Visible = false;
			if (!aCancel && AfterEdit != null) AfterEdit(this, new RowColEventArgs(m_EditRow, m_EditCol));
			Invalidate();
			return true;
		}

		/// <summary>
		/// sets a column as wide as its widest text
		/// </summary>
		private void AutoSizeCol(int aCol)
		{
			int lWidth = 10;
			using (Graphics lGraphics = CreateGraphics())
				for (int lRow = 0; lRow < Rows.Count; lRow++)
					lWidth = Math.Max(lWidth, (int)lGraphics.MeasureString(Convert.ToString(this[lRow, aCol]), StyleOf(lRow, aCol).Font ?? Font).Width + 6);
			Cols[aCol].Width = lWidth;
			LayoutChanged();
		}

		internal void LayoutChanged()
		{
			if (Rows == null || Cols == null) return;
			int lWidth = 0, lHeight = 0;
			for (int lCol = 0; lCol < Cols.Count; lCol++) lWidth += ColWidth(lCol);
			for (int lRow = 0; lRow < Rows.Count; lRow++) lHeight += RowHeight(lRow);
			AutoScrollMinSize = new Size(m_ExtendLastCol ? 0 : lWidth, lHeight);
			Invalidate();
		}

		private int RowHeight(int aRow) { return Rows[aRow].Height < 0 ? Rows.DefaultSize : Rows[aRow].Height; }

		private int ColWidth(int aCol)
		{
			int lWidth = Cols[aCol].Width < 0 ? Cols.DefaultSize : Cols[aCol].Width;
			if (m_ExtendLastCol && aCol == Cols.Count - 1) {
				int lOthers = 0;
				for (int lCol = 0; lCol < aCol; lCol++) lOthers += ColWidth(lCol);
				lWidth = Math.Max(lWidth, ClientSize.Width - lOthers);
			}
			return lWidth;
		}

		/// <summary>
		/// the style a cell is painted with: its own, else "Fixed" in a header, else its column's or "Normal"
		/// </summary>
		private CellStyle StyleOf(int aRow, int aCol)
		{
			CellStyle lStyle = GetCellStyle(aRow, aCol);
			if (lStyle == null && (aRow < Rows.Fixed || aCol < Cols.Fixed)) lStyle = Styles["Fixed"];
			return lStyle ?? Cols[aCol].Style ?? Styles["Normal"];
		}

		protected override void OnPaint(PaintEventArgs e)
		{
			base.OnPaint(e);
			CellStyle lNormal = Styles["Normal"];
			for (int lRow = 0; lRow < Rows.Count; lRow++) {
				for (int lCol = 0; lCol < Cols.Count; lCol++) {
					Rectangle lBounds = GetCellRect(lRow, lCol);
					if (!lBounds.IntersectsWith(e.ClipRectangle)) continue;
					object lValue = this[lRow, lCol];
					OwnerDrawCellEventArgs lArgs = new OwnerDrawCellEventArgs(lRow, lCol);
					if (OwnerDrawCell != null) OwnerDrawCell(this, lArgs);
					CellStyle lStyle = StyleOf(lRow, lCol);
					Color lBack = lStyle.BackColor.IsEmpty ? (lNormal.BackColor.IsEmpty ? BackColor : lNormal.BackColor) : lStyle.BackColor;
					Color lFore = lStyle.ForeColor.IsEmpty ? (lNormal.ForeColor.IsEmpty ? ForeColor : lNormal.ForeColor) : lStyle.ForeColor;
					using (Brush lBrush = new SolidBrush(lBack)) e.Graphics.FillRectangle(lBrush, lBounds);
					Rectangle lText = lBounds;
					if (lArgs.Image != null) {
						e.Graphics.DrawImage(lArgs.Image, lBounds.X + 2, lBounds.Y + (lBounds.Height - Math.Min(lArgs.Image.Height, lBounds.Height)) / 2, Math.Min(lArgs.Image.Width, lBounds.Height), Math.Min(lArgs.Image.Height, lBounds.Height));
						lText = new Rectangle(lBounds.X + lBounds.Height + 2, lBounds.Y, Math.Max(0, lBounds.Width - lBounds.Height - 2), lBounds.Height);
					}
					if (lValue is bool)
						ControlPaint.DrawCheckBox(e.Graphics, lBounds.X + (lBounds.Width - 13) / 2, lBounds.Y + (lBounds.Height - 13) / 2, 13, 13, (bool)lValue ? ButtonState.Checked : ButtonState.Normal);
					TextRenderer.DrawText(e.Graphics, lValue is bool ? "" : Convert.ToString(lValue), lStyle.Font ?? lNormal.Font ?? Font, lText, lFore, TextFormatFlags.VerticalCenter | TextFormatFlags.EndEllipsis);
					e.Graphics.DrawRectangle(SystemPens.ControlLight, lBounds.X, lBounds.Y, lBounds.Width - 1, lBounds.Height - 1);
					if (lRow == m_Row && lCol == m_Col && Focused) ControlPaint.DrawFocusRectangle(e.Graphics, lBounds);
				}
			}
		}

		/// <summary>
		/// cell at a client point as (X = col, Y = row), or (-1, -1)
		/// </summary>
		public Point CellAt(Point aPoint)
		{
			for (int lRow = 0; lRow < Rows.Count; lRow++)
				for (int lCol = 0; lCol < Cols.Count; lCol++)
					if (GetCellRect(lRow, lCol).Contains(aPoint)) return new Point(lCol, lRow);
			return new Point(-1, -1);
		}

		/// <summary>
		/// column whose right border in a header row lies at the point, or -1
		/// </summary>
		private int ColBorderAt(Point aPoint)
		{
			Point lCell = CellAt(aPoint);
			if (lCell.Y < 0 || lCell.Y >= Rows.Fixed) return -1;
			Rectangle lRect = GetCellRect(lCell.Y, lCell.X);
			if (aPoint.X >= lRect.Right - RESIZE_MARGIN) return lCell.X;
			if (aPoint.X <= lRect.Left + RESIZE_MARGIN && lCell.X > 0) return lCell.X - 1;
			return -1;
		}

		protected override void OnMouseDown(MouseEventArgs e)
		{
			// a refused value keeps the focus in its editor
			if (FinishEditing(false)) Focus();
			else m_ActiveEditor.Focus();
			if (e.Button == MouseButtons.Left) {
				m_ResizeCol = ColBorderAt(e.Location);
				Point lCell = CellAt(e.Location);
				if (m_ResizeCol < 0 && lCell.Y >= Rows.Fixed && lCell.X >= Cols.Fixed) {
					if (lCell.Y == m_Row && lCell.X == m_Col) StartEditing(lCell.Y, lCell.X);
					else Select(lCell.Y, lCell.X);
				}
			}
			base.OnMouseDown(e);
		}

		protected override void OnMouseMove(MouseEventArgs e)
		{
			if (m_ResizeCol >= 0 && e.Button == MouseButtons.Left) {
				Cols[m_ResizeCol].Width = Math.Max(1, e.X - GetCellRect(0, m_ResizeCol).Left);
				LayoutChanged();
			}
			Cursor = (m_ResizeCol >= 0 || ColBorderAt(e.Location) >= 0) ? Cursors.VSplit : Cursors.Default;
			base.OnMouseMove(e);
		}

		protected override void OnMouseUp(MouseEventArgs e)
		{
			int lCol = m_ResizeCol;
			m_ResizeCol = -1;
			if (lCol >= 0 && AfterResizeColumn != null) AfterResizeColumn(this, new RowColEventArgs(-1, lCol));
			base.OnMouseUp(e);
		}

		protected override void OnMouseDoubleClick(MouseEventArgs e)
		{
			int lCol = ColBorderAt(e.Location);
			if (lCol >= 0) {
				RowColEventArgs lArgs = new RowColEventArgs(-1, lCol);
				if (BeforeAutosizeColumn != null) BeforeAutosizeColumn(this, lArgs);
				if (!lArgs.Cancel) AutoSizeCol(lCol);
			}
			base.OnMouseDoubleClick(e);
		}

		protected override bool IsInputKey(Keys keyData)
		{
			return (keyData == Keys.Up || keyData == Keys.Down || keyData == Keys.Left || keyData == Keys.Right) || base.IsInputKey(keyData);
		}

		protected override void OnKeyDown(KeyEventArgs e)
		{
			int lRow = Math.Max(m_Row, Rows.Fixed), lCol = Math.Max(m_Col, Cols.Fixed);
			switch (e.KeyCode) {
			case Keys.Up: lRow--; break;
			case Keys.Down: lRow++; break;
			case Keys.Left: lCol--; break;
			case Keys.Right: lCol++; break;
			case Keys.F2:
			case Keys.Enter: StartEditing(m_Row, m_Col); base.OnKeyDown(e); return;
			default: base.OnKeyDown(e); return;
			}
			if (lRow >= Rows.Fixed && lRow < Rows.Count && lCol >= Cols.Fixed && lCol < Cols.Count) Select(lRow, lCol);
			e.Handled = true;
			base.OnKeyDown(e);
		}

		private void Editor_KeyDown(object sender, KeyEventArgs e)
		{
			if (e.KeyCode == Keys.Enter) { if (FinishEditing(false)) Focus(); }
			else if (e.KeyCode == Keys.Escape) { FinishEditing(true); Focus(); }
		}

		private void Editor_Leave(object sender, EventArgs e)
		{
			FinishEditing(false);
		}

		protected override void OnScroll(ScrollEventArgs se)
		{
			base.OnScroll(se);
			ScrollMoved();
		}

		protected override void OnMouseWheel(MouseEventArgs e)
		{
			base.OnMouseWheel(e);
			ScrollMoved();
		}

		/// <summary>
		/// follows the scroll position: moves the open editor with its cell and raises AfterScroll
		/// </summary>
		private void ScrollMoved()
		{
			if (AutoScrollPosition == m_ScrollPosition) return;
			m_ScrollPosition = AutoScrollPosition;
			if (m_ActiveEditor != null) m_ActiveEditor.Bounds = GetCellRect(m_EditRow, m_EditCol);
			Invalidate();
			if (AfterScroll != null) AfterScroll(this, new RangeEventArgs());
		}

		protected override void OnResize(EventArgs e)
		{
			base.OnResize(e);
			LayoutChanged();
		}
	}
}
