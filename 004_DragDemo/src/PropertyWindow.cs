using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using System.ComponentModel.Design;

namespace DragDemo
{
	/// <summary>
	/// Property grid window that follows the designer's selection.
	/// </summary>
	public class PropertyWindow : System.Windows.Forms.Form
	{
		Greatis.FormDesigner.Designer designer;
		private System.Windows.Forms.PropertyGrid propertyGrid1;
		/// <summary>
		/// Required designer variable.
		/// </summary>
		private System.ComponentModel.Container components = null;

		public PropertyWindow()
		{
			//
			// Required for Windows Form Designer support
			//
			InitializeComponent();

			// Keeps the grid from going blank: whenever it ends up with nothing selected, it falls
			// back to the designed form, when a designer with one is set.
			propertyGrid1.SelectedObjectsChanged += new EventHandler(SelectedObjectsChanged);
		}
		
		private void SelectedObjectsChanged(object sender, EventArgs e)
		{
			if(propertyGrid1.SelectedObjects.Length == 0 && designer != null && designer.DesignedForm != null)
			{
				propertyGrid1.SelectedObject = designer.DesignedForm;
			}
		}

		

		/// <summary>
		/// Setting a designer subscribes to its selection service and shows its form. Setting null
		/// unsubscribes from the previous designer and clears the grid.
		/// </summary>
		internal Greatis.FormDesigner.Designer Designer
		{
			set 
			{
				if(value != null)
				{
					designer = value;
					ISelectionService ss = (ISelectionService)value.DesignerHost.GetService(typeof(ISelectionService));

					ss.SelectionChanged += new EventHandler(SelectionChanged);
					propertyGrid1.SelectedObject = designer.DesignedForm;
					// This site lets the grid's editors reach the designer host's services through
					// GetService.
					propertyGrid1.Site = new PropertyGridSite(value.DesignerHost);
				}
				else
				{
					propertyGrid1.Site = null;
					if(designer != null)
					{
						ISelectionService ss = (ISelectionService)designer.DesignerHost.GetService(typeof(ISelectionService));
						// A fresh delegate removes the earlier one because delegates compare equal
						// by target and method.
						ss.SelectionChanged -= new EventHandler(SelectionChanged);
						designer = null;
					}
					propertyGrid1.SelectedObject = null;
				}


			}
		}

		/// <summary>
		/// Nothing selected shows the designed form. Otherwise all selected components are edited
		/// together and the first one, when it is a control, gets focus.
		/// </summary>
		private void SelectionChanged(object sender, EventArgs e)
		{
			ISelectionService ss = (ISelectionService)designer.DesignerHost.GetService(typeof(ISelectionService));
			
			if(ss.SelectionCount == 0)
			{
				propertyGrid1.SelectedObject = designer.DesignedForm;
			}
			else
			{
				object[] selectedObjects = new object[ss.SelectionCount];
				ss.GetSelectedComponents().CopyTo(selectedObjects, 0);
				propertyGrid1.SelectedObjects = selectedObjects;
				if(selectedObjects[0] is Control)
					((Control)selectedObjects[0]).Focus();
			}
		}

		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			if( disposing )
			{
				if (components != null) 
				{
					components.Dispose();
				}
			}
			base.Dispose( disposing );
		}

		#region Windows Form Designer generated code
		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
			this.propertyGrid1 = new System.Windows.Forms.PropertyGrid();
			this.SuspendLayout();
			// 
			// propertyGrid1
			// 
			this.propertyGrid1.CommandsVisibleIfAvailable = true;
			this.propertyGrid1.Dock = System.Windows.Forms.DockStyle.Fill;
			this.propertyGrid1.LargeButtons = false;
			this.propertyGrid1.LineColor = System.Drawing.SystemColors.ScrollBar;
			this.propertyGrid1.Location = new System.Drawing.Point(0, 0);
			this.propertyGrid1.Name = "propertyGrid1";
			this.propertyGrid1.Size = new System.Drawing.Size(292, 266);
			this.propertyGrid1.TabIndex = 0;
			this.propertyGrid1.Text = "propertyGrid1";
			this.propertyGrid1.ViewBackColor = System.Drawing.SystemColors.Window;
			this.propertyGrid1.ViewForeColor = System.Drawing.SystemColors.WindowText;
			// 
			// PropertyWindow
			// 
			this.AutoScaleBaseSize = new System.Drawing.Size(5, 13);
			this.ClientSize = new System.Drawing.Size(292, 266);
			this.Controls.Add(this.propertyGrid1);
			this.Name = "PropertyWindow";
			this.ShowInTaskbar = false;
			this.StartPosition = System.Windows.Forms.FormStartPosition.Manual;
			this.Text = "Properties";
			this.ResumeLayout(false);

		}
		#endregion
	}

	/// <summary>
	/// Minimal site that only forwards service requests. Component, Container and Name are null,
	/// and DesignMode is false.
	/// </summary>
	public class PropertyGridSite : ISite
	{
		private IServiceProvider sp;
		public PropertyGridSite(IServiceProvider sp)
		{
			this.sp = sp;
		}

		#region ISite Members

		public System.ComponentModel.IComponent Component
		{
			get
			{
				return null;
			}
		}

		public System.ComponentModel.IContainer Container
		{
			get
			{
				return null;
			}
		}

		public bool DesignMode
		{
			get
			{
				return false;
			}
		}

		public string Name
		{
			get
			{
				return null;
			}
			set
			{
			}
		}

		#endregion

		#region IServiceProvider Members

		public object GetService(Type serviceType)
		{
			if(sp != null)
				return sp.GetService(serviceType);

			// Built without a provider, it supplies no services at all.
			return null;
		}

		#endregion
	}
}
