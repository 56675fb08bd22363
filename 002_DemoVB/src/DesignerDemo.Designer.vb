<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class DesignerDemo
    Inherits System.Windows.Forms.Form

#Region "Windows Form Designer generated code "
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(DesignerDemo))
        Me.mainMenu = New System.Windows.Forms.MainMenu(Me.components)
        Me.MenuItem2 = New System.Windows.Forms.MenuItem
        Me.miNewForm = New System.Windows.Forms.MenuItem
        Me.miOpenForm = New System.Windows.Forms.MenuItem
        Me.miOpenXML = New System.Windows.Forms.MenuItem
        Me.menuItem5 = New System.Windows.Forms.MenuItem
        Me.miSaveForm = New System.Windows.Forms.MenuItem
        Me.miSaveXML = New System.Windows.Forms.MenuItem
        Me.menuItem6 = New System.Windows.Forms.MenuItem
        Me.miExitDesigner = New System.Windows.Forms.MenuItem
        Me.MenuItem4 = New System.Windows.Forms.MenuItem
        Me.miDesign = New System.Windows.Forms.MenuItem
        Me.MenuItem15 = New System.Windows.Forms.MenuItem
        Me.miUndo = New System.Windows.Forms.MenuItem
        Me.miRedo = New System.Windows.Forms.MenuItem
        Me.MenuItem16 = New System.Windows.Forms.MenuItem
        Me.menuItem8 = New System.Windows.Forms.MenuItem
        Me.miAlignTop = New System.Windows.Forms.MenuItem
        Me.miAlignMiddle = New System.Windows.Forms.MenuItem
        Me.miAlignBottom = New System.Windows.Forms.MenuItem
        Me.menuItem12 = New System.Windows.Forms.MenuItem
        Me.miAlignLeft = New System.Windows.Forms.MenuItem
        Me.miAlignCenter = New System.Windows.Forms.MenuItem
        Me.miAlignRight = New System.Windows.Forms.MenuItem
        Me.menuItem9 = New System.Windows.Forms.MenuItem
        Me.miSameHeight = New System.Windows.Forms.MenuItem
        Me.miSameWidth = New System.Windows.Forms.MenuItem
        Me.menuItem13 = New System.Windows.Forms.MenuItem
        Me.miSameBoth = New System.Windows.Forms.MenuItem
        Me.menuItem10 = New System.Windows.Forms.MenuItem
        Me.miDeleteSelection = New System.Windows.Forms.MenuItem
        Me.MenuItem1 = New System.Windows.Forms.MenuItem
        Me.miCopy = New System.Windows.Forms.MenuItem
        Me.miPaste = New System.Windows.Forms.MenuItem
        Me.MenuItem11 = New System.Windows.Forms.MenuItem
        Me.miPropertyWindow = New System.Windows.Forms.MenuItem
        Me.miToolBox = New System.Windows.Forms.MenuItem
        Me.MenuItem14 = New System.Windows.Forms.MenuItem
        Me.miAbout = New System.Windows.Forms.MenuItem
        Me.mainToolBarImages = New System.Windows.Forms.ImageList(Me.components)
        Me.mainToolBar = New System.Windows.Forms.ToolBar
        Me.tbNewForm = New System.Windows.Forms.ToolBarButton
        Me.tbOpenForm = New System.Windows.Forms.ToolBarButton
        Me.tbSep1 = New System.Windows.Forms.ToolBarButton
        Me.tbSaveForm = New System.Windows.Forms.ToolBarButton
        Me.tbSep2 = New System.Windows.Forms.ToolBarButton
        Me.tbDesign = New System.Windows.Forms.ToolBarButton
        Me.tbSep3 = New System.Windows.Forms.ToolBarButton
        Me.tbAlignBottom = New System.Windows.Forms.ToolBarButton
        Me.tbAlignMiddle = New System.Windows.Forms.ToolBarButton
        Me.tbAlignTop = New System.Windows.Forms.ToolBarButton
        Me.tbSep4 = New System.Windows.Forms.ToolBarButton
        Me.tbAlignLeft = New System.Windows.Forms.ToolBarButton
        Me.tbAlignCenter = New System.Windows.Forms.ToolBarButton
        Me.tbAlignRight = New System.Windows.Forms.ToolBarButton
        Me.tbSep5 = New System.Windows.Forms.ToolBarButton
        Me.tbSameWidth = New System.Windows.Forms.ToolBarButton
        Me.tbSameHeight = New System.Windows.Forms.ToolBarButton
        Me.tbSameBoth = New System.Windows.Forms.ToolBarButton
        Me.Designer1 = New Greatis.FormDesigner.Designer
        Me.Treasury1 = New Greatis.FormDesigner.Treasury
        Me.SuspendLayout()
        '
        'mainMenu
        '
        Me.mainMenu.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.MenuItem2, Me.MenuItem4, Me.MenuItem11, Me.MenuItem14})
        '
        'MenuItem2
        '
        Me.MenuItem2.Index = 0
        Me.MenuItem2.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.miNewForm, Me.miOpenForm, Me.miOpenXML, Me.menuItem5, Me.miSaveForm, Me.miSaveXML, Me.menuItem6, Me.miExitDesigner})
        Me.MenuItem2.Text = "&File"
        '
        'miNewForm
        '
        Me.miNewForm.Index = 0
        Me.miNewForm.Shortcut = System.Windows.Forms.Shortcut.CtrlN
        Me.miNewForm.Text = "&New"
        '
        'miOpenForm
        '
        Me.miOpenForm.Index = 1
        Me.miOpenForm.Shortcut = System.Windows.Forms.Shortcut.CtrlO
        Me.miOpenForm.Text = "&Open"
        '
        'miOpenXML
        '
        Me.miOpenXML.Index = 2
        Me.miOpenXML.Text = "Open From X&ML"
        '
        'menuItem5
        '
        Me.menuItem5.Index = 3
        Me.menuItem5.Text = "-"
        '
        'miSaveForm
        '
        Me.miSaveForm.Index = 4
        Me.miSaveForm.Shortcut = System.Windows.Forms.Shortcut.CtrlS
        Me.miSaveForm.Text = "&Save"
        '
        'miSaveXML
        '
        Me.miSaveXML.Index = 5
        Me.miSaveXML.Text = "Save To &XML"
        '
        'menuItem6
        '
        Me.menuItem6.Index = 6
        Me.menuItem6.Text = "-"
        '
        'miExitDesigner
        '
        Me.miExitDesigner.Index = 7
        Me.miExitDesigner.Text = "E&xit"
        '
        'MenuItem4
        '
        Me.MenuItem4.Index = 1
        Me.MenuItem4.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.miDesign, Me.MenuItem15, Me.miUndo, Me.miRedo, Me.MenuItem16, Me.menuItem8, Me.menuItem9, Me.menuItem10, Me.miDeleteSelection, Me.MenuItem1, Me.miCopy, Me.miPaste})
        Me.MenuItem4.Text = "&Edit"
        '
        'miDesign
        '
        Me.miDesign.Index = 0
        Me.miDesign.Text = "&Start Design"
        '
        'MenuItem15
        '
        Me.MenuItem15.Index = 1
        Me.MenuItem15.Text = "-"
        '
        'miUndo
        '
        Me.miUndo.Index = 2
        Me.miUndo.Text = "&Undo"
        '
        'miRedo
        '
        Me.miRedo.Index = 3
        Me.miRedo.Text = "&Redo"
        '
        'MenuItem16
        '
        Me.MenuItem16.Index = 4
        Me.MenuItem16.Text = "-"
        '
        'menuItem8
        '
        Me.menuItem8.Index = 5
        Me.menuItem8.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.miAlignTop, Me.miAlignMiddle, Me.miAlignBottom, Me.menuItem12, Me.miAlignLeft, Me.miAlignCenter, Me.miAlignRight})
        Me.menuItem8.Text = "&Align"
        '
        'miAlignTop
        '
        Me.miAlignTop.Index = 0
        Me.miAlignTop.Text = "&Top"
        '
        'miAlignMiddle
        '
        Me.miAlignMiddle.Index = 1
        Me.miAlignMiddle.Text = "&Middle"
        '
        'miAlignBottom
        '
        Me.miAlignBottom.Index = 2
        Me.miAlignBottom.Text = "&Bottom"
        '
        'menuItem12
        '
        Me.menuItem12.Index = 3
        Me.menuItem12.Text = "-"
        '
        'miAlignLeft
        '
        Me.miAlignLeft.Index = 4
        Me.miAlignLeft.Text = "&Left"
        '
        'miAlignCenter
        '
        Me.miAlignCenter.Index = 5
        Me.miAlignCenter.Text = "&Center"
        '
        'miAlignRight
        '
        Me.miAlignRight.Index = 6
        Me.miAlignRight.Text = "&Right"
        '
        'menuItem9
        '
        Me.menuItem9.Index = 6
        Me.menuItem9.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.miSameHeight, Me.miSameWidth, Me.menuItem13, Me.miSameBoth})
        Me.menuItem9.Text = "&Make Same Width"
        '
        'miSameHeight
        '
        Me.miSameHeight.Index = 0
        Me.miSameHeight.Text = "Same &Height"
        '
        'miSameWidth
        '
        Me.miSameWidth.Index = 1
        Me.miSameWidth.Text = "Same &Width"
        '
        'menuItem13
        '
        Me.menuItem13.Index = 2
        Me.menuItem13.Text = "-"
        '
        'miSameBoth
        '
        Me.miSameBoth.Index = 3
        Me.miSameBoth.Text = "Same &Both"
        '
        'menuItem10
        '
        Me.menuItem10.Index = 7
        Me.menuItem10.Text = "-"
        '
        'miDeleteSelection
        '
        Me.miDeleteSelection.Index = 8
        Me.miDeleteSelection.Shortcut = System.Windows.Forms.Shortcut.Del
        Me.miDeleteSelection.Text = "&Delete Selection"
        '
        'MenuItem1
        '
        Me.MenuItem1.Index = 9
        Me.MenuItem1.Text = "-"
        '
        'miCopy
        '
        Me.miCopy.Index = 10
        Me.miCopy.Text = "&Copy"
        '
        'miPaste
        '
        Me.miPaste.Index = 11
        Me.miPaste.Text = "&Paste"
        '
        'MenuItem11
        '
        Me.MenuItem11.Index = 2
        Me.MenuItem11.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.miPropertyWindow, Me.miToolBox})
        Me.MenuItem11.Text = "&View"
        '
        'miPropertyWindow
        '
        Me.miPropertyWindow.Index = 0
        Me.miPropertyWindow.Text = "Property &Window"
        '
        'miToolBox
        '
        Me.miToolBox.Index = 1
        Me.miToolBox.Text = "Toolbo&x"
        '
        'MenuItem14
        '
        Me.MenuItem14.Index = 3
        Me.MenuItem14.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.miAbout})
        Me.MenuItem14.Text = "&Help"
        '
        'miAbout
        '
        Me.miAbout.Index = 0
        Me.miAbout.Text = "&About"
        '
        'mainToolBarImages
        '
        Me.mainToolBarImages.ImageStream = CType(resources.GetObject("mainToolBarImages.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.mainToolBarImages.TransparentColor = System.Drawing.Color.Magenta
        Me.mainToolBarImages.Images.SetKeyName(0, "")
        Me.mainToolBarImages.Images.SetKeyName(1, "")
        Me.mainToolBarImages.Images.SetKeyName(2, "")
        Me.mainToolBarImages.Images.SetKeyName(3, "")
        Me.mainToolBarImages.Images.SetKeyName(4, "")
        Me.mainToolBarImages.Images.SetKeyName(5, "")
        Me.mainToolBarImages.Images.SetKeyName(6, "")
        Me.mainToolBarImages.Images.SetKeyName(7, "")
        Me.mainToolBarImages.Images.SetKeyName(8, "")
        Me.mainToolBarImages.Images.SetKeyName(9, "")
        Me.mainToolBarImages.Images.SetKeyName(10, "")
        Me.mainToolBarImages.Images.SetKeyName(11, "")
        Me.mainToolBarImages.Images.SetKeyName(12, "")
        '
        'mainToolBar
        '
        Me.mainToolBar.Appearance = System.Windows.Forms.ToolBarAppearance.Flat
        Me.mainToolBar.Buttons.AddRange(New System.Windows.Forms.ToolBarButton() {Me.tbNewForm, Me.tbOpenForm, Me.tbSep1, Me.tbSaveForm, Me.tbSep2, Me.tbDesign, Me.tbSep3, Me.tbAlignBottom, Me.tbAlignMiddle, Me.tbAlignTop, Me.tbSep4, Me.tbAlignLeft, Me.tbAlignCenter, Me.tbAlignRight, Me.tbSep5, Me.tbSameWidth, Me.tbSameHeight, Me.tbSameBoth})
        Me.mainToolBar.DropDownArrows = True
        Me.mainToolBar.ImageList = Me.mainToolBarImages
        Me.mainToolBar.Location = New System.Drawing.Point(0, 0)
        Me.mainToolBar.Name = "mainToolBar"
        Me.mainToolBar.ShowToolTips = True
        Me.mainToolBar.Size = New System.Drawing.Size(661, 28)
        Me.mainToolBar.TabIndex = 1
        '
        'tbNewForm
        '
        Me.tbNewForm.ImageIndex = 0
        Me.tbNewForm.Name = "tbNewForm"
        Me.tbNewForm.Tag = ""
        Me.tbNewForm.ToolTipText = "New designed from"
        '
        'tbOpenForm
        '
        Me.tbOpenForm.ImageIndex = 1
        Me.tbOpenForm.Name = "tbOpenForm"
        Me.tbOpenForm.Tag = ""
        Me.tbOpenForm.ToolTipText = "Open designed form"
        '
        'tbSep1
        '
        Me.tbSep1.Name = "tbSep1"
        Me.tbSep1.Style = System.Windows.Forms.ToolBarButtonStyle.Separator
        '
        'tbSaveForm
        '
        Me.tbSaveForm.ImageIndex = 2
        Me.tbSaveForm.Name = "tbSaveForm"
        Me.tbSaveForm.Tag = ""
        Me.tbSaveForm.ToolTipText = "Save designed form"
        '
        'tbSep2
        '
        Me.tbSep2.Name = "tbSep2"
        Me.tbSep2.Style = System.Windows.Forms.ToolBarButtonStyle.Separator
        '
        'tbDesign
        '
        Me.tbDesign.ImageIndex = 3
        Me.tbDesign.Name = "tbDesign"
        Me.tbDesign.Style = System.Windows.Forms.ToolBarButtonStyle.ToggleButton
        Me.tbDesign.Tag = ""
        Me.tbDesign.ToolTipText = "Start design"
        '
        'tbSep3
        '
        Me.tbSep3.Name = "tbSep3"
        Me.tbSep3.Style = System.Windows.Forms.ToolBarButtonStyle.Separator
        '
        'tbAlignBottom
        '
        Me.tbAlignBottom.ImageIndex = 4
        Me.tbAlignBottom.Name = "tbAlignBottom"
        Me.tbAlignBottom.ToolTipText = "Align bottom"
        '
        'tbAlignMiddle
        '
        Me.tbAlignMiddle.ImageIndex = 8
        Me.tbAlignMiddle.Name = "tbAlignMiddle"
        Me.tbAlignMiddle.ToolTipText = "Align middle"
        '
        'tbAlignTop
        '
        Me.tbAlignTop.ImageIndex = 6
        Me.tbAlignTop.Name = "tbAlignTop"
        Me.tbAlignTop.ToolTipText = "Align top"
        '
        'tbSep4
        '
        Me.tbSep4.Name = "tbSep4"
        Me.tbSep4.Style = System.Windows.Forms.ToolBarButtonStyle.Separator
        '
        'tbAlignLeft
        '
        Me.tbAlignLeft.ImageIndex = 7
        Me.tbAlignLeft.Name = "tbAlignLeft"
        Me.tbAlignLeft.ToolTipText = "Align left"
        '
        'tbAlignCenter
        '
        Me.tbAlignCenter.ImageIndex = 5
        Me.tbAlignCenter.Name = "tbAlignCenter"
        Me.tbAlignCenter.ToolTipText = "Align center"
        '
        'tbAlignRight
        '
        Me.tbAlignRight.ImageIndex = 9
        Me.tbAlignRight.Name = "tbAlignRight"
        Me.tbAlignRight.ToolTipText = "Align right"
        '
        'tbSep5
        '
        Me.tbSep5.Name = "tbSep5"
        Me.tbSep5.Style = System.Windows.Forms.ToolBarButtonStyle.Separator
        '
        'tbSameWidth
        '
        Me.tbSameWidth.ImageIndex = 11
        Me.tbSameWidth.Name = "tbSameWidth"
        Me.tbSameWidth.ToolTipText = "Same width"
        '
        'tbSameHeight
        '
        Me.tbSameHeight.ImageIndex = 10
        Me.tbSameHeight.Name = "tbSameHeight"
        Me.tbSameHeight.ToolTipText = "Same height"
        '
        'tbSameBoth
        '
        Me.tbSameBoth.ImageIndex = 12
        Me.tbSameBoth.Name = "tbSameBoth"
        Me.tbSameBoth.ToolTipText = "Same both"
        '
        'Designer1
        '
        Me.Designer1.Active = False
        Me.Designer1.DesignContainer = Nothing
        Me.Designer1.DesignedComponents = Nothing
        Me.Designer1.DesignedForm = Nothing
        Me.Designer1.FormTreasury = Me.Treasury1
        Me.Designer1.GridSize = New System.Drawing.Size(8, 8)
        Me.Designer1.LogFile = Nothing
        '
        'Treasury1
        '
        Me.Treasury1.DesignerHost = Nothing
        Me.Treasury1.LogFile = Nothing
        '
        'DesignerDemo
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(661, 25)
        Me.Controls.Add(Me.mainToolBar)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Location = New System.Drawing.Point(10, 10)
        Me.MaximizeBox = False
        Me.Menu = Me.mainMenu
        Me.Name = "DesignerDemo"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "Form Designer Sample"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
#End Region

    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    Private components As System.ComponentModel.IContainer
    Friend WithEvents mainMenu As System.Windows.Forms.MainMenu
    Friend WithEvents MenuItem2 As System.Windows.Forms.MenuItem
    Friend WithEvents miNewForm As System.Windows.Forms.MenuItem
    Friend WithEvents miOpenForm As System.Windows.Forms.MenuItem
    Friend WithEvents menuItem5 As System.Windows.Forms.MenuItem
    Friend WithEvents miSaveForm As System.Windows.Forms.MenuItem
    Friend WithEvents menuItem6 As System.Windows.Forms.MenuItem
    Friend WithEvents miExitDesigner As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem4 As System.Windows.Forms.MenuItem
    Friend WithEvents miDesign As System.Windows.Forms.MenuItem
    Friend WithEvents menuItem8 As System.Windows.Forms.MenuItem
    Friend WithEvents miAlignTop As System.Windows.Forms.MenuItem
    Friend WithEvents miAlignMiddle As System.Windows.Forms.MenuItem
    Friend WithEvents miAlignBottom As System.Windows.Forms.MenuItem
    Friend WithEvents menuItem12 As System.Windows.Forms.MenuItem
    Friend WithEvents miAlignLeft As System.Windows.Forms.MenuItem
    Friend WithEvents miAlignCenter As System.Windows.Forms.MenuItem
    Friend WithEvents miAlignRight As System.Windows.Forms.MenuItem
    Friend WithEvents menuItem9 As System.Windows.Forms.MenuItem
    Friend WithEvents miSameHeight As System.Windows.Forms.MenuItem
    Friend WithEvents miSameWidth As System.Windows.Forms.MenuItem
    Friend WithEvents menuItem13 As System.Windows.Forms.MenuItem
    Friend WithEvents miSameBoth As System.Windows.Forms.MenuItem
    Friend WithEvents menuItem10 As System.Windows.Forms.MenuItem
    Friend WithEvents miDeleteSelection As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem11 As System.Windows.Forms.MenuItem
    Friend WithEvents miPropertyWindow As System.Windows.Forms.MenuItem
    Friend WithEvents miToolBox As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem14 As System.Windows.Forms.MenuItem
    Friend WithEvents miAbout As System.Windows.Forms.MenuItem
    Friend WithEvents mainToolBarImages As System.Windows.Forms.ImageList
    Friend WithEvents mainToolBar As System.Windows.Forms.ToolBar
    Friend WithEvents tbNewForm As System.Windows.Forms.ToolBarButton
    Friend WithEvents tbOpenForm As System.Windows.Forms.ToolBarButton
    Friend WithEvents tbSep1 As System.Windows.Forms.ToolBarButton
    Friend WithEvents tbSaveForm As System.Windows.Forms.ToolBarButton
    Friend WithEvents tbSep2 As System.Windows.Forms.ToolBarButton
    Friend WithEvents tbDesign As System.Windows.Forms.ToolBarButton
    Friend WithEvents tbSep3 As System.Windows.Forms.ToolBarButton
    Friend WithEvents tbAlignBottom As System.Windows.Forms.ToolBarButton
    Friend WithEvents tbAlignMiddle As System.Windows.Forms.ToolBarButton
    Friend WithEvents tbAlignTop As System.Windows.Forms.ToolBarButton
    Friend WithEvents tbSep4 As System.Windows.Forms.ToolBarButton
    Friend WithEvents tbAlignLeft As System.Windows.Forms.ToolBarButton
    Friend WithEvents tbAlignCenter As System.Windows.Forms.ToolBarButton
    Friend WithEvents tbAlignRight As System.Windows.Forms.ToolBarButton
    Friend WithEvents tbSep5 As System.Windows.Forms.ToolBarButton
    Friend WithEvents tbSameWidth As System.Windows.Forms.ToolBarButton
    Friend WithEvents tbSameHeight As System.Windows.Forms.ToolBarButton
    Friend WithEvents tbSameBoth As System.Windows.Forms.ToolBarButton
    Friend WithEvents Designer1 As Greatis.FormDesigner.Designer
    Friend WithEvents Treasury1 As Greatis.FormDesigner.Treasury
    Friend WithEvents MenuItem1 As System.Windows.Forms.MenuItem
    Friend WithEvents miCopy As System.Windows.Forms.MenuItem
    Friend WithEvents miPaste As System.Windows.Forms.MenuItem
    Friend WithEvents miOpenXML As System.Windows.Forms.MenuItem
    Friend WithEvents miSaveXML As System.Windows.Forms.MenuItem
    Friend WithEvents miUndo As System.Windows.Forms.MenuItem
    Friend WithEvents miRedo As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem15 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem16 As System.Windows.Forms.MenuItem
End Class
