''' <summary>
''' Drops folders and single files on Form1's panel and checks which photos are listed, what the
''' labels and preview show, and how browsing, the stamp options, the print crop, the help
''' double-click and the time input react. State is read from the form's private fields through
''' Driver.Field, so the tests depend on those fields' names and types.
''' </summary>
Public Class LoadTests
    Private Shared Function Shown(ByVal D As Driver) As String
        Return D.Ctl("Label2").Text
    End Function

    <Fact>
    Public Sub DropFolderOrOneJpgListsEveryJpgInAnyCase()
        Dim Dir As String = Driver.Photos(800, 600, "IMG_0001.JPG", "b.jpg", "c.Jpg")
        IO.File.WriteAllText(IO.Path.Combine(Dir, "notes.txt"), "x")
        Using D As New Driver()
            D.Drop(Dir)
            ' notes.txt is left out while upper-case and mixed-case extensions count; N is the
            ' number of photos listed.
            Assert.Equal(3, D.Field("N"))
            Dim FName As String() = D.Field("FName")
            ' FName is filled from index 1, so the first photo shown after a drop is FName(1).
            Assert.Equal(IO.Path.GetFileName(FName(1)), Shown(D))
            Assert.Equal("情報が有りません", D.Ctl("Label1").Text.Trim())
            Assert.Equal("サイズ 800 x 600", D.Ctl("Label3").Text)
            Assert.True(D.Ctl("Label9").Visible)
            ' With no EXIF the date falls back to the file's last write time.
            Assert.Equal(IO.File.GetLastWriteTime(FName(1)), D.Field("Exdt"))
            Driver.WithExif(Dir, "d.jpg")
            ' Dropping a single jpg adds it to the listed photos, taking N from 3 to 4, and shows
            ' it.
            D.Drop(IO.Path.Combine(Dir, "d.jpg"))
            Assert.Equal(4, D.Field("N"))
            Assert.Equal("d.jpg", Shown(D))
            Assert.Equal("ACME Cam 1", D.Ctl("Label1").Text)
            Assert.Equal(New Date(2020, 5, 6, 7, 8, 9), D.Field("Exdt"))
            ' Copies go to a DatePrint folder beside the photos, kept with a trailing separator.
            Assert.Equal(IO.Path.Combine(Dir, "DatePrint") & IO.Path.DirectorySeparatorChar, D.Field("Hozon"))
            Dim Many As String = Driver.Photos(100, 100, "0.jpg")
            ' 1000 copies plus the original check that a folder of 1001 photos is listed in full.
            For i As Integer = 1 To 1000
                IO.File.Copy(IO.Path.Combine(Many, "0.jpg"), IO.Path.Combine(Many, i & ".jpg"))
            Next
            D.Drop(Many)
            Assert.Equal(1001, D.Field("N"))
        End Using
    End Sub

    <Fact>
    Public Sub DropOfOtherFileIsIgnoredAndFolderWithoutJpgIsRefused()
        Dim Dir As String = Driver.Photos(8, 8)
        IO.File.WriteAllText(IO.Path.Combine(Dir, "notes.txt"), "x")
        Using D As New Driver(), B As New Boxes()
            ' A dropped file that is not a jpg raises no box and leaves SCdir unset.
            D.Drop(IO.Path.Combine(Dir, "notes.txt"))
            Assert.Empty(B.Texts)
            Assert.Null(D.Field("SCdir"))
            D.Drop(Driver.Photos(400, 300, "a.jpg"))
            ' The folder without a jpg is refused with one box even after a valid folder was
            ' loaded, and the rotate label is hidden.
            D.Drop(Dir)
            Assert.Equal({"画像フォルダーをドロップして下さい。"}, B.Texts)
            Assert.False(D.Ctl("Label9").Visible)
            ' With no photo left to show, the date check box redraws nothing.
            CType(D.Ctl("CheckBox1"), CheckBox).Checked = False
        End Using
    End Sub

    <Fact>
    Public Sub BrowseWrapsBothWaysAndKeepsEachPhotosColour()
        Using D As New Driver()
            D.Drop(Driver.Photos(400, 300, "a.jpg", "b.jpg", "c.jpg"))
            Dim FName As String() = D.Field("FName")
            Dim Combo As ComboBox = D.Ctl("ComboBox1")
            ' One forward click moves to the second photo, which gets colour index 3; the steps
            ' then wrap forward past the third and back again.
            CType(D.Ctl("Button1"), Button).PerformClick()
            Combo.SelectedIndex = 3
            For Each Step1 In {("Button1", 3), ("Button1", 1), ("Button2", 3), ("Button2", 2)}
                CType(D.Ctl(Step1.Item1), Button).PerformClick()
                Assert.Equal(IO.Path.GetFileName(FName(Step1.Item2)), D.Ctl("Label2").Text)
                ' Only the second photo keeps the colour chosen for it; the others show the
                ' default.
                Assert.Equal(If(Step1.Item2 = 2, "赤", "白"), Combo.Text)
            Next
        End Using
    End Sub

    <Fact>
    Public Sub StampFollowsCheckBoxAndColour()
        Using D As New Driver()
            D.Drop(Driver.Photos(800, 600, "a.jpg"))
            ' Over a dark photo the stamp is bright by default, dark when switched off, and dark
            ' again in colour index 7.
            Assert.True(Driver.StampLight(CType(D.Ctl("PictureBox1"), PictureBox).Image) > 200)
            CType(D.Ctl("CheckBox1"), CheckBox).Checked = False
            Assert.True(Driver.StampLight(CType(D.Ctl("PictureBox1"), PictureBox).Image) < 100)
            CType(D.Ctl("CheckBox1"), CheckBox).Checked = True
            CType(D.Ctl("ComboBox1"), ComboBox).SelectedIndex = 7
            Assert.True(Driver.StampLight(CType(D.Ctl("PictureBox1"), PictureBox).Image) < 100)
            Assert.Equal(7, CType(D.Field("C"), Integer())(1))
        End Using
    End Sub

    <Fact>
    Public Sub LSizeCropsPreviewToPrintRatio()
        Using D As New Driver()
            D.Drop(Driver.Photos(800, 400, "a.jpg"))
            CType(D.Ctl("Button3"), Button).PerformClick()
            Dim P As Image = CType(D.Ctl("PictureBox1"), PictureBox).Image
            ' Cropping the 800x400 photo keeps its 400 height and narrows it to about 571 wide, a
            ' ratio of 0.70 to two places.
            Assert.Equal(0.7007, P.Height / P.Width, 2)
            Assert.Equal(400, P.Height)
            Assert.Equal(336, D.Field("Ph"))
        End Using
    End Sub

    <Fact>
    Public Sub UsageMessageWhenReadmeIsMissing()
        Dim Here As String = Environment.CurrentDirectory
        Using D As New Driver(), B As New Boxes()
            ' An empty folder as current directory leaves no Readme to open; the directory is
            ' restored before asserting so later tests start where they did.
            Environment.CurrentDirectory = Driver.Photos(8, 8)
            D.Raise(D.Ctl("PictureBox1"), "OnDoubleClick", EventArgs.Empty)
            Environment.CurrentDirectory = Here
            Assert.Equal({"添付のReadme.txtを[写真日付追加]と同じ場所に配置してください"}, B.Texts)
        End Using
    End Sub

    <Fact>
    Public Sub TimeCorrectionRefusesUnreadableDate()
        Using D As New Driver(), B As New Boxes()
            D.Drop(Driver.Photos(400, 300, "a.jpg"))
            D.ClickLabel("Label7")
            ' Without EXIF, the input starts at the first photo's file time.
            Assert.Equal("2021/03/04 05:06:07", D.Ctl("TextBox2").Text)
            D.Ctl("TextBox2").Text = "2021/13/45 99:00"
            D.ClickLabel("Label8")
            Assert.Equal({"時刻を正しく入力して下さい。"}, B.Texts)
            Assert.Equal("2021/03/04 05:06:07", D.Ctl("TextBox2").Text)
        End Using
    End Sub
End Class
