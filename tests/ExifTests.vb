''' <summary>
''' Drives Form1 on folders built from generated photos, copies of the sample and a zero-dated copy,
''' then reopens what it writes to check EXIF tags, quantisation, sizes, file times and names. Boxes
''' answers and records each message box, so each test also checks the exact run of prompts. Tags
''' and Text turn a written file's property items into strings, so the assertions read the saved
''' file and not the form's state.
''' </summary>
Public Class ExifTests
    Private Shared ReadOnly Taken As New Date(2020, 5, 6, 7, 8, 9)

    ''' <summary>The file's property items, read back from the written file.</summary>
    Private Shared Function Tags(ByVal File As String) As Dictionary(Of Integer, Imaging.PropertyItem)
        Using Img As New Bitmap(File)
            ' Grouping by Id keeps only the first item of an id that appears more than once, so
            ' ToDictionary cannot throw on duplicates.
            Return Img.PropertyItems.GroupBy(Function(P) P.Id).ToDictionary(Function(G) G.Key, Function(G) G.First())
        End Using
    End Function

    Private Shared Function Text(ByVal P As Imaging.PropertyItem) As String
        Return System.Text.Encoding.ASCII.GetString(P.Value).Trim(Chr(0))
    End Function

    <Fact>
    Public Sub SaveAllWithLongSideKeepsExif()
        ' b.jpg is a generated photo without EXIF whose file time is 2021-03-04 05:06:07, a.jpg
        ' copies the sample, and z.jpg has a zeroed original date with file time 2021-03-06 05:00.
        Dim Dir As String = Driver.Zeros(Driver.WithExif(Driver.Photos(400, 300, "b.jpg"), "a.jpg"), "z.jpg", New Date(2021, 3, 6, 5, 0, 0))
        Using D As New Driver(), B As New Boxes()
            D.Drop(Dir)
            D.Ctl("TextBox1").Text = "160"
            CType(D.Ctl("NumericUpDown1"), NumericUpDown).Value = 90
            CType(D.Ctl("Button4"), Button).PerformClick()
            Dim Copy = Tags(IO.Path.Combine(Dir, "DatePrint", "a.jpg"))
            Assert.Equal("2020:05:06 07:08:09", Text(Copy(36867)))
            Assert.Equal("ACME Corp", Text(Copy(271)))
            Assert.Equal("Cam 1", Text(Copy(272)))
            ' 3 is the value Driver.Luma gives at quality 90, so the copy was written at the
            ' chosen quality.
            Assert.Equal(3, Driver.Luma(IO.Path.Combine(Dir, "DatePrint", "a.jpg")))
            ' A photo without an EXIF date gets its file time as one.
            Assert.Equal("2021:03:04 05:06:07", Text(Tags(IO.Path.Combine(Dir, "DatePrint", "b.jpg"))(36867)))
            ' A date of zeros is unreadable, so the GPS stamp comes from the file time.
            Assert.Equal("2021:03:05", Text(Tags(IO.Path.Combine(Dir, "DatePrint", "z.jpg"))(29)))
            Using Img As New Bitmap(IO.Path.Combine(Dir, "DatePrint", "a.jpg"))
                Assert.Equal(New Size(160, 120), Img.Size)
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub TimeCorrectionShiftsEveryPhotoThenNamesCopiesByDate()
        Dim Zeroed As New Date(2021, 3, 6, 5, 0, 0), Before As Integer = Driver.Luma(Driver.Sample)
        Dim Dir As String = Driver.Zeros(Driver.WithExif(Driver.Photos(400, 300, "c.jpg"), "a.jpg", "b.jpg"), "z.jpg", Zeroed)
        Using D As New Driver(), B As New Boxes()
            D.Drop(Dir)
            ' The photo shown is dated unlike the last one listed, whose date renaming reads last.
            Dim Last As String = IO.Path.GetFileName(CType(D.Field("FName"), String())(D.Field("N")))
            Dim Shown = If(Last = "c.jpg", ("z.jpg", Zeroed), ("c.jpg", New Date(2021, 3, 4, 5, 6, 7)))
            D.Drop(IO.Path.Combine(Dir, Shown.Item1))
            D.ClickLabel("Label7")
            CType(D.Ctl("CheckBox3"), CheckBox).Checked = True
            ' A target 26 hours past the shown photo's date makes the shift one day and two hours,
            ' the amount the first box reports.
            D.Ctl("TextBox2").Text = Format(Shown.Item2.AddHours(26), "yyyy/MM/dd HH:mm:ss")
            D.ClickLabel("Label8")
            Assert.Equal({"1日02時00分00秒 加算します。よろしいですか？", "Exifの時刻を変更しました。", "続いて、ファイル名を時刻に変換しますか？", "ファイル名を時刻に変換しました。"}, B.Texts)
            ' Each photo moves 26 hours from its own date: the EXIF date for a and b, and the file
            ' time for c and for z, whose zeroed date is unreadable.
            For Each Photo In {("a.jpg", Taken), ("b.jpg", Taken), ("c.jpg", New Date(2021, 3, 4, 5, 6, 7)), ("z.jpg", Zeroed)}
                Dim Shifted As Date = Photo.Item2.AddHours(26), Tag = Tags(IO.Path.Combine(Dir, Photo.Item1))
                For Each Id In {306, 36867, 36868}
                    Assert.Equal(Format(Shifted, "yyyy:MM:dd HH:mm:ss"), Text(Tag(Id)))
                Next
                ' GPS date and time are expected nine hours before the shifted time; for a.jpg,
                ' 2020-05-07 09:08:09 gives 2020:05:07 and hour 0.
                Assert.Equal(Format(Shifted.AddHours(-9), "yyyy:MM:dd"), Text(Tag(29)))
                ' Tag 7 is read as six Int32 values, each of hour, minute and second followed by a
                ' denominator of 1.
                Assert.Equal({Shifted.AddHours(-9).Hour, 1, Shifted.Minute, 1, Shifted.Second, 1}, Enumerable.Range(0, 6).Select(Function(k) BitConverter.ToInt32(Tag(7).Value, k * 4)))
                Assert.Equal(Shifted, IO.File.GetLastWriteTime(IO.Path.Combine(Dir, Photo.Item1)))
            Next
            Assert.InRange(Driver.Luma(IO.Path.Combine(Dir, "a.jpg")), 1, Before)
            ' a and b both shift to 2020-05-07 09:08:09, so the second named gets a name one
            ' second later; c and z become 2021-03-05 07:06:07 and 2021-03-07 07:00:00.
            Assert.Equal({"200507_090809.jpg", "200507_090810.jpg", "210305_070607.jpg", "210307_070000.jpg"}, IO.Directory.GetFiles(IO.Path.Combine(Dir, "DateName")).Select(Function(F) IO.Path.GetFileName(F)).OrderBy(Function(F) F))
            Assert.Equal(New Date(2020, 5, 7, 9, 8, 10), IO.File.GetLastWriteTime(IO.Path.Combine(Dir, "DateName", "200507_090810.jpg")))
            D.ClickLabel("Label7")
            Assert.Equal(Format(Shown.Item2.AddHours(26), "yyyy/MM/dd HH:mm:ss"), D.Ctl("TextBox2").Text)
        End Using
    End Sub

    <Fact>
    Public Sub RotateTurnsPreviewAndRightClickWritesTurnedPhoto()
        ' Photos with no names only makes an empty folder, so the 320x240 sample copy is its only
        ' photo.
        Dim Dir As String = Driver.WithExif(Driver.Photos(0, 0), "a.jpg")
        Dim Photo As String = IO.Path.Combine(Dir, "a.jpg"), Before As Long = New IO.FileInfo(Photo).Length
        Using D As New Driver(), B As New Boxes()
            D.Drop(Dir)
            ' Each left click turns the preview a quarter turn, so width and height swap on odd
            ' turns and four turns return to the start.
            For Turn As Integer = 1 To 4
                D.ClickLabel("Label9")
                Assert.Equal(If(Turn Mod 2 = 1, "サイズ 240 x 320", "サイズ 320 x 240"), D.Ctl("Label3").Text)
            Next
            ' After a full turn the net rotation is none, so a right click writes nothing and asks
            ' nothing.
            D.ClickLabel("Label9", MouseButtons.Right)
            Assert.Empty(B.Texts)
            Assert.Equal(Before, New IO.FileInfo(Photo).Length)
            D.ClickLabel("Label9")
            D.ClickLabel("Label9", MouseButtons.Right)
            Assert.Equal({"元ファイルを書き換えますか？", "回転画像を保存しました。"}, B.Texts)
            Using Img As New Bitmap(Photo)
                Assert.Equal(New Size(240, 320), Img.Size)
            End Using
            Dim Tag = Tags(Photo)
            Assert.Equal(1, BitConverter.ToInt16(Tag(274).Value, 0))
            Assert.Equal(1, BitConverter.ToInt16(Tag(20521).Value, 0))
            Using Thumb As Image = Image.FromStream(New IO.MemoryStream(Tag(20507).Value))
                Assert.Equal(160, Math.Max(Thumb.Width, Thumb.Height))
            End Using
            Assert.Equal(Taken, IO.File.GetLastWriteTime(Photo))
            ' Leaving out the thumbnail bytes, the rewritten file may be at most 2% larger than
            ' the original.
            Assert.True(New IO.FileInfo(Photo).Length - Tag(20507).Value.Length <= Before * 1.02)
            Assert.InRange(Driver.Luma(Photo), 1, Driver.Luma(Driver.Sample))
            ' A redraw after a turn drops the turn, and the next click starts again from the file.
            D.ClickLabel("Label9")
            CType(D.Ctl("CheckBox1"), CheckBox).Checked = False
            D.ClickLabel("Label9")
            Assert.Equal("サイズ 320 x 240", D.Ctl("Label3").Text)
        End Using
    End Sub
End Class
