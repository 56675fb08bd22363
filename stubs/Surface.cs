// Replacement of the designer library (which cannot be had), written from its callers in this
// repository: see README.md. Design mode on the live form: input, selection frames, the tray and
// dropping.
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.ComponentModel.Design;
using System.Drawing;
using System.Drawing.Design;
using System.Windows.Forms;
using System.Windows.Forms.Design;

namespace Greatis.FormDesigner
{
	/// <summary>
	/// While designing, a message filter takes the mouse and key input meant for the designed
	/// controls: clicks select, drags move and resize on the grid, a right click shows the verbs,
	/// keys go to Designer.KeyDown. Selected controls get a frame with grab handles; non-visual
	/// components sit in a tray at the top of the designed form.
	/// Panels show a dashed outline while designing.
	/// </summary>
	internal class Surface : IMessageFilter
	{
		private const int WM_KEYFIRST = 0x100, WM_KEYDOWN = 0x100, WM_SYSKEYDOWN = 0x104, WM_KEYLAST = 0x109;
		private const int WM_MOUSEFIRST = 0x200, WM_MOUSEMOVE = 0x200, WM_LBUTTONDOWN = 0x201, WM_LBUTTONUP = 0x202;
		private const int WM_RBUTTONUP = 0x205, WM_MOUSELAST = 0x20E;

		private readonly Designer designer;
		private readonly DesignerHost host;
		private readonly Dictionary<Control, Grip[]> frames = new Dictionary<Control, Grip[]>();
		private readonly List<Control> hooked = new List<Control>();
		private FlowLayoutPanel tray;
		private bool running;

		// The mouse operation in progress: the controls it moves or resizes, their bounds when it
		// began, and the grab handle (-1 for a move).
		private bool mouseDown;
		private bool dragging;
		private Point dragStart;
		private Control[] dragControls;
		private Rectangle[] dragBounds;
		private int dragHandle;

		public Surface(Designer designer, DesignerHost host)
		{
			this.designer = designer;
			this.host = host;
			host.Selection.SelectionChanged += delegate { Refresh(); };
			host.ComponentAdded += delegate { Refresh(); };
			host.ComponentRemoved += delegate { Refresh(); };
			host.ComponentChanged += delegate { SyncFrames(); };
		}

		public void Start()
		{
			if (running || designer.DesignedForm == null)
				return;
			running = true;
			Application.AddMessageFilter(this);
			host.Selection.Reset();
		}

		public void Stop()
		{
			if (!running)
				return;
			Application.RemoveMessageFilter(this);
			EndDrag();
			host.Selection.SetSelectedComponents(new object[0]);
			running = false;
			Refresh();
			foreach (Control target in hooked)
			{
				if (designer.DropHandlers.Count > 0)
					target.AllowDrop = false;
				target.DragEnter -= new DragEventHandler(OnDragOver);
				target.DragOver -= new DragEventHandler(OnDragOver);
				target.DragDrop -= new DragEventHandler(OnDragDrop);
				target.Paint -= new PaintEventHandler(OutlinePanel);
				target.Invalidate();
			}
			hooked.Clear();
		}

		/// <summary>
		/// Brings the tray, the frames and the designed controls' hooks in line with the design:
		/// panels show a dashed outline, and with drop handlers registered all take drops.
		/// </summary>
		public void Refresh()
		{
			Control root = designer.DesignedForm;
			SyncTray(running ? root : null);
			SyncFrames();
			if (!running)
				return;
			foreach (IComponent component in designer.Components())
			{
				Control target = component as Control;
				if (target == null || hooked.Contains(target))
					continue;
				if (target is Panel && target != root)
				{
					target.Paint += new PaintEventHandler(OutlinePanel);
					target.Invalidate();
				}
				if (designer.DropHandlers.Count > 0)
				{
					target.AllowDrop = true;
					target.DragEnter += new DragEventHandler(OnDragOver);
					target.DragOver += new DragEventHandler(OnDragOver);
					target.DragDrop += new DragEventHandler(OnDragDrop);
				}
				hooked.Add(target);
			}
		}

		private void OutlinePanel(object sender, PaintEventArgs e)
		{
			Control panel = (Control)sender;
			ControlPaint.DrawBorder(e.Graphics, panel.ClientRectangle, SystemColors.ControlDark, ButtonBorderStyle.Dashed);
		}

		#region Input

		public bool PreFilterMessage(ref Message m)
		{
			Control root = designer.DesignedForm;
			bool mouse = m.Msg >= WM_MOUSEFIRST && m.Msg <= WM_MOUSELAST;
			bool key = m.Msg >= WM_KEYFIRST && m.Msg <= WM_KEYLAST;
			if (root == null || !(mouse || key))
				return false;
			Control target = Control.FromChildHandle(m.HWnd);
			bool inside = false;
			for (Control c = target; c != null; c = c.Parent)
				inside |= c == root;
			if (mouseDown && (m.Msg == WM_MOUSEMOVE || m.Msg == WM_LBUTTONUP))
				inside = true;
			if (!inside)
				return false;
			if (key)
			{
				if (m.Msg == WM_KEYDOWN || m.Msg == WM_SYSKEYDOWN)
					designer.OnKeyDown(new KeyEventArgs((Keys)(int)(long)m.WParam | Control.ModifierKeys));
				return true;
			}
			switch (m.Msg)
			{
				case WM_LBUTTONDOWN:
					OnMouseDown(target);
					break;
				case WM_MOUSEMOVE:
					OnMouseMove();
					break;
				case WM_LBUTTONUP:
					EndDrag();
					break;
				case WM_RBUTTONUP:
					OnRightClick(target);
					break;
			}
			return true;
		}

		/// <summary>
		/// The component a click on this control means: a tray item's component, a handle's
		/// control, or the nearest designed control.
		/// </summary>
		private IComponent HitComponent(Control target)
		{
			if (target != null && target.Parent == tray && target.Tag is IComponent)
				return (IComponent)target.Tag;
			if (target is Grip)
				return ((Grip)target).Target;
			while (target != null && !designer.IsDesigned(target))
				target = target.Parent;
			return target ?? designer.DesignedForm;
		}

		private void OnMouseDown(Control target)
		{
			Control root = designer.DesignedForm;
			Form form = root.FindForm();
			if (form != null)
				form.Activate();
			root.Focus();
			Grip grip = target as Grip;
			if (grip != null && grip.Index >= 0)
			{
				BeginDrag(new Control[] { grip.Target }, grip.Index);
				return;
			}
			IComponent hit = HitComponent(target);
			IToolboxService toolbox = host.Toolbox;
			ToolboxItem item = toolbox == null ? null : toolbox.GetSelectedToolboxItem(host);
			if (item != null)
			{
				Place(item, designer.ContainerOf(hit as Control));
				toolbox.SelectedToolboxItemUsed();
			}
			else if ((Control.ModifierKeys & Keys.Control) != 0)
			{
				if (hit != root)
					host.Selection.SetSelectedComponents(new object[] { hit }, SelectionTypes.Toggle);
			}
			else if (hit == root)
			{
				host.Selection.SetSelectedComponents(new object[0]);
			}
			else
			{
				if (!host.Selection.GetComponentSelected(hit))
					host.Selection.SetSelectedComponents(new object[] { hit });
				BeginDrag(designer.SelectedControls().ToArray(), -1);
			}
		}

		/// <summary>
		/// Creates the toolbox item's component through the host at the mouse: a control into the
		/// container, anything else into the tray; then selects it.
		/// </summary>
		private void Place(ToolboxItem item, Control container)
		{
			Type type = host.GetType(item.TypeName + ", " + item.AssemblyName.FullName);
			IComponent component = null;
			designer.Change(delegate
			{
				component = host.CreateComponent(type);
				Control control = component as Control;
				if (control != null)
				{
					control.Text = control.Name;
					PutAt(control, container, Control.MousePosition);
				}
			});
			host.Selection.SetSelectedComponents(new object[] { component });
		}

		/// <summary>
		/// Puts the control into the container, in front, at the screen point snapped to the grid.
		/// </summary>
		private void PutAt(Control control, Control container, Point screen)
		{
			container.Controls.Add(control);
			control.Location = designer.Snap(container.PointToClient(screen));
			control.BringToFront();
		}

		private void BeginDrag(Control[] controls, int handle)
		{
			mouseDown = true;
			dragging = false;
			dragStart = Control.MousePosition;
			dragControls = controls;
			dragHandle = handle;
			dragBounds = new Rectangle[controls.Length];
			for (int i = 0; i < controls.Length; i++)
				dragBounds[i] = controls[i].Bounds;
		}

		/// <summary>
		/// Past the drag threshold, moves or resizes the dragged controls by the mouse's way from
		/// where it went down, snapped to the grid, as one undo step.
		/// </summary>
		private void OnMouseMove()
		{
			if (!mouseDown)
				return;
			Size delta = new Size(Control.MousePosition.X - dragStart.X, Control.MousePosition.Y - dragStart.Y);
			if (!dragging)
			{
				Size threshold = SystemInformation.DragSize;
				if (Math.Abs(delta.Width) < threshold.Width && Math.Abs(delta.Height) < threshold.Height)
					return;
				dragging = true;
				designer.BeginChange();
			}
			for (int i = 0; i < dragControls.Length; i++)
			{
				Rectangle bounds = dragHandle < 0 ? new Rectangle(designer.Snap(dragBounds[i].Location + delta), dragBounds[i].Size)
					: Resize(dragBounds[i], delta, dragHandle);
				if (bounds.Location != dragControls[i].Location)
					Designer.SetProperty(dragControls[i], "Location", bounds.Location);
				if (bounds.Size != dragControls[i].Size)
					Designer.SetProperty(dragControls[i], "Size", bounds.Size);
			}
		}

		/// <summary>
		/// Handles: 0 top left, 1 top, 2 top right, 3 right, 4 bottom right, 5 bottom, 6 bottom
		/// left, 7 left. The edges a handle holds follow the mouse; a size stays one grid step at
		/// least.
		/// </summary>
		private Rectangle Resize(Rectangle bounds, Size delta, int handle)
		{
			Size grid = designer.GridSize;
			int left = bounds.Left, top = bounds.Top, right = bounds.Right, bottom = bounds.Bottom;
			if (handle == 0 || handle == 6 || handle == 7)
				left = Math.Min(designer.Snap(left + delta.Width, grid.Width), right - Math.Max(grid.Width, 1));
			if (handle >= 2 && handle <= 4)
				right = Math.Max(designer.Snap(right + delta.Width, grid.Width), left + Math.Max(grid.Width, 1));
			if (handle <= 2)
				top = Math.Min(designer.Snap(top + delta.Height, grid.Height), bottom - Math.Max(grid.Height, 1));
			if (handle >= 4 && handle <= 6)
				bottom = Math.Max(designer.Snap(bottom + delta.Height, grid.Height), top + Math.Max(grid.Height, 1));
			return Rectangle.FromLTRB(left, top, right, bottom);
		}

		private void EndDrag()
		{
			if (dragging)
				designer.EndChange();
			mouseDown = false;
			dragging = false;
		}

		/// <summary>
		/// Selects what is under the mouse, unless it is selected already, and shows the verbs.
		/// </summary>
		private void OnRightClick(Control target)
		{
			IComponent hit = HitComponent(target);
			if (hit != designer.DesignedForm && !host.Selection.GetComponentSelected(hit))
				host.Selection.SetSelectedComponents(new object[] { hit });
			Point at = Control.MousePosition;
			IMenuCommandService menu = (IMenuCommandService)((IServiceProvider)host).GetService(typeof(IMenuCommandService));
			designer.DesignedForm.BeginInvoke(new MethodInvoker(delegate { menu.ShowContextMenu(MenuCommands.SelectionMenu, at.X, at.Y); }));
		}

		#endregion

		#region Tray and frames

		/// <summary>
		/// The tray lists the non-visual components, the selected ones highlighted; it is there
		/// only while there are some.
		/// </summary>
		private void SyncTray(Control root)
		{
			List<IComponent> items = new List<IComponent>();
			foreach (IComponent component in designer.Components())
			{
				if (!(component is Control))
					items.Add(component);
			}
			if (root == null || items.Count == 0)
			{
				if (tray != null && tray.Parent != null)
					tray.Parent.Controls.Remove(tray);
				return;
			}
			if (tray == null)
			{
				tray = new FlowLayoutPanel();
				tray.Dock = DockStyle.Top;
				tray.Height = 30;
				tray.BackColor = SystemColors.ControlLight;
			}
			while (tray.Controls.Count > items.Count)
				tray.Controls[items.Count].Dispose();
			for (int i = 0; i < items.Count; i++)
			{
				if (i == tray.Controls.Count)
				{
					Label label = new Label();
					label.AutoSize = true;
					label.BorderStyle = BorderStyle.FixedSingle;
					label.Margin = new Padding(4);
					tray.Controls.Add(label);
				}
				Control item = tray.Controls[i];
				item.Text = items[i].Site.Name;
				item.Tag = items[i];
				bool selected = host.Selection.GetComponentSelected(items[i]);
				item.BackColor = selected ? SystemColors.Highlight : SystemColors.Window;
				item.ForeColor = selected ? SystemColors.HighlightText : SystemColors.WindowText;
			}
			if (tray.Parent != root)
			{
				root.Controls.Add(tray);
				tray.SendToBack();
			}
		}

		/// <summary>
		/// Each selected control gets a frame of four lines and eight grab handles, laid in its
		/// parent over its edges; the primary selection's handles are filled.
		/// </summary>
		private void SyncFrames()
		{
			List<Control> selected = running ? designer.SelectedControls() : new List<Control>();
			foreach (Control control in new List<Control>(frames.Keys))
			{
				if (selected.Contains(control) && !control.IsDisposed && control.Parent != null)
					continue;
				foreach (Grip grip in frames[control])
					grip.Dispose();
				frames.Remove(control);
			}
			for (int i = 0; i < selected.Count; i++)
			{
				Control control = selected[i];
				if (control.IsDisposed || control.Parent == null)
					continue;
				Grip[] grips;
				if (!frames.TryGetValue(control, out grips))
				{
					grips = new Grip[12];
					for (int index = 0; index < 12; index++)
						grips[index] = new Grip(control, index < 8 ? index : -1);
					frames[control] = grips;
				}
				Rectangle b = control.Bounds;
				int[] xs = { b.Left, b.Left + b.Width / 2 - 3, b.Right - 7 };
				int[] ys = { b.Top, b.Top + b.Height / 2 - 3, b.Bottom - 7 };
				int[,] cells = { { 0, 0 }, { 1, 0 }, { 2, 0 }, { 2, 1 }, { 2, 2 }, { 1, 2 }, { 0, 2 }, { 0, 1 } };
				Rectangle[] lines = { new Rectangle(b.Left, b.Top, b.Width, 1), new Rectangle(b.Left, b.Bottom - 1, b.Width, 1),
					new Rectangle(b.Left, b.Top, 1, b.Height), new Rectangle(b.Right - 1, b.Top, 1, b.Height) };
				for (int index = 11; index >= 0; index--)
				{
					Grip grip = grips[index];
					if (grip.Parent != control.Parent)
						control.Parent.Controls.Add(grip);
					grip.Bounds = index < 8 ? new Rectangle(xs[cells[index, 0]], ys[cells[index, 1]], 7, 7) : lines[index - 8];
					grip.BackColor = index >= 8 || i == 0 ? SystemColors.ControlText : SystemColors.Window;
					grip.BringToFront();
				}
			}
		}

		#endregion

		#region Dropping

		private string DropFormat(IDataObject data)
		{
			foreach (string format in designer.DropHandlers.Keys)
			{
				if (data.GetDataPresent(format))
					return format;
			}
			return null;
		}

		private void OnDragOver(object sender, DragEventArgs e)
		{
			e.Effect = DropFormat(e.Data) != null ? DragDropEffects.Copy : DragDropEffects.None;
		}

		/// <summary>
		/// Hands the drop to the registered callback, as one undo step; each control it returns
		/// without a parent goes into the container at the drop point. What it returns is selected.
		/// </summary>
		private void OnDragDrop(object sender, DragEventArgs e)
		{
			string format = DropFormat(e.Data);
			if (format == null)
				return;
			Control container = designer.ContainerOf(sender as Control);
			Point at = new Point(e.X, e.Y);
			IComponent[] made = new IComponent[0];
			designer.Change(delegate
			{
				made = designer.DropHandlers[format](format, e.Data, host);
				foreach (IComponent component in made)
				{
					Control control = component as Control;
					if (control != null && control.Parent == null)
						PutAt(control, container, at);
				}
			});
			if (made.Length > 0)
				host.Selection.SetSelectedComponents(made);
		}

		#endregion
	}

	/// <summary>
	/// A grab handle (Index 0 to 7) or a frame line (Index -1) of a selected control.
	/// </summary>
	internal class Grip : Panel
	{
		public readonly Control Target;
		public readonly int Index;

		public Grip(Control target, int index)
		{
			Target = target;
			Index = index;
			if (index >= 0)
				BorderStyle = BorderStyle.FixedSingle;
			Cursor = index < 0 ? Cursors.SizeAll : index % 4 == 0 ? Cursors.SizeNWSE : index % 4 == 2 ? Cursors.SizeNESW
				: index % 4 == 1 ? Cursors.SizeNS : Cursors.SizeWE;
		}
	}
}
