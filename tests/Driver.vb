Imports System.Reflection

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Creates and shows Form1 as the program does, and reaches its controls, private fields and
''' protected event raisers through reflection, as a user's clicks and drops would.
''' </summary>
Friend Class Driver
    Implements IDisposable
    Private Const Hidden As BindingFlags = BindingFlags.NonPublic Or BindingFlags.Public Or BindingFlags.Instance
    Public ReadOnly Form As New Form1()

    Public Sub New()
        Form.Show() : Application.DoEvents()
    End Sub

    Public Function Ctl(ByVal Name As String) As Control
        Return Form.Controls.Find(Name, True)(0)
    End Function

    Public Function Field(ByVal Name As String) As Object
        Return GetType(Form1).GetField(Name, Hidden).GetValue(Form)
    End Function

    ''' <summary>Calls a control's protected On... method, which raises the event its handlers wire.</summary>
    Public Sub Raise(ByVal Target As Control, ByVal OnEvent As String, ByVal e As EventArgs)
        Target.GetType().GetMethod(OnEvent, Hidden).Invoke(Target, {e})
        Application.DoEvents()
    End Sub

    Public Sub Drop(ByVal Path As String)
        Dim Data As New DataObject(DataFormats.FileDrop, New String() {Path})
        Raise(Ctl("Panel1"), "OnDragDrop", New DragEventArgs(Data, 0, 0, 0, DragDropEffects.Copy, DragDropEffects.Copy))
    End Sub

    Public Sub ClickLabel(ByVal Name As String, Optional ByVal Button As MouseButtons = MouseButtons.Left)
        Raise(Ctl(Name), "OnClick", New MouseEventArgs(Button, 1, 0, 0, 0))
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Form.Close() : Form.Dispose() : Application.DoEvents()
    End Sub
End Class
