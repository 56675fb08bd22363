/*
 * Shows a font size spinner and Bold and Italic check boxes above a list of fonts, and connects
 * them. The constructor registers the control with the list, which subscribes the list to
 * FontSizeChanged. The control raises that event for each spinner change, and the list then
 * rebuilds itself at the new size. The list reads FontSize, Bold and Italic back whenever it
 * paints an item or starts a drag. FontDataObject is the payload carried by that drag.
 */
using System;
using System.Drawing;
using System.ComponentModel;
using System.Drawing.Text;
using System.Windows.Forms;

namespace DragDemo
{
	/// <summary>
	/// Font size and style settings above a draggable list of installed fonts.
	/// </summary>
	public class FontControl : System.Windows.Forms.UserControl
	{
		private System.Windows.Forms.NumericUpDown fontSizeUpDn;
		private System.Windows.Forms.Label label1;
		private System.Windows.Forms.CheckBox bold;
		private System.Windows.Forms.CheckBox italic;

		private FontList fonts;

		public FontControl()
		{
			// This call is required by the Windows.Forms Designer.
			InitializeComponent();
			fontSizeUpDn.ValueChanged += new EventHandler(OnFontSizeValueChanged);
			// This must run after InitializeComponent has created the list.
			fonts.FontControl = this;
		}

		#region Component Designer generated code
		/// <summary> 
		/// Required method for Designer support - do not modify 
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
			this.fontSizeUpDn = new System.Windows.Forms.NumericUpDown();
			this.label1 = new System.Windows.Forms.Label();
			this.fonts = new DragDemo.FontList();
			this.bold = new System.Windows.Forms.CheckBox();
			this.italic = new System.Windows.Forms.CheckBox();
			((System.ComponentModel.ISupportInitialize)(this.fontSizeUpDn)).BeginInit();
			this.SuspendLayout();
			// 
			// fontSizeUpDn
			// 
			this.fontSizeUpDn.Location = new System.Drawing.Point(88, 16);
			this.fontSizeUpDn.Name = "fontSizeUpDn";
			this.fontSizeUpDn.Size = new System.Drawing.Size(48, 20);
			this.fontSizeUpDn.TabIndex = 0;
			this.fontSizeUpDn.Value = new System.Decimal(new int[] {
                                                                       12,
                                                                       0,
                                                                       0,
                                                                       0});
			// 
			// label1
			// 
			this.label1.Location = new System.Drawing.Point(24, 18);
			this.label1.Name = "label1";
			this.label1.Size = new System.Drawing.Size(56, 16);
			this.label1.TabIndex = 1;
			this.label1.Text = "Font Size";
			// 
			// fonts
			// 
			this.fonts.BackColor = System.Drawing.Color.White;
			this.fonts.BorderStyle = System.Windows.Forms.BorderStyle.None;
			this.fonts.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawVariable;
			this.fonts.Location = new System.Drawing.Point(16, 56);
			this.fonts.Name = "fonts";
			this.fonts.Size = new System.Drawing.Size(360, 320);
			this.fonts.TabIndex = 2;
			// 
			// bold
			// 
			this.bold.Location = new System.Drawing.Point(152, 16);
			this.bold.Name = "bold";
			this.bold.Size = new System.Drawing.Size(48, 24);
			this.bold.TabIndex = 3;
			this.bold.Text = "Bold";
			// 
			// italic
			// 
			this.italic.Location = new System.Drawing.Point(216, 16);
			this.italic.Name = "italic";
			this.italic.Size = new System.Drawing.Size(48, 24);
			this.italic.TabIndex = 4;
			this.italic.Text = "Italic";
			// 
			// FontControl
			// 
			this.Controls.Add(this.italic);
			this.Controls.Add(this.bold);
			this.Controls.Add(this.fonts);
			this.Controls.Add(this.label1);
			this.Controls.Add(this.fontSizeUpDn);
			this.Name = "FontControl";
			this.Size = new System.Drawing.Size(400, 384);
			((System.ComponentModel.ISupportInitialize)(this.fontSizeUpDn)).EndInit();
			this.ResumeLayout(false);

		}
		#endregion

		protected override void OnSizeChanged(EventArgs e)
		{
			// Moves the list to the left edge and stretches it to the full width and down to the
			// bottom, keeping its top. For example, a 400x384 client with the list top at 56 gives
			// a 400x328 list.
			fonts.Location = new Point(0, fonts.Location.Y);
			fonts.Size = new Size(this.ClientSize.Width, ClientSize.Height - fonts.Location.Y);
			base.OnSizeChanged(e);
		}

		public event EventHandler FontSizeChanged;

		public float FontSize
		{
			get
			{
				// Converts the spinner's decimal value, which starts at 12.
				return (float)fontSizeUpDn.Value;
			}
		}

		public bool Bold
		{
			get
			{
				return bold.Checked;
			}
		}

		public bool Italic
		{
			get
			{
				return italic.Checked;
			}
		}

		private void OnFontSizeValueChanged(object sender, EventArgs e)
		{
			if(FontSizeChanged != null)
				FontSizeChanged(this, e);
		}
	}

	public class FontDataObject
	{
		/// <summary>
		/// The data format key. FontList stores the object under it, and Form1 registers its drop
		/// handler under it.
		/// </summary>
		public static readonly string format = "FontDataObject";
		public FontFamily family;
		public FontStyle style;
		public float size;
		public FontDataObject(FontFamily family, FontStyle style, float size)
		{
			this.family = family;
			this.style = style;
			this.size = size;
		}
	}
}
