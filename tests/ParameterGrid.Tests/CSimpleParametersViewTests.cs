/*
 * These xUnit tests host a CSimpleParametersView on a form, find grid cells by header text and row
 * label, edit values through the grid's active editor, and check the notification calls by reading
 * captured console output. The constructor redirects Console to a StringWriter and Dispose
 * restores it, so assertions in each test see only text written since that instance was created.
 */
using System;
using System.Collections;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using C1.Win.C1FlexGrid;
using LANTAVIA.DTM.GUI.ParameterGrid;
using LANTAVIA.DTM.GUI.ParameterGrid.Example;
using MIDETRA.DTM.GUI.Interface;
using Xunit;

namespace ParameterGrid.Tests
{
	/// <summary>
	/// The parameter view shows a node's items and edits them by style through the notification
	/// </summary>
	public class CSimpleParametersViewTests : IDisposable
	{
		/// <summary>
		/// The example notification reports EditParameter, DoParameterAction and external control
		/// calls as console text, which the tests search.
		/// </summary>
		private readonly StringWriter m_Output = new StringWriter();
		private readonly TextWriter m_OldOut = Console.Out;
		private readonly Form m_Form = new Form();

		public CSimpleParametersViewTests() { Console.SetOut(m_Output); }

		public void Dispose()
		{
			Console.SetOut(m_OldOut);
			m_Form.Dispose();
		}

		/// <summary>
		/// Adds the view to the form, shows the form and sets the language before returning the
		/// view's only C1FlexGrid; Single throws if the view holds no grid or more than one.
		/// </summary>
		private C1FlexGrid Show(CExampleNode aNode, int aUserLevel, out CSimpleParametersView aView)
		{
			aView = new CSimpleParametersView(new CExampleNotification(), aNode, aUserLevel, new Hashtable(), new Hashtable(), new Hashtable(), new Hashtable());
			aView.Dock = DockStyle.Fill;
			m_Form.Controls.Add(aView);
			m_Form.Show();
			aView.SetLanguage("en");
			return aView.Controls.OfType<C1FlexGrid>().Single();
		}

		private static int ColOf(C1FlexGrid aGrid, string astrHeader)
		{
			// Column headers are read from row 1, and Single throws InvalidOperationException when
			// no column or several columns match, which RowOf passes on for a missing label.
			return Enumerable.Range(0, aGrid.Cols.Count).Single(c => (aGrid[1, c] as string) == astrHeader);
		}

		private static int RowOf(C1FlexGrid aGrid, string astrLabel)
		{
			int lLabel = ColOf(aGrid, "Label");
			return Enumerable.Range(0, aGrid.Rows.Count).Single(r => (aGrid[r, lLabel] as string) == astrLabel);
		}

		private bool Edit(C1FlexGrid aGrid, string astrLabel, Action<Control> aChange)
		{
			// The value cell must accept editing first; FinishEditing(false) then returns whether
			// the edited value was accepted.
			Assert.True(aGrid.StartEditing(RowOf(aGrid, astrLabel), ColOf(aGrid, "Value")));
			aChange(aGrid.Editor);
			return aGrid.FinishEditing(false);
		}

		[Fact]
		public void View_ShowsSeparatorAndParameterRows()
		{
			CSimpleParametersView lView;
			C1FlexGrid lGrid = Show(Program.BuildNode(), 1, out lView);
			int lValue = ColOf(lGrid, "Value");
			// Two header rows plus eight item rows; row 2 is the Sensor separator, whose Value
			// cell stays empty.
			Assert.Equal(2 + 8, lGrid.Rows.Count);
			Assert.Equal(2, RowOf(lGrid, "Sensor"));
			Assert.Null(lGrid[2, lValue]);
			Assert.Equal("TT-101", lGrid[RowOf(lGrid, "Tag"), lValue]);
			Assert.Equal("s", lGrid[RowOf(lGrid, "Damping"), ColOf(lGrid, "Unit")]);
			Assert.Equal("K", lGrid[RowOf(lGrid, "Unit"), lValue]);
			Assert.Equal(false, lGrid[RowOf(lGrid, "Simulation"), lValue]);
			Assert.Equal("Reset", lGrid[RowOf(lGrid, "Reset"), lValue]);
		}

		[Fact]
		public void TextEdit_ReachesEditParameter_NumericTextMustBeANumber()
		{
			CSimpleParametersView lView;
			C1FlexGrid lGrid = Show(Program.BuildNode(), 1, out lView);
			Assert.True(Edit(lGrid, "Tag", e => e.Text = "TT-202"));
			Assert.Contains("EditParameter Tag = TT-202", m_Output.ToString());
			Assert.Equal("TT-202", lGrid[RowOf(lGrid, "Tag"), ColOf(lGrid, "Value")]);

			// Non-numeric text is refused, so the edit fails and no EditParameter line for Damping
			// is written.
			Assert.False(Edit(lGrid, "Damping", e => e.Text = "slow"));
			Assert.DoesNotContain("Damping", m_Output.ToString());
		}

		[Fact]
		public void EachStyle_EditsThroughItsEditor()
		{
			CExampleNode lNode = Program.BuildNode();
			lNode.m_Items.Add(new CExampleItem(new CExampleParameter("Lock", ParameterStyle.Check, "1"), null));
			CSimpleParametersView lView;
			C1FlexGrid lGrid = Show(lNode, 1, out lView);
			int lLocked = 0;
			// Counts LockedChanged events so the test can check how many lock changes each kind of
			// editor produced.
			lView.LockedChanged += delegate { lLocked++; };
			Assert.True(Edit(lGrid, "Unit", e => ((ComboBox)e).SelectedItem = "degF"));
			Assert.True(Edit(lGrid, "Alarms", e => ((CheckedListBox)e).SetItemChecked(1, true)));
			Assert.True(Edit(lGrid, "Simulation", e => ((CheckBox)e).Checked = true));
			Edit(lGrid, "Reset", e => ((Button)e).PerformClick());
			// Ending an edit on the Lock check row without any change still succeeds but writes no
			// EditParameter line.
			Assert.True(Edit(lGrid, "Lock", e => { }));
			string lstrOutput = m_Output.ToString();
			Assert.Contains("EditParameter Unit = degF", lstrOutput);
			Assert.Contains("EditParameter Alarms = 7", lstrOutput);
			Assert.Contains("EditParameter Simulation = True", lstrOutput);
			Assert.Contains("DoParameterAction Reset", lstrOutput);
			Assert.DoesNotContain("Lock", lstrOutput);
			Assert.Equal(2, lLocked);

			// the external control holds the view locked until it is closed
			Edit(lGrid, "Calibration", e => ((Button)e).PerformClick());
			// Opening the external control raises LockedChanged again, and while it is open no
			// other cell can start editing.
			Assert.Contains("CreateExternalControl", m_Output.ToString());
			Assert.Equal(3, lLocked);
			Assert.False(lGrid.StartEditing(RowOf(lGrid, "Tag"), ColOf(lGrid, "Value")));
			// Closing the view closes the external control, which raises a fourth LockedChanged
			// and lets editing resume.
			lView.Close();
			Assert.Contains("Close external control", m_Output.ToString());
			Assert.Equal(4, lLocked);
			Assert.True(lGrid.StartEditing(RowOf(lGrid, "Tag"), ColOf(lGrid, "Value")));
		}

		[Fact]
		public void UserLevel_HidesInvisibleAndLocksItems()
		{
			CExampleNode lNode = new CExampleNode();
			lNode.m_Items.Add(new CExampleItem(new CExampleParameter("Open", ParameterStyle.Text, "a"), null));
			// The third constructor argument of 2 hides this row at user level 1; Service's extra
			// arguments keep it visible but not editable there.
			lNode.m_Items.Add(new CExampleItem(new CExampleParameter("Expert", ParameterStyle.Text, "b"), null, 2));
			lNode.m_Items.Add(new CExampleItem(new CExampleParameter("Service", ParameterStyle.Text, "c"), null, 0, 2));
			CSimpleParametersView lView;
			C1FlexGrid lGrid = Show(lNode, 1, out lView);
			// Two header rows plus Open and Service; Expert is not listed.
			Assert.Equal(2 + 2, lGrid.Rows.Count);
			Assert.Throws<InvalidOperationException>(() => RowOf(lGrid, "Expert"));
			Assert.False(lGrid.StartEditing(RowOf(lGrid, "Service"), ColOf(lGrid, "Value")));
			Assert.True(Edit(lGrid, "Open", e => e.Text = "z"));

			// A second view at user level 2 on the same node shows Expert and lets Service be
			// edited.
			lGrid = Show(lNode, 2, out lView);
			Assert.True(Edit(lGrid, "Expert", e => e.Text = "y"));
			Assert.True(Edit(lGrid, "Service", e => e.Text = "x"));
			Assert.Contains("EditParameter Service = x", m_Output.ToString());
		}
	}
}
