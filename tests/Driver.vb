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
        For Each Dir As String In Made
            IO.Directory.Delete(Dir, True)
        Next
        Made.Clear()
    End Sub

    Private Shared ReadOnly Made As New List(Of String)

    ''' <summary>Makes dark photos without EXIF in a new folder, each with its own last write time.</summary>
    Public Shared Function Photos(ByVal W As Integer, ByVal H As Integer, ByVal ParamArray Names() As String) As String
        Dim Dir As String = IO.Path.Combine(IO.Path.GetTempPath(), IO.Path.GetRandomFileName().Replace(".", ""))
        IO.Directory.CreateDirectory(Dir) : Made.Add(Dir)
        For i As Integer = 0 To Names.Length - 1
            Using Bmp As New Bitmap(W, H), G As Graphics = Graphics.FromImage(Bmp)
                G.Clear(Color.FromArgb(40, 40, 20 * i))
                Dim Rnd As New Random(i)
                For k As Integer = 1 To 200
                    G.DrawLine(New Pen(Color.FromArgb(Rnd.Next(60), Rnd.Next(60), Rnd.Next(60)), 3), Rnd.Next(W), Rnd.Next(H), Rnd.Next(W), Rnd.Next(H))
                Next
                Bmp.Save(IO.Path.Combine(Dir, Names(i)), Imaging.ImageFormat.Jpeg)
            End Using
            IO.File.SetLastWriteTime(IO.Path.Combine(Dir, Names(i)), New Date(2021, 3, 4 + i, 5, 6, 7))
        Next
        Return Dir
    End Function

    ''' <summary>photo.jpg, a 320x240 photo with make, model and dates in its EXIF, saved at quality 90.</summary>
    Public Shared ReadOnly Sample As String = IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "photo.jpg")

    ''' <summary>Copies Sample into Dir under each name.</summary>
    Public Shared Function WithExif(ByVal Dir As String, ByVal ParamArray Names() As String) As String
        For Each Name As String In Names
            IO.File.Copy(Sample, IO.Path.Combine(Dir, Name))
        Next
        Return Dir
    End Function

    ''' <summary>Copies photo.jpg into Dir with an original date of zeros, as some cameras write, and the given file time.</summary>
    Public Shared Function Zeros(ByVal Dir As String, ByVal Name As String, ByVal Time As Date) As String
        Using Img As New Bitmap(Sample)
            Dim P As Imaging.PropertyItem = Img.GetPropertyItem(36867)
            P.Value = System.Text.Encoding.ASCII.GetBytes("0000:00:00 00:00:00" & vbNullChar) : Img.SetPropertyItem(P)
            Img.Save(IO.Path.Combine(Dir, Name), Imaging.ImageFormat.Jpeg)
        End Using
        IO.File.SetLastWriteTime(IO.Path.Combine(Dir, Name), Time)
        Return Dir
    End Function

    ''' <summary>The first value of a JPEG's luminance quantisation table: 3 at quality 90, 8 at 75.</summary>
    Public Shared Function Luma(ByVal File As String) As Integer
        Using Img As New Bitmap(File)
            Return BitConverter.ToUInt16(Img.GetPropertyItem(20624).Value, 0)
        End Using
    End Function

    ''' <summary>The brightest red where the stamp is drawn, the lower right of a dark photo.</summary>
    Public Shared Function StampLight(ByVal P As Bitmap) As Integer
        Dim Best As Integer = 0
        For y As Integer = P.Height * 0.9 To P.Height - 1
            For x As Integer = P.Width * 0.75 To P.Width - 1
                Best = Math.Max(Best, P.GetPixel(x, y).R)
            Next
        Next
        Return Best
    End Function
End Class

''' <summary>
''' Answers the program's modal message boxes from a timer on the form's thread, pressing Yes or
''' OK, and keeps each box's text.
''' </summary>
Friend Class Boxes
    Implements IDisposable
    Public ReadOnly Texts As New List(Of String)
    Private ReadOnly Seen As New HashSet(Of Form)
    Private WithEvents Clock As New Timer With {.Interval = 50}

    Public Sub New()
        Clock.Start()
    End Sub

    Private Sub Clock_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles Clock.Tick
        For Each Box As Form In Application.OpenForms
            If Box.GetType().Name <> "MessageBoxForm" OrElse Not Seen.Add(Box) Then Continue For
            Texts.Add(Box.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(Box))
            Box.Controls.OfType(Of Button)().First(Function(B) B.Text = "OK" OrElse B.Text = "Yes").PerformClick()
            Exit For
        Next
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Clock.Dispose()
    End Sub
End Class
