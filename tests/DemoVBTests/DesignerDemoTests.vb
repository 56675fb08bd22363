Imports System.Collections.Generic
Imports System.ComponentModel
Imports System.ComponentModel.Design
Imports System.Drawing
Imports System.Drawing.Design
Imports System.IO
Imports System.Linq
Imports DemoVB
Imports Greatis.FormDesigner

''' <summary>
''' 002_DemoVB: the designed form, toolbox, property window and edit commands.
''' </summary>
Public Class DesignerDemoTests
    Implements IDisposable

    ''' <summary>
    ''' xUnit builds a new instance of this class for each test, so every test gets its own demo and
    ''' designer.
    ''' </summary>
    Private ReadOnly demo As New DesignerDemo
    Private ReadOnly designer As Designer

    Public Sub New()
        demo.Show()
        ' The designer is read from the demo's private member Designer1 through Field, which tries
        ' a field of that name and then a property.
        designer = Field(Of Designer)(demo, "Designer1")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Stops the dialog-answering timer and disposes every open form, so the next test's fresh
        ' demo starts with no windows left behind.
        DisposeForms()
    End Sub

    Private Sub StartDesign()
        ' A form must exist first: the design command is enabled only once New has made one, as
        ' the first test checks.
        Click(demo, "miNewForm_Click")
        Click(demo, "miDesign_Click")
    End Sub

    Private Function Enabled(ByVal menuItem As String) As Boolean
        Return Field(Of MenuItem)(demo, menuItem).Enabled
    End Function

    Private ReadOnly Property Selection As ISelectionService
        Get
            ' Looked up from the designer host on each use rather than kept.
            Return CType(designer.DesignerHost.GetService(GetType(ISelectionService)), ISelectionService)
        End Get
    End Property

    ''' <summary>
    ''' Chooses the toolbox item of the type and clicks the designed form at the point.
    ''' </summary>
    Private Function Place(ByVal type As Type, ByVal x As Integer, ByVal y As Integer) As Control
        Dim toolbox As ToolboxControl = Field(Of ToolboxEx)(demo, "Toolbox").ToolboxCtrl
        ' Selects the toolbox item whose TypeName is the type's full name; First throws if the
        ' toolbox has none.
        toolbox.SetSelectedToolboxItem(toolbox.GetToolboxItems().Cast(Of ToolboxItem)().First(Function(i) i.TypeName = type.FullName))
        LeftClick(designer, designer.DesignedForm, New Point(x, y))
        ' The new control is taken to be the primary selection, since the designer selects what it
        ' places.
        Return CType(Selection.PrimarySelection, Control)
    End Function

    <Fact>
    Public Sub NewOpensADesignedFormAndTurnsDesignAndSaveOn()
        Click(demo, "miNewForm_Click")
        Assert.True(designer.DesignedForm.Visible)
        Assert.True(Field(Of ToolBarButton)(demo, "tbDesign").Enabled)
        Assert.True(Field(Of ToolBarButton)(demo, "tbSaveForm").Enabled)
        Assert.True(Enabled("miDesign"))
    End Sub

    <Fact>
    Public Sub DesignShowsPropertiesAndToolboxBesideTheFormAndClosingTheFormEndsIt()
        StartDesign()
        Dim properties As Form = Field(Of Form)(demo, "PropertyWindow")
        Dim toolbox As Form = Field(Of Form)(demo, "Toolbox")
        Assert.True(designer.Active AndAlso properties.Visible AndAlso toolbox.Visible)
        ' The property window sits to the left of the designed form, and the toolbox starts
        ' exactly at the property window's bottom edge.
        Assert.True(properties.Left < designer.DesignedForm.Left)
        Assert.Equal(properties.Top + properties.Height, toolbox.Top)
        ' A second design click turns design off and hides both tool windows.
        Click(demo, "miDesign_Click")
        Assert.False(designer.Active OrElse properties.Visible OrElse toolbox.Visible)

        Click(demo, "miDesign_Click")
        ' Closing the designed form while in design also ends design, clears DesignedForm and
        ' disables both design commands.
        CType(designer.DesignedForm, Form).Close()
        Assert.False(designer.Active OrElse properties.Visible)
        Assert.Null(designer.DesignedForm)
        Assert.False(Field(Of ToolBarButton)(demo, "tbDesign").Enabled OrElse Enabled("miDesign"))
        ' Giving the property window the designer while no form exists leaves its grid with
        ' nothing selected.
        CType(properties, PropertyWindow).Designer = designer
        Assert.Null(Field(Of PropertyGrid)(properties, "propertyGrid").SelectedObject)
    End Sub

    <Fact>
    Public Sub EachToolboxItemIsPlacedSelectedAndMovedAndResizedOnTheGrid()
        StartDesign()
        ' Seven types are placed left to right at x = 10, 70, …, 370 and y = 50.
        Dim types As Type() = {GetType(Button), GetType(ListView), GetType(TreeView), GetType(TextBox), GetType(Label), GetType(Panel), GetType(GroupBox)}
        For i As Integer = 0 To types.Length - 1
            Dim placed As Control = Place(types(i), 10 + 60 * i, 50)
            Assert.IsType(types(i), placed)
            Assert.Same(designer.DesignedForm, placed.Parent)
            ' Site names are the type name with a lowercase first letter plus 1, for example
            ' ListView gives listView1.
            Assert.Equal(Char.ToLower(types(i).Name(0)) & types(i).Name.Substring(1) & "1", placed.Site.Name)
        Next
        Dim button As Control = Place(GetType(Button), 300, 300)
        ' A raw move of 13,21 ends at 320,328, both multiples of 8.
        Drag(designer, button, New Point(5, 5), New Point(5 + 13, 5 + 21))
        Assert.Equal(New Point(320, 328), button.Location)
        ' Handle 4 is bottom right, counting clockwise from 0 at top left, so dragging it by 19,6
        ' keeps the location and grows the size to 96 by 32, also multiples of 8.
        Drag(designer, GrabHandle(button, 4), New Point(3, 3), New Point(3 + 19, 3 + 6))
        Assert.Equal(New Rectangle(320, 328, 96, 32), button.Bounds)
    End Sub

    <Fact>
    Public Sub PropertiesFollowTheSelectionAndShowTheFormWhenNothingIsSelected()
        StartDesign()
        Dim grid As PropertyGrid = Field(Of PropertyGrid)(Field(Of Form)(demo, "PropertyWindow"), "propertyGrid")
        Dim button As Control = Place(GetType(Button), 40, 40)
        Assert.Same(button, grid.SelectedObject)
        ' Clicking an empty point of the form clears the selection, and the grid then shows the
        ' form itself.
        LeftClick(designer, designer.DesignedForm, New Point(300, 300))
        Assert.Equal(0, Selection.SelectionCount)
        Assert.Same(designer.DesignedForm, grid.SelectedObject)
        ' The Text change goes through the property descriptor, as the grid would make it, and the
        ' test expects it to enable Undo.
        TypeDescriptor.GetProperties(button)("Text").SetValue(button, "OK")
        Assert.Equal("OK", button.Text)
        Assert.True(Enabled("miUndo"))
    End Sub

    <Fact>
    Public Sub AlignAndSameSizeLineUpWithThePrimaryAndAreOnForTwoOrMore()
        StartDesign()
        Dim first As Control = Place(GetType(Button), 40, 40)
        Dim second As Control = Place(GetType(Label), 120, 160)
        ' With one control selected, align and same-size stay off while delete is on.
        Assert.False(Enabled("miAlignLeft") OrElse Enabled("miSameBoth"))
        Assert.True(Enabled("miDeleteSelection"))
        ' The assertions below keep first fixed and move second to it, so first stands as the
        ' primary.
        Selection.SetSelectedComponents(New Control() {first, second})
        Assert.True(Enabled("miAlignLeft") AndAlso Enabled("miSameBoth") AndAlso Field(Of ToolBarButton)(demo, "tbAlignMiddle").Enabled)

        Click(demo, "miAlignCenter_Click")
        ' Centres are compared with integer division, as Left plus half of Width.
        Assert.Equal(first.Left + first.Width \ 2, second.Left + second.Width \ 2)
        ' The same alignment is reached through the toolbar's button-click handler, given the
        ' tbAlignTop button.
        CallMethod(demo, "mainToolBar_ButtonClick", demo, New ToolBarButtonClickEventArgs(Field(Of ToolBarButton)(demo, "tbAlignTop")))
        Assert.Equal(first.Top, second.Top)
        Click(demo, "miAlignRight_Click")
        Assert.Equal(first.Right, second.Right)
        Click(demo, "miSameWidth_Click")
        Assert.Equal(first.Width, second.Width)
    End Sub

    <Fact>
    Public Sub DeleteCopyAndPasteFromMenuAndKeysOneCopyAPaste()
        StartDesign()
        Dim button As Control = Place(GetType(Button), 40, 40)
        Click(demo, "miCopy_Click")
        Click(demo, "miPaste_Click")
        Dim copy As Control = CType(Selection.PrimarySelection, Control)
        ' The pasted copy takes the next free name and sits 8,8 below and right of the original.
        Assert.Equal("button2", copy.Name)
        Assert.Equal(button.Location + New Size(8, 8), copy.Location)
        ' Delete, sent through the designer's message filter, disposes the selected copy.
        Send(designer, KeyDown, copy, Point.Empty, Keys.Delete)
        Assert.True(copy.IsDisposed)

        Selection.SetSelectedComponents(New Control() {button})
        ' Ctrl+Insert copies and Shift+Insert pastes, called on the designer's key handler
        ' directly rather than through the filter.
        CallMethod(designer, "OnKeyDown", New KeyEventArgs(Keys.Insert Or Keys.Control))
        CallMethod(designer, "OnKeyDown", New KeyEventArgs(Keys.Insert Or Keys.Shift))
        Assert.Equal(2, designer.DesignedForm.Controls.OfType(Of Button)().Count())
        ' The paste left its copy selected, so deleting the selection leaves only the original.
        Click(demo, "miDeleteSelection_Click")
        Assert.Single(designer.DesignedForm.Controls.OfType(Of Button)())
    End Sub

    <Fact>
    Public Sub UndoAndRedoStepThroughPlacementAndMoveAndFollowTheCounts()
        StartDesign()
        Assert.False(Enabled("miUndo"))
        Dim button As Control = Place(GetType(Button), 40, 40)
        ' Moves the button by 40 in x, from 40,40 to 80,40.
        Drag(designer, button, New Point(3, 3), New Point(43, 3))
        Click(demo, "miUndo_Click")
        Assert.Equal(New Point(40, 40), designer.DesignedForm.Controls("button1").Location)
        ' The first undo reverses the move, and the second removes the placement, leaving nothing
        ' to undo.
        Click(demo, "miUndo_Click")
        Assert.Null(designer.DesignedForm.Controls("button1"))
        Assert.False(Enabled("miUndo"))
        Assert.True(Enabled("miRedo"))
        Click(demo, "miRedo_Click")
        ' Two redos replay the placement and then the move, after which nothing is left to redo.
        Click(demo, "miRedo_Click")
        Assert.Equal(New Point(80, 40), designer.DesignedForm.Controls("button1").Location)
        Assert.False(Enabled("miRedo"))
    End Sub

    ''' <summary>
    ''' Saves a form with a button through the save handler under the name, opens it again
    ''' through the open handler after a fresh start, and gives back the reopened button.
    ''' </summary>
    Private Function SaveAndOpen(ByVal name As String, ByVal save As String, ByVal open As String) As Control
        ' A GUID-prefixed temp path keeps runs apart; name supplies only the ending.
        Dim path As String = IO.Path.Combine(IO.Path.GetTempPath(), Guid.NewGuid().ToString() & name)
        StartDesign()
        Place(GetType(Button), 40, 40).Text = "Saved"
        ' Queues the path for the save dialog the next click opens.
        Answer(path)
        Click(demo, save)
        Assert.False(designer.IsDirty)
        ' Opening with FileShare.None throws if anything still holds the file, so this checks that
        ' saving released it.
        File.Open(path, FileMode.Open, FileAccess.ReadWrite, FileShare.None).Close()
        Click(demo, "miDesign_Click")
        ' Ending design and disposing the form ensures the returned button comes from the reopened
        ' file.
        designer.DesignedForm.Dispose()
        Answer(path)
        Click(demo, open)
        ' The file is expected to begin with an XML declaration exactly when the name ends in
        ' .form, and for no other ending.
        Assert.Equal(name = ".form", File.ReadAllText(path).StartsWith("<?xml"))
        ' Looked up by name, so a missing control gives Nothing and the caller's Text read fails.
        Return designer.DesignedForm.Controls("button1")
    End Function

    <Fact>
    Public Sub SaveAndOpenAnXmlName()
        Assert.Equal("Saved", SaveAndOpen(".xml", "miSaveForm_Click", "miOpenForm_Click").Text)
    End Sub

    <Fact>
    Public Sub SaveAndOpenAnotherName()
        Assert.Equal("Saved", SaveAndOpen(".form", "miSaveForm_Click", "miOpenForm_Click").Text)
    End Sub

    <Fact>
    Public Sub SaveToXmlAndOpenFromXml()
        Assert.Equal("Saved", SaveAndOpen(".layout", "miSaveXML_Click", "miOpenXML_Click").Text)
    End Sub

    <Fact>
    Public Sub OpeningAFileThatIsNoLayoutSaysSo()
        Dim path As String = IO.Path.Combine(IO.Path.GetTempPath(), Guid.NewGuid().ToString() & ".form")
        ' Content that is no saved layout.
        File.WriteAllText(path, "plain text")
        ' The path answers the open dialog, then OK answers the message box that follows.
        Dim captions As List(Of String) = Answer(path, DialogResult.OK)
        Click(demo, "miOpenForm_Click")
        ' Exactly one message box, captioned Form layout, reports the failed open, and a designed
        ' form still exists afterwards.
        Assert.Equal(New String() {"Form layout"}, captions)
        Assert.NotNull(designer.DesignedForm)
    End Sub

    <Fact>
    Public Sub EndingDesignAsksToSaveOnlyWhenThereAreChangesAndYesSaves()
        StartDesign()
        Dim captions As List(Of String) = Answer(DialogResult.No)
        Click(demo, "miDesign_Click")
        ' An unchanged form ends design without asking.
        Assert.Empty(captions)

        Click(demo, "miDesign_Click")
        Place(GetType(Button), 40, 40)
        Dim path As String = IO.Path.Combine(IO.Path.GetTempPath(), Guid.NewGuid().ToString() & ".xml")
        ' Yes answers the save question, then the path answers the save dialog it opens.
        captions = Answer(DialogResult.Yes, path)
        Click(demo, "miDesign_Click")
        Assert.Equal(New String() {"Question"}, captions)
        Assert.Contains("button1", File.ReadAllText(path))
    End Sub

    <Fact>
    Public Sub TheVerbIsOnTheSurfaceMenuAndShowsItsMessage()
        StartDesign()
        Dim menu As IMenuCommandService = CType(designer.DesignerHost.GetService(GetType(IMenuCommandService)), IMenuCommandService)
        ' Single requires the surface to offer exactly one verb.
        Dim verb As DesignerVerb = menu.Verbs.Cast(Of DesignerVerb)().Single()
        Assert.Equal("Test", verb.Text)
        Dim captions As List(Of String) = Answer(DialogResult.OK)
        verb.Invoke()
        Assert.Single(captions)
    End Sub

    <Fact>
    Public Sub ViewMenuShowsAndHidesTheWindowsWithCheckMarks()
        Click(demo, "miPropertyWindow_Click")
        Click(demo, "miToolBox_Click")
        Assert.True(Field(Of MenuItem)(demo, "miPropertyWindow").Checked AndAlso Field(Of MenuItem)(demo, "miToolBox").Checked)
        ' Closing the toolbox window directly, not through the menu, also clears its check mark.
        Field(Of Form)(demo, "Toolbox").Close()
        Assert.False(Field(Of MenuItem)(demo, "miToolBox").Checked)
        ' A second click on the menu item hides the property window and clears its check.
        Click(demo, "miPropertyWindow_Click")
        Assert.False(Field(Of Form)(demo, "PropertyWindow").Visible OrElse Field(Of MenuItem)(demo, "miPropertyWindow").Checked)
    End Sub

    <Fact>
    Public Sub AboutShowsTheBoxAndExitCloses()
        Dim captions As List(Of String) = Answer(DialogResult.OK)
        Click(demo, "miAbout_Click")
        Assert.Equal(New String() {"About"}, captions)
        Click(demo, "miExitDesigner_Click")
        ' Exit counts as done whether the main form ends disposed or only hidden.
        Assert.True(demo.IsDisposed OrElse Not demo.Visible)
    End Sub
End Class
