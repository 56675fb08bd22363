' Hosts a runtime form designer: the main window creates a separate Form and hands it to the
' Designer1 component. Design mode is toggled on and off, and while it is on a floating property
' window and toolbox are placed beside that form. Toolbar buttons and menu items all route into
' shared helpers (NewDesignedForm, Design, SaveDesignedForm, OpenDesignedForm) or straight into
' Designer1's align, resize, clipboard and undo calls. While design mode is on, the selection and
' component-change services taken from the designer host decide which menu and toolbar items are
' enabled. A designed form must exist before design can start, and ending design or closing the
' main window offers to save unsaved changes.
Imports Greatis.FormDesigner
Imports System.Windows.Forms
Imports System.Drawing.Design
Imports System.Drawing
Imports System.IO
Imports System.Xml
Imports System.ComponentModel.Design
Imports System.ComponentModel

Public Class DesignerDemo

    ''' <summary>
    ''' Created once in Init and reused for every design session; their Closing handlers hide rather
    ''' than close them, so the same objects stay usable.
    ''' </summary>
    Private WithEvents PropertyWindow As PropertyWindow
    Private WithEvents Toolbox As ToolboxEx
    Private WithEvents designedForm As Form
    ''' <summary>
    ''' Set only while design mode is on: StartDesign fetches it from the host and EndDesign assigns
    ''' Nothing. Because it is WithEvents, that assignment also detaches ss_SelectionChanged.
    ''' </summary>
    Private WithEvents ss As ISelectionService
    ''' <summary>
    ''' Assigned in StartDesign; its add, remove and change events keep the Undo and Redo menu items
    ''' in step with the designer's counts.
    ''' </summary>
    Private WithEvents iccs As IComponentChangeService

    ''' <summary>
    ''' Windows Forms and clipboard operations need a single-threaded apartment, hence STAThread on
    ''' the entry point.
    ''' </summary>
    <System.STAThread()> Public Shared Sub Main()
        System.Windows.Forms.Application.Run(New DesignerDemo)
    End Sub

    Public Sub New()
        InitializeComponent()
        ' Runs after InitComponent because it uses toolbar and menu controls and
        ' Designer1.DesignerHost, which are created there.
        Init()
    End Sub

    ''' <summary>
    ''' Sets the starting state: with no designed form there is nothing to design, save, delete,
    ''' align or undo, so those commands start disabled.
    ''' </summary>
    Private Sub Init()
        tbSaveForm.Enabled = False
        tbDesign.Enabled = False
        PropertyWindow = New PropertyWindow
        Toolbox = New ToolboxEx
        ' Matches widths so the toolbox stacks under the property window as one column;
        ' StartDesign applies the width again.
        Toolbox.Width = PropertyWindow.Width
        InitToolbox()
        InitDesignerMenu()
        EnableAlignResize(False)
        miDeleteSelection.Enabled = False
        miDesign.Enabled = False
        miUndo.Enabled = False
        miRedo.Enabled = False
    End Sub

    Private Sub miNewForm_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles miNewForm.Click
        NewDesignedForm()
    End Sub

    Private Sub miExitDesigner_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles miExitDesigner.Click
        Me.Close()
    End Sub

    Private Sub PropertyWindow_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles PropertyWindow.Closing
        PropertyWindow.Hide()
        ' Cancelling the close keeps the window object alive for later sessions; the hide still
        ' raises VisibleChanged, which unchecks the menu item.
        e.Cancel = True
    End Sub

    Private Sub PropertyWindow_VisibleChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles PropertyWindow.VisibleChanged
        ' Mirrors visibility whatever caused the change, including StartDesign and EndDesign, not
        ' only the menu item.
        miPropertyWindow.Checked = PropertyWindow.Visible
    End Sub

    Private Sub Toolbox_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Toolbox.Closing
        Toolbox.Hide()
        e.Cancel = True
    End Sub

    Private Sub Toolbox_VisibleChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Toolbox.VisibleChanged
        miToolBox.Checked = Toolbox.Visible
    End Sub

    Private Sub InitDesignerMenu()
        ' Registers a "Test" verb with the designer host's menu command service; invoking it calls
        ' OnMenuCommand.
        Dim ms As IMenuCommandService = CType(Designer1.DesignerHost.GetService(GetType(IMenuCommandService)), IMenuCommandService)
        Dim testCommand As New DesignerVerb("Test", AddressOf OnMenuCommand)
        ms.AddVerb(testCommand)
    End Sub

    Private Sub OnMenuCommand(ByVal sender As Object, ByVal e As EventArgs)
        MessageBox.Show("Menu command has been invoked.")
    End Sub

    Private Sub InitToolbox()
        ' Each ToolboxItem wraps one control type the user can drop on the designed form; items
        ' are added in this order.
        Toolbox.ToolboxCtrl.AddToolboxItem(New ToolboxItem(GetType(Button)))
        Toolbox.ToolboxCtrl.AddToolboxItem(New ToolboxItem(GetType(ListView)))
        Toolbox.ToolboxCtrl.AddToolboxItem(New ToolboxItem(GetType(TreeView)))
        Toolbox.ToolboxCtrl.AddToolboxItem(New ToolboxItem(GetType(TextBox)))
        Toolbox.ToolboxCtrl.AddToolboxItem(New ToolboxItem(GetType(Label)))
        Toolbox.ToolboxCtrl.AddToolboxItem(New ToolboxItem(GetType(Panel)))
        Toolbox.ToolboxCtrl.AddToolboxItem(New ToolboxItem(GetType(GroupBox)))
    End Sub

    ''' <summary>
    ''' Align and same-size commands act on several selected controls, so their menu and toolbar
    ''' items are switched as one group from StartDesign, EndDesign and the selection handler.
    ''' </summary>
    Private Sub EnableAlignResize(ByVal enable As Boolean)
        miAlignBottom.Enabled = enable
        miAlignMiddle.Enabled = enable
        miAlignTop.Enabled = enable
        miAlignCenter.Enabled = enable
        miAlignRight.Enabled = enable
        miAlignLeft.Enabled = enable
        tbAlignBottom.Enabled = enable
        tbAlignMiddle.Enabled = enable
        tbAlignTop.Enabled = enable
        tbAlignCenter.Enabled = enable
        tbAlignLeft.Enabled = enable
        tbAlignRight.Enabled = enable
        miSameBoth.Enabled = enable
        miSameWidth.Enabled = enable
        miSameHeight.Enabled = enable
        tbSameBoth.Enabled = enable
        tbSameWidth.Enabled = enable
        tbSameHeight.Enabled = enable
    End Sub

    Private Sub NewDesignedForm()
        ' Only one designed form exists at a time; if Designer1 already has one, the call does
        ' nothing, so repeated New clicks create no extra forms.
        If Designer1.DesignedForm Is Nothing Then
            designedForm = New Form
            designedForm.Location = New Point(300, 100)
            designedForm.Size = New Size(640, 480)
            designedForm.Text = "Designed Form"
            ' Manual start position makes Location (300, 100) take effect. StartDesign puts the
            ' property window's right edge against this form's left edge, at x = 300 minus the
            ' window's width.
            designedForm.StartPosition = FormStartPosition.Manual
            designedForm.ShowInTaskbar = False
            designedForm.Show()

            ' Hands the form to Designer1 to edit; only after this do the design and save commands
            ' become usable.
            Designer1.DesignedForm = designedForm
            tbDesign.Enabled = True
            miDesign.Enabled = True
            tbSaveForm.Enabled = True
        End If
    End Sub

    Private Sub designedForm_Closing(ByVal sender As Object, ByVal e As CancelEventArgs) Handles designedForm.Closing
        ' Runs whether or not design mode is active, so a dirty form still prompts for saving. The
        ' close is not cancelled, so the form goes away afterwards.
        EndDesign()
        tbDesign.Enabled = False
        miDesign.Enabled = False
    End Sub

    Private Sub EndDesign()
        ' Dropping the selection service first detaches its handler, so selection changes during
        ' teardown cannot re-enable the items disabled next.
        ss = Nothing
        EnableAlignResize(False)
        miDeleteSelection.Enabled = False
        ' The save prompt comes before the property window, toolbox and designer are switched off.
        CheckDesignedForm()
        PropertyWindow.Designer = Nothing
        PropertyWindow.Hide()
        Toolbox.ToolboxCtrl.Designer = Nothing
        Toolbox.Hide()
        Me.Designer1.Active = False
        Me.tbDesign.Pushed = False
        ' Pairs with the AddHandler in StartDesign, so toggling design repeatedly leaves one
        ' KeyDown subscription at most.
        RemoveHandler Designer1.KeyDown, AddressOf Designer1_KeyDown
    End Sub

    Private Sub ss_SelectionChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ss.SelectionChanged
        Dim fl_ena_align As Boolean
        ' sender is the selection service typed as Object, so SelectionCount is resolved by late
        ' binding at run time.
        Dim selCount As Integer = sender.SelectionCount
        ' Examples: 0 selected disables everything here; 1 selected enables delete and copy but
        ' not align or resize; 3 selected enables all of them.
        If selCount < 2 Then
            fl_ena_align = False
        Else : fl_ena_align = True
        End If
        EnableAlignResize(fl_ena_align)
        If selCount >= 1 Then
            miDeleteSelection.Enabled = True : miCopy.Enabled = True
        Else
            miDeleteSelection.Enabled = False : miCopy.Enabled = False
        End If
    End Sub

    Private Sub CheckDesignedForm()
        ' Prompts only when the designer reports unsaved changes; answering No discards them, and
        ' the caller carries on either way.
        If Designer1.IsDirty Then
            If MessageBox.Show("Do you want save the designed form?", "Question", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then
                SaveDesignedForm()
            End If
        End If
    End Sub

    Private Sub SaveDesignedForm()
        Dim sf As New SaveFileDialog
        sf.Filter = "XML Form (*.xml)|*.xml|All files (*.*)|*.*"
        sf.FilterIndex = 1
        sf.RestoreDirectory = True
        If sf.ShowDialog = DialogResult.OK Then
            ' Case-insensitive substring test: "Form.XML" and "a.xml.bak" both go through Store as
            ' XML, while "form.dat" goes to SaveToFile.
            If sf.FileName.ToLower.Contains(".xml") Then
                ' A Nothing encoding makes XmlTextWriter write UTF-8.
                Dim xml_writer As XmlWriter = New XmlTextWriter(sf.FileName, Nothing)
                Designer1.Store(xml_writer)
                xml_writer.Close()
            Else
                Designer1.SaveToFile(sf.FileName)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Flips design mode: the same toolbar button and menu item both start and end a session.
    ''' </summary>
    Private Sub Design()
        If Not Designer1.Active Then
            StartDesign()
        Else : EndDesign()
        End If
    End Sub

    ''' <summary>
    ''' Needs Designer1.DesignedForm to be set. Example: designed form at (300, 100) and property
    ''' window 200 wide puts the property window at (100, 100), with the toolbox directly below it
    ''' at its full height down.
    ''' </summary>
    Private Sub StartDesign()
        Designer1.Active = True
        PropertyWindow.Designer = Designer1
        PropertyWindow.Left = Designer1.DesignedForm.Left - PropertyWindow.Width
        PropertyWindow.Top = Designer1.DesignedForm.Top
        PropertyWindow.Show()
        Toolbox.ToolboxCtrl.Designer = Designer1
        Toolbox.Left = PropertyWindow.Left
        Toolbox.Top = PropertyWindow.Top + PropertyWindow.Height
        Toolbox.Width = PropertyWindow.Width
        Toolbox.Show()
        tbDesign.Pushed = True
        AddHandler Designer1.KeyDown, AddressOf Designer1_KeyDown
        ' Services are fetched after activation; assigning them to the WithEvents fields hooks
        ' their event handlers.
        ss = Designer1.DesignerHost.GetService(GetType(ISelectionService))
        iccs = CType(Designer1.DesignerHost.GetService(GetType(IComponentChangeService)), IComponentChangeService)
        ' Selection-dependent commands start disabled until the first SelectionChanged reports a
        ' count.
        EnableAlignResize(False)
        miDeleteSelection.Enabled = False
    End Sub

    Private Sub OpenDesignedForm()
        Dim openFileDialog1 As New OpenFileDialog
        openFileDialog1.Filter = "XML files (*.xml)|*.xml|All files (*.*)|*.*"
        openFileDialog1.FilterIndex = 1
        openFileDialog1.RestoreDirectory = True
        If openFileDialog1.ShowDialog() = DialogResult.OK Then
            ' Makes sure a form exists to load into.
            If Designer1.DesignedForm Is Nothing Then
                NewDesignedForm()
            End If
            ' With design mode off, any existing form is disposed and replaced, so the file loads
            ' into a fresh empty form; with design active, it loads into the current form.
            If Not Designer1.DesignedForm Is Nothing And Not Designer1.Active Then
                Designer1.DesignedForm.Dispose()
                Designer1.DesignedForm = Nothing
                NewDesignedForm()
            End If
            ' Same case-insensitive ".xml" substring test as in SaveDesignedForm, choosing between
            ' XML Load and LoadFromFile.
            If openFileDialog1.FileName.ToLower.Contains(".xml") Then
                Dim textReader As New XmlTextReader(openFileDialog1.FileName)
                ' With no resolver, external DTDs and entities referenced by the file are not
                ' fetched.
                textReader.XmlResolver = Nothing
                Designer1.Load(textReader)
                textReader.Close()
            Else
                Designer1.LoadFromFile(openFileDialog1.FileName)
            End If
            tbDesign.Enabled = True
            miDesign.Enabled = True
            tbSaveForm.Enabled = True
        End If
    End Sub

    Private Sub ShowAbout()
        MessageBox.Show("Form Designer for .Net demo application" & vbLf & "Version 2.5" & vbLf & "Copyright © 2004-2007, Example Labs", "About", MessageBoxButtons.OK)
    End Sub

    ''' <summary>
    ''' Offers to save, switches the designer off, then lets the base class raise Closing; nothing
    ''' here cancels the close.
    ''' </summary>
    Protected Overrides Sub OnClosing(ByVal e As System.ComponentModel.CancelEventArgs)
        CheckDesignedForm()
        If Designer1.Active Then Designer1.Active = False
        MyBase.OnClosing(e)
    End Sub

    ''' <summary>
    ''' Matches the clicked button by reference; a button not listed here does nothing.
    ''' </summary>
    Private Sub mainToolBar_ButtonClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.ToolBarButtonClickEventArgs) Handles mainToolBar.ButtonClick
        If e.Button Is tbNewForm Then
            NewDesignedForm()
        ElseIf e.Button Is tbDesign Then
            Design()
        ElseIf e.Button Is tbSaveForm Then
            SaveDesignedForm()
        ElseIf e.Button Is tbOpenForm Then
            OpenDesignedForm()
        ElseIf e.Button Is tbAlignBottom Then
            Designer1.Align(AlignType.Bottom)
        ElseIf e.Button Is tbAlignCenter Then
            Designer1.Align(AlignType.Center)
        ElseIf e.Button Is tbAlignTop Then
            Designer1.Align(AlignType.Top)
        ElseIf e.Button Is tbAlignLeft Then
            Designer1.Align(AlignType.Left)
        ElseIf e.Button Is tbAlignRight Then
            Designer1.Align(AlignType.Right)
        ElseIf e.Button Is tbAlignMiddle Then
            Designer1.Align(AlignType.Middle)
        ElseIf e.Button Is tbSameHeight Then
            Designer1.MakeSameSize(ResizeType.Height)
        ElseIf e.Button Is tbSameWidth Then
            Designer1.MakeSameSize(ResizeType.Width)
        ElseIf e.Button Is tbSameBoth Then
            Designer1.MakeSameSize(ResizeType.All)
        End If
    End Sub

    Private Sub miOpenForm_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles miOpenForm.Click
        OpenDesignedForm()
    End Sub
    Private Sub miSaveForm_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles miSaveForm.Click
        SaveDesignedForm()
    End Sub
    Private Sub miDesign_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles miDesign.Click
        Design()
    End Sub
    Private Sub miDeleteSelection_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles miDeleteSelection.Click
        Designer1.DeleteSelected()
    End Sub
    Private Sub miAlignTop_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles miAlignTop.Click
        Designer1.Align(AlignType.Top)
    End Sub
    Private Sub miAlignMiddle_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles miAlignMiddle.Click
        Designer1.Align(AlignType.Middle)
    End Sub
    Private Sub miAlignBottom_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles miAlignBottom.Click
        Designer1.Align(AlignType.Bottom)
    End Sub
    Private Sub miAlignLeft_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles miAlignLeft.Click
        Designer1.Align(AlignType.Left)
    End Sub
    Private Sub miAlignCenter_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles miAlignCenter.Click
        Designer1.Align(AlignType.Center)
    End Sub
    Private Sub miAlignRight_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles miAlignRight.Click
        Designer1.Align(AlignType.Right)
    End Sub
    Private Sub miSameHeight_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles miSameHeight.Click
        Designer1.MakeSameSize(ResizeType.Height)
    End Sub
    Private Sub miSameWidth_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles miSameWidth.Click
        Designer1.MakeSameSize(ResizeType.Width)
    End Sub
    Private Sub miSameBoth_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles miSameBoth.Click
        Designer1.MakeSameSize(ResizeType.All)
    End Sub

    Private Sub miPropertyWindow_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles miPropertyWindow.Click
        If Not PropertyWindow.Visible Then
            PropertyWindow.Show()
            ' Placed at screen x 0, just below the main window's bottom edge, after it is shown.
            PropertyWindow.Location = New Point(0, Bounds.Bottom)
        Else : PropertyWindow.Hide()
        End If
    End Sub

    Private Sub miToolBox_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles miToolBox.Click
        If Not Toolbox.Visible Then
            Toolbox.Show()
            ' The toolbox goes at screen x 0, just below the property window's bottom edge.
            Toolbox.Location = New Point(0, PropertyWindow.Bottom)
        Else : Toolbox.Hide()
        End If
    End Sub

    Private Sub miAbout_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles miAbout.Click
        ShowAbout()
    End Sub

    Private Sub miCopy_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles miCopy.Click
        Designer1.CopyControlsToClipboard()
    End Sub

    Private Sub miPaste_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles miPaste.Click
        Designer1.PasteControlsFromClipboard()
    End Sub

    ''' <summary>
    ''' Unlike OpenDesignedForm, this always reads the file as XML whatever its extension and loads
    ''' into any existing form rather than replacing it.
    ''' </summary>
    Private Sub miOpenXML_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles miOpenXML.Click
        Dim openFileDialog1 As New OpenFileDialog
        openFileDialog1.Filter = "XML Form (*.xml)|*.xml|All files (*.*)|*.*"
        openFileDialog1.FilterIndex = 1
        openFileDialog1.RestoreDirectory = True
        If openFileDialog1.ShowDialog() = DialogResult.OK Then
            If Designer1.DesignedForm Is Nothing Then
                NewDesignedForm()
            End If
            Dim textReader As New XmlTextReader(openFileDialog1.FileName)
            textReader.XmlResolver = Nothing
            Designer1.Load(textReader)
            textReader.Close()
            tbDesign.Enabled = True
            miDesign.Enabled = True
            tbSaveForm.Enabled = True
        End If
    End Sub

    ''' <summary>
    ''' Always writes XML through Store, whatever extension the user types.
    ''' </summary>
    Private Sub miSaveXML_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles miSaveXML.Click
        Dim saveFileDialog1 As New SaveFileDialog
        saveFileDialog1.Filter = "XML Form (*.xml)|*.xml|All files (*.*)|*.*"
        saveFileDialog1.FilterIndex = 1
        saveFileDialog1.RestoreDirectory = True
        If saveFileDialog1.ShowDialog() = DialogResult.OK Then
            Dim writer As XmlWriter = New XmlTextWriter(saveFileDialog1.FileName, Nothing)
            Designer1.Store(writer)
            writer.Close()
        End If
    End Sub

    ''' <summary>
    ''' After each step both items are recomputed from the designer's counts; for example, undoing
    ''' the last of two changes leaves UndoCount 1, so Undo stays enabled and Redo becomes enabled.
    ''' </summary>
    Private Sub miUndo_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles miUndo.Click
        Designer1.Undo()
        miUndo.Enabled = (Designer1.UndoCount <> 0)
        miRedo.Enabled = (Designer1.RedoCount <> 0)
    End Sub

    Private Sub miRedo_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles miRedo.Click
        Designer1.Redo()
        miUndo.Enabled = (Designer1.UndoCount <> 0)
        miRedo.Enabled = (Designer1.RedoCount <> 0)
    End Sub

    ''' <summary>
    ''' Adding, removing or changing a component refreshes Undo and Redo, so the items follow the
    ''' designer's counts after each edit.
    ''' </summary>
    Private Sub iccs_ComponentAdded(ByVal sender As Object, ByVal e As System.ComponentModel.Design.ComponentEventArgs) Handles iccs.ComponentAdded
        miUndo.Enabled = (Designer1.UndoCount <> 0)
        miRedo.Enabled = (Designer1.RedoCount <> 0)
    End Sub

    Private Sub iccs_ComponentRemoved(ByVal sender As Object, ByVal e As System.ComponentModel.Design.ComponentEventArgs) Handles iccs.ComponentRemoved
        miUndo.Enabled = (Designer1.UndoCount <> 0)
        miRedo.Enabled = (Designer1.RedoCount <> 0)
    End Sub

    Private Sub iccs_ComponentChanged(ByVal sender As Object, ByVal e As System.ComponentModel.Design.ComponentChangedEventArgs) Handles iccs.ComponentChanged
        miUndo.Enabled = (Designer1.UndoCount <> 0)
        miRedo.Enabled = (Designer1.RedoCount <> 0)
    End Sub

    ''' <summary>
    ''' Subscribed only during design mode: Delete removes the selection, Shift+Insert pastes and
    ''' Ctrl+Insert copies; the three tests are independent, so each runs on every key press.
    ''' </summary>
    Private Sub Designer1_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)
        If e.KeyCode = Keys.Delete Then Designer1.DeleteSelected()
        If e.Shift And (e.KeyCode = Keys.Insert) Then Designer1.PasteControlsFromClipboard()
        If e.Control And (e.KeyCode = Keys.Insert) Then Designer1.CopyControlsToClipboard()
    End Sub

    Private Sub Designer1_ControlAdded(ByVal sender As Object, ByVal e As System.Windows.Forms.ControlEventArgs)

    End Sub

End Class
