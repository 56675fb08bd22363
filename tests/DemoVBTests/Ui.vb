Imports System.Diagnostics
Imports System.Reflection

' The program's forms share one message loop; its tests run one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Reaches the program's own private fields and handlers, and pumps its messages.
''' </summary>
Module Ui
    Private Const Any As BindingFlags = BindingFlags.Instance Or BindingFlags.Public Or BindingFlags.NonPublic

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
