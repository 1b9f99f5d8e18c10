Imports System.Reflection
Imports System.Windows.Forms

' Under Mono the test host now and then crashed natively when test collections started side by
' side (WinForms, drawing and remoting starting on several threads), so they run one after another.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Drives one of the client's WinForms dialogs on the test thread (under Xvfb): shows it without
''' a modal loop, clicks its buttons, reads its controls by name, and answers every message box
''' the dialog raises with Reply, keeping the box's text in Messages, so no test waits on a box.
''' Mono's MessageBox is a form in Application.OpenForms whose text is its msgbox_text field.
''' </summary>
Public Class WinFormsDriver
    Implements IDisposable

    Public ReadOnly Messages As New List(Of String)
    Public Reply As DialogResult = DialogResult.OK
    Private ReadOnly answered As New HashSet(Of Form)
    Private ReadOnly boxTimer As System.Threading.Timer

    ''' <summary>
    ''' A thread timer, so boxes are answered on whatever thread shows them: the test's, or a
    ''' remoting thread of the server registered in this process (its DB classes show some errors).
    ''' </summary>
    Public Sub New()
        boxTimer = New System.Threading.Timer(AddressOf answerBoxes, Nothing, 50, 50)
    End Sub

    Private Sub answerBoxes(ByVal state As Object)
        SyncLock answered
            For Each f As Form In Application.OpenForms.Cast(Of Form).ToList()
                Dim text As FieldInfo = f.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance)
                If text IsNot Nothing AndAlso f.IsHandleCreated AndAlso answered.Add(f) Then
                    Messages.Add(CStr(text.GetValue(f)))
                    Dim box As Form = f
                    f.BeginInvoke(New MethodInvoker(Sub() box.DialogResult = Reply))
                End If
            Next
        End SyncLock
    End Sub

    Public Sub Show(ByVal f As Form)
        f.Show()
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Clicks a Button, or a ToolStripButton (not a control, so read from the form's field).
    ''' </summary>
    Public Sub Click(ByVal f As Form, ByVal button As String)
        Dim item As Object = f.GetType().GetProperty(button, BindingFlags.NonPublic Or BindingFlags.Public Or BindingFlags.Instance).GetValue(f, Nothing)
        If TypeOf item Is ToolStripItem Then
            CType(item, ToolStripItem).PerformClick()
        Else
            CType(item, Button).PerformClick()
        End If
        Application.DoEvents()
    End Sub

    Public Function Find(ByVal f As Form, ByVal name As String) As Control
        Return f.Controls.Find(name, True).Single()
    End Function

    ''' <summary>
    ''' The error text the dialog's ErrorProvider1 shows beside a control.
    ''' </summary>
    Public Function ErrorOf(ByVal f As Form, ByVal name As String) As String
        Dim ep As ErrorProvider = CType(f.GetType().GetProperty("ErrorProvider1", BindingFlags.NonPublic Or BindingFlags.Public Or BindingFlags.Instance).GetValue(f, Nothing), ErrorProvider)
        Return ep.GetError(Find(f, name))
    End Function

    ''' <summary>
    ''' The names of the buttons under c that show neither Text nor a tooltip.
    ''' </summary>
    Public Function Unnamed(ByVal c As Control) As List(Of String)
        Dim names As New List(Of String)
        For Each child As Control In c.Controls
            If TypeOf child Is Button AndAlso child.Text = "" AndAlso TipOf(child) = "" Then names.Add(child.Name)
            names.AddRange(Unnamed(child))
        Next
        Return names
    End Function

    ''' <summary>
    ''' SetToolTip hooks the control's MouseEnter, so a ToolTip is found among that event's handlers
    ''' (Mono keys the event by Control.MouseEnterEvent).
    ''' </summary>
    Private Function TipOf(ByVal c As Control) As String
        Dim events As System.ComponentModel.EventHandlerList = CType(GetType(System.ComponentModel.Component).GetProperty("Events", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(c, Nothing), System.ComponentModel.EventHandlerList)
        Dim enter As [Delegate] = events(GetType(Control).GetField("MouseEnterEvent", BindingFlags.NonPublic Or BindingFlags.Static).GetValue(Nothing))
        If enter Is Nothing Then Return ""
        For Each h As [Delegate] In enter.GetInvocationList()
            If TypeOf h.Target Is ToolTip Then Return CType(h.Target, ToolTip).GetToolTip(c)
        Next
        Return ""
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        boxTimer.Dispose()
    End Sub
End Class

''' <summary>
''' The tests that answer message boxes run alone: a box shown by a test running beside them would
''' be answered and counted as theirs.
''' </summary>
<CollectionDefinition("WinForms", DisableParallelization:=True)>
Public Class WinFormsCollection
End Class
