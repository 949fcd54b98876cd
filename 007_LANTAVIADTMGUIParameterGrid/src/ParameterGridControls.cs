using System;
using System.Collections;
using System.Windows.Forms;

namespace LANTAVIA.DTM.GUI.ParameterGrid
{
	/// <summary>
	/// when the view fits its columns to the grid's width
	/// </summary>
	public enum AutoResizeGrid
	{
		None,
		OnceAfterShown,
		Always
	}

	/// <summary>
	/// life cycle of the view; events that arrive after Disposed are ignored
	/// </summary>
	public enum LifeState
	{
		Created,
		Initialized,
		Loaded,
		Sized,
		Disposed
	}

	/// <summary>
	/// entries the view's context menu offers
	/// </summary>
	[Flags]
	public enum ContextMenuValues
	{
		None = 0,
		ShowInvisibleParameter = 1
	}

	/// <summary>
	/// texts of the view in the current language, by key; a key without a text stands for itself
	/// </summary>
	public class LanguageTexts
	{
		/// <summary>
		/// dictionary the texts are asked from through IGUINotification.GetDictionaryTexts
		/// </summary>
		public const string DICTIONARY = "CSimpleParametersView";
		private readonly Hashtable m_Texts = new Hashtable();

		public string this[string aKey]
		{
			get { return m_Texts.ContainsKey(aKey) ? (string)m_Texts[aKey] : aKey; }
		}

		/// <summary>
		/// fetch the texts of the keys from the originator's dictionary
		/// </summary>
		public void Load(MIDETRA.DTM.GUI.Interface.IGUINotification aOriginator, string[] aKeys)
		{
			m_Texts.Clear();
			string[] lTexts = aOriginator.GetDictionaryTexts(DICTIONARY, aKeys);
			for (int i = 0; lTexts != null && i < lTexts.Length && i < aKeys.Length; i++) {
				if (!string.IsNullOrEmpty(lTexts[i]))
					m_Texts[aKeys[i]] = lTexts[i];
			}
		}
	}

	/// <summary>
	/// editor of Text parameters
	/// </summary>
	public class CTextBox : TextBox
	{
	}

	/// <summary>
	/// editor of List parameters
	/// </summary>
	public class CComboBox : ComboBox
	{
	}

	/// <summary>
	/// editor of Button and ButtonExternControl parameters
	/// </summary>
	public class CButton : Button
	{
	}

	/// <summary>
	/// editor of BitList parameters: one check box per bit, bit 0 first; it keeps the height its
	/// items need when it is placed over a smaller cell
	/// </summary>
	public class CBitListBox : CheckedListBox
	{
		public CBitListBox()
		{
			CheckOnClick = true;
			IntegralHeight = false;
		}

		/// <summary>
		/// show one item per ";" part of the value list, checked where the bit of the value is set
		/// </summary>
		public void SetBits(string astrValueList, ulong aValue)
		{
			Items.Clear();
			foreach (string lstrBit in (astrValueList ?? "").Split(';'))
				Items.Add(lstrBit, (aValue & (1UL << Items.Count)) != 0);
			Height = ItemsHeight;
		}

		/// <summary>
		/// the checked items as bits
		/// </summary>
		public ulong BitValue
		{
			get {
				ulong lValue = 0;
				foreach (int lIndex in CheckedIndices)
					lValue |= 1UL << lIndex;
				return lValue;
			}
		}

		private int ItemsHeight
		{
			get { return Items.Count * ItemHeight + 4; }
		}

		protected override void SetBoundsCore(int x, int y, int width, int height, BoundsSpecified specified)
		{
			base.SetBoundsCore(x, y, width, Math.Max(height, ItemsHeight), specified);
		}
	}

	/// <summary>
	/// frame that shows the control of an external control adapter, with a button that closes it;
	/// raises ExternControlDisposed when the shown control is gone
	/// </summary>
	public class CExternControlFrame : Panel
	{
		private MIDETRA.DTM.GUI.Interface.IGUIDataControl m_DataControl;
		private readonly CButton m_CloseButton = new CButton();

		public event EventHandler ExternControlDisposed;

		public CExternControlFrame()
		{
			BorderStyle = BorderStyle.FixedSingle;
			Visible = false;
			m_CloseButton.Text = "X";
			m_CloseButton.Dock = DockStyle.Top;
			m_CloseButton.Click += delegate { CloseControl(); };
			Controls.Add(m_CloseButton);
		}

		public void ShowControl(MIDETRA.DTM.GUI.Interface.IGUIDataControl aDataControl)
		{
			CloseControl();
			m_DataControl = aDataControl;
			Control lControl = aDataControl.FormControl;
			lControl.Dock = DockStyle.Fill;
			lControl.Disposed += Control_Disposed;
			Controls.Add(lControl);
			lControl.BringToFront();
			Visible = true;
		}

		/// <summary>
		/// close the adapter and dispose its control, if the adapter has not done so
		/// </summary>
		public void CloseControl()
		{
			if (m_DataControl == null)
				return;
			Control lControl = m_DataControl.FormControl;
			m_DataControl.Close();
			if (!lControl.IsDisposed)
				lControl.Dispose();
		}

		private void Control_Disposed(object sender, EventArgs e)
		{
			((Control)sender).Disposed -= Control_Disposed;
			m_DataControl = null;
			Visible = false;
			if (ExternControlDisposed != null)
				ExternControlDisposed(this, EventArgs.Empty);
		}
	}
}
