/*
 * Drives the DragDemo main form and its Designer the way a user would. Each test builds its own
 * Form1, shows it, and reaches the designer, tool windows and font list through private fields by
 * reflection with Ui. Place picks a toolbox item by full type name and clicks the designed form,
 * so the designer creates the component and selects it. Drop converts a point to screen
 * coordinates, moves the cursor there, and raises OnDragDrop on a control. Tests that need the
 * designer first call design_Click to start design mode, and Dispose disposes every form still
 * open after each test.
 */
using System;
using System.ComponentModel;
using System.ComponentModel.Design;
using System.Drawing;
using System.Drawing.Design;
using System.Linq;
using System.Windows.Forms;
using DragDemo;
using Greatis.FormDesigner;
using Xunit;

namespace ProgramsTests
{
	/// <summary>
	/// 004_DragDemo: design windows, toolbox categories, the fonts window and drops.
	/// </summary>
	public class DragDemoTests : IDisposable
	{
		/// <summary>
		/// xUnit builds a new class instance for each test, so each test gets a fresh main form and
		/// designer.
		/// </summary>
		readonly Form1 main = new Form1();
		readonly Designer designer;

		public DragDemoTests()
		{
			main.Show();
			// The Designer is the main form's private designer1. Selection, Place and the asserts
			// all go through its DesignerHost.
			designer = Ui.Field<Designer>(main, "designer1");
		}

		public void Dispose()
		{
			Ui.DisposeForms();
		}

		ISelectionService Selection
		{
			// The selection is read from the host's service on each use, so it always reflects
			// what the last click or drop selected.
			get { return (ISelectionService)designer.DesignerHost.GetService(typeof(ISelectionService)); }
		}

		Control Place(string typeName, int x, int y)
		{
			IToolboxService toolbox = (IToolboxService)designer.DesignerHost.GetService(typeof(IToolboxService));
			// First throws InvalidOperationException when no toolbox item has exactly this
			// TypeName, for example "System.Windows.Forms.TreeView".
			toolbox.SetSelectedToolboxItem(toolbox.GetToolboxItems().Cast<ToolboxItem>().First(i => i.TypeName == typeName));
			// A click on the designed form while a toolbox item is selected creates that item at
			// the clicked client point.
			Ui.LeftClick(designer, designer.DesignedForm, new Point(x, y));
			// The as-cast gives null for a non-visual component such as a Timer, so callers
			// placing components ignore the result.
			return Selection.PrimarySelection as Control;
		}

		/// <summary>
		/// Drops the data on the control at the point, as a user's drop reaches the designer.
		/// </summary>
		void Drop(Control target, Point at, IDataObject data)
		{
			// DragEventArgs carries screen coordinates, so the client point is converted first.
			Point screen = target.PointToScreen(at);
			Cursor.Position = screen;
			// OnDragDrop is protected, so it is invoked by reflection. KeyState 0 means no keys or
			// buttons are held, and Copy is both the allowed and the chosen effect.
			Ui.Call(target, "OnDragDrop", new DragEventArgs(data, 0, screen.X, screen.Y, DragDropEffects.Copy, DragDropEffects.Copy));
		}

		[Fact]
		public void DesignOpensTheFormBelowWithToolWindowsStackedAtItsRight()
		{
			// design_Click toggles design mode: this first call opens the design windows, and the
			// later call closes them.
			Ui.Click(main, "design_Click");
			Form properties = Ui.Field<Form>(main, "properties"), toolbox = Ui.Field<Form>(main, "toolbox"), fonts = Ui.Field<Form>(main, "fonts");
			// The designed form sits directly below the main form, at its left edge and bottom.
			Assert.Equal(new Point(main.Left, main.Bottom), designer.DesignedForm.Location);
			Assert.True(designer.Active && properties.Visible && toolbox.Visible && fonts.Visible);
			// The tool windows chain downward: properties to the right of the designed form, the
			// toolbox under properties, and the fonts window under the toolbox.
			Assert.Equal(designer.DesignedForm.Right, properties.Left);
			Assert.Equal(properties.Bottom, toolbox.Top);
			Assert.Equal(toolbox.Bottom, fonts.Top);
			fonts.Close();
			// Closing the fonts window only hides it; the form object survives and can be shown
			// again.
			Assert.False(fonts.Visible || fonts.IsDisposed);
			Ui.Click(main, "design_Click");
			Assert.False(designer.Active || properties.Visible || toolbox.Visible);
		}

		[Fact]
		public void ToolboxItemsSitInTheirCategoriesAndArePlacedWithThePropertiesFollowing()
		{
			Ui.Click(main, "design_Click");
			IToolboxService toolbox = (IToolboxService)designer.DesignerHost.GetService(typeof(IToolboxService));
			// Category order is checked, not just membership.
			Assert.Equal(new[] { "General", "Additional", "Components" }, toolbox.CategoryNames.Cast<string>());
			Assert.Equal(4, toolbox.GetToolboxItems("General").Count);
			Assert.Equal(new[] { "TreeView", "ListView" }, toolbox.GetToolboxItems("Additional").Cast<ToolboxItem>().Select(i => i.DisplayName));
			PropertyGrid grid = Ui.Field<PropertyGrid>(Ui.Field<Form>(main, "properties"), "propertyGrid1");
			// Placing at (16,16) parents the TreeView on the designed form, and the property grid
			// follows the new selection.
			Control tree = Place(typeof(TreeView).FullName, 16, 16);
			Assert.Same(designer.DesignedForm, tree.Parent);
			Assert.Same(tree, grid.SelectedObject);
			Place(typeof(System.Windows.Forms.Timer).FullName, 100, 100);
			// A non-visual Timer also becomes the grid's selected object after placement.
			Assert.IsType<System.Windows.Forms.Timer>(grid.SelectedObject);
		}

		static Control FontList(FontForm fonts)
		{
			// The list is the private field fonts of the FontControl fontControl1, which sits
			// inside the fonts window.
			return Ui.Field<Control>(Ui.Field<Control>(fonts, "fontControl1"), "fonts");
		}

		[Fact]
		public void FontsListTheInstalledFamiliesAndASizeChangeRemeasuresTheRows()
		{
			FontForm fonts = Ui.Field<FontForm>(main, "fonts");
			fonts.Show();
			ListBox list = (ListBox)FontList(fonts);
			// Only families offering a Regular style are expected in the list.
			int regular = new System.Drawing.Text.InstalledFontCollection().Families.Count(f => f.IsStyleAvailable(FontStyle.Regular));
			Assert.Equal(regular, list.Items.Count);
			int height = list.GetItemRectangle(0).Height;
			// Raising the size spinner to 24 must make the row height grow while keeping the same
			// row count.
			Ui.Field<NumericUpDown>(Ui.Field<Control>(fonts, "fontControl1"), "fontSizeUpDn").Value = 24;
			Assert.True(list.GetItemRectangle(0).Height > height);
			Assert.Equal(regular, list.Items.Count);
		}

		[Fact]
		public void ARowIsHitAndHighlightedUnderTheMouse()
		{
			FontForm fonts = Ui.Field<FontForm>(main, "fonts");
			fonts.Show();
			ListBox list = (ListBox)FontList(fonts);
			Rectangle second = list.GetItemRectangle(1);
			Point inside = new Point(second.X + 2, second.Y + 2);
			// GetItemAt maps a client point to a row index. A point 2 pixels inside row 1 gives 1,
			// and (-5,-5) gives -1.
			Assert.Equal(1, Ui.Call(list, "GetItemAt", inside));
			Assert.Equal(-1, Ui.Call(list, "GetItemAt", new Point(-5, -5)));
			Cursor.Position = list.PointToScreen(inside);
			// The cursor is moved too, and no button is pressed, yet the row under the mouse is
			// recorded in curSelected.
			Ui.Call(list, "OnMouseDown", new MouseEventArgs(MouseButtons.None, 1, inside.X, inside.Y, 0));
			Assert.Equal(1, Ui.Field<int>(list, "curSelected"));
		}

		[Fact]
		public void StyleNamesFollowBoldAndItalic()
		{
			Control list = FontList(Ui.Field<FontForm>(main, "fonts"));
			// Regular gives an empty name. Underline is dropped, and Bold and Italic are joined
			// with a space in that order.
			Assert.Equal("", Ui.Call(list, "FontStyleToString", FontStyle.Regular));
			Assert.Equal("Bold", Ui.Call(list, "FontStyleToString", FontStyle.Bold));
			Assert.Equal("Italic", Ui.Call(list, "FontStyleToString", FontStyle.Italic));
			Assert.Equal("Bold Italic", Ui.Call(list, "FontStyleToString", FontStyle.Bold | FontStyle.Italic | FontStyle.Underline));
		}

		[Fact]
		public void TheListStretchesToTheControlBelowItsTop()
		{
			Control fontControl = Ui.Field<Control>(Ui.Field<FontForm>(main, "fonts"), "fontControl1");
			fontControl.Dock = DockStyle.None;
			fontControl.Size = new Size(400, 384);
			// With the control undocked at 400×384, the list starts 56 pixels down and fills the
			// rest: width 400, height 384 − 56 = 328.
			Assert.Equal(new Rectangle(0, 56, 400, 328), Ui.Field<Control>(fontControl, "fonts").Bounds);
		}

		[Fact]
		public void AFontRowDroppedOnAControlGivesItThatFontAtTheChosenSizeAndStyle()
		{
			Ui.Click(main, "design_Click");
			Control label = Place(typeof(Label).FullName, 16, 16);
			Font before = designer.DesignedForm.Font;
			FontFamily family = FontFamily.GenericSerif;
			// The drop is aimed at the label's centre, under FontDataObject's own format name, so
			// the label takes the family, size 20 and italic.
			Drop(label, new Point(label.Width / 2, label.Height / 2), new DataObject(FontDataObject.format, new FontDataObject(family, FontStyle.Italic, 20)));
			Assert.Equal(family.Name, label.Font.FontFamily.Name);
			Assert.Equal(20f, label.Font.Size);
			Assert.True(label.Font.Italic);

			// A font dropped on an empty spot of the designed form changes nothing: the label
			// keeps size 20, the form keeps the very same Font instance, and no label is added.
			Drop(designer.DesignedForm, new Point(200, 200), new DataObject(FontDataObject.format, new FontDataObject(family, FontStyle.Bold, 30)));
			Assert.Equal(20f, label.Font.Size);
			Assert.Same(before, designer.DesignedForm.Font);
			Assert.Single(designer.DesignedForm.Controls.OfType<Label>());
		}

		[Fact]
		public void DroppedTextBecomesASelectedLabelAtTheDropPoint()
		{
			Ui.Click(main, "design_Click");
			Drop(designer.DesignedForm, new Point(102, 62), new DataObject(DataFormats.Text, "Hello"));
			Label label = Assert.IsType<Label>(Selection.PrimarySelection);
			Assert.Same(designer.DesignedForm, label.Parent);
			// Dropping at (102,62) puts the label 2 pixels right of and below the drop point.
			Assert.Equal(new Point(104, 64), label.Location);
			// The label's text may be set only after further messages, so messages are pumped
			// until it appears.
			Assert.True(Ui.Pump(() => label.Text == "Hello"));
			// Creating the label counts as exactly one undo step.
			Assert.Equal(1, designer.UndoCount);
		}

		[Fact]
		public void TextDroppedOnATabControlBecomesALabelBesideIt()
		{
			Ui.Click(main, "design_Click");
			Control tabs = Place(typeof(TabControl).FullName, 16, 16);
			Drop(tabs, new Point(20, 20), new DataObject(DataFormats.Text, "Hello"));
			// The new label's parent is the designed form, not the TabControl it was dropped on.
			Assert.Same(designer.DesignedForm, Assert.IsType<Label>(Selection.PrimarySelection).Parent);
		}
	}
}
