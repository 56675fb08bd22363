#region Using directives

using System;
using System.Drawing;
using System.IO;
using System.ComponentModel;
using System.ComponentModel.Design;
using System.Windows.Forms;
using System.Timers;
using Greatis.FormDesigner;

#endregion

namespace Timer
{
	/// <summary>
	/// MainForm class represents the simple Greatis.FormDesigner demo application
	/// </summary>
	public class Form1 : System.Windows.Forms.Form
	{
		#region Constant data

		/// <summary>
		/// Demonstation form's file name
		/// </summary>
		const string FORM_FILE = "demo_form.xml";

		#endregion

		#region Private variables

		private System.Windows.Forms.Panel designedPanel;
		private Greatis.FormDesigner.Designer designer1;
		private Greatis.FormDesigner.Treasury treasury1;
		private System.Windows.Forms.Button design;
		private System.Windows.Forms.Button load;
		private System.Windows.Forms.Button save;
		private System.Windows.Forms.Label label1;
		private System.Timers.Timer timer1;
		private PropertyWindow propertyWindow;
		private int counter;
		private System.ComponentModel.Container components;

		#endregion

		#region Constructor and destructor

		/// <summary>
		/// Constructs a new Form1 object
		/// </summary>
		public Form1()
		{
			InitializeComponent();
			// The panel, not the whole window, is the surface being designed; the timer is passed
			// separately because it is not a control on that panel.
			designer1.DesignedForm = designedPanel;
			designer1.DesignedComponents = new IComponent[] { timer1 };
			propertyWindow = new PropertyWindow();
			propertyWindow.Closing += new CancelEventHandler(propertyWindow_Closing);

			// Save is only possible while design mode is on; Load only when a saved layout exists
			// in the current directory.
			save.Enabled = false;
			load.Enabled = File.Exists(FORM_FILE);
		}

		/// <summary>
		/// Destructs the Form1 object and frees its resources
		/// </summary>
		/// <param name="disposing">
		/// If disposing equals <b>true</b>, method disposes all managed resources
		/// </param>
		protected override void Dispose( bool disposing )
		{
			if( disposing )
			{
				if(components != null)
					components.Dispose();
			}
			base.Dispose( disposing );
		}
		#endregion

		#region Windows Form Designer generated code
		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
			this.designedPanel = new System.Windows.Forms.Panel();
			this.label1 = new System.Windows.Forms.Label();
			this.designer1 = new Greatis.FormDesigner.Designer();
			this.treasury1 = new Greatis.FormDesigner.Treasury();
			this.design = new System.Windows.Forms.Button();
			this.load = new System.Windows.Forms.Button();
			this.save = new System.Windows.Forms.Button();
			this.timer1 = new System.Timers.Timer();
			this.designedPanel.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)(this.timer1)).BeginInit();
			this.SuspendLayout();
			// 
			// designedPanel
			// 
			this.designedPanel.Anchor = ((AnchorStyles)((((AnchorStyles.Top | AnchorStyles.Bottom) 
				| AnchorStyles.Left) 
				| AnchorStyles.Right)));
			this.designedPanel.Controls.Add(this.label1);
			this.designedPanel.Location = new System.Drawing.Point(0, 56);
			this.designedPanel.Name = "designedPanel";
			this.designedPanel.Size = new System.Drawing.Size(316, 216);
			this.designedPanel.TabIndex = 0;
			// 
			// label1
			// 
			this.label1.Dock = DockStyle.Fill;
			this.label1.Font = new Font("Times New Roman", 26.25F, FontStyle.Bold, GraphicsUnit.Point, ((byte)(204)));
			this.label1.Location = new System.Drawing.Point(0, 0);
			this.label1.Name = "label1";
			this.label1.Size = new System.Drawing.Size(316, 216);
			this.label1.TabIndex = 0;
			this.label1.Text = "0";
			this.label1.TextAlign = ContentAlignment.MiddleCenter;
			// 
			// designer1
			// 
			this.designer1.Active = false;
			this.designer1.DesignedForm = null;
			this.designer1.FormTreasury = this.treasury1;
			this.designer1.GridSize = new System.Drawing.Size(8, 8);
			this.designer1.LogFile = null;
			// 
			// treasury1
			// 
			this.treasury1.LogFile = null;
			// 
			// design
			// 
			this.design.Location = new System.Drawing.Point(8, 16);
			this.design.Name = "design";
			this.design.Size = new System.Drawing.Size(80, 23);
			this.design.TabIndex = 1;
			this.design.Text = "Start &Design";
			this.design.Click += new EventHandler(design_Click);
			// 
			// load
			// 
			this.load.Location = new System.Drawing.Point(116, 16);
			this.load.Name = "load";
			this.load.Size = new System.Drawing.Size(80, 23);
			this.load.TabIndex = 2;
			this.load.Text = "&Load";
			this.load.Click += new EventHandler(load_Click);
			// 
			// save
			// 
			this.save.Location = new System.Drawing.Point(224, 16);
			this.save.Name = "save";
			this.save.Size = new System.Drawing.Size(80, 23);
			this.save.TabIndex = 3;
			this.save.Text = "&Save";
			this.save.Click += new EventHandler(save_Click);
			// 
			// timer1
			// 
			this.timer1.Enabled = true;
			this.timer1.SynchronizingObject = this;
			this.timer1.Elapsed += new ElapsedEventHandler(timer1_Elapsed);
			// 
			// Form1
			// 
			this.AutoScaleBaseSize = new System.Drawing.Size(5, 13);
			this.ClientSize = new System.Drawing.Size(312, 254);
			this.Controls.Add(this.save);
			this.Controls.Add(this.load);
			this.Controls.Add(this.design);
			this.Controls.Add(this.designedPanel);
			this.Name = "Form1";
			this.Text = "MainForm";
			this.designedPanel.ResumeLayout(false);
			((System.ComponentModel.ISupportInitialize)(this.timer1)).EndInit();
			this.ResumeLayout(false);
		}
		#endregion

		#region Application Entry Point

		/// <summary>
		/// Entry point for the application
		/// </summary>
		[STAThread]
		static void Main() 
		{
			Application.Run(new Form1());
		}
		#endregion

		#region event handlers

		/// <summary>
		/// Run/stop the design mode for designedPanel
		/// </summary>
		/// <param name="sender">Event sender</param>
		/// <param name="e">Event arguments</param>
		private void design_Click(object sender, System.EventArgs e)
		{
			if (designer1.Active)
			{
				// The file may have been created by Save during the session just ended.
				load.Enabled = File.Exists(FORM_FILE);
				save.Enabled = false;
				design.Text = "Start &Design";
				// remove propertyGrid's site
				propertyWindow.Designer = null;
				// hide the property window
				propertyWindow.Hide();
				// stop design mode
				designer1.Active = false;
				// InitializeComponent subscribes once and starting design removes it, so after
				// each toggle the handler is attached exactly once.
				timer1.Elapsed += new ElapsedEventHandler(timer1_Elapsed);
			}
			else
			{
				load.Enabled = false;
				save.Enabled = true;
				design.Text = "Stop &Design";
				// The timer keeps running; only the handler is detached, so the counter pauses at
				// its value while design mode is on.
				timer1.Elapsed -= new ElapsedEventHandler(timer1_Elapsed);
				// set designer as PropertyWindow's site
				propertyWindow.Designer = designer1;
				// Places the property window against the right edge of the main window.
				propertyWindow.Location = new Point(this.Right, this.Top);
				propertyWindow.Show();
				designer1.Active = true;
			}
		}

		/// <summary>
		/// Closing the property window only hides it, so the next design session shows it again.
		/// </summary>
		private void propertyWindow_Closing(object sender, CancelEventArgs e)
		{
			e.Cancel = true;
			propertyWindow.Hide();
		}

		/// <summary>
		/// Handles the event when interval setted as Timer's property elapsed.
		/// </summary>
		/// <param name="sender">Event sender</param>
		/// <param name="e">Event arguments</param>
		private void timer1_Elapsed(object sender, ElapsedEventArgs e)
		{
			counter ++;
			// SynchronizingObject is this form, so Elapsed runs on the UI thread and the label can
			// be set directly.
			label1.Text = counter.ToString();
		}

		/// <summary>
		/// Load the layout from XML file
		/// </summary>
		/// <param name="sender">Event sender</param>
		/// <param name="e">Event arguments</param>
		private void load_Click(object sender, System.EventArgs e)
		{
			// Throws FileNotFoundException if the file was removed after the Load button was
			// enabled.
			using (TextReader tr = new StreamReader(FORM_FILE))
			{
				designer1.LayoutXML = tr.ReadToEnd();
			}
		}

		/// <summary>
		/// Save the layout into XML file
		/// </summary>
		/// <param name="sender">Event sender</param>
		/// <param name="e">Event arguments</param>
		private void save_Click(object sender, System.EventArgs e)
		{
			// StreamWriter replaces any existing file with the current layout.
			using (TextWriter tw = new StreamWriter(FORM_FILE))
			{
				tw.Write(designer1.LayoutXML);
			}
		}
		#endregion
	}
}
