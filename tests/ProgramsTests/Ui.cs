using System;
using System.Collections.Generic;
using System.Linq;
using System.Diagnostics;
using System.Drawing;
using System.Reflection;
using System.Windows.Forms;
using Greatis.FormDesigner;
using Xunit;

// The programs' forms share one message loop; their tests run one at a time.
[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace ProgramsTests
{
	/// <summary>
	/// Reaches the programs' own private fields and handlers, and pumps their messages.
	/// </summary>
	static class Ui
	{
		const BindingFlags Any = BindingFlags.Instance | BindingFlags.Static | BindingFlags.Public | BindingFlags.NonPublic;

		public static T Field<T>(object target, string name)
		{
			return (T)target.GetType().GetField(name, Any).GetValue(target);
		}

		public static object Call(object target, string name, params object[] args)
		{
			return target.GetType().GetMethod(name, Any).Invoke(target, args);
		}

		/// <summary>
		/// Calls an event handler of the form with an empty EventArgs.
		/// </summary>
		public static void Click(object form, string handler)
		{
			Call(form, handler, form, EventArgs.Empty);
		}

		public const int MouseMove = 0x200, LeftDown = 0x201, LeftUp = 0x202, RightUp = 0x205, KeyDown = 0x100;

		/// <summary>
		/// Hands the designer's input filter a message for the control, with the mouse at this
		/// point of it, as the message loop does for a user's input.
		/// </summary>
		public static void Send(Designer designer, int msg, Control control, Point at, Keys key = Keys.None)
		{
			Cursor.Position = control.PointToScreen(at);
			Message m = Message.Create(control.Handle, msg, (IntPtr)(int)key, IntPtr.Zero);
			Field<IMessageFilter>(designer, "surface").PreFilterMessage(ref m);
		}

		public static void LeftClick(Designer designer, Control control, Point at)
		{
			Send(designer, LeftDown, control, at);
			Send(designer, LeftUp, control, at);
		}

		public static void Drag(Designer designer, Control control, Point from, Point to)
		{
			Send(designer, LeftDown, control, from);
			Send(designer, MouseMove, control, to);
			Send(designer, LeftUp, control, to);
		}

		/// <summary>
		/// The grab handle (0 top left to 7 left, clockwise) of a selected control.
		/// </summary>
		public static Control Handle(Control selected, int index)
		{
			foreach (Control c in selected.Parent.Controls)
			{
				if (c.GetType().Name == "Grip" && Field<Control>(c, "Target") == selected && Field<int>(c, "Index") == index)
					return c;
			}
			return null;
		}

		static System.Windows.Forms.Timer answering;

		/// <summary>
		/// Answers the dialogs that the code under test opens next, in order: a DialogResult
		/// presses that button of a message box, a string types that path into a file dialog and
		/// presses its Save or Open button, again until the dialog has gone; dialogs left
		/// unanswered by an earlier call are no longer answered. Gives back the captions of the
		/// message boxes answered. Mono's file dialog opens in the Desktop folder and first
		/// reports it when it is missing, so the folder is made.
		/// </summary>
		public static List<string> Answer(params object[] answers)
		{
			System.IO.Directory.CreateDirectory(Environment.GetFolderPath(Environment.SpecialFolder.Desktop));
			List<string> captions = new List<string>();
			Queue<object> queue = new Queue<object>(answers);
			Form answered = null;
			if (answering != null)
				answering.Stop();
			System.Windows.Forms.Timer timer = answering = new System.Windows.Forms.Timer();
			timer.Interval = 50;
			timer.Tick += delegate
			{
				if (answered != null && !answered.Visible)
				{
					queue.Dequeue();
					answered = null;
				}
				if (queue.Count == 0)
				{
					timer.Stop();
					return;
				}
				string kind = queue.Peek() is string ? "DialogForm" : "MessageBoxForm";
				answered = answered ?? Application.OpenForms.Cast<Form>().LastOrDefault(f => f.Visible && f.GetType().Name == kind);
				if (answered == null)
					return;
				if (queue.Peek() is DialogResult)
				{
					if (answered.DialogResult == DialogResult.None)
						captions.Add(answered.Text);
					answered.DialogResult = (DialogResult)queue.Peek();
					return;
				}
				ComboBox name = answered.Controls.OfType<ComboBox>().FirstOrDefault(c => c.GetType() == typeof(ComboBox) && c.DropDownStyle == ComboBoxStyle.DropDown);
				Button ok = answered.Controls.OfType<Button>().FirstOrDefault(b => b.Text.Replace("&", "") == "Save" || b.Text.Replace("&", "") == "Open");
				if (name != null && ok != null)
				{
					name.Text = (string)queue.Peek();
					ok.PerformClick();
				}
			};
			timer.Start();
			return captions;
		}

		/// <summary>
		/// Disposes every form still open, the programs' tool windows too, and stops answering
		/// dialogs: what a test leaves behind.
		/// </summary>
		public static void DisposeForms()
		{
			if (answering != null)
				answering.Stop();
			foreach (Form form in Application.OpenForms.Cast<Form>().ToList())
				form.Dispose();
		}

		/// <summary>
		/// Runs the test in a new empty working folder.
		/// </summary>
		public static void InTempFolder(Action test)
		{
			string before = Environment.CurrentDirectory;
			Environment.CurrentDirectory = System.IO.Directory.CreateDirectory(
				System.IO.Path.Combine(System.IO.Path.GetTempPath(), Guid.NewGuid().ToString())).FullName;
			try
			{
				test();
			}
			finally
			{
				Environment.CurrentDirectory = before;
			}
		}

		/// <summary>
		/// Pumps messages until the condition holds or the time is up; returns the condition.
		/// </summary>
		public static bool Pump(Func<bool> until, int milliseconds = 3000)
		{
			Stopwatch watch = Stopwatch.StartNew();
			while (!until() && watch.ElapsedMilliseconds < milliseconds)
				Application.DoEvents();
			return until();
		}
	}
}
