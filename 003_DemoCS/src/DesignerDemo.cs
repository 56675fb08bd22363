/*
 * Runs a Windows Forms main window that drives a form-designer component. The user creates or
 * loads a form to design, switches design mode on and off, and sends align, resize, delete,
 * clipboard and undo/redo commands to the designer. The constructor builds the menus and toolbar,
 * and Init then creates the floating property window and toolbox and disables every command that
 * needs a form or a selection. StartDesign attaches selection, component-change and key handlers,
 * and EndDesign detaches them. While attached, those handlers keep the enabled state of
 * align/resize, delete, copy and undo/redo in step with the designer. Saving and opening choose
 * between raw LayoutXML text and the designer's own file methods by whether ".xml" appears in the
 * chosen path.
 */
using System;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;
using Greatis.FormDesigner;
using Timer;
using System.ComponentModel.Design;

namespace DemoCS
{
	/// <summary>
	/// Form designer sample.
	/// </summary>
	public class DesignerDemo : System.Windows.Forms.Form
	{
		/// <summary>
		/// Items named menuItemN are the top-level File, Edit, View and Help menus, the Align and
		/// size submenus, or "-" separators, and have no handlers; items named mi… carry the Click
		/// handlers wired in InitializeComponent.
		/// </summary>
		private System.Windows.Forms.MainMenu mainMenu;
		private System.Windows.Forms.MenuItem menuItem1;
		private System.Windows.Forms.MenuItem miNewForm;
		private System.Windows.Forms.MenuItem miOpenForm;
		private System.Windows.Forms.MenuItem miSaveForm;
		private System.Windows.Forms.MenuItem miExitDesigner;
		private System.Windows.Forms.MenuItem menuItem6;
		private System.Windows.Forms.MenuItem menuItem5;
		private System.Windows.Forms.MenuItem menuItem2;
		private System.Windows.Forms.MenuItem miDesign;
		private System.Windows.Forms.MenuItem menuItem3;
		private System.Windows.Forms.MenuItem miPropertyWindow;
		private System.Windows.Forms.MenuItem miToolBox;
		private System.Windows.Forms.MenuItem menuItem4;
		private System.Windows.Forms.MenuItem miAbout;
		private System.Windows.Forms.MenuItem menuItem7;
		private System.Windows.Forms.MenuItem menuItem8;
		private System.Windows.Forms.MenuItem menuItem12;
		private System.Windows.Forms.MenuItem miAlignTop;
		private System.Windows.Forms.MenuItem miAlignMiddle;
		private System.Windows.Forms.MenuItem miAlignBottom;
		private System.Windows.Forms.MenuItem miAlignLeft;
		private System.Windows.Forms.MenuItem miAlignCenter;
		private System.Windows.Forms.MenuItem miAlignRight;
		private System.Windows.Forms.MenuItem menuItem9;
		private System.Windows.Forms.MenuItem miSameHeight;
		private System.Windows.Forms.MenuItem miSameWidth;
		private System.Windows.Forms.MenuItem menuItem13;
		private System.Windows.Forms.MenuItem miSameBoth;
		private System.Windows.Forms.MenuItem menuItem10;
		private System.Windows.Forms.MenuItem miDeleteSelection;
		private System.Windows.Forms.ToolBar mainToolBar;
		private System.Windows.Forms.ToolBarButton tbNewForm;
		private System.Windows.Forms.ToolBarButton tbOpenForm;
		private System.Windows.Forms.ToolBarButton tbSep1;
		private System.Windows.Forms.ToolBarButton tbSaveForm;
		private System.Windows.Forms.ToolBarButton tbSep2;
		private System.Windows.Forms.ToolBarButton tbDesign;
		private System.Windows.Forms.ToolBarButton tbSep3;
		private System.Windows.Forms.ToolBarButton tbAlignBottom;
		private System.Windows.Forms.ToolBarButton tbAlignTop;
		private System.Windows.Forms.ToolBarButton tbSep4;
		private System.Windows.Forms.ToolBarButton tbAlignLeft;
		private System.Windows.Forms.ToolBarButton tbAlignRight;
		private System.Windows.Forms.ToolBarButton tbAlignMiddle;
		private System.Windows.Forms.ToolBarButton tbAlignCenter;
		private System.Windows.Forms.ToolBarButton tbSep5;
		private System.Windows.Forms.ToolBarButton tbSameWidth;
		private System.Windows.Forms.ToolBarButton tbSameHeight;
		private System.Windows.Forms.ToolBarButton tbSameBoth;
		private System.Windows.Forms.ImageList mainToolBarImages;
		/// <summary>
		/// Created in Init rather than InitializeComponent, so it is not owned by the components
		/// container.
		/// </summary>
		private Greatis.FormDesigner.ToolboxEx toolbox;
		/// <summary>
		/// Owns the main menu and the toolbar image list, because both are constructed with this
		/// container in InitializeComponent; Dispose releases them through it.
		/// </summary>
		private System.ComponentModel.IContainer components;
		private System.Windows.Forms.MenuItem miCopy;
		private System.Windows.Forms.MenuItem miPaste;
		private System.Windows.Forms.MenuItem menuItem14;
		private System.Windows.Forms.MenuItem miSaveXML;
		private System.Windows.Forms.MenuItem miOpenXML;
		private System.Windows.Forms.MenuItem menuItem11;
		private System.Windows.Forms.MenuItem miUndo;
		private System.Windows.Forms.MenuItem miRedo;

		/// <summary>
		/// Designer component.
		/// </summary>					  
		private Greatis.FormDesigner.Designer designer1;

		/// <summary>
		/// Treasury for AddIn features.
		/// </summary>
		private Greatis.FormDesigner.Treasury treasury1;

		/// <summary>
		/// Property window. 
		/// </summary>				
		private PropertyWindow propertyWindow;

		/// <summary>
		/// Constructor. 
		/// </summary>				
		public DesignerDemo()
		{
			//
			// Required for Windows Form Designer support
			//
			InitializeComponent();

			// Must follow InitializeComponent, because Init sets the Enabled state of toolbar
			// buttons and menu items that InitializeComponent creates.
			Init();
			// Runs after designer1 exists, because it asks the designer's host for the menu
			// command service.
			InitDesignerMenu();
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
			this.components = new System.ComponentModel.Container();
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(DesignerDemo));
			this.mainMenu = new System.Windows.Forms.MainMenu(this.components);
			this.menuItem1 = new System.Windows.Forms.MenuItem();
			this.miNewForm = new System.Windows.Forms.MenuItem();
			this.miOpenForm = new System.Windows.Forms.MenuItem();
			this.miOpenXML = new System.Windows.Forms.MenuItem();
			this.menuItem5 = new System.Windows.Forms.MenuItem();
			this.miSaveForm = new System.Windows.Forms.MenuItem();
			this.miSaveXML = new System.Windows.Forms.MenuItem();
			this.menuItem6 = new System.Windows.Forms.MenuItem();
			this.miExitDesigner = new System.Windows.Forms.MenuItem();
			this.menuItem2 = new System.Windows.Forms.MenuItem();
			this.miDesign = new System.Windows.Forms.MenuItem();
			this.menuItem7 = new System.Windows.Forms.MenuItem();
			this.miUndo = new System.Windows.Forms.MenuItem();
			this.miRedo = new System.Windows.Forms.MenuItem();
			this.menuItem11 = new System.Windows.Forms.MenuItem();
			this.menuItem8 = new System.Windows.Forms.MenuItem();
			this.miAlignTop = new System.Windows.Forms.MenuItem();
			this.miAlignMiddle = new System.Windows.Forms.MenuItem();
			this.miAlignBottom = new System.Windows.Forms.MenuItem();
			this.menuItem12 = new System.Windows.Forms.MenuItem();
			this.miAlignLeft = new System.Windows.Forms.MenuItem();
			this.miAlignCenter = new System.Windows.Forms.MenuItem();
			this.miAlignRight = new System.Windows.Forms.MenuItem();
			this.menuItem9 = new System.Windows.Forms.MenuItem();
			this.miSameHeight = new System.Windows.Forms.MenuItem();
			this.miSameWidth = new System.Windows.Forms.MenuItem();
			this.menuItem13 = new System.Windows.Forms.MenuItem();
			this.miSameBoth = new System.Windows.Forms.MenuItem();
			this.menuItem10 = new System.Windows.Forms.MenuItem();
			this.miDeleteSelection = new System.Windows.Forms.MenuItem();
			this.menuItem14 = new System.Windows.Forms.MenuItem();
			this.miCopy = new System.Windows.Forms.MenuItem();
			this.miPaste = new System.Windows.Forms.MenuItem();
			this.menuItem3 = new System.Windows.Forms.MenuItem();
			this.miPropertyWindow = new System.Windows.Forms.MenuItem();
			this.miToolBox = new System.Windows.Forms.MenuItem();
			this.menuItem4 = new System.Windows.Forms.MenuItem();
			this.miAbout = new System.Windows.Forms.MenuItem();
			this.mainToolBar = new System.Windows.Forms.ToolBar();
			this.tbNewForm = new System.Windows.Forms.ToolBarButton();
			this.tbOpenForm = new System.Windows.Forms.ToolBarButton();
			this.tbSep1 = new System.Windows.Forms.ToolBarButton();
			this.tbSaveForm = new System.Windows.Forms.ToolBarButton();
			this.tbSep2 = new System.Windows.Forms.ToolBarButton();
			this.tbDesign = new System.Windows.Forms.ToolBarButton();
			this.tbSep3 = new System.Windows.Forms.ToolBarButton();
			this.tbAlignBottom = new System.Windows.Forms.ToolBarButton();
			this.tbAlignMiddle = new System.Windows.Forms.ToolBarButton();
			this.tbAlignTop = new System.Windows.Forms.ToolBarButton();
			this.tbSep4 = new System.Windows.Forms.ToolBarButton();
			this.tbAlignLeft = new System.Windows.Forms.ToolBarButton();
			this.tbAlignCenter = new System.Windows.Forms.ToolBarButton();
			this.tbAlignRight = new System.Windows.Forms.ToolBarButton();
			this.tbSep5 = new System.Windows.Forms.ToolBarButton();
			this.tbSameWidth = new System.Windows.Forms.ToolBarButton();
			this.tbSameHeight = new System.Windows.Forms.ToolBarButton();
			this.tbSameBoth = new System.Windows.Forms.ToolBarButton();
			this.mainToolBarImages = new System.Windows.Forms.ImageList(this.components);
			this.designer1 = new Greatis.FormDesigner.Designer();
			this.treasury1 = new Greatis.FormDesigner.Treasury();
			this.SuspendLayout();
			// 
			// mainMenu
			// 
			this.mainMenu.MenuItems.AddRange(new System.Windows.Forms.MenuItem[] {
																					 this.menuItem1,
																					 this.menuItem2,
																					 this.menuItem3,
																					 this.menuItem4});
			// 
			// menuItem1
			// 
			this.menuItem1.Index = 0;
			this.menuItem1.MenuItems.AddRange(new System.Windows.Forms.MenuItem[] {
																					  this.miNewForm,
																					  this.miOpenForm,
																					  this.miOpenXML,
																					  this.menuItem5,
																					  this.miSaveForm,
																					  this.miSaveXML,
																					  this.menuItem6,
																					  this.miExitDesigner});
			this.menuItem1.Text = "&File";
			// 
			// miNewForm
			// 
			this.miNewForm.Index = 0;
			this.miNewForm.Shortcut = System.Windows.Forms.Shortcut.CtrlN;
			this.miNewForm.Text = "&New";
			this.miNewForm.Click += new System.EventHandler(this.miNewForm_Click);
			// 
			// miOpenForm
			// 
			this.miOpenForm.Index = 1;
			this.miOpenForm.Shortcut = System.Windows.Forms.Shortcut.CtrlO;
			this.miOpenForm.Text = "&Open";
			this.miOpenForm.Click += new System.EventHandler(this.miOpenForm_Click);
			// 
			// miOpenXML
			// 
			this.miOpenXML.Index = 2;
			this.miOpenXML.Text = "Open From X&ML";
			this.miOpenXML.Click += new System.EventHandler(this.miOpenXML_Click);
			// 
			// menuItem5
			// 
			this.menuItem5.Index = 3;
			this.menuItem5.Text = "-";
			// 
			// miSaveForm
			// 
			this.miSaveForm.Index = 4;
			this.miSaveForm.Shortcut = System.Windows.Forms.Shortcut.CtrlS;
			this.miSaveForm.Text = "&Save";
			this.miSaveForm.Click += new System.EventHandler(this.miSaveForm_Click);
			// 
			// miSaveXML
			// 
			this.miSaveXML.Index = 5;
			this.miSaveXML.Text = "Save To &XML";
			this.miSaveXML.Click += new System.EventHandler(this.miSaveXML_Click);
			// 
			// menuItem6
			// 
			this.menuItem6.Index = 6;
			this.menuItem6.Text = "-";
			// 
			// miExitDesigner
			// 
			this.miExitDesigner.Index = 7;
			this.miExitDesigner.Text = "E&xit";
			this.miExitDesigner.Click += new System.EventHandler(this.miExitDesigner_Click);
			// 
			// menuItem2
			// 
			this.menuItem2.Index = 1;
			this.menuItem2.MenuItems.AddRange(new System.Windows.Forms.MenuItem[] {
																					  this.miDesign,
																					  this.menuItem7,
																					  this.miUndo,
																					  this.miRedo,
																					  this.menuItem11,
																					  this.menuItem8,
																					  this.menuItem9,
																					  this.menuItem10,
																					  this.miDeleteSelection,
																					  this.menuItem14,
																					  this.miCopy,
																					  this.miPaste});
			this.menuItem2.Text = "&Edit";
			// 
			// miDesign
			// 
			this.miDesign.Index = 0;
			this.miDesign.Text = "&Start Design";
			this.miDesign.Click += new System.EventHandler(this.miDesign_Click);
			// 
			// menuItem7
			// 
			this.menuItem7.Index = 1;
			this.menuItem7.Text = "-";
			// 
			// miUndo
			// 
			this.miUndo.Index = 2;
			this.miUndo.Text = "&Undo";
			this.miUndo.Click += new System.EventHandler(this.miUndo_Click);
			// 
			// miRedo
			// 
			this.miRedo.Index = 3;
			this.miRedo.Text = "&Redo";
			this.miRedo.Click += new System.EventHandler(this.miRedo_Click);
			// 
			// menuItem11
			// 
			this.menuItem11.Index = 4;
			this.menuItem11.Text = "-";
			// 
			// menuItem8
			// 
			this.menuItem8.Index = 5;
			this.menuItem8.MenuItems.AddRange(new System.Windows.Forms.MenuItem[] {
																					  this.miAlignTop,
																					  this.miAlignMiddle,
																					  this.miAlignBottom,
																					  this.menuItem12,
																					  this.miAlignLeft,
																					  this.miAlignCenter,
																					  this.miAlignRight});
			this.menuItem8.Text = "&Align";
			// 
			// miAlignTop
			// 
			this.miAlignTop.Index = 0;
			this.miAlignTop.Text = "&Top";
			this.miAlignTop.Click += new System.EventHandler(this.miAlignTop_Click);
			// 
			// miAlignMiddle
			// 
			this.miAlignMiddle.Index = 1;
			this.miAlignMiddle.Text = "&Middle";
			this.miAlignMiddle.Click += new System.EventHandler(this.miAlignMiddle_Click);
			// 
			// miAlignBottom
			// 
			this.miAlignBottom.Index = 2;
			this.miAlignBottom.Text = "&Bottom";
			this.miAlignBottom.Click += new System.EventHandler(this.miAlignBottom_Click);
			// 
			// menuItem12
			// 
			this.menuItem12.Index = 3;
			this.menuItem12.Text = "-";
			// 
			// miAlignLeft
			// 
			this.miAlignLeft.Index = 4;
			this.miAlignLeft.Text = "&Left";
			this.miAlignLeft.Click += new System.EventHandler(this.miAlignLeft_Click);
			// 
			// miAlignCenter
			// 
			this.miAlignCenter.Index = 5;
			this.miAlignCenter.Text = "&Center";
			this.miAlignCenter.Click += new System.EventHandler(this.miAlignCenter_Click);
			// 
			// miAlignRight
			// 
			this.miAlignRight.Index = 6;
			this.miAlignRight.Text = "&Right";
			this.miAlignRight.Click += new System.EventHandler(this.miAlignRight_Click);
			// 
			// menuItem9
			// 
			this.menuItem9.Index = 6;
			this.menuItem9.MenuItems.AddRange(new System.Windows.Forms.MenuItem[] {
																					  this.miSameHeight,
																					  this.miSameWidth,
																					  this.menuItem13,
																					  this.miSameBoth});
			this.menuItem9.Text = "&Make Same Width";
			// 
			// miSameHeight
			// 
			this.miSameHeight.Index = 0;
			this.miSameHeight.Text = "Same &Height";
			this.miSameHeight.Click += new System.EventHandler(this.miSameHeight_Click);
			// 
			// miSameWidth
			// 
			this.miSameWidth.Index = 1;
			this.miSameWidth.Text = "Same &Width";
			this.miSameWidth.Click += new System.EventHandler(this.miSameWidth_Click);
			// 
			// menuItem13
			// 
			this.menuItem13.Index = 2;
			this.menuItem13.Text = "-";
			// 
			// miSameBoth
			// 
			this.miSameBoth.Index = 3;
			this.miSameBoth.Text = "Same &Both";
			this.miSameBoth.Click += new System.EventHandler(this.miSameBoth_Click);
			// 
			// menuItem10
			// 
			this.menuItem10.Index = 7;
			this.menuItem10.Text = "-";
			// 
			// miDeleteSelection
			// 
			this.miDeleteSelection.Index = 8;
			this.miDeleteSelection.Shortcut = System.Windows.Forms.Shortcut.Del;
			this.miDeleteSelection.Text = "&Delete Selection";
			this.miDeleteSelection.Click += new System.EventHandler(this.miDeleteSelection_Click);
			// 
			// menuItem14
			// 
			this.menuItem14.Index = 9;
			this.menuItem14.Text = "-";
			// 
			// miCopy
			// 
			this.miCopy.Index = 10;
			this.miCopy.Text = "&Copy";
			this.miCopy.Click += new System.EventHandler(this.miCopy_Click);
			// 
			// miPaste
			// 
			this.miPaste.Index = 11;
			this.miPaste.Text = "&Paste";
			this.miPaste.Click += new System.EventHandler(this.miPaste_Click);
			// 
			// menuItem3
			// 
			this.menuItem3.Index = 2;
			this.menuItem3.MenuItems.AddRange(new System.Windows.Forms.MenuItem[] {
																					  this.miPropertyWindow,
																					  this.miToolBox});
			this.menuItem3.Text = "&View";
			// 
			// miPropertyWindow
			// 
			this.miPropertyWindow.Index = 0;
			this.miPropertyWindow.Text = "Property &Window";
			this.miPropertyWindow.Click += new System.EventHandler(this.miPropertyWindow_Click);
			// 
			// miToolBox
			// 
			this.miToolBox.Index = 1;
			this.miToolBox.Text = "Toolbo&x";
			this.miToolBox.Click += new System.EventHandler(this.miToolBox_Click);
			// 
			// menuItem4
			// 
			this.menuItem4.Index = 3;
			this.menuItem4.MenuItems.AddRange(new System.Windows.Forms.MenuItem[] {
																					  this.miAbout});
			this.menuItem4.Text = "&Help";
			// 
			// miAbout
			// 
			this.miAbout.Index = 0;
			this.miAbout.Text = "&About";
			this.miAbout.Click += new System.EventHandler(this.miAbout_Click);
			// 
			// mainToolBar
			// 
			this.mainToolBar.Appearance = System.Windows.Forms.ToolBarAppearance.Flat;
			this.mainToolBar.Buttons.AddRange(new System.Windows.Forms.ToolBarButton[] {
																						   this.tbNewForm,
																						   this.tbOpenForm,
																						   this.tbSep1,
																						   this.tbSaveForm,
																						   this.tbSep2,
																						   this.tbDesign,
																						   this.tbSep3,
																						   this.tbAlignBottom,
																						   this.tbAlignMiddle,
																						   this.tbAlignTop,
																						   this.tbSep4,
																						   this.tbAlignLeft,
																						   this.tbAlignCenter,
																						   this.tbAlignRight,
																						   this.tbSep5,
																						   this.tbSameWidth,
																						   this.tbSameHeight,
																						   this.tbSameBoth});
			this.mainToolBar.DropDownArrows = true;
			this.mainToolBar.ImageList = this.mainToolBarImages;
			this.mainToolBar.Location = new System.Drawing.Point(0, 0);
			this.mainToolBar.Name = "mainToolBar";
			this.mainToolBar.ShowToolTips = true;
			this.mainToolBar.Size = new System.Drawing.Size(661, 28);
			this.mainToolBar.TabIndex = 0;
			this.mainToolBar.ButtonClick += new System.Windows.Forms.ToolBarButtonClickEventHandler(this.mainToolBar_ButtonClick);
			// 
			// tbNewForm
			// 
			this.tbNewForm.ImageIndex = 0;
			this.tbNewForm.Name = "tbNewForm";
			this.tbNewForm.Tag = "";
			this.tbNewForm.ToolTipText = "New designed from";
			// 
			// tbOpenForm
			// 
			this.tbOpenForm.ImageIndex = 1;
			this.tbOpenForm.Name = "tbOpenForm";
			this.tbOpenForm.Tag = "";
			this.tbOpenForm.ToolTipText = "Open designed form";
			// 
			// tbSep1
			// 
			this.tbSep1.Name = "tbSep1";
			this.tbSep1.Style = System.Windows.Forms.ToolBarButtonStyle.Separator;
			// 
			// tbSaveForm
			// 
			this.tbSaveForm.ImageIndex = 2;
			this.tbSaveForm.Name = "tbSaveForm";
			this.tbSaveForm.Tag = "";
			this.tbSaveForm.ToolTipText = "Save designed form";
			// 
			// tbSep2
			// 
			this.tbSep2.Name = "tbSep2";
			this.tbSep2.Style = System.Windows.Forms.ToolBarButtonStyle.Separator;
			// 
			// tbDesign
			// 
			this.tbDesign.ImageIndex = 3;
			this.tbDesign.Name = "tbDesign";
			this.tbDesign.Style = System.Windows.Forms.ToolBarButtonStyle.ToggleButton;
			this.tbDesign.Tag = "";
			this.tbDesign.ToolTipText = "Start design";
			// 
			// tbSep3
			// 
			this.tbSep3.Name = "tbSep3";
			this.tbSep3.Style = System.Windows.Forms.ToolBarButtonStyle.Separator;
			// 
			// tbAlignBottom
			// 
			this.tbAlignBottom.ImageIndex = 4;
			this.tbAlignBottom.Name = "tbAlignBottom";
			this.tbAlignBottom.ToolTipText = "Align bottom";
			// 
			// tbAlignMiddle
			// 
			this.tbAlignMiddle.ImageIndex = 8;
			this.tbAlignMiddle.Name = "tbAlignMiddle";
			this.tbAlignMiddle.ToolTipText = "Align middle";
			// 
			// tbAlignTop
			// 
			this.tbAlignTop.ImageIndex = 6;
			this.tbAlignTop.Name = "tbAlignTop";
			this.tbAlignTop.ToolTipText = "Align top";
			// 
			// tbSep4
			// 
			this.tbSep4.Name = "tbSep4";
			this.tbSep4.Style = System.Windows.Forms.ToolBarButtonStyle.Separator;
			// 
			// tbAlignLeft
			// 
			this.tbAlignLeft.ImageIndex = 7;
			this.tbAlignLeft.Name = "tbAlignLeft";
			this.tbAlignLeft.ToolTipText = "Align left";
			// 
			// tbAlignCenter
			// 
			this.tbAlignCenter.ImageIndex = 5;
			this.tbAlignCenter.Name = "tbAlignCenter";
			this.tbAlignCenter.ToolTipText = "Align center";
			// 
			// tbAlignRight
			// 
			this.tbAlignRight.ImageIndex = 9;
			this.tbAlignRight.Name = "tbAlignRight";
			this.tbAlignRight.ToolTipText = "Align right";
			// 
			// tbSep5
			// 
			this.tbSep5.Name = "tbSep5";
			this.tbSep5.Style = System.Windows.Forms.ToolBarButtonStyle.Separator;
			// 
			// tbSameWidth
			// 
			this.tbSameWidth.ImageIndex = 12;
			this.tbSameWidth.Name = "tbSameWidth";
			this.tbSameWidth.ToolTipText = "Same width";
			// 
			// tbSameHeight
			// 
			this.tbSameHeight.ImageIndex = 11;
			this.tbSameHeight.Name = "tbSameHeight";
			this.tbSameHeight.ToolTipText = "Same height";
			// 
			// tbSameBoth
			// 
			this.tbSameBoth.ImageIndex = 10;
			this.tbSameBoth.Name = "tbSameBoth";
			this.tbSameBoth.ToolTipText = "Same both";
			// 
			// mainToolBarImages
			// 
			this.mainToolBarImages.ImageStream = ((System.Windows.Forms.ImageListStreamer)(resources.GetObject("mainToolBarImages.ImageStream")));
			this.mainToolBarImages.TransparentColor = System.Drawing.Color.Magenta;
			this.mainToolBarImages.Images.SetKeyName(0, "");
			this.mainToolBarImages.Images.SetKeyName(1, "");
			this.mainToolBarImages.Images.SetKeyName(2, "");
			this.mainToolBarImages.Images.SetKeyName(3, "");
			this.mainToolBarImages.Images.SetKeyName(4, "");
			this.mainToolBarImages.Images.SetKeyName(5, "");
			this.mainToolBarImages.Images.SetKeyName(6, "");
			this.mainToolBarImages.Images.SetKeyName(7, "");
			this.mainToolBarImages.Images.SetKeyName(8, "");
			this.mainToolBarImages.Images.SetKeyName(9, "");
			this.mainToolBarImages.Images.SetKeyName(10, "");
			this.mainToolBarImages.Images.SetKeyName(11, "");
			this.mainToolBarImages.Images.SetKeyName(12, "");
			// 
			// designer1
			// 
			this.designer1.Active = false;
			this.designer1.DesignContainer = null;
			this.designer1.DesignedComponents = null;
			this.designer1.DesignedForm = null;
			this.designer1.FormTreasury = this.treasury1;
			this.designer1.GridSize = new System.Drawing.Size(8, 8);
			this.designer1.LogFile = null;
			// 
			// treasury1
			// 
			this.treasury1.DesignerHost = null;
			this.treasury1.LogFile = null;
			// 
			// DesignerDemo
			// 
			this.AutoScaleBaseSize = new System.Drawing.Size(5, 13);
			this.ClientSize = new System.Drawing.Size(661, 27);
			this.Controls.Add(this.mainToolBar);
			this.Font = new System.Drawing.Font("Tahoma", 8F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(204)));
			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
			this.Location = new System.Drawing.Point(10, 10);
			this.MaximizeBox = false;
			this.Menu = this.mainMenu;
			this.Name = "DesignerDemo";
			this.StartPosition = System.Windows.Forms.FormStartPosition.Manual;
			this.Text = "Form Designer Sample";
			this.ResumeLayout(false);
			this.PerformLayout();

		}
		#endregion

		/// <summary>
		/// The main entry point for the application.
		/// </summary>
		[STAThread]
		static void Main() 
		{
			// Blocks until this main window closes, so closing it ends the application.
			Application.Run(new DesignerDemo());
		}

		/// <summary>
		/// Close raises OnClosing, which offers to save a dirty designed form before the window
		/// goes away.
		/// </summary>
		private void miExitDesigner_Click(object sender, System.EventArgs e)
		{
			Close();
		}

		/// <summary>
		/// NewDesignedForm does nothing when a designed form already exists.
		/// </summary>
		private void miNewForm_Click(object sender, System.EventArgs e)
		{
			NewDesignedForm();
		}

		/// <summary>
		/// Save and design start disabled because no designed form exists yet; NewDesignedForm and
		/// OpenDesignedForm enable them.
		/// </summary>
		private void Init()
		{
			tbSaveForm.Enabled = false;
			tbDesign.Enabled = false;
			propertyWindow = new PropertyWindow();
			// The Closing handlers cancel the close and hide the window, so one instance of each
			// window is reused for the whole session.
			propertyWindow.Closing +=new CancelEventHandler(PropertyWindowClosing);
			propertyWindow.VisibleChanged +=new EventHandler(PropertyWindowVisibleChanged);
			toolbox = new ToolboxEx();
			toolbox.Closing +=new CancelEventHandler(ToolboxClosing);
			toolbox.VisibleChanged +=new EventHandler(ToolboxVisibleChanged);
			// Equal widths let StartDesign stack the toolbox directly under the property window as
			// a single column.
			toolbox.Width = propertyWindow.Width;
			InitToolbox();
			// Additional initialization
			EnableAlignResize(false);
			// Delete and the align/resize commands stay off until SelectionChanged reports a
			// selection, which only happens while design mode is on.
			miDeleteSelection.Enabled = false;
			miDesign.Enabled = false;
			// Undo-Redo
			miUndo.Enabled = false;
			miRedo.Enabled = false;
		}

		/// <summary>
		/// The verb is added once at startup and calls OnMenuCommand when it is chosen from the
		/// designer's menu.
		/// </summary>
		private void InitDesignerMenu()
		{
			// The following code shows how to add your own command into Desginer menu
			IMenuCommandService menuService = (IMenuCommandService) designer1.DesignerHost.GetService(typeof(IMenuCommandService));
			DesignerVerb verb = new DesignerVerb("Click me", new EventHandler(OnMenuCommand)); 
			menuService.AddVerb(verb); 
		}

		private void OnMenuCommand(object sender, EventArgs e)
		{
			MessageBox.Show("Menu command has been invoked.");
		}

		private void InitToolbox()
		{
			// Add components pretenders (see details in Designer component docs)
			toolbox.ToolboxCtrl.AddToolboxItem(new System.Drawing.Design.ToolboxItem(typeof(Button)));
			// Eleven types are registered, and they include the non-visual ToolTip and DataSet
			// components as well as controls.
			toolbox.ToolboxCtrl.AddToolboxItem(new System.Drawing.Design.ToolboxItem(typeof(ListView)));
			toolbox.ToolboxCtrl.AddToolboxItem(new System.Drawing.Design.ToolboxItem(typeof(TabControl)));
			toolbox.ToolboxCtrl.AddToolboxItem(new System.Drawing.Design.ToolboxItem(typeof(TreeView)));
			toolbox.ToolboxCtrl.AddToolboxItem(new System.Drawing.Design.ToolboxItem(typeof(TextBox)));
			toolbox.ToolboxCtrl.AddToolboxItem(new System.Drawing.Design.ToolboxItem(typeof(Label)));
			toolbox.ToolboxCtrl.AddToolboxItem(new System.Drawing.Design.ToolboxItem(typeof(Panel)));
			toolbox.ToolboxCtrl.AddToolboxItem(new System.Drawing.Design.ToolboxItem(typeof(GroupBox)));
			toolbox.ToolboxCtrl.AddToolboxItem(new System.Drawing.Design.ToolboxItem(typeof(DataGridView)));
			toolbox.ToolboxCtrl.AddToolboxItem(new System.Drawing.Design.ToolboxItem(typeof(ToolTip)));
			toolbox.ToolboxCtrl.AddToolboxItem(new System.Drawing.Design.ToolboxItem(typeof(System.Data.DataSet)));
		}

		/// <summary>
		/// Toggle design mode.
		/// </summary>		
		private void Design()
		{
			// The designer's own Active flag is the only design-mode state, so the menu item and
			// the toggle button both route here and cannot disagree.
			if (!designer1.Active)
			{
				StartDesign();
			}
			else
			{
				EndDesign();
			}
		}

		/// <summary>
		/// Turn the form designer ON.
		/// </summary>		
		private void StartDesign()
		{
			// Needs a designed form, since the next lines read DesignedForm; design commands are
			// enabled only after one is created or loaded.
			designer1.Active = true; 
			// Show PropertyWindow and include it with designer.
			propertyWindow.Designer = designer1;
			// Appropriately locate the property window.
			propertyWindow.Left = designer1.DesignedForm.Left - propertyWindow.Width;
			// The property window sits just left of the designed form: a form at Left 250 with a
			// 200-wide window puts the window at Left 50.
			propertyWindow.Top = designer1.DesignedForm.Top;
			propertyWindow.Show();
			// Do the same for toolbox.
			toolbox.ToolboxCtrl.Designer = designer1;
			toolbox.Left = propertyWindow.Left;
			// The toolbox takes the same left edge as the property window and starts at its bottom
			// edge.
			toolbox.Top = propertyWindow.Bottom;
			toolbox.Show();
			// Set Design toolbar button state.
			tbDesign.Pushed = true;
			// Additional
			ISelectionService selectionService =
				(ISelectionService) designer1.DesignerHost.GetService(typeof(ISelectionService));
			// Subscribed here and removed in EndDesign, so selection-driven enabling happens only
			// while design mode is on.
			selectionService.SelectionChanged += new EventHandler(SelectionChanged);

			// Each added, changed or removed component refreshes the Undo and Redo items from the
			// designer's counts.
			IComponentChangeService componentService = (IComponentChangeService) designer1.DesignerHost.GetService(typeof(IComponentChangeService));
			componentService.ComponentAdded+=new ComponentEventHandler(ComponentAdded);
			componentService.ComponentChanged+=new ComponentChangedEventHandler(ComponentChanged);
			componentService.ComponentRemoved+=new ComponentEventHandler(ComponentRemoved);
			designer1.KeyDown +=new KeyEventHandler(DesignedForm_KeyDown);
			// Additional initialization
			EnableAlignResize(false);
			// No selection exists at the start of a session, so these stay off until the first
			// SelectionChanged.
			miDeleteSelection.Enabled = false;
		}

		/// <summary>
		/// Turn the form designer OFF.
		/// </summary>		
		private void EndDesign()
		{
			// Removing handlers through new delegate instances works because delegates compare
			// equal when they share target and method.
			ISelectionService selectionService =
				(ISelectionService) designer1.DesignerHost.GetService(typeof(ISelectionService));
			selectionService.SelectionChanged -= new EventHandler(SelectionChanged);
			IComponentChangeService componentService = (IComponentChangeService) designer1.DesignerHost.GetService(typeof(IComponentChangeService));
			componentService.ComponentAdded-=new ComponentEventHandler(ComponentAdded);
			componentService.ComponentChanged-=new ComponentChangedEventHandler(ComponentChanged);
			componentService.ComponentRemoved-=new ComponentEventHandler(ComponentRemoved);
			designer1.KeyDown -=new KeyEventHandler(DesignedForm_KeyDown);
			// Additional initialization
			EnableAlignResize(false);
			miDeleteSelection.Enabled = false;
			// Additional
			CheckDesignedForm();
			// Hide property window.
			propertyWindow.Designer = null;
			propertyWindow.Hide();		  
			// Hide toolbox.
			toolbox.ToolboxCtrl.Designer = null;
			toolbox.Hide();
			// Close "Design" mode.
			designer1.Active = false;
			tbDesign.Pushed = false;
		}

		/// <summary>
		/// Create new designed form.
		/// </summary>		
		private void NewDesignedForm()
		{
			// Only one designed form exists at a time; OpenDesignedForm clears DesignedForm first
			// when it wants this method to replace the form.
			if (designer1.DesignedForm == null)
			{
				// Create form.
				Form form = new Form();
				// ... and some properties for it.
				form.Location = new Point(250, 100);
				form.Size = new Size(640, 480);
				form.Text = "Designed Form";
				form.StartPosition = FormStartPosition.Manual;
				form.ShowInTaskbar = false;
				form.KeyPreview = true;
				// KeyPreview lets the form see keys before its child controls; the designer's
				// KeyDown handler uses these for Delete and the Insert shortcuts.
				form.Show();
				// Closing the designed form ends design mode and disables the design toggles in
				// DesignedFormClosing.
				form.Closing +=new CancelEventHandler(DesignedFormClosing);
				// Do not do it without setting the DesignedForm property.
				designer1.DesignedForm = form;
				// Enable design mode.
				tbDesign.Enabled = true;
				miDesign.Enabled = true;
				// Enable save.
				tbSaveForm.Enabled = true;
			}
		}

		/// <summary>
		/// Save current form as XML file.
		/// </summary>		
		private void SaveDesignedForm()
		{
			SaveFileDialog saveDialog = new SaveFileDialog();
			saveDialog.Filter = "XML Form (*.xml)|*.xml|All files (*.*)|*.*" ;
			saveDialog.FilterIndex = 1 ;
			saveDialog.RestoreDirectory = true ;
			// Cancelling the dialog writes nothing and leaves the dirty state unchanged.
			if(saveDialog.ShowDialog() == DialogResult.OK)  
			{
				// The test is a substring match on the lowercased path, so "Form.XML" and
				// "form.xml.bak" both take the LayoutXML branch; any other name goes to
				// SaveToFile.
				if(saveDialog.FileName.ToLower().IndexOf(".xml") >= 0)
				{
					string s = designer1.LayoutXML;
					System.IO.TextWriter textWriter = new System.IO.StreamWriter(saveDialog.FileName);
					textWriter.Write(s);
					textWriter.Close();								
				}
				else designer1.SaveToFile(saveDialog.FileName);
			}	
		}

		/// <summary>
		/// Load XML file to current designed form.
		/// </summary>		
		private void OpenDesignedForm()
		{
			OpenFileDialog openDialog = new OpenFileDialog();
			openDialog.Filter = "XML files (*.xml)|*.xml|All files (*.*)|*.*" ;
			openDialog.FilterIndex = 1 ;
			openDialog.RestoreDirectory = true ;
			// Cancelling the dialog leaves the current designed form and design mode untouched.
			if(openDialog.ShowDialog() == DialogResult.OK)  
			{
				// There are three cases: with no form, one is created; with a form and design off,
				// it is replaced by a fresh one; with design on, the file loads into the current
				// form.
				if (designer1.DesignedForm == null) 
				{
					// Currently no designed form - create it.
					NewDesignedForm();
				}
				else
					if (!designer1.Active)
					{
						// Close the current form and create new one.
						Form form = designer1.DesignedForm.FindForm();
						// Clearing DesignedForm before creating the new form is what lets
						// NewDesignedForm's null check pass so it builds the replacement.
						designer1.DesignedForm = null;
						form.Dispose();
						NewDesignedForm();
					}
				// Uses the same ".xml" substring rule as SaveDesignedForm, so a file saved by one
				// branch is read back by the matching one.
				if(openDialog.FileName.ToLower().IndexOf(".xml") >= 0)
				{
					System.IO.TextReader textReader = new System.IO.StreamReader(openDialog.FileName);
					string s = textReader.ReadToEnd();
					textReader.Close();
					designer1.LayoutXML = s;
				}
				else designer1.LoadFromFile(openDialog.FileName);
				// Enable design mode.
				tbDesign.Enabled = true;
				miDesign.Enabled = true;
				// Enable save.
				tbSaveForm.Enabled = true;
			}
		}

		private void ShowAbout()
		{
			MessageBox.Show("Form Designer for .Net demo application\nVersion 2.5\nCopyright © 2004-2007, Sample Vendor",
					  "About", MessageBoxButtons.OK );
		}

		/// <summary>
		/// Check designed form is dirty and ask the user what he will do.
		/// </summary>		
		private void CheckDesignedForm()
		{
			// Prompts only when the designer reports unsaved changes; choosing Yes still lets the
			// user cancel inside the save dialog.
			if (designer1.IsDirty)
				if (MessageBox.Show( 
					"Do you want save the designed form?", "Question", 
					MessageBoxButtons.YesNo, MessageBoxIcon.Question ) == DialogResult.Yes) 
				{
					SaveDesignedForm();
				}
		}

		/// <summary>
		/// Check on exit again.
		/// </summary>		
		protected override void OnClosing(CancelEventArgs e)
		{
			// The save prompt never cancels the close, and an active designer is switched off
			// before the window closes.
			CheckDesignedForm();
			if (designer1.Active)
			{
				designer1.Active = false;
			}
			base.OnClosing(e);
		}

		/// <summary>
		/// Buttons are matched by reference against the fields; separators and any unmatched button
		/// fall through with no action.
		/// </summary>
		private void mainToolBar_ButtonClick(object sender, System.Windows.Forms.ToolBarButtonClickEventArgs e)
		{
			if (e.Button == tbNewForm) NewDesignedForm(); else
				if (e.Button == tbDesign) Design(); else
					if (e.Button == tbSaveForm) SaveDesignedForm(); else
						if (e.Button == tbOpenForm) OpenDesignedForm(); else
							if (e.Button == tbAlignBottom) designer1.Align(AlignType.Bottom); else
								if (e.Button == tbAlignCenter) designer1.Align(AlignType.CenterHorizontal); else
									if (e.Button == tbAlignTop) designer1.Align(AlignType.Top); else
										if (e.Button == tbAlignLeft) designer1.Align(AlignType.Left); else
											if (e.Button == tbAlignRight) designer1.Align(AlignType.Right); else
												if (e.Button == tbAlignMiddle) designer1.Align(AlignType.CenterVertical); else
													if (e.Button == tbSameHeight) designer1.MakeSameSize(ResizeType.Height); else
														if (e.Button == tbSameWidth) designer1.MakeSameSize(ResizeType.Width); else
															if (e.Button == tbSameBoth) designer1.MakeSameSize(ResizeType.SameBoth); 
		}

		private void miDesign_Click(object sender, System.EventArgs e)
		{
			Design();
		}

		private void miAbout_Click(object sender, System.EventArgs e)
		{
			ShowAbout();
		}

		/// <summary>
		/// When shown from this menu, the window goes to the screen's left edge just below this
		/// main window, not beside the designed form as in StartDesign.
		/// </summary>
		private void miPropertyWindow_Click(object sender, System.EventArgs e)
		{
			if (!propertyWindow.Visible)
			{
				propertyWindow.Show();
				propertyWindow.Location = new Point(0, Bounds.Bottom);
			}
			else propertyWindow.Hide();
		}

		/// <summary>
		/// Closing the designed form also runs EndDesign, which offers to save, hides the helper
		/// windows and turns the designer off.
		/// </summary>
		private void DesignedFormClosing(object sender, CancelEventArgs e)
		{
			EndDesign();
			tbDesign.Enabled = false;
			miDesign.Enabled = false;
		}

		private void PropertyWindowClosing(object sender, CancelEventArgs e)
		{
			// Cancelling the close keeps the window alive so later Show calls reuse it; the
			// VisibleChanged handler still updates the check mark.
			e.Cancel = true;
			propertyWindow.Hide();
		}

		private void miSaveForm_Click(object sender, System.EventArgs e)
		{
			SaveDesignedForm();		
		}

		private void miOpenForm_Click(object sender, System.EventArgs e)
		{
			OpenDesignedForm();		
		}

		private void ToolboxClosing(object sender, CancelEventArgs e)
		{
			// Same hide-instead-of-close rule as the property window.
			e.Cancel = true;
			toolbox.Hide();
		}

		private void miToolBox_Click(object sender, System.EventArgs e)
		{
			if (!toolbox.Visible)
			{
				toolbox.Show();
				// The toolbox goes at the screen's left, just below the property window's bottom edge.
				toolbox.Location = new Point(0, propertyWindow.Bottom);
			}
			else toolbox.Hide();
		}

		private void PropertyWindowVisibleChanged(object sender, EventArgs e)
		{
			// Reacting to VisibleChanged keeps the check mark right whichever path shows or hides
			// the window.
			miPropertyWindow.Checked = propertyWindow.Visible;
		}

		private void ToolboxVisibleChanged(object sender, EventArgs e)
		{
			miToolBox.Checked = toolbox.Visible;
		}

		/// <summary>
		/// Menu items and toolbar buttons for the same command are always switched together, so the
		/// two never disagree.
		/// </summary>
		private void EnableAlignResize(bool enable)
		{
			// Aligns
			miAlignBottom.Enabled = enable;
			miAlignMiddle.Enabled = enable;
			miAlignTop.Enabled = enable;
			miAlignCenter.Enabled = enable;
			miAlignRight.Enabled = enable;
			miAlignLeft.Enabled = enable;
			tbAlignBottom.Enabled = enable;
			tbAlignMiddle.Enabled = enable;
			tbAlignTop.Enabled = enable;
			tbAlignCenter.Enabled = enable;
			tbAlignLeft.Enabled = enable;
			tbAlignRight.Enabled = enable;
			// Size
			miSameBoth.Enabled = enable;
			miSameWidth.Enabled = enable;
			miSameHeight.Enabled = enable;
			tbSameBoth.Enabled = enable;
			tbSameWidth.Enabled = enable;
			tbSameHeight.Enabled = enable;
		}

		/// <summary>
		/// The sender is the designer's selection service, as subscribed in StartDesign.
		/// </summary>
		private void SelectionChanged(object sender, EventArgs e)
		{
			int nCtrls;
			ISelectionService selectionService = (ISelectionService) sender;
			nCtrls = selectionService.SelectionCount;
			// Align and same-size need at least two selected components, while delete and copy
			// need one: one selection enables delete and copy but keeps align off, and zero
			// disables all of them.
			bool enable = (nCtrls >= 2);
			EnableAlignResize(enable);
			if (nCtrls >= 1)
			{
				this.miDeleteSelection.Enabled = true;
				miCopy.Enabled = true;
			}
			else 
			{
				this.miDeleteSelection.Enabled = false;	
				miCopy.Enabled = false;
			}
		}

		private void miAlignTop_Click(object sender, System.EventArgs e)
		{
			designer1.Align(AlignType.Top);
		}

		private void miAlignMiddle_Click(object sender, System.EventArgs e)
		{
			designer1.Align(AlignType.CenterVertical);		
		}

		private void miAlignBottom_Click(object sender, System.EventArgs e)
		{
			designer1.Align(AlignType.Bottom);		
		}

		private void miAlignLeft_Click(object sender, System.EventArgs e)
		{
			designer1.Align(AlignType.Left);		
		}

		private void miAlignCenter_Click(object sender, System.EventArgs e)
		{
			designer1.Align(AlignType.CenterHorizontal);		
		}

		private void miAlignRight_Click(object sender, System.EventArgs e)
		{
			designer1.Align(AlignType.Right);		
		}

		private void miSameHeight_Click(object sender, System.EventArgs e)
		{
			designer1.MakeSameSize(ResizeType.Height);
		}

		private void miSameWidth_Click(object sender, System.EventArgs e)
		{
			designer1.MakeSameSize(ResizeType.Width);
		}

		private void miSameBoth_Click(object sender, System.EventArgs e)
		{
			designer1.MakeSameSize(ResizeType.SameBoth);
		}

		private void miDeleteSelection_Click(object sender, System.EventArgs e)
		{
			designer1.DeleteSelected();
		}
		
		private void miCopy_Click(object sender, System.EventArgs e)
		{
			designer1.CopyControlsToClipboard();
		}

		private void miPaste_Click(object sender, System.EventArgs e)
		{
			designer1.PasteControlsFromClipboard();		
		}

		/// <summary>
		/// The checks are independent, so Ctrl+Shift+Insert satisfies both Insert branches and runs
		/// paste and then copy.
		/// </summary>
		private void DesignedForm_KeyDown(object sender, System.Windows.Forms.KeyEventArgs e)
		{
			if (e.KeyCode == Keys.Delete)
				designer1.DeleteSelected();
			if (e.Shift && e.KeyCode == Keys.Insert)
				designer1.PasteControlsFromClipboard();
			if (e.Control && e.KeyCode == Keys.Insert)
				designer1.CopyControlsToClipboard();
		}

		/// <summary>
		/// Unlike SaveDesignedForm, this always writes LayoutXML text whatever extension the user
		/// types.
		/// </summary>
		private void miSaveXML_Click(object sender, System.EventArgs e)
		{
			SaveFileDialog saveDialog = new SaveFileDialog();
			saveDialog.Filter = "XML Form (*.xml)|*.xml|All files (*.*)|*.*" ;
			saveDialog.FilterIndex = 1 ;
			saveDialog.RestoreDirectory = true ;
			if(saveDialog.ShowDialog() == DialogResult.OK)  
			{
				string s = designer1.LayoutXML;
				System.IO.TextWriter textWriter = new System.IO.StreamWriter(saveDialog.FileName);
				textWriter.Write(s);
				textWriter.Close();								
			}	
		}

		/// <summary>
		/// Shares OpenDesignedForm, so the format is still chosen by the ".xml" substring in the
		/// file name.
		/// </summary>
		private void miOpenXML_Click(object sender, System.EventArgs e)
		{
			OpenDesignedForm();		
		}

		private void miUndo_Click(object sender, System.EventArgs e)
		{
			// After undo or redo the counts are read again, so each item is enabled only while its
			// stack is non-empty.
			designer1.Undo();
			// exceptional cases processing
			miUndo.Enabled = designer1.UndoCount != 0;
			miRedo.Enabled = designer1.RedoCount != 0;
		}

		private void miRedo_Click(object sender, System.EventArgs e)
		{
			designer1.Redo();
			// exceptional cases processing
			miUndo.Enabled = designer1.UndoCount != 0;
			miRedo.Enabled = designer1.RedoCount != 0;
		}

		/// <summary>
		/// All three component events refresh Undo and Redo the same way, since any edit can change
		/// both stacks.
		/// </summary>
		private void ComponentAdded(object sender, ComponentEventArgs e)
		{
			miUndo.Enabled = designer1.UndoCount != 0;
			miRedo.Enabled = designer1.RedoCount != 0;
		}

		private void ComponentChanged(object sender, ComponentChangedEventArgs e)
		{
			miUndo.Enabled = designer1.UndoCount != 0;
			miRedo.Enabled = designer1.RedoCount != 0;

		}

		private void ComponentRemoved(object sender, ComponentEventArgs e)
		{
			miUndo.Enabled = designer1.UndoCount != 0;
			miRedo.Enabled = designer1.RedoCount != 0;
		}
	}
}
