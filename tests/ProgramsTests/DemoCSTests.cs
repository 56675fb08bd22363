/*
 * Each test gets its own shown DesignerDemo, since xUnit makes a new class instance per test and
 * disposes it afterwards. Most tests open a new form, turn design on, place components from the
 * toolbox by clicking, then drag, press keys or use menu items and check locations, sizes, names,
 * selection, enabled commands, undo counts and saved files. Many expected coordinates follow from
 * grid snapping and the resize rules, so changing either moves these numbers.
 */
using System;
using System.ComponentModel;
using System.ComponentModel.Design;
using System.Drawing;
using System.Drawing.Design;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using DemoCS;
using Greatis.FormDesigner;
using Xunit;

namespace ProgramsTests
{
	/// <summary>
	/// 003_DemoCS: the designed form, toolbox, property window and edit commands.
	/// </summary>
	public class DemoCSTests : IDisposable
	{
		readonly DesignerDemo demo = new DesignerDemo();
		readonly Designer designer;

		public DemoCSTests()
		{
			demo.Show();
			// Taken from the demo's designer1 field rather than made here, so the tests check the
			// designer the demo itself uses.
			designer = Ui.Field<Designer>(demo, "designer1");
		}

		public void Dispose()
		{
			Ui.DisposeForms();
		}

		/// <summary>
		/// The new form comes first, because design mode needs a designed form to work on.
		/// </summary>
		void StartDesign()
		{
			Ui.Click(demo, "miNewForm_Click");
			Ui.Click(demo, "miDesign_Click");
		}

		bool Enabled(string menuItem)
		{
			return Ui.Field<MenuItem>(demo, menuItem).Enabled;
		}

		ISelectionService Selection
		{
			get { return (ISelectionService)designer.DesignerHost.GetService(typeof(ISelectionService)); }
		}

		/// <summary>
		/// Chooses the toolbox item of the type and clicks the designed form at the point.
		/// </summary>
		Control Place(Type type, int x, int y)
		{
			ToolboxControl toolbox = Ui.Field<ToolboxEx>(demo, "toolbox").ToolboxCtrl;
			// First throws if no toolbox item has the type's full name, so a type missing from the
			// toolbox fails here rather than at the click.
			toolbox.SetSelectedToolboxItem(toolbox.GetToolboxItems().Cast<ToolboxItem>().First(i => i.TypeName == type.FullName));
			Ui.LeftClick(designer, designer.DesignedForm, new Point(x, y));
			// The new component is expected to be the primary selection; the as cast gives null
			// for components that are not controls, such as ToolTip or DataSet.
			return Selection.PrimarySelection as Control;
		}

		[Fact]
		public void NewOpensADesignedFormAndTurnsDesignAndSaveOn()
		{
			Ui.Click(demo, "miNewForm_Click");
			Assert.True(designer.DesignedForm.Visible);
			Assert.True(Ui.Field<ToolBarButton>(demo, "tbDesign").Enabled);
			Assert.True(Ui.Field<ToolBarButton>(demo, "tbSaveForm").Enabled);
			Assert.True(Enabled("miDesign"));
		}

		[Fact]
		public void DesignShowsPropertiesAndToolboxBesideTheFormAndClosingTheFormEndsIt()
		{
			StartDesign();
			Form properties = Ui.Field<Form>(demo, "propertyWindow");
			Form toolbox = Ui.Field<Form>(demo, "toolbox");
			Assert.True(designer.Active && properties.Visible && toolbox.Visible);
			// The properties window must stand left of the designed form, and the toolbox must
			// begin exactly at the properties window's bottom edge.
			Assert.True(properties.Left < designer.DesignedForm.Left);
			Assert.Equal(properties.Bottom, toolbox.Top);
			Ui.Click(demo, "miDesign_Click");
			Assert.False(designer.Active || properties.Visible || toolbox.Visible);

			// Design is turned on again before the form is closed, to check that closing the form
			// also ends design, clears DesignedForm and disables the Design commands.
			Ui.Click(demo, "miDesign_Click");
			((Form)designer.DesignedForm).Close();
			Assert.False(designer.Active || properties.Visible);
			Assert.Null(designer.DesignedForm);
			Assert.False(Ui.Field<ToolBarButton>(demo, "tbDesign").Enabled || Enabled("miDesign"));
			// Designer is a non-public property, so reflection sets it; with no designed form, the
			// grid is expected to show nothing.
			properties.GetType().GetProperty("Designer", BindingFlags.Instance | BindingFlags.NonPublic).SetValue(properties, designer, null);
			Assert.Null(Ui.Field<PropertyGrid>(properties, "propertyGrid").SelectedObject);
		}

		[Fact]
		public void EachToolboxItemIsPlacedSelectedAndMovedAndResizedOnTheGrid()
		{
			StartDesign();
			Type[] types = { typeof(Button), typeof(ListView), typeof(TabControl), typeof(TreeView), typeof(TextBox), typeof(Label),
				typeof(Panel), typeof(GroupBox), typeof(DataGridView), typeof(ToolTip), typeof(System.Data.DataSet) };
			for (int i = 0; i < types.Length; i++)
			{
				// Four to a row, columns 40 apart and rows 60 apart: for i = 5 the click is at (10
				// + 40, 50 + 60) = (50, 110).
				Place(types[i], 10 + 40 * (i % 4), 50 + 60 * (i / 4));
				IComponent placed = (IComponent)Selection.PrimarySelection;
				Assert.IsType(types[i], placed);
				// The expected name is the type name with a lower-case first letter and 1
				// appended, as dataGridView1 or dataSet1.
				Assert.Equal(char.ToLower(types[i].Name[0]) + types[i].Name.Substring(1) + "1", placed.Site.Name);
				// For a component that is not a control, such as ToolTip or DataSet, the as cast
				// gives null, and Contains must give false.
				Assert.Equal(placed is Control, designer.DesignedForm.Controls.Contains(placed as Control));
			}
			// The click at (10, 50) is expected at (8, 48) and the one at (300, 300) at (304,
			// 304), each coordinate going to the nearest multiple of 8.
			Assert.Equal(new Point(8, 48), designer.DesignedForm.Controls["button1"].Location);

			Control button = Place(typeof(Button), 300, 300);
			Assert.Equal(new Point(304, 304), button.Location);
			// The mouse moves by (13, 21), so (304, 304) becomes (317, 325), which snaps to (320,
			// 328).
			Ui.Drag(designer, button, new Point(5, 5), new Point(5 + 13, 5 + 21));
			Assert.Equal(new Point(320, 328), button.Location);
			// Handle 4 is bottom right, so only the right and bottom edges move: from the default
			// 75 by 23, right 395 + 19 = 414 snaps to 416 and bottom 351 + 6 = 357 snaps to 360,
			// giving 96 by 32.
			Ui.Drag(designer, Ui.Handle(button, 4), new Point(3, 3), new Point(3 + 19, 3 + 6));
			Assert.Equal(new Rectangle(320, 328, 96, 32), button.Bounds);
		}

		[Fact]
		public void PropertiesFollowTheSelectionAndShowTheFormWhenNothingIsSelected()
		{
			StartDesign();
			PropertyGrid grid = Ui.Field<PropertyGrid>(Ui.Field<Form>(demo, "propertyWindow"), "propertyGrid");
			Control button = Place(typeof(Button), 40, 40);
			Assert.Same(button, grid.SelectedObject);
			// (300, 300) is empty form, so nothing is selected and the grid falls back to the form
			// itself.
			Ui.LeftClick(designer, designer.DesignedForm, new Point(300, 300));
			Assert.Equal(0, Selection.SelectionCount);
			Assert.Same(designer.DesignedForm, grid.SelectedObject);

			Ui.LeftClick(designer, button, new Point(3, 3));
			// Set through the property descriptor, the way the property grid sets values, and
			// expected to mark the design dirty.
			TypeDescriptor.GetProperties(button)["Text"].SetValue(button, "OK");
			Assert.Equal("OK", button.Text);
			Assert.True(designer.IsDirty);
		}

		[Fact]
		public void AlignAndSameSizeLineUpWithThePrimaryAndAreOnForTwoOrMore()
		{
			StartDesign();
			Control first = Place(typeof(Button), 40, 40);
			Control second = Place(typeof(Label), 120, 160);
			// Only the label, placed last, is selected here, so these commands must stay off until
			// two controls are selected.
			Assert.False(Enabled("miAlignLeft") || Enabled("miSameBoth"));
			Selection.SetSelectedComponents(new[] { first, second });
			Assert.True(Enabled("miAlignLeft") && Enabled("miSameBoth") && Ui.Field<ToolBarButton>(demo, "tbAlignMiddle").Enabled);

			Ui.Click(demo, "miAlignLeft_Click");
			Assert.Equal(first.Left, second.Left);
			Ui.Call(demo, "mainToolBar_ButtonClick", demo, new ToolBarButtonClickEventArgs(Ui.Field<ToolBarButton>(demo, "tbAlignMiddle")));
			// Middle lines up vertical centres, each computed as top plus half the height with
			// integer division.
			Assert.Equal(first.Top + first.Height / 2, second.Top + second.Height / 2);
			Ui.Click(demo, "miAlignBottom_Click");
			Assert.Equal(first.Bottom, second.Bottom);
			Ui.Click(demo, "miSameBoth_Click");
			Assert.Equal(first.Size, second.Size);
		}

		[Fact]
		public void DeleteCopyAndPasteFromMenuAndKeys()
		{
			StartDesign();
			Assert.False(Enabled("miDeleteSelection"));
			Control button = Place(typeof(Button), 40, 40);
			Assert.True(Enabled("miDeleteSelection") && Enabled("miCopy"));

			Ui.Click(demo, "miCopy_Click");
			Ui.Click(demo, "miPaste_Click");
			Control copy = (Control)Selection.PrimarySelection;
			Assert.Equal("button2", copy.Name);
			// The copy gets the next free name and lands 8 pixels right of and below the original.
			Assert.Equal(button.Location + new Size(8, 8), copy.Location);
			Ui.Send(designer, Ui.KeyDown, copy, Point.Empty, Keys.Delete);
			Assert.True(copy.IsDisposed);

			Selection.SetSelectedComponents(new[] { button });
			// Ctrl+Insert and Shift+Insert act as copy and paste, so one button becomes two.
			Ui.Call(designer, "OnKeyDown", new KeyEventArgs(Keys.Insert | Keys.Control));
			Ui.Call(designer, "OnKeyDown", new KeyEventArgs(Keys.Insert | Keys.Shift));
			Assert.Equal(2, designer.DesignedForm.Controls.OfType<Button>().Count());
			Ui.Click(demo, "miDeleteSelection_Click");
			Assert.Single(designer.DesignedForm.Controls.OfType<Button>());
		}

		[Fact]
		public void UndoAndRedoStepThroughPlacementAndMoveAndFollowTheCounts()
		{
			StartDesign();
			Assert.False(Enabled("miUndo"));
			Control button = Place(typeof(Button), 40, 40);
			Assert.True(Enabled("miUndo"));
			// A move 40 to the right, from (40, 40) to (80, 40), which already lies on the grid.
			Ui.Drag(designer, button, new Point(3, 3), new Point(43, 3));
			Assert.Equal(new Point(80, 40), button.Location);

			Ui.Click(demo, "miUndo_Click");
			// Looked up again by name, so the check holds whether undo restores the same control
			// or a new one.
			button = designer.DesignedForm.Controls["button1"];
			Assert.Equal(new Point(40, 40), button.Location);
			Assert.True(Enabled("miRedo"));
			Ui.Click(demo, "miUndo_Click");
			Assert.Null(designer.DesignedForm.Controls["button1"]);
			Assert.False(Enabled("miUndo"));

			Ui.Click(demo, "miRedo_Click");
			Ui.Click(demo, "miRedo_Click");
			Assert.Equal(new Point(80, 40), designer.DesignedForm.Controls["button1"].Location);
			Assert.False(Enabled("miRedo"));
			Place(typeof(Label), 200, 200);
			Ui.Click(demo, "miUndo_Click");
			Place(typeof(Label), 200, 200);
			// A new placement after an undo must drop the pending redo step.
			Assert.Equal(0, designer.RedoCount);
		}

		[Fact]
		public void UndoGivesBackADefaultSizeAndTheStackingOrder()
		{
			StartDesign();
			Control button = Place(typeof(Button), 40, 40);
			Place(typeof(Button), 48, 48);
			Control label = Place(typeof(Label), 200, 200);
			Func<string> order = () => string.Join(",", designer.DesignedForm.Controls.Cast<Control>().Where(c => c.Site != null).Select(c => c.Name));
			string before = order();
			// The label, placed last, holds the selection, so the button is clicked first to make
			// it selected before its handle is dragged.
			Ui.LeftClick(designer, button, new Point(3, 3));
			// From 75 by 23 at (40, 40): right 115 + 37 = 152 and bottom 63 + 17 = 80 both lie on
			// the grid, giving 112 by 40.
			Ui.Drag(designer, Ui.Handle(button, 4), new Point(3, 3), new Point(3 + 37, 3 + 17));
			Ui.Drag(designer, label, new Point(3, 3), new Point(43, 3));
			Ui.Click(demo, "miUndo_Click");
			// Undoing the label's move must leave the order of the sited controls as it was
			// before.
			Assert.Equal(before, order());
			Ui.Click(demo, "miUndo_Click");
			Assert.Equal(new Size(75, 23), button.Size);
		}

		[Fact]
		public void AListViewIsPastedUndoneSavedAndOpenedWhileDesigningWithTheFormSizeAndNoUndo()
		{
			string path = Path.Combine(Path.GetTempPath(), Guid.NewGuid() + ".xml");
			StartDesign();
			Place(typeof(ListView), 40, 40);
			Ui.Click(demo, "miCopy_Click");
			Ui.Click(demo, "miPaste_Click");
			Ui.Click(demo, "miUndo_Click");
			Assert.Null(designer.DesignedForm.Controls["listView2"]);
			// 560 by 400 is set through the descriptor, so it belongs to the design and is saved;
			// the 640 by 480 set directly afterwards must be replaced by the opened layout.
			TypeDescriptor.GetProperties(designer.DesignedForm)["Size"].SetValue(designer.DesignedForm, new Size(560, 400));
			Ui.Answer(path);
			Ui.Click(demo, "miSaveForm_Click");
			designer.DesignedForm.Size = new Size(640, 480);
			Ui.Answer(path);
			Ui.Click(demo, "miOpenForm_Click");
			// An opened layout starts with an empty undo history.
			Assert.False(Enabled("miUndo"));
			Assert.IsType<ListView>(designer.DesignedForm.Controls["listView1"]);
			Assert.Equal(new Size(560, 400), designer.DesignedForm.Size);
		}

		[Fact]
		public void AControlPlacedOnATabControlGoesToItsPageElseBesideIt()
		{
			StartDesign();
			TabControl tabs = (TabControl)Place(typeof(TabControl), 40, 40);
			ToolboxControl toolbox = Ui.Field<ToolboxEx>(demo, "toolbox").ToolboxCtrl;
			ToolboxItem label = toolbox.GetToolboxItems().Cast<ToolboxItem>().First(i => i.TypeName == typeof(Label).FullName);
			toolbox.SetSelectedToolboxItem(label);
			// With no pages, the label is expected beside the tab control on the form; once a page
			// exists, clicking the selected page must put it on that page.
			Ui.LeftClick(designer, tabs, new Point(20, 20));
			Assert.Same(designer.DesignedForm, ((Control)Selection.PrimarySelection).Parent);
			tabs.TabPages.Add(new TabPage());
			toolbox.SetSelectedToolboxItem(label);
			Ui.LeftClick(designer, tabs.SelectedTab, new Point(20, 20));
			Assert.Same(tabs.SelectedTab, ((Control)Selection.PrimarySelection).Parent);
		}

		/// <summary>
		/// Saves a form with a button through File > Save under the name, opens it again through
		/// File > Open after a fresh start, and gives back the reopened button.
		/// </summary>
		Control SaveAndOpen(string name)
		{
			string path = Path.Combine(Path.GetTempPath(), Guid.NewGuid() + name);
			StartDesign();
			Place(typeof(Button), 40, 40).Text = "Saved";
			Ui.Answer(path);
			Ui.Click(demo, "miSaveForm_Click");
			Assert.False(designer.IsDirty);
			Ui.Click(demo, "miDesign_Click");
			// The old form is disposed so that the reopened layout must build its own button.
			designer.DesignedForm.Dispose();

			Ui.Answer(path);
			Ui.Click(demo, "miOpenForm_Click");
			Assert.True(Ui.Field<ToolBarButton>(demo, "tbDesign").Enabled);
			// Only a file whose name does not end in .xml is expected to begin with an XML
			// declaration.
			Assert.Equal(name != ".xml", File.ReadAllText(path).StartsWith("<?xml"));
			return designer.DesignedForm.Controls["button1"];
		}

		[Fact]
		public void SaveAndOpenAnXmlName()
		{
			Assert.Equal("Saved", SaveAndOpen(".xml").Text);
		}

		[Fact]
		public void SaveAndOpenAnotherName()
		{
			Assert.Equal("Saved", SaveAndOpen(".form").Text);
		}

		[Fact]
		public void OpeningAFileThatIsNoLayoutSaysSo()
		{
			string path = Path.Combine(Path.GetTempPath(), Guid.NewGuid() + ".xml");
			// <html/> is well-formed XML but no form layout, so opening it must show exactly one
			// message, captioned Form layout.
			File.WriteAllText(path, "<html/>");
			Ui.Click(demo, "miNewForm_Click");
			System.Collections.Generic.List<string> captions = Ui.Answer(path, DialogResult.OK);
			Ui.Click(demo, "miOpenForm_Click");
			Assert.Equal(new[] { "Form layout" }, captions);
			// With messages off and a log file set, a bad layout string must throw FormatException
			// and write the reason to the log.
			designer.ShowErrorMessage = false;
			designer.LogFile = path + ".log";
			Assert.Throws<FormatException>(() => designer.LayoutXML = "not xml");
			Assert.Contains("not a form layout", File.ReadAllText(designer.LogFile));
		}

		[Fact]
		public void EndingDesignAsksToSaveOnlyWhenThereAreChangesAndYesSaves()
		{
			StartDesign();
			System.Collections.Generic.List<string> captions = Ui.Answer(DialogResult.No);
			Ui.Click(demo, "miDesign_Click");
			Assert.Empty(captions);

			Ui.Click(demo, "miDesign_Click");
			Place(typeof(Button), 40, 40);
			string path = Path.Combine(Path.GetTempPath(), Guid.NewGuid() + ".xml");
			captions = Ui.Answer(DialogResult.Yes, path);
			Ui.Click(demo, "miDesign_Click");
			// With no changes there was no question; after a placement exactly one is asked, and
			// Yes saves under the given path.
			Assert.Equal(new[] { "Question" }, captions);
			Assert.Contains("button1", File.ReadAllText(path));
		}

		[Fact]
		public void TheVerbIsOnTheSurfaceMenuAndShowsItsMessage()
		{
			StartDesign();
			IMenuCommandService menu = (IMenuCommandService)designer.DesignerHost.GetService(typeof(IMenuCommandService));
			DesignerVerb verb = menu.Verbs.Cast<DesignerVerb>().Single();
			Assert.Equal("Click me", verb.Text);
			System.Collections.Generic.List<string> captions = Ui.Answer(DialogResult.OK);
			verb.Invoke();
			Assert.Single(captions);
		}

		[Fact]
		public void ViewMenuShowsAndHidesTheWindowsWithCheckMarks()
		{
			Ui.Click(demo, "miPropertyWindow_Click");
			Ui.Click(demo, "miToolBox_Click");
			Assert.True(Enabled("miPropertyWindow") && Ui.Field<MenuItem>(demo, "miPropertyWindow").Checked);
			Assert.True(Ui.Field<MenuItem>(demo, "miToolBox").Checked && Ui.Field<Form>(demo, "toolbox").Visible);
			Ui.Field<Form>(demo, "toolbox").Close();
			// Closing the toolbox window directly must clear its check mark too.
			Assert.False(Ui.Field<MenuItem>(demo, "miToolBox").Checked);
			Ui.Click(demo, "miPropertyWindow_Click");
			Assert.False(Ui.Field<Form>(demo, "propertyWindow").Visible || Ui.Field<MenuItem>(demo, "miPropertyWindow").Checked);
		}

		[Fact]
		public void AboutShowsTheBoxAndExitCloses()
		{
			System.Collections.Generic.List<string> captions = Ui.Answer(DialogResult.OK);
			Ui.Click(demo, "miAbout_Click");
			Assert.Equal(new[] { "About" }, captions);
			Ui.Click(demo, "miExitDesigner_Click");
			Assert.True(demo.IsDisposed || !demo.Visible);
		}
	}
}
