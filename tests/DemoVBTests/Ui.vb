Imports System.Collections.Generic
Imports System.Diagnostics
Imports System.Drawing
Imports System.Linq
Imports System.Reflection
Imports Greatis.FormDesigner

' The program's forms share one message loop; its tests run one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Reaches the program's own private fields and handlers, and pumps its messages.
''' </summary>
Module Ui
    Private Const Any As BindingFlags = BindingFlags.Instance Or BindingFlags.Public Or BindingFlags.NonPublic Or BindingFlags.FlattenHierarchy

    Public Function Field(Of T)(ByVal target As Object, ByVal name As String) As T
        Dim info As FieldInfo = target.GetType().GetField(name, Any)
        If info IsNot Nothing Then Return CType(info.GetValue(target), T)
        Return CType(target.GetType().GetProperty(name, Any).GetValue(target, Nothing), T)
    End Function

    Public Function CallMethod(ByVal target As Object, ByVal name As String, ByVal ParamArray args As Object()) As Object
        Return target.GetType().GetMethod(name, Any).Invoke(target, args)
    End Function

    ''' <summary>
    ''' Calls an event handler of the form with an empty EventArgs.
    ''' </summary>
    Public Sub Click(ByVal form As Object, ByVal handler As String)
        CallMethod(form, handler, form, EventArgs.Empty)
    End Sub

    Public Const MouseMove As Integer = &H200, LeftDown As Integer = &H201, LeftUp As Integer = &H202, KeyDown As Integer = &H100

    ''' <summary>
    ''' Hands the designer's input filter a message for the control, with the mouse at this
    ''' point of it, as the message loop does for a user's input.
    ''' </summary>
    Public Sub Send(ByVal designer As Designer, ByVal msg As Integer, ByVal control As Control, ByVal at As Point, Optional ByVal key As Keys = Keys.None)
        Cursor.Position = control.PointToScreen(at)
        Dim m As Message = Message.Create(control.Handle, msg, New IntPtr(key), IntPtr.Zero)
        Field(Of IMessageFilter)(designer, "surface").PreFilterMessage(m)
    End Sub

    Public Sub LeftClick(ByVal designer As Designer, ByVal control As Control, ByVal at As Point)
        Send(designer, LeftDown, control, at)
        Send(designer, LeftUp, control, at)
    End Sub

    Public Sub Drag(ByVal designer As Designer, ByVal control As Control, ByVal from As Point, ByVal [to] As Point)
        Send(designer, LeftDown, control, from)
        Send(designer, MouseMove, control, [to])
        Send(designer, LeftUp, control, [to])
    End Sub

    ''' <summary>
    ''' The grab handle (0 top left to 7 left, clockwise) of a selected control.
    ''' </summary>
    Public Function GrabHandle(ByVal selected As Control, ByVal index As Integer) As Control
        Return selected.Parent.Controls.Cast(Of Control)().First(Function(c) c.GetType().Name = "Grip" AndAlso Field(Of Control)(c, "Target") Is selected AndAlso Field(Of Integer)(c, "Index") = index)
    End Function

    Private answering As Timer

    ''' <summary>
    ''' Answers the dialogs that the code under test opens next, in order: a DialogResult
    ''' presses that button of a message box, a string types that path into a file dialog and
    ''' presses its Save or Open button, again until the dialog has gone; dialogs left
    ''' unanswered by an earlier call are no longer answered. Gives back the captions of the
    ''' message boxes answered. Mono's file dialog opens in the Desktop folder and first
    ''' reports it when it is missing, so the folder is made.
    ''' </summary>
    Public Function Answer(ByVal ParamArray answers As Object()) As List(Of String)
        IO.Directory.CreateDirectory(Environment.GetFolderPath(Environment.SpecialFolder.Desktop))
        Dim captions As New List(Of String)
        Dim queue As New Queue(Of Object)(answers)
        Dim answered As Form = Nothing
        If answering IsNot Nothing Then answering.Stop()
        Dim timer As New Timer
        answering = timer
        timer.Interval = 50
        AddHandler timer.Tick, Sub()
                                   If answered IsNot Nothing AndAlso Not answered.Visible Then
                                       queue.Dequeue()
                                       answered = Nothing
                                   End If
                                   If queue.Count = 0 Then
                                       timer.Stop()
                                       Return
                                   End If
                                   Dim kind As String = If(TypeOf queue.Peek() Is String, "DialogForm", "MessageBoxForm")
                                   If answered Is Nothing Then answered = Application.OpenForms.Cast(Of Form)().LastOrDefault(Function(f) f.Visible AndAlso f.GetType().Name = kind)
                                   If answered Is Nothing Then Return
                                   If TypeOf queue.Peek() Is DialogResult Then
                                       If answered.DialogResult = DialogResult.None Then captions.Add(answered.Text)
                                       answered.DialogResult = CType(queue.Peek(), DialogResult)
                                       Return
                                   End If
                                   Dim name As ComboBox = answered.Controls.OfType(Of ComboBox)().FirstOrDefault(Function(c) c.GetType() Is GetType(ComboBox) AndAlso c.DropDownStyle = ComboBoxStyle.DropDown)
                                   Dim ok As Button = answered.Controls.OfType(Of Button)().FirstOrDefault(Function(b) b.Text.Replace("&", "") = "Save" OrElse b.Text.Replace("&", "") = "Open")
                                   If name IsNot Nothing AndAlso ok IsNot Nothing Then
                                       name.Text = CStr(queue.Peek())
                                       ok.PerformClick()
                                   End If
                               End Sub
        timer.Start()
        Return captions
    End Function

    ''' <summary>
    ''' Disposes every form still open, the program's tool windows too, and stops answering
    ''' dialogs: what a test leaves behind.
    ''' </summary>
    Public Sub DisposeForms()
        If answering IsNot Nothing Then answering.Stop()
        For Each form As Form In Application.OpenForms.Cast(Of Form)().ToList()
            form.Dispose()
        Next
    End Sub

    ''' <summary>
    ''' Pumps messages until the condition holds or the time is up; returns the condition.
    ''' </summary>
    Public Function Pump(ByVal until As Func(Of Boolean), Optional ByVal milliseconds As Integer = 3000) As Boolean
        Dim watch As Stopwatch = Stopwatch.StartNew()
        While Not until() AndAlso watch.ElapsedMilliseconds < milliseconds
            Application.DoEvents()
        End While
        Return until()
    End Function
End Module
