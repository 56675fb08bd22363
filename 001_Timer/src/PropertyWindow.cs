#region Using directives

using System;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;
using System.ComponentModel.Design;
using System.Diagnostics;
using Greatis.FormDesigner;

#endregion

namespace Timer
{
	/// <summary>
	/// PropertyWindow class represents form for properties editing.
	/// </summary>
	public class PropertyWindow : System.Windows.Forms.Form
	{
		#region Private variables

		private System.Windows.Forms.PropertyGrid propertyGrid;
		private System.ComponentModel.Container components;
		private Greatis.FormDesigner.Designer designer;

		#endregion

		#region Constructors and destructor

		/// <summary>
		/// Constructs new PropertyWindow object
		/// </summary>
		public PropertyWindow()
		{
			InitializeComponent();
			propertyGrid.SelectedObjectsChanged += new EventHandler(SelectedObjectsChanged);
		}

		#endregion

		#region Property Grid Event Handlers

		/// <summary>
		/// An empty grid selection falls back to the designed form, so the grid is not left blank
		/// while a designer with a designed form is attached.
		/// </summary>
		private void SelectedObjectsChanged(object sender, EventArgs e)
		{
			// check form is selected to change its properties
			if (propertyGrid.SelectedObjects.Length == 0 && designer != null && designer.DesignedForm != null)
				propertyGrid.SelectedObject = designer.DesignedForm;
		}

		#endregion

		#region Designer

		/// <summary>
		/// Sets the instance of the Designer component to change properties of its components.
		/// </summary>
		internal Designer Designer
		{
			set
			{
				// A null value detaches the grid from the current designer: the site is cleared,
				// the selection handler is removed and the grid is emptied.
				if (value != null)
				{
					designer = value;
					Debug.Assert(designer.DesignerHost != null, "ERROR: PropertyWindow.Designer - IDesignerHost is null!");
					ISelectionService selectionService = (ISelectionService)
						value.DesignerHost.GetService(typeof(ISelectionService));
					selectionService.SelectionChanged += new EventHandler(SelectionChanged);
					propertyGrid.SelectedObject = designer.DesignedForm;
					// The site forwards service requests to the designer host, so the grid can
					// reach the services of the designed components.
					propertyGrid.Site = new PropertyGridSite(value.DesignerHost);
				}
				else
				{
					propertyGrid.Site = null;
					if (designer != null)
					{
						ISelectionService selectionService = (ISelectionService)
							designer.DesignerHost.GetService(typeof(ISelectionService));
						// Removing a new delegate works because delegates compare equal by target
						// and method, so this removes the handler added on set.
						selectionService.SelectionChanged -= new EventHandler(SelectionChanged);
						designer = null;
					}
					propertyGrid.SelectedObject = null;
				}
			}
		}

		/// <summary>
		/// Disposes resources which are occupied by PropertyWindow
		/// </summary>
		/// <param name="disposing">
		/// If disposing equals <b>true</b>, method disposes all managed resources
		/// </param>
		protected override void Dispose(bool disposing)
		{
			if (disposing)
			{
				if (components != null)
					components.Dispose();
			}
			base.Dispose(disposing);
		}

		/// <summary>
		/// Processes DesignerHost.SelectionChanged event
		/// </summary>
		/// <param name="sender">Sender object</param>
		/// <param name="e">Arguments of event</param>
		private void SelectionChanged(object sender, EventArgs e)
		{
			ISelectionService selectionService = (ISelectionService)
				designer.DesignerHost.GetService(typeof(ISelectionService));
			// With nothing selected, the designed form is shown instead, like in
			// SelectedObjectsChanged.
			if (selectionService.SelectionCount == 0 && designer != null)
			{
				propertyGrid.SelectedObject = designer.DesignedForm;
				return;
			}

			// The grid takes an object array, so the selected components are copied out of the
			// collection the service returns.
			object[] selectedComponents = new object[selectionService.SelectionCount];
			selectionService.GetSelectedComponents().CopyTo(selectedComponents, 0);
			propertyGrid.SelectedObjects = selectedComponents;
		}

		#endregion

		#region Windows Form Designer generated code

		/// <summary>
		/// Initializes fields of PropertyWindow class
		/// </summary>
		private void InitializeComponent()
		{
			this.propertyGrid = new PropertyGrid();
			this.SuspendLayout();
			// 
			// propertyGrid
			// 
			this.propertyGrid.CommandsVisibleIfAvailable = true;
			this.propertyGrid.CausesValidation = false;
			this.propertyGrid.Dock = DockStyle.Fill;
			this.propertyGrid.Font = new Font("Tahoma", 8F, FontStyle.Regular, GraphicsUnit.Point, ((byte)(204)));
			this.propertyGrid.LargeButtons = false;
			this.propertyGrid.LineColor = SystemColors.ScrollBar;
			this.propertyGrid.Location = new System.Drawing.Point(0, 0);
			this.propertyGrid.Name = "propertyGrid";
			this.propertyGrid.Size = new System.Drawing.Size(233, 281);
			this.propertyGrid.TabIndex = 0;
			this.propertyGrid.Text = "propertyGrid1";
			this.propertyGrid.ViewBackColor = SystemColors.Window;
			this.propertyGrid.ViewForeColor = SystemColors.WindowText;
			// 
			// PropertyWindow
			// 
			this.AutoScaleBaseSize = new System.Drawing.Size(5, 13);
			this.ClientSize = new System.Drawing.Size(233, 281);
			this.Controls.Add(this.propertyGrid);
			this.Font = new Font("Tahoma", 8F, FontStyle.Regular, GraphicsUnit.Point, ((byte)(204)));
			this.Name = "PropertyWindow";
			this.ShowInTaskbar = false;
			this.StartPosition = FormStartPosition.Manual;
			this.Text = "Properties";
			this.ResumeLayout(false);

		}
		#endregion
	}
	#region PropertyGridSite class to get properties dynamically

	/// <summary>
	/// PropertyGridSite class gets properties of selected components during design time
	/// </summary>
	internal class PropertyGridSite : ISite, IServiceProvider
	{
		#region Private and internal variables

		private System.IServiceProvider sp;

		#endregion

		#region Constructors and destructor

		/// <summary>
		/// Constructs new PropertyGridSite object
		/// </summary>
		/// <param name="sp">Service provider</param>
		public PropertyGridSite(IServiceProvider sp)
		{
			this.sp = sp;
		}
		#endregion

		#region ISite implementation

		/// <summary>
		/// Gets the component associated with the PropertyGridSite
		/// </summary>
		public IComponent Component 
		{
			// The site stands for no component or container and reports no design mode; it exists
			// only to hand out the host's services.
			get { return null; }
		}

		/// <summary>
		/// Gets the IContainer of the PropertyGridSite
		/// </summary>
		public IContainer Container 
		{
			get { return null; }
		}

		/// <summary>
		/// Gets a value that indicates whether the PropertyGridSite is valid for design mode
		/// </summary>
		public bool DesignMode 
		{
			get { return false; }
		}

		/// <summary>
		/// Gets or sets the name of the PropertyGridSite
		/// </summary>
		public string Name 
		{
			get { return null; }
			// Assigned names are ignored, and Name always reads null.
			set {}
		}

		#endregion

		#region IServiceProvider implementation

		/// <summary>
		/// Gets the service object of the specified type
		/// </summary>
		/// <param name="serviceType">A service provided by the IServiceProvider</param>
		/// <returns>
		/// An <see cref="System.Object"/> that implements the requested service, 
		/// nor null if the site does not implement the service
		/// </returns>
		public object GetService(Type serviceType)
		{
			// Without a provider, every service request yields null.
			if (sp != null)
				return sp.GetService(serviceType);
			return null;
		}

		#endregion
	}
	#endregion
}
