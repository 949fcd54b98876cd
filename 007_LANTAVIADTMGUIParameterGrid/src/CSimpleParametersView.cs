/*
 * Part of a partial WinForms UserControl class that shows parameters in a C1FlexGrid with editors
 * such as text boxes, combo boxes, bit list boxes, buttons and an external control frame. The
 * constructor subscribes the control to its own events and gives layout, header and width fields
 * their defaults. It then calls InitializeComponent, and after that PostInitializeComponent with
 * all of the constructor's arguments. Each designer child sits behind a property whose setter
 * moves event handlers from the old instance to the new one. Four public events keep their
 * handlers in private delegate fields, and Dispose releases the components container and calls
 * DisposeMyObjects.
 */
using Microsoft.VisualBasic;
using System;
using System.Collections;
using System.Drawing;
using System.Windows.Forms;

namespace LANTAVIA.DTM.GUI.ParameterGrid
{
	public partial class CSimpleParametersView : System.Windows.Forms.UserControl, MIDETRA.DTM.GUI.Interface.IGUIDataControl
	{
		/// <summary>
		/// Every field default is assigned before InitializeComponent and PostInitializeComponent
		/// run, so both already see these values when they are called. The image list arguments are
		/// not stored here; they are only handed on to PostInitializeComponent.
		/// </summary>
		public CSimpleParametersView(MIDETRA.DTM.GUI.Interface.IGUINotification aOriginator, MIDETRA.DTM.GUI.Interface.Remoting.IGUINavigationNode aNavigationNode, int aUserLevel, Hashtable aStatusImageList, Hashtable aSourceImageList, Hashtable aValueImageList, Hashtable aConfigurationEntries)
		{
            // The control subscribes to its own Load, Layout, BackColorChanged, FontChanged,
            // GotFocus and Disposed events before the designer code creates and adds any child
            // controls.
            base.Load += CSimpleParametersView_Load;
            base.Layout += CSimpleParametersView_Layout;
            base.BackColorChanged += CSimpleParametersView_BackColorChanged;
            base.FontChanged += CSimpleParametersView_FontChanged;
            base.GotFocus += CSimpleParametersView_GotFocus;
            base.Disposed += CSimpleParametersView_Disposed;
            m_CellBorderWidth = 5;
            m_GridBorderWidth = 0;
            m_ColumnMinWidth = 40;
            m_PreferredEditorHeight = 20;
            // This is derived from the two fields above, so the order matters: with the defaults
            // it is 20 + 5 = 25. As a field it does not follow any later change to either source
            // value.
            m_PreferredCellHeight = m_PreferredEditorHeight + m_CellBorderWidth;
            m_GridHeaderBackcolor = Color.Empty;
            m_SeparatorBackcolor = Color.Empty;
            m_SeparatorForecolor = Color.Empty;
            m_LabelColumnAlign = C1.Win.C1FlexGrid.TextAlignEnum.LeftCenter;
            m_3DView = true;
            m_ColHeaderLabel = "Label";
            m_ColHeaderValue = "Value";
            m_ColHeaderUnit = "Unit";
            m_ColHeaderIcon = "Icon";
            m_ColHeaderSourceIcon = "SourceIcon";
            m_ColHeaderStateIcon = "StateIcon";
            m_ColHeaderValueIcon = "ValueIcon";
            m_ColHeaderParameterIcon = "ParameterIcon";
            // Widths are kept as strings that hold either a plain number or a percentage. The
            // three percentage columns add up to 35% + 45% + 20% = 100%.
            m_ColWidthBorderLeft = "20";
            m_ColWidthLabel = "35%";
            m_ColWidthValue = "45%";
            m_ColWidthUnit = "20%";
            m_ColWidthIcon = "40";
            m_ColWidthSourceIcon = "40";
            m_ColWidthStateIcon = "40";
            m_ColWidthValueIcon = "40";
            m_ColWidthParameterIcon = "40";
            m_ColWidthName = "45";
            m_ColWidthIndex = "45";
            m_ColWidthElement = "55";
            m_ColWidthBorderRight = "20";
            m_AutoResizeGrid = AutoResizeGrid.OnceAfterShown;
            // -1 lies outside every grid row index, because the first row is ROW_BORDER = 0. The
            // row-marker fields start at -1 so that they point at no row.
            m_MouseRow =-1;
 			m_VisualStyles = false;
            // Status and source image tables start as empty Hashtables rather than null. The value
            // image table is not assigned here.
            m_StatusImageList = new Hashtable();
            m_SourceImageList = new Hashtable();
            m_RowOfSetChangedParameter =-1;
			m_RowOfParameterAction = -1;
            m_ParentDock = DockStyle.None;
            //This call is required by the Windows Form Designer.
            InitializeComponent();
            //Add any initialization after the InitializeComponent() call
            PostInitializeComponent(aOriginator, aNavigationNode, aUserLevel, aStatusImageList, aSourceImageList, aValueImageList, aConfigurationEntries);
        }
        #region " Windows Form Designer generated code "

        //UserControl overrides dispose to clean up the component list.
        protected override void Dispose(bool disposing)
        {
            // Managed cleanup runs only when disposing is true, that is, on a call through
            // Dispose() and not from a finalizer. The components container is disposed first, then
            // DisposeMyObjects is called.
            if (disposing)
            {
                if (components != null)
                    components.Dispose();
                DisposeMyObjects();
            }
            // The base class is always disposed, whatever the value of disposing.
            base.Dispose(disposing);
        }

        //Required by the Windows Form Designer
        private System.ComponentModel.IContainer components;

		private CTextBox _CTextBox1;

		/// <summary>
		/// The setter removes both handlers from the previous text box before storing the new one,
		/// then attaches them to it. Assigning a new instance therefore leaves no handler on the
		/// old box. Assigning null only detaches.
		/// </summary>
		internal virtual CTextBox CTextBox1 {
			get { return _CTextBox1; }
			set {
				if (_CTextBox1 != null) {
					_CTextBox1.TextChanged -= CTextBox1_TextChanged;
					_CTextBox1.GotFocus -= CTextBox1_GotFocus;
				}
				_CTextBox1 = value;
				if (_CTextBox1 != null) {
					_CTextBox1.TextChanged += CTextBox1_TextChanged;
					_CTextBox1.GotFocus += CTextBox1_GotFocus;
				}
			}
		}

		private System.Windows.Forms.CheckBox _CheckBox1;

		/// <summary>
		/// Both null-check branches are empty, so this setter only stores the check box and
		/// subscribes to none of its events.
		/// </summary>
		internal virtual System.Windows.Forms.CheckBox CheckBox1 {
			get { return _CheckBox1; }
			set {
				if (_CheckBox1 != null) {
				}
				_CheckBox1 = value;
				if (_CheckBox1 != null) {
				}
			}
		}

		private System.EventHandler LanguageChangedEvent;
        public event System.EventHandler LanguageChanged
        {
            add
            {
                // Delegate.Combine appends the handler to the invocation list. The backing field
                // stays null while nobody is subscribed, so any code that raises the event has to
                // check it for null first.
                LanguageChangedEvent = (System.EventHandler)System.Delegate.Combine(LanguageChangedEvent, value);
            }

            remove
            {
                // Delegate.Remove takes out the last matching occurrence; a handler that was never
                // added leaves the list unchanged.
                LanguageChangedEvent = (System.EventHandler)System.Delegate.Remove(LanguageChangedEvent, value);
            }
        }
		private CBitListBox _BitListBox1;

		/// <summary>
		/// SelectedIndexChanged is moved between instances in the same way as the text box
		/// handlers.
		/// </summary>
		internal virtual CBitListBox BitListBox1 {
			get { return _BitListBox1; }
			set {
				if (_BitListBox1 != null) {
					_BitListBox1.SelectedIndexChanged -= BitListBox1_SelectedIndexChanged;
				}
				_BitListBox1 = value;
				if (_BitListBox1 != null) {
					_BitListBox1.SelectedIndexChanged += BitListBox1_SelectedIndexChanged;
				}
			}
		}

		private CComboBox _CComboBox1;

		/// <summary>
		/// SelectionChangeCommitted is raised for selections the user commits, not when code sets
		/// SelectedIndex, so changing the selection from code does not reach
		/// CComboBox1_SelectionChangeCommitted.
		/// </summary>
		internal virtual CComboBox CComboBox1 {
			get {
                return _CComboBox1;
            }
            set {
                if (_CComboBox1 != null) {
                    _CComboBox1.SelectionChangeCommitted -= CComboBox1_SelectionChangeCommitted;
                }
                _CComboBox1 = value;
                if (_CComboBox1 != null) {
                    _CComboBox1.SelectionChangeCommitted += CComboBox1_SelectionChangeCommitted;
                }
            }
		}

		private CBitListBox _BitListBoxTemp;

		/// <summary>
		/// A second bit list box that, like CheckBox1, has no events wired through its setter.
		/// </summary>
		internal virtual CBitListBox BitListBoxTemp {
			get { return _BitListBoxTemp; }
			set {
				if (_BitListBoxTemp != null) {
				}
				_BitListBoxTemp = value;
				if (_BitListBoxTemp != null) {
				}
			}
		}

		private CButton _CButton1;

		/// <summary>
		/// CButton1 and CButton2 each route Click to their own handler.
		/// </summary>
		internal virtual CButton CButton1 {
			get { return _CButton1; }
			set {
				if (_CButton1 != null) {
					_CButton1.Click -= CButton1_Click;
				}
				_CButton1 = value;
				if (_CButton1 != null) {
					_CButton1.Click += CButton1_Click;
				}
			}
		}

		private System.EventHandler LockedChangedEvent;
        public event System.EventHandler LockedChanged
        {
            add
            {
                // The same Combine/Remove pattern is used for LockedChanged,
                // CommunicationSetChanged and ShowInvisibleParameterChanged.
                LockedChangedEvent = (System.EventHandler)System.Delegate.Combine(LockedChangedEvent, value);
            }

            remove
            {
                LockedChangedEvent = (System.EventHandler)System.Delegate.Remove(LockedChangedEvent, value);
            }
        }
		private System.Windows.Forms.ToolTip _ToolTip1;

		internal virtual System.Windows.Forms.ToolTip ToolTip1 {
			get { return _ToolTip1; }
			set {
				if (_ToolTip1 != null) {
				}
				_ToolTip1 = value;
				if (_ToolTip1 != null) {
				}
			}
		}

		private System.Windows.Forms.HelpProvider _HelpProvider1;

		internal virtual System.Windows.Forms.HelpProvider HelpProvider1 {
			get { return _HelpProvider1; }
			set {
				if (_HelpProvider1 != null) {
				}
				_HelpProvider1 = value;
				if (_HelpProvider1 != null) {
				}
			}
		}

		private System.Windows.Forms.ContextMenu _ContextMenu1;

		internal virtual System.Windows.Forms.ContextMenu ContextMenu1 {
			get { return _ContextMenu1; }
			set {
				if (_ContextMenu1 != null) {
				}
				_ContextMenu1 = value;
				if (_ContextMenu1 != null) {
				}
			}
		}

		private CExternControlFrame _CExternControlFrame1;

		/// <summary>
		/// ExternControlDisposed is the only event wired for the external control frame.
		/// </summary>
		internal virtual CExternControlFrame CExternControlFrame1 {
			get { return _CExternControlFrame1; }
			set {
				if (_CExternControlFrame1 != null) {
					_CExternControlFrame1.ExternControlDisposed -= CExternControlFrame1_ExternControlDisposed;
				}
				_CExternControlFrame1 = value;
				if (_CExternControlFrame1 != null) {
					_CExternControlFrame1.ExternControlDisposed += CExternControlFrame1_ExternControlDisposed;
				}
			}
		}

		private CButton _CButton2;

		internal virtual CButton CButton2 {
			get { return _CButton2; }
			set {
				if (_CButton2 != null) {
					_CButton2.Click -= CButton2_Click;
				}
				_CButton2 = value;
				if (_CButton2 != null) {
					_CButton2.Click += CButton2_Click;
				}
			}
		}

		private System.EventHandler CommunicationSetChangedEvent;
        public event System.EventHandler CommunicationSetChanged
        {
            add
            {
                CommunicationSetChangedEvent = (System.EventHandler)System.Delegate.Combine(CommunicationSetChangedEvent, value);
            }

            remove
            {
                CommunicationSetChangedEvent = (System.EventHandler)System.Delegate.Remove(CommunicationSetChangedEvent, value);
            }
        }
		private System.EventHandler ShowInvisibleParameterChangedEvent;
        public event System.EventHandler ShowInvisibleParameterChanged
        {
            add
            {
                ShowInvisibleParameterChangedEvent = (System.EventHandler)System.Delegate.Combine(ShowInvisibleParameterChangedEvent, value);
            }

            remove
            {
                ShowInvisibleParameterChangedEvent = (System.EventHandler)System.Delegate.Remove(ShowInvisibleParameterChangedEvent, value);
            }
        }
		private System.Windows.Forms.ImageList _ImageList1;

		internal virtual System.Windows.Forms.ImageList ImageList1 {
			get { return _ImageList1; }
			set {
				if (_ImageList1 != null) {
				}
				_ImageList1 = value;
				if (_ImageList1 != null) {
				}
			}
		}
		private C1.Win.C1FlexGrid.C1FlexGrid _gridParamView;

		/// <summary>
		/// Thirteen grid events are detached from the old grid and attached to the new one. Both
		/// lists must stay in step, or a replaced grid keeps calling these handlers, or a new grid
		/// misses one.
		/// </summary>
		internal virtual C1.Win.C1FlexGrid.C1FlexGrid gridParamView {
			get { return _gridParamView; }
			set {
				if (_gridParamView != null) {
					_gridParamView.OwnerDrawCell -= gridParamView_OwnerDrawCell;
					_gridParamView.MouseMove -= gridParamView_MouseMove;
					_gridParamView.MouseDown -= gridParamView_MouseDown;
					_gridParamView.EnterCell -= gridParamView_EnterCell;
					_gridParamView.Disposed -= gridParamView_Disposed;
					_gridParamView.BeforeRowColChange -= gridParamView_BeforeRowColChange;
					_gridParamView.BeforeAutosizeColumn -= gridParamView_BeforeAutosizeColumn;
					_gridParamView.BeforeEdit -= gridParamView_BeforeEdit;
					_gridParamView.AfterScroll -= gridParamView_AfterScroll;
					_gridParamView.AfterResizeColumn -= gridParamView_AfterResizeColumn;
					_gridParamView.AfterEdit -= gridParamView_AfterEdit;
					_gridParamView.ValidateEdit -= gridParamView_ValidateEdit;
					_gridParamView.StartEdit -= gridParamView_StartEdit;
				}
				_gridParamView = value;
				if (_gridParamView != null) {
					_gridParamView.OwnerDrawCell += gridParamView_OwnerDrawCell;
					_gridParamView.MouseMove += gridParamView_MouseMove;
					_gridParamView.MouseDown += gridParamView_MouseDown;
					_gridParamView.EnterCell += gridParamView_EnterCell;
					_gridParamView.Disposed += gridParamView_Disposed;
					_gridParamView.BeforeRowColChange += gridParamView_BeforeRowColChange;
					_gridParamView.BeforeAutosizeColumn += gridParamView_BeforeAutosizeColumn;
					_gridParamView.BeforeEdit += gridParamView_BeforeEdit;
					_gridParamView.AfterScroll += gridParamView_AfterScroll;
					_gridParamView.AfterResizeColumn += gridParamView_AfterResizeColumn;
					_gridParamView.AfterEdit += gridParamView_AfterEdit;
					_gridParamView.ValidateEdit += gridParamView_ValidateEdit;
					_gridParamView.StartEdit += gridParamView_StartEdit;
				}
			}
		}

        #endregion
        #region " Variables "

        /// <summary>
        /// Fixed row indices in the grid: row 0 is the border row and row 1 holds the column
        /// headers.
        /// </summary>
        private const int ROW_BORDER = 0;
        private const int ROW_HEADER = 1;
        /// <summary>
        /// Despite the m_ prefix this is a compile-time constant of 2, not per-instance state.
        /// </summary>
        private const int m_ownerDraw3DBorder = 2;
        private int m_CellBorderWidth;
		private int m_GridBorderWidth;
		private int m_ColumnMinWidth;
		private int m_PreferredEditorHeight;
		/// <summary>
		/// The constructor fills this as m_PreferredEditorHeight + m_CellBorderWidth.
		/// </summary>
		private int m_PreferredCellHeight;
		private Color m_GridHeaderBackcolor;
		private Color m_SeparatorBackcolor;
		private Color m_SeparatorForecolor;
        /// <summary>
        /// Neither the border colour nor the border direction is set in the constructor, so both
        /// start at their type defaults.
        /// </summary>
        private Color m_CellBorderColor;
        private C1.Win.C1FlexGrid.BorderDirEnum m_CellBorderDirection;
        private bool m_3DView;
		private string m_ColHeaderLabel;
		private string m_ColHeaderValue;
		private string m_ColHeaderUnit;
        private string m_ColHeaderIcon;
        private string m_ColHeaderSourceIcon;
        private string m_ColHeaderStateIcon;
        private string m_ColHeaderValueIcon;
		private string m_ColHeaderParameterIcon;
        private string m_ColWidthBorderLeft;
        private string m_ColWidthLabel;
        private string m_ColWidthValue;
        private string m_ColWidthUnit;
        private string m_ColWidthIcon;
        private string m_ColWidthSourceIcon;
        private string m_ColWidthStateIcon;
        private string m_ColWidthValueIcon;
		private string m_ColWidthParameterIcon;
        private string m_ColWidthName;
        private string m_ColWidthIndex;
        private string m_ColWidthElement;
        private string m_ColWidthBorderRight;
		private C1.Win.C1FlexGrid.TextAlignEnum m_LabelColumnAlign;
        /// <summary>
        /// Starts as AutoResizeGrid.OnceAfterShown.
        /// </summary>
        private AutoResizeGrid m_AutoResizeGrid;
        private LifeState m_State;
        /// <summary>
        /// Row index under the mouse; -1 until a row has been recorded.
        /// </summary>
        private int m_MouseRow;
		private Image m_ComboButtonImage;
		private Image m_ButtonExternControlImage;
        private bool m_VisualStyles;
        /// <summary>
        /// Not created in the constructor, so it stays null until some other code assigns it.
        /// </summary>
        private ArrayList m_NodeItems;
        private MIDETRA.DTM.GUI.Interface.IGUINotification m_Originator;
        private MIDETRA.DTM.GUI.Interface.Remoting.IGUINavigationNode m_NavigationNode;
        private int m_UserLevel;
        private Hashtable m_StatusImageList;
        private Hashtable m_SourceImageList;
        /// <summary>
        /// Unlike m_StatusImageList and m_SourceImageList, this table has no default and is null
        /// until assigned.
        /// </summary>
        private Hashtable m_ValueImageList;
        private bool m_GUILocked;
        private bool m_CommunicationSet;
        private int m_LanguageId;
        private string m_LanguageStr;
        private bool m_ShowInvisibleParameter;
		private LanguageTexts m_LanguageTexts;
		/// <summary>
		/// Holds a grid Row object rather than an index; null until set.
		/// </summary>
		private C1.Win.C1FlexGrid.Row m_CellExternControlRow;
		/// <summary>
		/// Both row-marker fields start at -1, meaning no row is recorded yet.
		/// </summary>
		private int m_RowOfSetChangedParameter;
        private ContextMenuValues m_ContextMenuValues;
        private bool m_CyclicRefreshActive;
		private bool m_DisplayCyclicRefreshIcon;
		private int m_RowOfParameterAction;
		/// <summary>
		/// Starts as DockStyle.None.
		/// </summary>
		private DockStyle m_ParentDock;
		#endregion
	}
}
