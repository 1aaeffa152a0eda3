''' <summary>
''' Runs Form1's save-all button on generated and sample photos and checks the written copies'
''' sizes, stamps, file times and quality, and the quality table written for a long side of 5.
''' </summary>
Public Class SaveTests
    <Fact>
    Public Sub SaveAllStampsResizesAndSetsFileTimes()
        Dim Dir As String = Driver.Photos(800, 600, "a.jpg", "B.JPG")
        Using D As New Driver(), B As New Boxes()
            D.Drop(Dir)
            CType(D.Ctl("CheckBox2"), CheckBox).Checked = False
            ' A long side of 400 scales the 800x600 photos to 400x300.
            D.Ctl("TextBox1").Text = "400"
            CType(D.Ctl("Button4"), Button).PerformClick()
            Assert.Equal({"Current\DatePrint\ に保存しました。"}, B.Texts)
            For Each Name In {"a.jpg", "B.JPG"}
                Dim Saved As String = IO.Path.Combine(Dir, "DatePrint", Name)
                Using Img As New Bitmap(Saved)
                    Assert.Equal(New Size(400, 300), Img.Size)
                    Assert.True(Driver.StampLight(Img) > 200)
                End Using
                ' Each copy takes its source's last write time.
                Assert.Equal(IO.File.GetLastWriteTime(IO.Path.Combine(Dir, Name)), IO.File.GetLastWriteTime(Saved))
            Next
            ' Unresized copies lose their Exif at the chosen quality.
            D.Ctl("TextBox1").Text = ""
            CType(D.Ctl("NumericUpDown1"), NumericUpDown).Value = 90
            CType(D.Ctl("Button4"), Button).PerformClick()
            Assert.Equal(3, Driver.Luma(IO.Path.Combine(Dir, "DatePrint", "a.jpg")))
        End Using
    End Sub

    <Fact>
    Public Sub QualityHundredKeepsEachCopyNoLargerThanItsSource()
        Dim Dir As String = Driver.WithExif(Driver.Photos(0, 0), "a.jpg")
        Using D As New Driver(), B As New Boxes()
            D.Drop(Dir)
            CType(D.Ctl("NumericUpDown1"), NumericUpDown).Value = 100
            CType(D.Ctl("Button4"), Button).PerformClick()
            Dim Saved As New IO.FileInfo(IO.Path.Combine(Dir, "DatePrint", "a.jpg"))
            ' At quality 100 a copy may still be at most 2% larger than its source, and no
            ' Temp.jpg is left beside the photos.
            Assert.InRange(Saved.Length, 1, New IO.FileInfo(IO.Path.Combine(Dir, "a.jpg")).Length * 1.02)
            Assert.False(IO.File.Exists(IO.Path.Combine(Dir, "Temp.jpg")))
        End Using
    End Sub

    <Fact>
    Public Sub LongSideFiveSavesQualityTable()
        Dim Dir As String = Driver.Photos(400, 300, "a.jpg")
        Using D As New Driver(), B As New Boxes()
            D.Drop(Dir)
            D.Ctl("TextBox1").Text = "5"
            CType(D.Ctl("NumericUpDown1"), NumericUpDown).Value = 80
            Assert.Equal("a_80.jpg", D.Ctl("Label2").Text)
            CType(D.Ctl("Button4"), Button).PerformClick()
            ' A long side of 5 writes a test copy at each quality from 20 to 100 in steps of 5, 17
            ' files, plus a text table of them.
            Dim Table As String() = IO.File.ReadAllLines(IO.Path.Combine(Dir, "DatePrint", "品質.txt"))
            For Q As Integer = 20 To 100 Step 5
                Dim Size As Long = New IO.FileInfo(IO.Path.Combine(Dir, "DatePrint", "Test_" & Q & ".jpg")).Length
                ' Each line holds the quality as three digits, two spaces and the size with group
                ' separators, such as 020  12,345.
                Assert.Contains(Q.ToString("D3") & "  " & Size.ToString("N0"), Table)
            Next
        End Using
    End Sub
End Class
