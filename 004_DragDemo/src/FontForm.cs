using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;

namespace DragDemo
{
	/// <summary>
	/// Summary description for FontForm.
	/// </summary>
	public class FontForm : System.Windows.Forms.Form
	{
		/// <summary>
		/// The whole window is this control, docked to fill it, so resizing the form resizes the
		/// font list.
		/// </summary>
		private FontControl fontControl1;
		/// <summary>
		/// Required designer variable.
		/// </summary>
		private System.ComponentModel.Container components = null;

		/// <summary>
		/// Form1 creates one instance and hides it on close, so it survives between design
		/// sessions.
		/// </summary>
		public FontForm()
		{
			//
			// Required for Windows Form Designer support
			//
			InitializeComponent();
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
			this.fontControl1 = new DragDemo.FontControl();
			this.SuspendLayout();
			// 
			// fontControl1
			// 
			this.fontControl1.Dock = System.Windows.Forms.DockStyle.Fill;
			this.fontControl1.Location = new System.Drawing.Point(0, 0);
			this.fontControl1.Name = "fontControl1";
			this.fontControl1.Size = new System.Drawing.Size(288, 262);
			this.fontControl1.TabIndex = 0;
			// 
			// FontForm
			// 
			this.AutoScaleBaseSize = new System.Drawing.Size(5, 13);
			this.ClientSize = new System.Drawing.Size(288, 262);
			this.Controls.Add(this.fontControl1);
			this.StartPosition = System.Windows.Forms.FormStartPosition.Manual;
			this.ShowInTaskbar = false;
			this.Name = "FontForm";
			this.Text = "Fonts";
			this.ResumeLayout(false);

		}
		#endregion
	}
}
