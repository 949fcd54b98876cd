// Example of part 007: a window with a CSimpleParametersView for a small navigation node that this
// program builds (a separator and one parameter of each style). The program plays the host: its
// notification prints each edit and action to the console.
using System;
using System.Collections;
using System.Drawing;
using System.IO;
using System.Reflection;
using System.Windows.Forms;
using MIDETRA.DTM.GUI.Interface;
using MIDETRA.DTM.GUI.Interface.Remoting;

namespace LANTAVIA.DTM.GUI.ParameterGrid.Example
{
	/// <summary>
	/// Every text the interface asks of a separator (name, label, help and tool tip) is the one
	/// label given, so "Sensor" comes back from each of them.
	/// </summary>
	public class CExampleSeparator : IGUISeparator
	{
		private readonly string m_Label;
		public CExampleSeparator(string aLabel) { m_Label = aLabel; }
		public string Name { get { return m_Label; } }
		public string Label { get { return m_Label; } }
		public string Help { get { return m_Label; } }
		public string ToolTipText { get { return m_Label; } }
	}

	/// <summary>
	/// a parameter whose value the notification sets on an edit
	/// </summary>
	public class CExampleParameter : IGUIParameter
	{
		private readonly string m_Name;
		private readonly ParameterStyle m_Style;
		private readonly string m_Unit;
		private readonly string m_ValueList;
		private readonly bool m_IsNumeric;
		/// <summary>
		/// Public and not readonly because CExampleNotification.EditParameter writes the edited
		/// text straight into it; Value and the node indexer both read this field, so an edit shows
		/// through both.
		/// </summary>
		public string m_Value;

		/// <summary>
		/// Unit, value list and numeric flag default to "", "" and false, so a plain text parameter
		/// needs only name, style and value; BuildNode gives them for Damping, Unit and Alarms.
		/// </summary>
		public CExampleParameter(string aName, ParameterStyle aStyle, string aValue, string aUnit = "", string aValueList = "", bool aIsNumeric = false)
		{
			m_Name = aName; m_Style = aStyle; m_Value = aValue; m_Unit = aUnit; m_ValueList = aValueList; m_IsNumeric = aIsNumeric;
		}
		public string Name { get { return m_Name; } }
		public string Value { get { return m_Value; } }
		public string DefaultValue { get { return ""; } }
		/// <summary>
		/// The node is ignored: whatever node is passed, the same stored value comes back.
		/// </summary>
		public string this[IGUINavigationNode aNode] { get { return m_Value; } }
		public string RangeMinValueAbsolute { get { return ""; } }
		public string RangeMaxValueAbsolute { get { return ""; } }
		/// <summary>
		/// No ranges: RangeCount is 0, both range arrays are empty and IsOutOfRange answers false
		/// for any text, so no value is turned down here as out of range.
		/// </summary>
		public int RangeCount { get { return 0; } }
		public string[] RangeMaxValues { get { return new string[0]; } }
		public string[] RangeMinValues { get { return new string[0]; } }
		public bool IsOutOfRange(string aValue) { return false; }
		public bool IsOutOfRange() { return false; }
		public string Label { get { return m_Name; } }
		public string ShortName { get { return m_Name; } }
		public string Help { get { return m_Name; } }
		/// <summary>
		/// The style's enum name follows the name, for example "Damping (Text)".
		/// </summary>
		public string get_ToolTipText(IGUINavigationNode aNode) { return m_Name + " (" + m_Style + ")"; }
		public string Unit { get { return m_Unit; } }
		public ParameterStyle Style { get { return m_Style; } }
		public bool IsNumeric { get { return m_IsNumeric; } }
		public int TextLength { get { return 32; } }
		public bool IsReadable { get { return true; } }
		public bool IsWriteable { get { return true; } }
		public bool IsExecutable { get { return true; } }
		/// <summary>
		/// Only the Button style counts as an action; ButtonExternControl does not, and gets a
		/// control from GetExternalControl instead.
		/// </summary>
		public bool IsAction { get { return m_Style == ParameterStyle.Button; } }
		public string ValueList { get { return m_ValueList; } }
		public bool IsCommunicationError { get { return false; } }
		public bool IsDeviceError { get { return false; } }
		public bool IsCommandError { get { return false; } }
		public ParameterState State { get { return ParameterState.UnChanged; } }
		public string StateErrorText { get { return ""; } }
		public ParameterSource Source { get { return ParameterSource.Dataset; } }
		public bool DoPreEdit(string astrClient) { return true; }
		public bool DoPostEdit(string astrClient) { return true; }
		/// <summary>
		/// Each call makes a new CExampleExternalControl, and only for ButtonExternControl; every
		/// other style gets null.
		/// </summary>
		public IGUIExternalControl GetExternalControl() { return m_Style == ParameterStyle.ButtonExternControl ? new CExampleExternalControl(m_Name) : null; }
		public int ValueIconIndex { get { return 0; } }
		public bool IsInvalidModified { get { return false; } }
		public int ParameterIconIndex { get { return 0; } }
		public bool IsUpperCase { get { return false; } }
		public bool ProtectedByEdit { get; set; }
	}

	/// <summary>
	/// a separator or parameter of the node, seen from user level aVisibleLevel and edited from
	/// aEditLevel on
	/// </summary>
	public class CExampleItem : IGUINodeItem
	{
		/// <summary>
		/// Exactly one of these two is meant to be set: Name reads the parameter when there is one
		/// and otherwise the separator, so an item needs at least one of them.
		/// </summary>
		private readonly IGUIParameter m_Parameter;
		private readonly IGUISeparator m_Separator;
		private readonly int m_VisibleLevel;
		private readonly int m_EditLevel;

		public CExampleItem(IGUIParameter aParameter, IGUISeparator aSeparator, int aVisibleLevel = 0, int aEditLevel = 0)
		{
			m_Parameter = aParameter; m_Separator = aSeparator; m_VisibleLevel = aVisibleLevel; m_EditLevel = aEditLevel;
		}
		public string Name { get { return m_Parameter != null ? m_Parameter.Name : m_Separator.Name; } }
		public bool IsParameter { get { return m_Parameter != null; } }
		public bool IsSeparator { get { return m_Separator != null; } }
		public IGUIParameter GetParameter { get { return m_Parameter; } }
		public IGUISeparator GetSeparator { get { return m_Separator; } }
		/// <summary>
		/// A level at or above the visible level sees the item; one below the edit level finds it
		/// locked. For example, visible 2 and edit 3 give hidden at 1, shown but locked at 2 and
		/// editable at 3; BuildNode's defaults of 0 and 0 leave every item open at any level of 0
		/// or more.
		/// </summary>
		public bool IsVisible(int anUserLevel) { return anUserLevel >= m_VisibleLevel; }
		public bool IsLocked(int anUserLevel) { return anUserLevel < m_EditLevel; }
		/// <summary>
		/// Executable and editable are both just "not locked", and readable just "visible", so the
		/// two levels decide all five answers.
		/// </summary>
		public bool IsExecutable(int anUserLevel) { return !IsLocked(anUserLevel); }
		public bool IsEditable(int anUserLevel) { return !IsLocked(anUserLevel); }
		public bool IsReadable(int anUserLevel) { return IsVisible(anUserLevel); }
	}

	/// <summary>
	/// A single node without children (the indexer gives null and ChildNodeCount 0) whose readable,
	/// writeable and printable checks all answer true; its items are whatever BuildNode puts in
	/// m_Items.
	/// </summary>
	public class CExampleNode : IGUINavigationNode
	{
		/// <summary>
		/// Public so BuildNode can fill it; GetNodeItems returns this list itself, so items keep
		/// the order in which they were added.
		/// </summary>
		public readonly ArrayList m_Items = new ArrayList();
		public IGUINavigationNode this[int aChildNodeIndex] { get { return null; } }
		public int ChildNodeCount { get { return 0; } }
		public string Text { get { return "Example node"; } }
		public string Key { get { return "Example"; } }
		public bool get_IsReadable(int aUserLevel, NodeChildOption aNodeChildOption) { return true; }
		public bool get_IsWriteable(int aUserLevel, NodeChildOption aNodeChildOption) { return true; }
		public bool get_IsLocked(int aUserLevel) { return false; }
		public bool get_HasEditableParameters(int aUserLevel, NodeChildOption aNodeChildOption) { return true; }
		public bool IsVisible(int aUserLevel) { return true; }
		public int NodeItemsCount { get { return m_Items.Count; } }
		public ArrayList GetNodeItems() { return m_Items; }
		/// <summary>
		/// Does nothing; in this program edited values reach the parameter through the
		/// notification's EditParameter.
		/// </summary>
		public void SetParameter(string aParameterName, int aUserLevel, string aValue) { }
		public string GetParameterPersistentValue(string aParameterName) { return ""; }
		public ParameterState State { get { return ParameterState.UnChanged; } }
		public ParameterState UpdateNodeState() { return ParameterState.UnChanged; }
		public string get_ToolTipText(string aParameterName) { return aParameterName; }
		public bool IsControl { get { return false; } }
		public bool IsDirectMode { get { return true; } }
		public bool DoPreEdit(string astrClient) { return true; }
		public bool DoPostEdit(string astrClient) { return true; }
		public IGUIAppEnvironment Environment { get { return null; } }
		public IGUIExternalControl GetExternalControl() { return null; }
		public bool IsExpanded(int aUserLevel) { return true; }
		public string CommRequestedByGuiId { get; set; }
		public bool IsInvalidModified(bool aCheckChilds, int aUserLevel) { return false; }
		public bool IsValidModified(bool aCheckChilds, int aUserLevel) { return false; }
		public bool IsModified() { return false; }
		public bool get_IsPrintable(int aUserLevel, NodeChildOption aNodeChildOption) { return true; }
	}

	public class CExampleExternalControl : IGUIExternalControl
	{
		/// <summary>
		/// Made once with the control and labelled in the constructor, so FormControl returns the
		/// same Label every time.
		/// </summary>
		private readonly Label m_Label = new Label();
		public CExampleExternalControl(string aName) { m_Label.Text = "External control of " + aName; }
		public Control FormControl { get { return m_Label; } }
	}

	/// <summary>
	/// the host's adapter of an external control
	/// </summary>
	public class CExampleDataControl : IGUIDataControl
	{
		/// <summary>
		/// Hands FormControl on to the external control it wraps; Close only prints and reports
		/// success, while SetLanguage and UpdateData do nothing.
		/// </summary>
		private readonly IGUIExternalControl m_External;
		public CExampleDataControl(IGUIExternalControl aExternal) { m_External = aExternal; }
		public bool IsExternal { get { return true; } }
		public Control FormControl { get { return m_External.FormControl; } }
		public void SetLanguage(string astrLanguage) { }
		public bool Close() { Console.WriteLine("Close external control"); return true; }
		public bool UpdateData(UpdateDataAction aUpdateAction) { return true; }
	}

	/// <summary>
	/// the host's notification: prints and takes each edit
	/// </summary>
	public class CExampleNotification : IGUINotification
	{
		/// <summary>
		/// Prints only the message text and answers OK whatever buttons were asked for, so no
		/// dialog box opens.
		/// </summary>
		public DialogResult Message(MethodBase aMethod, string aMsgText, string aTitle, MessageBoxButtons aButtons, MessageBoxIcon aIcon, MessageBoxDefaultButton aDefButton, string aHelpFile, string aHelpContext)
		{
			Console.WriteLine(aMsgText);
			return DialogResult.OK;
		}
		public void Exception(Exception aException, MethodBase aMethod) { Console.WriteLine(aException); }
		public void Trace(string aMessage, MethodBase aMethod, MIDETRA.DTM.Global.Tracing.ITracer.RTSeverity aSeverity) { Console.WriteLine(aMessage); }
		/// <summary>
		/// Returns the keys themselves, so each key serves as its own text.
		/// </summary>
		public string[] GetDictionaryTexts(string aDictionary, string[] aKeys) { return aKeys; }
		/// <summary>
		/// The cast ties this to parameters built by this program: any other IGUIParameter throws
		/// InvalidCastException here.
		/// </summary>
		public void EditParameter(IGUIParameter aParameter, string aValue)
		{
			Console.WriteLine("EditParameter " + aParameter.Name + " = " + aValue);
			((CExampleParameter)aParameter).m_Value = aValue;
		}
		/// <summary>
		/// Prints the action and returns true to report it done.
		/// </summary>
		public bool DoParameterAction(IGUIParameter aParameter)
		{
			Console.WriteLine("DoParameterAction " + aParameter.Name);
			return true;
		}
		public bool DoPreEdit(IGUIParameter aParameter) { return true; }
		/// <summary>
		/// Each request wraps the given external control in a new CExampleDataControl.
		/// </summary>
		public IGUIDataControl CreateExternalControl(IGUIExternalControl aIExternalControl)
		{
			Console.WriteLine("CreateExternalControl");
			return new CExampleDataControl(aIExternalControl);
		}
	}

	public static class Program
	{
		/// <summary>
		/// the example node: a separator and one parameter of each style
		/// </summary>
		public static CExampleNode BuildNode()
		{
			// Items go in this order: the separator first, then one parameter of each style.
			CExampleNode lNode = new CExampleNode();
			lNode.m_Items.Add(new CExampleItem(null, new CExampleSeparator("Sensor")));
			lNode.m_Items.Add(new CExampleItem(new CExampleParameter("Tag", ParameterStyle.Text, "TT-101"), null));
			// The only numeric parameter, with the unit "s".
			lNode.m_Items.Add(new CExampleItem(new CExampleParameter("Damping", ParameterStyle.Text, "0.5", "s", "", true), null));
			lNode.m_Items.Add(new CExampleItem(new CExampleParameter("Unit", ParameterStyle.List, "K", "", "degC;degF;K"), null));
			// Read as a mask, "5" is binary 101, so bits 0 and 2 of the three entries in the list.
			lNode.m_Items.Add(new CExampleItem(new CExampleParameter("Alarms", ParameterStyle.BitList, "5", "", "High;Low;Sensor"), null));
			lNode.m_Items.Add(new CExampleItem(new CExampleParameter("Simulation", ParameterStyle.Check, "False"), null));
			lNode.m_Items.Add(new CExampleItem(new CExampleParameter("Reset", ParameterStyle.Button, ""), null));
			// Its style makes GetExternalControl return a label control; "2 points" is only its
			// value text.
			lNode.m_Items.Add(new CExampleItem(new CExampleParameter("Calibration", ParameterStyle.ButtonExternControl, "2 points"), null));
			return lNode;
		}

		/// <summary>
		/// an icon file of one colour, for the state and source icon tables
		/// </summary>
		private static string WriteIcon(string aName, Color aColor)
		{
			// One file per name in the temp folder, for example ParameterGrid_UnChanged.ico;
			// File.Create overwrites it on each run.
			string lstrPath = Path.Combine(Path.GetTempPath(), "ParameterGrid_" + aName + ".ico");
			// A 16 by 16 bitmap holding a filled circle 12 pixels across, inset by 2 pixels on
			// every side.
			using (Bitmap lBitmap = new Bitmap(16, 16)) {
				using (Graphics lGraphics = Graphics.FromImage(lBitmap))
					lGraphics.FillEllipse(new SolidBrush(aColor), 2, 2, 12, 12);
				// GetHicon turns the bitmap into a native icon handle, Icon.FromHandle wraps it,
				// and Save writes it as an icon file.
				using (Icon lIcon = Icon.FromHandle(lBitmap.GetHicon()))
				using (FileStream lFile = File.Create(lstrPath))
					lIcon.Save(lFile);
			}
			// Main stores this path as the value for the state or source name.
			return lstrPath;
		}

		/// <summary>
		/// Windows Forms expects its UI thread to run in a single-threaded apartment.
		/// </summary>
		[STAThread]
		public static void Main()
		{
			// The icon tables map a state or source name to an icon file; only UnChanged and
			// Dataset are filled, matching the State and Source that CExampleParameter always
			// reports.
			Hashtable lStatusImages = new Hashtable();
			lStatusImages["UnChanged"] = WriteIcon("UnChanged", Color.Green);
			Hashtable lSourceImages = new Hashtable();
			lSourceImages["Dataset"] = WriteIcon("Dataset", Color.Blue);
			// Settings go in as text: colours as a name or a "#RRGGBB" value, the font as "name,
			// size".
			Hashtable lConfiguration = new Hashtable();
			lConfiguration["SeparatorBackcolor"] = "#4060A0";
			lConfiguration["SeparatorForecolor"] = "White";
			lConfiguration["Font"] = "Arial, 9";
			// The third table passed after the two icon tables is left empty.
			CSimpleParametersView lView = new CSimpleParametersView(new CExampleNotification(), BuildNode(), 1,
				lStatusImages, lSourceImages, new Hashtable(), lConfiguration);
			// Fill makes the view take the form's whole client area and follow it when the form is
			// resized.
			lView.Dock = DockStyle.Fill;
			lView.SetLanguage("en");
			Form lForm = new Form();
			lForm.Text = "ParameterGrid example";
			lForm.Size = new Size(640, 420);
			lForm.Controls.Add(lView);
			// Shows the form and runs its message loop until the form is closed.
			Application.Run(lForm);
		}
	}
}
