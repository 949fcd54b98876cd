using Microsoft.VisualBasic;
using System;
using System.Collections;
using System.Drawing;
using System.Windows.Forms;
using C1.Win.C1FlexGrid;
using MIDETRA.DTM.GUI.Interface;
using MIDETRA.DTM.GUI.Interface.Remoting;

namespace LANTAVIA.DTM.GUI.ParameterGrid
{
	/// <summary>
	/// the view's grid: its controls, the filling of the grid from the navigation node,
	/// the editing by parameter style and the IGUIDataControl members
	/// </summary>
	public partial class CSimpleParametersView
	{
		#region " Columns "

		/// <summary>
		/// Grid columns: a border on each side, the state and source icons, label, value, value
		/// icon and unit. Item rows start below the border and header rows.
		/// </summary>
		private const int COL_BORDER_LEFT = 0;
		private const int COL_STATE_ICON = 1;
		private const int COL_SOURCE_ICON = 2;
		private const int COL_LABEL = 3;
		private const int COL_VALUE = 4;
		private const int COL_VALUE_ICON = 5;
		private const int COL_UNIT = 6;
		private const int COL_BORDER_RIGHT = 7;
		private const int COL_COUNT = 8;
		private const int ROW_FIRST_ITEM = ROW_HEADER + 1;
		private const string KEY_SHOW_INVISIBLE = "ShowInvisibleParameter";

		/// <summary>
		/// value taken from the editor by ValidateEdit, handed on by AfterEdit if it differs from
		/// m_StartValue, the editor's value when it opened
		/// </summary>
		private string m_EditValue;
		private string m_StartValue;
		/// <summary>
		/// bitmaps of the icons drawn in the grid, by icon
		/// </summary>
		private Hashtable m_IconBitmaps = new Hashtable();

		#endregion

		#region " Windows Form Designer generated code "

		[System.Diagnostics.DebuggerStepThrough()]
		private void InitializeComponent()
		{
			components = new System.ComponentModel.Container();
			gridParamView = new C1.Win.C1FlexGrid.C1FlexGrid();
			CTextBox1 = new CTextBox();
			CheckBox1 = new System.Windows.Forms.CheckBox();
			BitListBox1 = new CBitListBox();
			BitListBoxTemp = new CBitListBox();
			CComboBox1 = new CComboBox();
			CButton1 = new CButton();
			CButton2 = new CButton();
			ToolTip1 = new System.Windows.Forms.ToolTip(components);
			HelpProvider1 = new System.Windows.Forms.HelpProvider();
			ContextMenu1 = new System.Windows.Forms.ContextMenu();
			CExternControlFrame1 = new CExternControlFrame();
			ImageList1 = new System.Windows.Forms.ImageList(components);
			((System.ComponentModel.ISupportInitialize)gridParamView).BeginInit();
			SuspendLayout();
			//
			//gridParamView
			//
			gridParamView.Dock = DockStyle.Fill;
			gridParamView.Name = "gridParamView";
			gridParamView.Rows.Count = ROW_FIRST_ITEM;
			gridParamView.Rows.Fixed = ROW_FIRST_ITEM;
			gridParamView.Cols.Count = COL_COUNT;
			gridParamView.Cols.Fixed = 1;
			gridParamView.TabIndex = 0;
			//
			//editors, shown by the grid over the value cell
			//
			CTextBox1.Name = "CTextBox1";
			CTextBox1.Visible = false;
			CheckBox1.Name = "CheckBox1";
			CheckBox1.Visible = false;
			BitListBox1.Name = "BitListBox1";
			BitListBox1.Visible = false;
			BitListBoxTemp.Name = "BitListBoxTemp";
			BitListBoxTemp.Visible = false;
			CComboBox1.Name = "CComboBox1";
			CComboBox1.DropDownStyle = ComboBoxStyle.DropDownList;
			CComboBox1.Visible = false;
			CButton1.Name = "CButton1";
			CButton1.Visible = false;
			CButton2.Name = "CButton2";
			CButton2.Text = "...";
			CButton2.Visible = false;
			//
			//CExternControlFrame1
			//
			CExternControlFrame1.Dock = DockStyle.Bottom;
			CExternControlFrame1.Height = 200;
			CExternControlFrame1.Name = "CExternControlFrame1";
			//
			//CSimpleParametersView
			//
			Controls.Add(gridParamView);
			Controls.Add(CExternControlFrame1);
			gridParamView.BringToFront();
			Name = "CSimpleParametersView";
			Size = new Size(400, 300);
			((System.ComponentModel.ISupportInitialize)gridParamView).EndInit();
			ResumeLayout(false);
		}

		#endregion

		#region " Set up "

		/// <summary>
		/// take the node, user level, icon tables and configuration and fill the grid
		/// </summary>
		private void PostInitializeComponent(IGUINotification aOriginator, IGUINavigationNode aNavigationNode, int aUserLevel, Hashtable aStatusImageList, Hashtable aSourceImageList, Hashtable aValueImageList, Hashtable aConfigurationEntries)
		{
			m_Originator = aOriginator;
			m_NavigationNode = aNavigationNode;
			m_UserLevel = aUserLevel;
			if (aStatusImageList != null)
				CGUIHelpers.CopyHashTable(aStatusImageList, ref m_StatusImageList);
			if (aSourceImageList != null)
				CGUIHelpers.CopyHashTable(aSourceImageList, ref m_SourceImageList);
			if (aValueImageList != null)
				CGUIHelpers.CopyHashTable(aValueImageList, ref m_ValueImageList);
			if (aConfigurationEntries != null) {
				m_GridHeaderBackcolor = ConfigColor(aConfigurationEntries, "GridHeaderBackcolor");
				m_SeparatorBackcolor = ConfigColor(aConfigurationEntries, "SeparatorBackcolor");
				m_SeparatorForecolor = ConfigColor(aConfigurationEntries, "SeparatorForecolor");
				if (aConfigurationEntries["Font"] is string) {
					Font lFont = CGUIHelpers.FontFromConfiguration((string)aConfigurationEntries["Font"]);
					if (lFont != null)
						Font = lFont;
				}
			}
			m_ComboButtonImage = DrawButtonImage("v");
			m_ButtonExternControlImage = DrawButtonImage("...");
			m_ContextMenuValues = ContextMenuValues.ShowInvisibleParameter;
			MenuItem lItem = new MenuItem(KEY_SHOW_INVISIBLE);
			lItem.Click += delegate {
				m_ShowInvisibleParameter = !m_ShowInvisibleParameter;
				FillGrid();
				if (ShowInvisibleParameterChangedEvent != null)
					ShowInvisibleParameterChangedEvent(this, EventArgs.Empty);
			};
			ContextMenu1.MenuItems.Add(lItem);
			m_LanguageTexts = new LanguageTexts();
			ApplyStyles();
			gridParamView.Cols[COL_LABEL].Style = gridParamView.Styles.Add("Label", null);
			gridParamView.Cols[COL_LABEL].Style.TextAlign = m_LabelColumnAlign;
			FillGrid();
			m_State = LifeState.Initialized;
		}

		private static Color ConfigColor(Hashtable aConfigurationEntries, string astrKey)
		{
			string lstrValue = aConfigurationEntries[astrKey] as string;
			return lstrValue == null ? Color.Empty : CGUIHelpers.ColorFromConfiguration(lstrValue);
		}

		private static Image DrawButtonImage(string astrText)
		{
			Bitmap lImage = new Bitmap(16, 16);
			using (Graphics lGraphics = Graphics.FromImage(lImage)) {
				ControlPaint.DrawButton(lGraphics, 0, 0, 16, 16, ButtonState.Normal);
				TextRenderer.DrawText(lGraphics, astrText, SystemFonts.DefaultFont, new Rectangle(0, 0, 16, 16), SystemColors.ControlText, TextFormatFlags.HorizontalCenter | TextFormatFlags.VerticalCenter | TextFormatFlags.NoPadding);
			}
			return lImage;
		}

		/// <summary>
		/// header, separator and read-only styles from the configured colours and the font
		/// </summary>
		private void ApplyStyles()
		{
			CellStyle lFixed = gridParamView.Styles["Fixed"];
			lFixed.BackColor = m_GridHeaderBackcolor.IsEmpty ? SystemColors.Control : m_GridHeaderBackcolor;
			lFixed.Font = new Font(Font, FontStyle.Bold);
			CellStyle lSeparator = gridParamView.Styles["Separator"];
			lSeparator.BackColor = m_SeparatorBackcolor.IsEmpty ? SystemColors.ControlLight : m_SeparatorBackcolor;
			lSeparator.ForeColor = m_SeparatorForecolor;
			lSeparator.Font = new Font(Font, FontStyle.Bold);
			gridParamView.Styles["ReadOnly"].ForeColor = SystemColors.GrayText;
			gridParamView.Styles["Normal"].Font = Font;
		}

		/// <summary>
		/// one row per visible node item (all items while invisible ones are shown), below the
		/// border and header rows
		/// </summary>
		private void FillGrid()
		{
			if (m_State == LifeState.Disposed)
				return;
			gridParamView.FinishEditing(true);
			m_NodeItems = new ArrayList();
			foreach (IGUINodeItem lItem in m_NavigationNode.GetNodeItems()) {
				if (m_ShowInvisibleParameter || lItem.IsVisible(m_UserLevel))
					m_NodeItems.Add(lItem);
			}
			gridParamView.Rows.Count = ROW_FIRST_ITEM + m_NodeItems.Count;
			gridParamView.Rows[ROW_BORDER].Height = m_GridBorderWidth;
			gridParamView.Rows[ROW_HEADER].Height = m_PreferredCellHeight;
			gridParamView[ROW_HEADER, COL_LABEL] = m_LanguageTexts[m_ColHeaderLabel];
			gridParamView[ROW_HEADER, COL_VALUE] = m_LanguageTexts[m_ColHeaderValue];
			gridParamView[ROW_HEADER, COL_UNIT] = m_LanguageTexts[m_ColHeaderUnit];
			for (int lRow = ROW_FIRST_ITEM; lRow < gridParamView.Rows.Count; lRow++)
				FillRow(lRow);
			ContextMenu1.MenuItems[0].Text = m_LanguageTexts[KEY_SHOW_INVISIBLE];
			ContextMenu1.MenuItems[0].Checked = m_ShowInvisibleParameter;
		}

		/// <summary>
		/// a separator as a label row, a parameter with label, value and unit
		/// </summary>
		private void FillRow(int aRow)
		{
			IGUINodeItem lItem = (IGUINodeItem)m_NodeItems[aRow - ROW_FIRST_ITEM];
			Row lGridRow = gridParamView.Rows[aRow];
			lGridRow.UserData = lItem;
			lGridRow.Height = m_PreferredCellHeight;
			for (int lCol = COL_STATE_ICON; lCol < COL_BORDER_RIGHT; lCol++) {
				gridParamView[aRow, lCol] = null;
				gridParamView.SetCellStyle(aRow, lCol, null);
			}
			if (lItem.IsSeparator) {
				gridParamView[aRow, COL_LABEL] = lItem.GetSeparator.Label;
				gridParamView.GetCellRange(aRow, COL_STATE_ICON, aRow, COL_BORDER_RIGHT - 1).Style = gridParamView.Styles["Separator"];
				return;
			}
			IGUIParameter lParameter = lItem.GetParameter;
			gridParamView[aRow, COL_LABEL] = lParameter.Label;
			if (lParameter.Style == ParameterStyle.Check)
				gridParamView[aRow, COL_VALUE] = IsChecked(lParameter.Value);
			else if (lParameter.Style == ParameterStyle.Button)
				gridParamView[aRow, COL_VALUE] = lParameter.Label;
			else
				gridParamView[aRow, COL_VALUE] = lParameter.Value;
			gridParamView[aRow, COL_UNIT] = lParameter.Unit;
			if (!IsEditable(lItem))
				gridParamView.SetCellStyle(aRow, COL_VALUE, gridParamView.Styles["ReadOnly"]);
		}

		private static bool IsChecked(string astrValue)
		{
			bool lChecked;
			return astrValue == "1" || (bool.TryParse(astrValue, out lChecked) && lChecked);
		}

		/// <summary>
		/// a parameter the user level may edit, with a style that has an editor
		/// </summary>
		private bool IsEditable(IGUINodeItem aItem)
		{
			return aItem.IsParameter && aItem.IsVisible(m_UserLevel) && !aItem.IsLocked(m_UserLevel)
				&& aItem.IsEditable(m_UserLevel) && aItem.GetParameter.Style != ParameterStyle.None;
		}

		private IGUINodeItem ItemAt(int aRow)
		{
			if (aRow < ROW_FIRST_ITEM || aRow >= gridParamView.Rows.Count)
				return null;
			return (IGUINodeItem)gridParamView.Rows[aRow].UserData;
		}

		private IGUIParameter ParameterAt(int aRow)
		{
			IGUINodeItem lItem = ItemAt(aRow);
			return (lItem != null && lItem.IsParameter) ? lItem.GetParameter : null;
		}

		/// <summary>
		/// column widths from the m_ColWidth* fields: a pixel count, or a share of the width that
		/// the pixel columns leave
		/// </summary>
		private void SetColumnWidths()
		{
			string[] lastrWidths = { m_ColWidthBorderLeft, m_ColWidthStateIcon, m_ColWidthSourceIcon, m_ColWidthLabel,
				m_ColWidthValue, m_ColWidthValueIcon, m_ColWidthUnit, m_ColWidthBorderRight };
			int lFixed = 2 * m_GridBorderWidth;
			foreach (string lstrWidth in lastrWidths) {
				if (!lstrWidth.EndsWith("%"))
					lFixed += int.Parse(lstrWidth);
			}
			int lRest = Math.Max(0, gridParamView.ClientSize.Width - lFixed);
			for (int lCol = 0; lCol < COL_COUNT; lCol++) {
				string lstrWidth = lastrWidths[lCol];
				gridParamView.Cols[lCol].Width = lstrWidth.EndsWith("%")
					? Math.Max(m_ColumnMinWidth, lRest * int.Parse(lstrWidth.TrimEnd('%')) / 100)
					: int.Parse(lstrWidth);
			}
		}

		private void SetLocked(bool aLocked)
		{
			if (m_GUILocked == aLocked)
				return;
			m_GUILocked = aLocked;
			if (LockedChangedEvent != null)
				LockedChangedEvent(this, EventArgs.Empty);
		}

		private void DisposeMyObjects()
		{
			m_State = LifeState.Disposed;
			foreach (Hashtable lTable in new Hashtable[] { m_StatusImageList, m_SourceImageList, m_ValueImageList, m_IconBitmaps }) {
				if (lTable == null)
					continue;
				foreach (object lImage in lTable.Values) {
					if (lImage is IDisposable)
						((IDisposable)lImage).Dispose();
				}
				lTable.Clear();
			}
			if (m_ComboButtonImage != null)
				m_ComboButtonImage.Dispose();
			if (m_ButtonExternControlImage != null)
				m_ButtonExternControlImage.Dispose();
		}

		#endregion

		#region " Handlers of the view "

		private void CSimpleParametersView_Load(object sender, EventArgs e)
		{
			m_State = LifeState.Loaded;
			SetColumnWidths();
		}

		/// <summary>
		/// fit the columns to the width: always, or once after the view is shown
		/// </summary>
		private void CSimpleParametersView_Layout(object sender, LayoutEventArgs e)
		{
			if (m_AutoResizeGrid == AutoResizeGrid.Always && m_State >= LifeState.Initialized && m_State != LifeState.Disposed) {
				SetColumnWidths();
			} else if (m_AutoResizeGrid == AutoResizeGrid.OnceAfterShown && m_State == LifeState.Loaded && Visible) {
				SetColumnWidths();
				m_State = LifeState.Sized;
			}
		}

		private void CSimpleParametersView_BackColorChanged(object sender, EventArgs e)
		{
			if (gridParamView != null)
				gridParamView.BackColor = BackColor;
		}

		private void CSimpleParametersView_FontChanged(object sender, EventArgs e)
		{
			if (gridParamView == null)
				return;
			gridParamView.Font = Font;
			ApplyStyles();
			gridParamView.Invalidate();
		}

		private void CSimpleParametersView_GotFocus(object sender, EventArgs e)
		{
			if (gridParamView != null)
				gridParamView.Focus();
		}

		private void CSimpleParametersView_Disposed(object sender, EventArgs e)
		{
			m_State = LifeState.Disposed;
		}

		#endregion

		#region " Handlers of the editors "

		/// <summary>
		/// a numeric parameter's text shows red while it is no number
		/// </summary>
		private void CTextBox1_TextChanged(object sender, EventArgs e)
		{
			IGUIParameter lParameter = ParameterAt(gridParamView.Row);
			bool lBad = lParameter != null && lParameter.IsNumeric && !Information.IsNumeric(CTextBox1.Text);
			CTextBox1.ForeColor = lBad ? Color.Red : SystemColors.WindowText;
		}

		private void CTextBox1_GotFocus(object sender, EventArgs e)
		{
			CTextBox1.SelectAll();
		}

		/// <summary>
		/// the selected bit's text as tool tip, since the list is as narrow as the value column
		/// </summary>
		private void BitListBox1_SelectedIndexChanged(object sender, EventArgs e)
		{
			ToolTip1.SetToolTip(BitListBox1, Convert.ToString(BitListBox1.SelectedItem));
		}

		/// <summary>
		/// a committed choice ends the edit
		/// </summary>
		private void CComboBox1_SelectionChangeCommitted(object sender, EventArgs e)
		{
			gridParamView.FinishEditing(false);
		}

		/// <summary>
		/// Button: the parameter's action, with the view locked while it runs
		/// </summary>
		private void CButton1_Click(object sender, EventArgs e)
		{
			int lRow = gridParamView.Row;
			IGUIParameter lParameter = ParameterAt(lRow);
			gridParamView.FinishEditing(true);
			if (lParameter == null)
				return;
			m_RowOfParameterAction = lRow;
			SetLocked(true);
			try {
				m_Originator.DoParameterAction(lParameter);
			} finally {
				m_RowOfParameterAction = -1;
				SetLocked(false);
			}
			FillRow(lRow);
		}

		/// <summary>
		/// ButtonExternControl: the parameter's external control, wrapped by the originator, in the
		/// frame; the view stays locked until it is closed
		/// </summary>
		private void CButton2_Click(object sender, EventArgs e)
		{
			int lRow = gridParamView.Row;
			IGUIParameter lParameter = ParameterAt(lRow);
			gridParamView.FinishEditing(true);
			IGUIExternalControl lExternal = lParameter == null ? null : lParameter.GetExternalControl();
			if (lExternal == null)
				return;
			IGUIDataControl lDataControl = m_Originator.CreateExternalControl(lExternal);
			if (lDataControl == null)
				return;
			m_CellExternControlRow = gridParamView.Rows[lRow];
			CExternControlFrame1.ShowControl(lDataControl);
			SetLocked(true);
		}

		private void CExternControlFrame1_ExternControlDisposed(object sender, EventArgs e)
		{
			m_CellExternControlRow = null;
			SetLocked(false);
			FillGrid();
		}

		#endregion

		#region " Handlers of the grid "

		/// <summary>
		/// icons of state, source and value, and the button images of List and
		/// ButtonExternControl values
		/// </summary>
		private void gridParamView_OwnerDrawCell(object sender, OwnerDrawCellEventArgs e)
		{
			IGUIParameter lParameter = ParameterAt(e.Row);
			if (lParameter == null)
				return;
			switch (e.Col) {
			case COL_STATE_ICON:
				e.Image = IconImage(m_StatusImageList, lParameter.State.ToString());
				break;
			case COL_SOURCE_ICON:
				e.Image = IconImage(m_SourceImageList, lParameter.Source.ToString());
				break;
			case COL_VALUE_ICON:
				e.Image = IconImage(m_ValueImageList, lParameter.ValueIconIndex.ToString());
				break;
			case COL_VALUE:
				if (lParameter.Style == ParameterStyle.List)
					e.Image = m_ComboButtonImage;
				else if (lParameter.Style == ParameterStyle.ButtonExternControl)
					e.Image = m_ButtonExternControlImage;
				break;
			}
		}

		private Image IconImage(Hashtable aImageList, string astrKey)
		{
			Icon lIcon = aImageList == null ? null : aImageList[astrKey] as Icon;
			if (lIcon == null)
				return null;
			if (!m_IconBitmaps.ContainsKey(lIcon))
				m_IconBitmaps[lIcon] = lIcon.ToBitmap();
			return (Image)m_IconBitmaps[lIcon];
		}

		/// <summary>
		/// the tool tip follows the item under the mouse
		/// </summary>
		private void gridParamView_MouseMove(object sender, MouseEventArgs e)
		{
			int lRow = gridParamView.CellAt(e.Location).Y;
			if (lRow == m_MouseRow)
				return;
			m_MouseRow = lRow;
			IGUINodeItem lItem = ItemAt(lRow);
			string lstrTip = "";
			if (lItem != null)
				lstrTip = lItem.IsSeparator ? lItem.GetSeparator.ToolTipText : lItem.GetParameter.get_ToolTipText(m_NavigationNode);
			ToolTip1.SetToolTip(gridParamView, lstrTip);
		}

		private void gridParamView_MouseDown(object sender, MouseEventArgs e)
		{
			if (e.Button == MouseButtons.Right && (m_ContextMenuValues & ContextMenuValues.ShowInvisibleParameter) != 0)
				ContextMenu1.Show(gridParamView, e.Location);
		}

		private void gridParamView_EnterCell(object sender, EventArgs e)
		{
			IGUINodeItem lItem = ItemAt(gridParamView.Row);
			if (lItem != null)
				HelpProvider1.SetHelpString(gridParamView, lItem.IsSeparator ? lItem.GetSeparator.Help : lItem.GetParameter.Help);
		}

		private void gridParamView_Disposed(object sender, EventArgs e)
		{
			m_State = LifeState.Disposed;
		}

		/// <summary>
		/// no move while an action or an external control holds the view
		/// </summary>
		private void gridParamView_BeforeRowColChange(object sender, RangeEventArgs e)
		{
			e.Cancel = m_GUILocked;
		}

		/// <summary>
		/// the border and icon columns keep their widths; a column sized by the user is no longer
		/// fitted to the width
		/// </summary>
		private void gridParamView_BeforeAutosizeColumn(object sender, RowColEventArgs e)
		{
			e.Cancel = e.Col != COL_LABEL && e.Col != COL_VALUE && e.Col != COL_UNIT;
			if (!e.Cancel)
				m_AutoResizeGrid = AutoResizeGrid.None;
		}

		private void gridParamView_AfterResizeColumn(object sender, RowColEventArgs e)
		{
			m_AutoResizeGrid = AutoResizeGrid.None;
		}

		private void gridParamView_AfterScroll(object sender, RangeEventArgs e)
		{
			m_MouseRow = -1;
		}

		/// <summary>
		/// only the value of an editable parameter is edited, and only if the originator's
		/// pre-edit agrees
		/// </summary>
		private void gridParamView_BeforeEdit(object sender, RowColEventArgs e)
		{
			IGUINodeItem lItem = ItemAt(e.Row);
			e.Cancel = m_GUILocked || e.Col != COL_VALUE || lItem == null || !IsEditable(lItem)
				|| !m_Originator.DoPreEdit(lItem.GetParameter);
		}

		/// <summary>
		/// the editor of the parameter's style, filled with its value, which m_StartValue notes
		/// </summary>
		private void gridParamView_StartEdit(object sender, RowColEventArgs e)
		{
			IGUIParameter lParameter = ParameterAt(e.Row);
			switch (lParameter.Style) {
			case ParameterStyle.Text:
				CTextBox1.MaxLength = lParameter.TextLength > 0 ? lParameter.TextLength : 32767;
				CTextBox1.CharacterCasing = lParameter.IsUpperCase ? CharacterCasing.Upper : CharacterCasing.Normal;
				CTextBox1.Text = lParameter.Value;
				gridParamView.Editor = CTextBox1;
				break;
			case ParameterStyle.List:
				CComboBox1.Items.Clear();
				CComboBox1.Items.AddRange((lParameter.ValueList ?? "").Split(';'));
				CComboBox1.SelectedItem = lParameter.Value;
				gridParamView.Editor = CComboBox1;
				break;
			case ParameterStyle.BitList:
				ulong lBits;
				ulong.TryParse(lParameter.Value, out lBits);
				BitListBox1.SetBits(lParameter.ValueList, lBits);
				gridParamView.Editor = BitListBox1;
				break;
			case ParameterStyle.Check:
				CheckBox1.Checked = IsChecked(lParameter.Value);
				gridParamView.Editor = CheckBox1;
				break;
			case ParameterStyle.Button:
				CButton1.Text = lParameter.Label;
				gridParamView.Editor = CButton1;
				break;
			case ParameterStyle.ButtonExternControl:
				gridParamView.Editor = CButton2;
				break;
			}
			gridParamView_ValidateEdit(sender, new ValidateEditEventArgs(e.Row, e.Col));
			m_StartValue = m_EditValue;
		}

		/// <summary>
		/// take the editor's value; a numeric parameter keeps its editor open until it gets a number
		/// </summary>
		private void gridParamView_ValidateEdit(object sender, ValidateEditEventArgs e)
		{
			IGUIParameter lParameter = ParameterAt(e.Row);
			switch (lParameter.Style) {
			case ParameterStyle.Text:
				m_EditValue = CTextBox1.Text;
				e.Cancel = lParameter.IsNumeric && !Information.IsNumeric(m_EditValue);
				break;
			case ParameterStyle.List:
				m_EditValue = Convert.ToString(CComboBox1.SelectedItem);
				break;
			case ParameterStyle.BitList:
				m_EditValue = BitListBox1.BitValue.ToString();
				break;
			case ParameterStyle.Check:
				m_EditValue = CheckBox1.Checked.ToString();
				break;
			default:
				m_EditValue = null;
				break;
			}
		}

		/// <summary>
		/// a value the user changed goes to the originator; the row shows the parameter afterwards
		/// </summary>
		private void gridParamView_AfterEdit(object sender, RowColEventArgs e)
		{
			IGUIParameter lParameter = ParameterAt(e.Row);
			string lstrValue = m_EditValue;
			m_EditValue = null;
			if (lstrValue != null && lstrValue != m_StartValue)
				m_Originator.EditParameter(lParameter, lstrValue);
			FillRow(e.Row);
		}

		#endregion

		#region " IGUIDataControl "

		public bool IsExternal
		{
			get { return false; }
		}

		public Control FormControl
		{
			get { return this; }
		}

		/// <summary>
		/// headers and menu in the new language, and the node's texts read again
		/// </summary>
		public void SetLanguage(string astrLanguage)
		{
			m_LanguageTexts.Load(m_Originator, new string[] { m_ColHeaderLabel, m_ColHeaderValue, m_ColHeaderUnit, KEY_SHOW_INVISIBLE });
			bool lChanged = m_LanguageStr != astrLanguage;
			m_LanguageStr = astrLanguage;
			FillGrid();
			if (lChanged && LanguageChangedEvent != null)
				LanguageChangedEvent(this, EventArgs.Empty);
		}

		/// <summary>
		/// drop an open edit and close an open external control
		/// </summary>
		public bool Close()
		{
			gridParamView.FinishEditing(true);
			CExternControlFrame1.CloseControl();
			return true;
		}

		/// <summary>
		/// DataModel reads the node again, Apply takes an open edit, SetCommunication notes that
		/// the communication is set
		/// </summary>
		public bool UpdateData(UpdateDataAction aUpdateAction)
		{
			switch (aUpdateAction) {
			case UpdateDataAction.DataModel:
				FillGrid();
				break;
			case UpdateDataAction.Apply:
				return gridParamView.FinishEditing(false);
			case UpdateDataAction.SetCommunication:
				if (!m_CommunicationSet) {
					m_CommunicationSet = true;
					if (CommunicationSetChangedEvent != null)
						CommunicationSetChangedEvent(this, EventArgs.Empty);
				}
				break;
			}
			return true;
		}

		#endregion
	}
}
