// Replacement of the designer library (which cannot be had), written from its callers in this
// repository: see README.md. The Designer component: design mode, layout, undo and edits.
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.ComponentModel.Design;
using System.Drawing;
using System.IO;
using System.Windows.Forms;
using System.Xml;

namespace Greatis.FormDesigner
{
	/// <summary>
	/// Puts a live form (or any control) into design mode and edits it.
	/// </summary>
	public class Designer : Component
	{
		private const string ClipboardFormat = "DesignerLayout";

		private readonly DesignerHost host;
		private readonly Surface surface;
		private readonly List<string> undo = new List<string>();
		private List<string> redo = new List<string>();
		private List<string> redoBeforeChange;
		private readonly Dictionary<string, CreateComponentsCallback> dropHandlers = new Dictionary<string, CreateComponentsCallback>();
		private Control designedForm;
		private IComponent[] designedComponents;
		private Control designContainer;
		private Treasury formTreasury;
		private Size gridSize = new Size(8, 8);
		private string logFile;
		private bool showErrorMessage = true;
		private bool active;
		private bool dirty;
		private bool applying;
		private int changeDepth;

		/// <summary>
		/// Raised for each key pressed in the designed form while designing.
		/// </summary>
		public event KeyEventHandler KeyDown;

		public Designer()
		{
			host = new DesignerHost(this);
			surface = new Surface(this, host);
		}

		#region Properties

		/// <summary>
		/// True puts the designed form into design mode; false returns it to run mode.
		/// </summary>
		public bool Active
		{
			get { return active; }
			set
			{
				if (value == active)
					return;
				active = value;
				if (value)
				{
					surface.Start();
				}
				else
				{
					surface.Stop();
					host.OnDeactivated();
				}
			}
		}

		/// <summary>
		/// The control being designed. It and its child controls are sited in the host; when it is
		/// disposed the designer lets it go.
		/// </summary>
		public Control DesignedForm
		{
			get { return designedForm; }
			set
			{
				if (value == designedForm)
					return;
				surface.Stop();
				if (designedForm != null)
				{
					designedForm.Disposed -= new EventHandler(DesignedFormDisposed);
					foreach (IComponent component in Components())
					{
						if (Array.IndexOf(designedComponents ?? new IComponent[0], component) < 0)
							host.Remove(component);
					}
				}
				designedForm = value;
				if (value != null)
				{
					value.Disposed += new EventHandler(DesignedFormDisposed);
					SiteControl(value);
				}
				ClearSteps();
				dirty = false;
				if (active)
					surface.Start();
			}
		}

		/// <summary>
		/// Non-visual components designed with the form.
		/// </summary>
		public IComponent[] DesignedComponents
		{
			get { return designedComponents; }
			set
			{
				foreach (IComponent component in designedComponents ?? new IComponent[0])
					host.Remove(component);
				designedComponents = value;
				foreach (IComponent component in value ?? new IComponent[0])
					host.Add(component, component.Site == null ? null : component.Site.Name);
				surface.Refresh();
			}
		}

		public Control DesignContainer
		{
			get { return designContainer; }
			set { designContainer = value; }
		}

		public Treasury FormTreasury
		{
			get { return formTreasury; }
			set { formTreasury = value; }
		}

		/// <summary>
		/// Moves and resizes snap to this grid.
		/// </summary>
		public Size GridSize
		{
			get { return gridSize; }
			set { gridSize = value; }
		}

		/// <summary>
		/// When set, load errors are appended to this file.
		/// </summary>
		public string LogFile
		{
			get { return logFile; }
			set { logFile = value; }
		}

		/// <summary>
		/// True shows load errors in a message box; false throws them.
		/// </summary>
		public bool ShowErrorMessage
		{
			get { return showErrorMessage; }
			set { showErrorMessage = value; }
		}

		public IDesignerHost DesignerHost
		{
			get { return host; }
		}

		/// <summary>
		/// True after a change to the design, false after a load or a save.
		/// </summary>
		public bool IsDirty
		{
			get { return dirty; }
		}

		public int UndoCount
		{
			get { return undo.Count; }
		}

		public int RedoCount
		{
			get { return redo.Count; }
		}

		#endregion

		#region Layout

		/// <summary>
		/// The layout of the design as XML text; setting it applies such a text to the design.
		/// </summary>
		public string LayoutXML
		{
			get
			{
				dirty = false;
				return Snapshot();
			}
			set { Load(delegate(XmlDocument document) { document.LoadXml(value); }); }
		}

		/// <summary>
		/// Writes the layout to the writer and flushes it.
		/// </summary>
		public void Store(XmlWriter writer)
		{
			Layout.Write(this).WriteTo(writer);
			writer.Flush();
			dirty = false;
		}

		public void Load(XmlReader reader)
		{
			Load(delegate(XmlDocument document) { document.Load(reader); });
		}

		/// <summary>
		/// Writes the layout as an XML file of its own, with its declaration, in UTF-8.
		/// </summary>
		public void SaveToFile(string fileName)
		{
			XmlWriterSettings settings = new XmlWriterSettings();
			settings.Indent = true;
			using (XmlWriter writer = XmlWriter.Create(fileName, settings))
			{
				Store(writer);
			}
		}

		public void LoadFromFile(string fileName)
		{
			Load(delegate(XmlDocument document) { document.Load(fileName); });
		}

		private string Snapshot()
		{
			StringWriter text = new StringWriter(System.Globalization.CultureInfo.InvariantCulture);
			XmlWriterSettings settings = new XmlWriterSettings();
			settings.Indent = true;
			settings.OmitXmlDeclaration = true;
			using (XmlWriter writer = XmlWriter.Create(text, settings))
			{
				Layout.Write(this).WriteTo(writer);
			}
			return text.ToString();
		}

		private delegate void ReadLayout(XmlDocument document);

		/// <summary>
		/// Reads and applies a layout; a source that is not one is reported, not applied.
		/// </summary>
		private void Load(ReadLayout read)
		{
			try
			{
				XmlDocument document = new XmlDocument();
				document.XmlResolver = null;
				try
				{
					read(document);
				}
				catch (XmlException e)
				{
					throw new FormatException("The text is not a form layout: " + e.Message, e);
				}
				Apply(document, true);
			}
			catch (Exception e)
			{
				if (logFile != null)
					File.AppendAllText(logFile, DateTime.Now.ToString("s") + " " + e.Message + Environment.NewLine);
				if (!showErrorMessage)
					throw;
				MessageBox.Show(e.Message, "Form layout", MessageBoxButtons.OK, MessageBoxIcon.Error);
				return;
			}
			dirty = false;
			host.OnLoadComplete();
		}

		private void Apply(XmlDocument document, bool loading)
		{
			applying = true;
			host.loading = loading;
			try
			{
				Layout.Apply(this, document);
			}
			finally
			{
				applying = false;
				host.loading = false;
				surface.Refresh();
			}
		}

		#endregion

		#region Undo

		/// <summary>
		/// Opens a change; the outermost one saves the design as it was for Undo.
		/// </summary>
		internal void BeginChange()
		{
			if (applying || changeDepth++ > 0)
				return;
			undo.Add(Snapshot());
			redoBeforeChange = redo;
			redo = new List<string>();
		}

		/// <summary>
		/// Closes a change; the outermost one drops its undo step if nothing changed.
		/// </summary>
		internal void EndChange()
		{
			if (applying || changeDepth == 0 || --changeDepth > 0)
				return;
			if (Snapshot() == undo[undo.Count - 1])
			{
				undo.RemoveAt(undo.Count - 1);
				redo = redoBeforeChange;
			}
			else
			{
				dirty = true;
			}
		}

		internal void Change(MethodInvoker change)
		{
			BeginChange();
			try
			{
				change();
			}
			finally
			{
				EndChange();
			}
		}

		/// <summary>
		/// Empties the undo and redo stacks: a loaded layout starts a new history.
		/// </summary>
		internal void ClearSteps()
		{
			undo.Clear();
			redo.Clear();
		}

		public void Undo()
		{
			Step(undo, redo);
		}

		public void Redo()
		{
			Step(redo, undo);
		}

		private void Step(List<string> from, List<string> to)
		{
			if (from.Count == 0)
				return;
			string layout = from[from.Count - 1];
			from.RemoveAt(from.Count - 1);
			to.Add(Snapshot());
			XmlDocument document = new XmlDocument();
			document.LoadXml(layout);
			Apply(document, false);
			dirty = true;
		}

		#endregion

		#region Edits

		/// <summary>
		/// The selected controls, the primary selection first, never the designed form itself.
		/// </summary>
		internal List<Control> SelectedControls()
		{
			List<Control> controls = new List<Control>();
			foreach (object component in host.Selection.GetSelectedComponents())
			{
				Control control = component as Control;
				if (control != null && control != designedForm)
					controls.Add(control);
			}
			return controls;
		}

		internal static void SetProperty(object component, string name, object value)
		{
			TypeDescriptor.GetProperties(component)[name].SetValue(component, value);
		}

		/// <summary>
		/// Lines each selected control up with the primary selection.
		/// </summary>
		public void Align(AlignType alignType)
		{
			List<Control> controls = SelectedControls();
			if (controls.Count < 2)
				return;
			Rectangle primary = controls[0].Bounds;
			Change(delegate
			{
				foreach (Control control in controls.GetRange(1, controls.Count - 1))
				{
					Point location = control.Location;
					switch (alignType)
					{
						case AlignType.Left: location.X = primary.Left; break;
						case AlignType.Right: location.X = primary.Right - control.Width; break;
						case AlignType.Top: location.Y = primary.Top; break;
						case AlignType.Bottom: location.Y = primary.Bottom - control.Height; break;
						case AlignType.CenterHorizontal: location.X = primary.Left + primary.Width / 2 - control.Width / 2; break;
						case AlignType.CenterVertical: location.Y = primary.Top + primary.Height / 2 - control.Height / 2; break;
					}
					SetProperty(control, "Location", location);
				}
			});
		}

		/// <summary>
		/// Gives each selected control the width, the height or both of the primary selection.
		/// </summary>
		public void MakeSameSize(ResizeType resizeType)
		{
			List<Control> controls = SelectedControls();
			if (controls.Count < 2)
				return;
			Size primary = controls[0].Size;
			Change(delegate
			{
				foreach (Control control in controls.GetRange(1, controls.Count - 1))
				{
					Size size = control.Size;
					if (resizeType != ResizeType.Height)
						size.Width = primary.Width;
					if (resizeType != ResizeType.Width)
						size.Height = primary.Height;
					SetProperty(control, "Size", size);
				}
			});
		}

		public void DeleteSelected()
		{
			List<IComponent> doomed = SelectedComponents();
			if (doomed.Count == 0)
				return;
			Change(delegate
			{
				foreach (IComponent component in doomed)
					Destroy(component);
			});
		}

		/// <summary>
		/// Destroys the component and the designed controls inside it.
		/// </summary>
		internal void Destroy(IComponent component)
		{
			if (component.Site == null)
				return;
			Control control = component as Control;
			if (control != null)
			{
				foreach (Control child in new List<Control>(DesignedChildren(control)))
					Destroy(child);
			}
			host.DestroyComponent(component);
		}

		/// <summary>
		/// Puts the selected components, with what they hold, on the clipboard as layout.
		/// </summary>
		public void CopyControlsToClipboard()
		{
			List<IComponent> components = SelectedComponents();
			if (components.Count > 0)
				Clipboard.SetData(ClipboardFormat, Layout.WriteCopy(this, components).OuterXml);
		}

		/// <summary>
		/// Adds copies of the components on the clipboard, with new names, one grid step down and
		/// right of the originals, and selects them.
		/// </summary>
		public void PasteControlsFromClipboard()
		{
			string text = Clipboard.GetData(ClipboardFormat) as string;
			if (text == null || designedForm == null)
				return;
			XmlDocument document = new XmlDocument();
			document.LoadXml(text);
			List<IComponent> pasted = new List<IComponent>();
			Change(delegate { pasted = Layout.Paste(this, document, new Point(gridSize)); });
			host.Selection.SetSelectedComponents(pasted);
		}

		/// <summary>
		/// The selected components apart from the designed form and those inside another selected
		/// control.
		/// </summary>
		private List<IComponent> SelectedComponents()
		{
			List<IComponent> components = new List<IComponent>();
			foreach (object selected in host.Selection.GetSelectedComponents())
			{
				IComponent component = selected as IComponent;
				Control control = selected as Control;
				bool inside = false;
				for (Control parent = control == null ? null : control.Parent; parent != null; parent = parent.Parent)
					inside |= host.Selection.GetComponentSelected(parent);
				if (component != null && component != designedForm && !inside)
					components.Add(component);
			}
			return components;
		}

		#endregion

		#region Drag and drop

		/// <summary>
		/// While designing, data of this format dropped on the designed form goes to the callback.
		/// </summary>
		public void RegisterDragAndDropHandler(string format, CreateComponentsCallback callback)
		{
			dropHandlers[format] = callback;
		}

		internal Dictionary<string, CreateComponentsCallback> DropHandlers
		{
			get { return dropHandlers; }
		}

		#endregion

		#region Helpers for the surface and the layout

		internal DesignerHost Host
		{
			get { return host; }
		}

		internal void OnKeyDown(KeyEventArgs e)
		{
			if (KeyDown != null)
				KeyDown(this, e);
		}

		/// <summary>
		/// The components of the design, copied out of the host.
		/// </summary>
		internal List<IComponent> Components()
		{
			List<IComponent> components = new List<IComponent>();
			foreach (IComponent component in host.Components)
				components.Add(component);
			return components;
		}

		internal bool IsDesigned(Control control)
		{
			return control != null && control.Site != null && control.Site.Container == host;
		}

		/// <summary>
		/// Controls whose child controls are designed too.
		/// </summary>
		internal bool IsContainer(Control control)
		{
			return control == designedForm || control is Panel || control is GroupBox || control is TabControl;
		}

		internal List<Control> DesignedChildren(Control control)
		{
			List<Control> children = new List<Control>();
			if (IsContainer(control))
			{
				foreach (Control child in control.Controls)
				{
					if (IsDesigned(child))
						children.Add(child);
				}
			}
			return children;
		}

		/// <summary>
		/// The nearest control that holds designed controls, from this one up. A TabControl holds
		/// them only on its pages: its selected one, else the container around it.
		/// </summary>
		internal Control ContainerOf(Control control)
		{
			while (control != null && control != designedForm && !(IsContainer(control) && IsDesigned(control)))
				control = control.Parent;
			TabControl tabs = control as TabControl;
			if (tabs != null)
				return tabs.SelectedTab ?? ContainerOf(tabs.Parent);
			return control ?? designedForm;
		}

		internal int Snap(int value, int step)
		{
			step = Math.Max(step, 1);
			return (int)Math.Round(value / (double)step) * step;
		}

		internal Point Snap(Point point)
		{
			return new Point(Snap(point.X, gridSize.Width), Snap(point.Y, gridSize.Height));
		}

		private void SiteControl(Control control)
		{
			if (!IsDesigned(control))
				host.Add(control, control.Name);
			if (IsContainer(control))
			{
				foreach (Control child in control.Controls)
					SiteControl(child);
			}
		}

		private void DesignedFormDisposed(object sender, EventArgs e)
		{
			DesignedForm = null;
		}

		#endregion
	}
}
