/*
 * Tests the Timer program's Form1: its counting label, design mode on designedPanel with a
 * property window, and saving and loading the layout as demo_form.xml in the working folder. Each
 * test creates its own form and reaches private fields and handlers through Ui. Tests that write
 * files run inside InTempFolder, so one test's saved layout never reaches another. DesignAndSave
 * runs a whole session (start, design, change, save, stop design), so a second Form1 created
 * afterwards behaves as after a restart. TrayItem finds a non-visual component's control in the
 * designer surface's tray by its text.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.IO;
using System.Windows.Forms;
using Greatis.FormDesigner;
using Xunit;

namespace ProgramsTests
{
	/// <summary>
	/// 001_Timer: the counter, design mode on the panel, save and load.
	/// </summary>
	public class TimerTests : IDisposable
	{
		public void Dispose()
		{
			// Runs after each test. It disposes any form still open, such as the property window,
			// and stops any dialog answering.
			Ui.DisposeForms();
		}

		[Fact]
		public void TickCountsUpInTheLabel()
		{
			using (Timer.Form1 form = new Timer.Form1())
			{
				form.Show();
				Label label = Ui.Field<Label>(form, "label1");
				// The label starts at "0" and advances with the timer. Messages are pumped for up
				// to the default 3 seconds.
				Assert.True(Ui.Pump(() => label.Text != "0"));
				Assert.Equal(Ui.Field<int>(form, "counter").ToString(), label.Text);
			}
		}

		[Fact]
		public void DesignShowsThePanelsPropertiesPausesTheCountAndStopTurnsLoadOn()
		{
			Ui.InTempFolder(delegate
			{
				using (Timer.Form1 form = new Timer.Form1())
				{
					form.Show();
					Label label = Ui.Field<Label>(form, "label1");
					Form properties = Ui.Field<Form>(form, "propertyWindow");
					Ui.Click(form, "design_Click");
					Assert.True(properties.Visible);
					// The property window opens at the form's top-right corner.
					Assert.Equal(new Point(form.Right, form.Top), properties.Location);
					Assert.Same(Ui.Field<Panel>(form, "designedPanel"), Ui.Field<PropertyGrid>(properties, "propertyGrid").SelectedObject);
					// While designing, Save is enabled and Load is not.
					Assert.True(Ui.Field<Button>(form, "save").Enabled);
					Assert.False(Ui.Field<Button>(form, "load").Enabled);
					// A tick already on its way when design starts may still land; after it the
					// count stands still.
					Ui.Pump(() => false, 200);
					string paused = label.Text;
					Ui.Pump(() => false, 400);
					Assert.Equal(paused, label.Text);

					// Here the user closes the property window before saving and leaving design
					// mode.
					properties.Close();
					Ui.Click(form, "save_Click");
					Ui.Click(form, "design_Click");
					Assert.False(properties.Visible);
					// Once saved and out of design mode, Load becomes enabled and counting resumes
					// from the paused value.
					Assert.True(Ui.Field<Button>(form, "load").Enabled);
					Assert.True(Ui.Pump(() => label.Text != paused));
					Ui.Click(form, "design_Click");
					// Entering design mode again reopens the property window the user had closed.
					Assert.True(properties.Visible);
				}
			});
		}

		[Fact]
		public void ClickedLabelAndTrayTimerShowInThePropertiesAndTheirEditsTakeEffect()
		{
			using (Timer.Form1 form = new Timer.Form1())
			{
				form.Show();
				Ui.Click(form, "design_Click");
				Designer designer = Ui.Field<Designer>(form, "designer1");
				PropertyGrid grid = Ui.Field<PropertyGrid>(Ui.Field<Form>(form, "propertyWindow"), "propertyGrid");
				Label label = Ui.Field<Label>(form, "label1");
				Ui.LeftClick(designer, label, new Point(label.Width / 2, label.Height / 2));
				Assert.Same(label, grid.SelectedObject);
				// The edit goes through TypeDescriptor, as the property grid does, and must reach
				// the label itself.
				TypeDescriptor.GetProperties(label)["Text"].SetValue(label, "edited");
				Assert.Equal("edited", label.Text);

				System.Timers.Timer timer = Ui.Field<System.Timers.Timer>(form, "timer1");
				// The non-visual timer1 has no place on the panel, so it is clicked through its
				// tray item.
				Control trayItem = TrayItem(designer, "timer1");
				Ui.LeftClick(designer, trayItem, new Point(2, 2));
				Assert.Same(timer, grid.SelectedObject);
				// System.Timers.Timer.Interval is a double, hence 250.0.
				TypeDescriptor.GetProperties(timer)["Interval"].SetValue(timer, 250.0);
				Assert.Equal(250.0, timer.Interval);
				Ui.Click(form, "design_Click");
			}
		}

		internal static Control TrayItem(Designer designer, string name)
		{
			// The tray is reached through the designer's private surface field. Null is returned
			// when no item's Text matches the name.
			foreach (Control item in Ui.Field<Control>(Ui.Field<object>(designer, "surface"), "tray").Controls)
			{
				if (item.Text == name)
					return item;
			}
			return null;
		}

		/// <summary>
		/// Starts the program, changes its design while designing, saves it and quits.
		/// </summary>
		static void DesignAndSave(Action<Timer.Form1> change)
		{
			using (Timer.Form1 form = new Timer.Form1())
			{
				form.Show();
				Ui.Click(form, "design_Click");
				change(form);
				Ui.Click(form, "save_Click");
				Ui.Click(form, "design_Click");
			}
		}

		[Fact]
		public void SaveWritesTheLayoutToDemoFormXml()
		{
			Ui.InTempFolder(delegate
			{
				DesignAndSave(form => Ui.Field<System.Timers.Timer>(form, "timer1").Interval = 250);
				string layout = File.ReadAllText("demo_form.xml");
				// The saved file names the panel and the label, and writes the edited Interval as
				// a Property element.
				Assert.Contains("name=\"designedPanel\"", layout);
				Assert.Contains("name=\"label1\"", layout);
				Assert.Contains("<Property name=\"Interval\">250</Property>", layout);
			});
		}

		[Fact]
		public void LoadAfterARestartPutsTheSavedLabelAndTimerBack()
		{
			Ui.InTempFolder(delegate
			{
				DesignAndSave(delegate(Timer.Form1 form)
				{
					Ui.Field<Label>(form, "label1").ForeColor = Color.Red;
					Ui.Field<System.Timers.Timer>(form, "timer1").Interval = 250;
				});
				using (Timer.Form1 form = new Timer.Form1())
				{
					form.Show();
					// A fresh form that finds the saved file already enables Load before any
					// design.
					Assert.True(Ui.Field<Button>(form, "load").Enabled);
					Ui.Click(form, "load_Click");
					Assert.Equal(Color.Red, Ui.Field<Label>(form, "label1").ForeColor);
					Assert.Equal(250.0, Ui.Field<System.Timers.Timer>(form, "timer1").Interval);
					// The saved Fill docking is restored along with the colour and interval.
					Assert.Equal(DockStyle.Fill, Ui.Field<Label>(form, "label1").Dock);
				}
			});
		}

		[Fact]
		public void LoadAfterARestartPutsAnUndockedLabelAtItsSavedBounds()
		{
			Ui.InTempFolder(delegate
			{
				DesignAndSave(delegate(Timer.Form1 form)
				{
					Label label = Ui.Field<Label>(form, "label1");
					label.Dock = DockStyle.None;
					// The label is undocked and given explicit bounds, which Load must restore
					// exactly.
					label.Bounds = new Rectangle(56, 48, 356, 192);
				});
				using (Timer.Form1 form = new Timer.Form1())
				{
					form.Show();
					// The window's first layout docks the label, as the program builds it; the
					// layout after Load must leave it where the file puts it.
					Ui.Pump(() => false, 300);
					Ui.Click(form, "load_Click");
					Ui.Pump(() => false, 300);
					Assert.Equal(new Rectangle(56, 48, 356, 192), Ui.Field<Label>(form, "label1").Bounds);
				}
			});
		}
	}
}
