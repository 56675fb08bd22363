/*
 * Runs the main window, whose button switches a form designer in and out of design mode. The
 * constructor creates the property, toolbox and font windows once, links the property and toolbox
 * windows to the designer, fills the toolbox and registers two drop handlers: plain text creates a
 * Label, and a FontDataObject sets the font of the control under the cursor. Starting design
 * creates the designed form the first time and stacks the three windows beside it. While design
 * mode is active, closing any of these windows only hides it.
 */
using System;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;
using System.ComponentModel.Design;
using System.Drawing.Design;


namespace DragDemo
{
	/// <summary>
	/// Summary description for Form1.
	/// </summary>
	public class Form1 : System.Windows.Forms.Form
	{
		private Greatis.FormDesigner.Designer designer1;
		private Greatis.FormDesigner.Treasury treasury1;
		private System.Windows.Forms.Button design;
		ToolBoxForm toolbox;
		PropertyWindow properties;
		Form fonts;

		/// <summary>
		/// Required designer variable.
		/// </summary>
		private System.ComponentModel.Container components = null;

		public Form1()
		{
			//
			// Required for Windows Form Designer support
			//
			InitializeComponent();
			toolbox = new ToolBoxForm();
			fonts = new FontForm();
			properties = new PropertyWindow();
			toolbox.ToolboxControl.Designer = designer1;
			properties.Designer = designer1;
			InitToolbox();
			designer1.RegisterDragAndDropHandler(DataFormats.Text, new Greatis.FormDesigner.CreateComponentsCallback(CreateTextElement));
			// The format string must match the one FontList uses when it builds the drag data.
			designer1.RegisterDragAndDropHandler(FontDataObject.format, new Greatis.FormDesigner.CreateComponentsCallback(SetFont));
		}

		public IComponent[] SetFont(string format, object serializedObject, IDesignerHost host)
		{
			// The null check skips drops that do not carry a FontDataObject.
			FontDataObject fdo = (FontDataObject)((IDataObject)serializedObject).GetData(format);
			if(fdo != null)
			{
				Control rootCtrl = host.RootComponent as Control;
				// Finds the direct child of the designed form under the cursor at drop time. Over
				// an empty area c is null and nothing changes.
				Control c = rootCtrl.GetChildAtPoint(rootCtrl.PointToClient(Control.MousePosition));
				if(c != null)
				{
					c.Font = new Font(fdo.family, fdo.size, fdo.style);
				}
			}
			// An empty array, because a font drop creates no component.
			return new IComponent[0];
		}

		private delegate void SetTextMethodHandler(Control c, string text);
		public IComponent[] CreateTextElement(string format, object serializedObject, IDesignerHost host)
		{
			IDataObject idata = serializedObject as IDataObject;
			// Created through the host so the label belongs to the designed form.
			Control c = (Control)host.CreateComponent(typeof(Label));
			string text = (string)idata.GetData(DataFormats.Text);
			Control rootCtrl = host.RootComponent as Control;
			// Posts the text assignment to the root control's message queue, so it runs after this
			// handler returns.
			rootCtrl.BeginInvoke(new SetTextMethodHandler(OnSetText), new object[]{c, text});
			return new IComponent[]{c};
		}

		private void OnSetText(Control c, string text)
		{
			c.Text = text;
		}

		private void InitToolbox()
		{
			// Fills the designer's toolbox service; the last three items are given named
			// categories.
			IToolboxService tbs = (IToolboxService)designer1.DesignerHost.GetService(typeof(IToolboxService));
			tbs.AddToolboxItem(new ToolboxItem(typeof(Label)));
			tbs.AddToolboxItem(new ToolboxItem(typeof(TextBox)));
			tbs.AddToolboxItem(new ToolboxItem(typeof(TabControl)));
			tbs.AddToolboxItem(new ToolboxItem(typeof(Panel)));
			tbs.AddToolboxItem(new ToolboxItem(typeof(TreeView)), "Additional");
			tbs.AddToolboxItem(new ToolboxItem(typeof(ListView)), "Additional");
			tbs.AddToolboxItem(new ToolboxItem(typeof(Timer)), "Components");
		}
		
		void StartDesign()
		{
			
			design.Text = "End design";
			// The designed form is created only the first time, and later sessions reuse it.
			if(designer1.DesignedForm == null)
			{
				Form f = new Form();
				f.Location = new Point(this.Left, this.Bottom);
				f.StartPosition = FormStartPosition.Manual;
				f.Text = "Designed Form";
				f.Show();
				designer1.DesignedForm = f;
			}

			// Placed at the designed form's right edge; the toolbox goes below it and the font
			// window below the toolbox, both matching its width.
			properties.Location = new Point(designer1.DesignedForm.Right, 10 );

			properties.Show();
			// Closing handlers are attached on each start and removed by EndDesign, so they do not
			// pile up across toggles.
			properties.Closing += new System.ComponentModel.CancelEventHandler(OnFormClosing);
			toolbox.Location = new Point(properties.Location.X, properties.Bottom);
			toolbox.Size = new Size(properties.Width, toolbox.Height);
			toolbox.Show();
			toolbox.Closing += new System.ComponentModel.CancelEventHandler(OnFormClosing);
			fonts.Location = new Point(toolbox.Location.X, toolbox.Bottom);
			fonts.Size = new Size(properties.Width,  fonts.Height);
			fonts.Show();
			fonts.Closing += new System.ComponentModel.CancelEventHandler(OnFormClosing);
			designer1.Active = true;
		}

		void EndDesign()
		{
			design.Text = "Start design";
			// Deactivates the designer before hiding its windows.
			designer1.Active = false;
			properties.Hide();
			properties.Closing -= new System.ComponentModel.CancelEventHandler(OnFormClosing);
			toolbox.Hide();
			toolbox.Closing -= new System.ComponentModel.CancelEventHandler(OnFormClosing);
			fonts.Hide();
			fonts.Closing -= new System.ComponentModel.CancelEventHandler(OnFormClosing);
			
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
			this.designer1 = new Greatis.FormDesigner.Designer();
			this.treasury1 = new Greatis.FormDesigner.Treasury();
			this.design = new System.Windows.Forms.Button();
			this.SuspendLayout();
			// 
			// designer1
			// 
			this.designer1.Active = false;
			this.designer1.DesignedForm = null;
			this.designer1.FormTreasury = this.treasury1;
			this.designer1.GridSize = new System.Drawing.Size(8, 8);
			this.designer1.LogFile = null;
			this.designer1.ShowErrorMessage = true;
			// 
			// treasury1
			// 
			this.treasury1.LogFile = null;
			this.treasury1.ShowErrorMessage = true;
			// 
			// design
			// 
			this.design.Location = new System.Drawing.Point(64, 48);
			this.design.Name = "design";
			this.design.Size = new System.Drawing.Size(120, 32);
			this.design.TabIndex = 0;
			this.design.Text = "Start Design";
			this.design.Click += new System.EventHandler(this.design_Click);
			// 
			// Form1
			// 
			this.AutoScaleBaseSize = new System.Drawing.Size(5, 13);
			this.ClientSize = new System.Drawing.Size(256, 134);
			this.Controls.Add(this.design);
			this.Name = "Form1";
			this.Text = "Main Form";
			this.ResumeLayout(false);

		}
		#endregion

		/// <summary>
		/// The main entry point for the application.
		/// </summary>
		[STAThread]
		static void Main() 
		{
			Application.Run(new Form1());
		}

		private void design_Click(object sender, System.EventArgs e)
		{
			// The designer's Active flag serves as the toggle state.
			if(designer1.Active)
			{
				EndDesign();
				return;
			}
			StartDesign();
		}

		private void OnFormClosing(object sender, System.ComponentModel.CancelEventArgs e)
		{
			Form form = (Form)sender;
			form.Hide();
			// Cancelling keeps the window from closing, so the same instance can be shown again by
			// StartDesign.
			e.Cancel = true;
		}

	}
}
