' Lets the user drop a folder or a .jpg file, then pages through that folder's JPEG photos,
' optionally stamping each one's EXIF shooting date in a chosen color, and writes processed copies
' into a DatePrint subfolder. Panel1_DragDrop and Get_file fill the shared 1-based arrays FName, C
' and NoEx. Get_Picture then loads the photo at index M into myImage, draws the date and sizes the
' preview from the orientation flags WbH and HbW, which Re_Size and LSize reuse afterwards.
' Saving, date shifting and rotation rewrite images through the single TempF file and swap it in
' with File_Exch. Wake and Save gate redraws and preview updates, and Get_Quality needs myImage to
' hold the image about to be saved.
Imports System.IO

Public Class Form1
    ''' <summary>
    ''' FName holds full photo paths from index 1 to N; Fname0 is the dropped path, matched in
    ''' Get_file to choose which photo opens first.
    ''' </summary>
    Dim FName(1000) As String, Fname0 As String
    ''' <summary>
    ''' C(i) is photo i's index into IRO and ComboBox1; NoEx(i) becomes 1 when Get_Date found no
    ''' usable EXIF date for photo i.
    ''' </summary>
    Dim C(1000), NoEx(1000) As Integer
    ''' <summary>
    ''' IRO entries are fixed-width "RRR,GGG,BBB" strings read by position in Get_Picture. N is the
    ''' photo count and M the current photo. Hozon is the output folder, Forg the current bare file
    ''' name and TempF the one scratch file every rewrite goes through.
    ''' </summary>
    Dim IRO(7) As String, N, M As Integer, SCdir, Hozon, Forg, TempF As String
    Public KAI As String = vbCrLf
    Dim myImage As Image
    ''' <summary>
    ''' Save = 1 during batch saving stops Get_Picture from touching the preview; Wake = 1 once a
    ''' photo is shown lets control events redraw.
    ''' </summary>
    Dim Save As Integer = 0, Wake As Integer = 0
    Dim Rect As Rectangle = Screen.PrimaryScreen.Bounds
    ''' <summary>
    ''' Zm scales layout units laid out for a 1024-pixel-high screen, e.g. 0.75 on a 768-high
    ''' screen, times the wheel factor Ak.
    ''' </summary>
    Dim Zm As Double = Rect.Height / 1024, Ak As Single = 1
    ''' <summary>
    ''' Preview box in layout units, scaled by Zm when applied.
    ''' </summary>
    Dim Px As Integer = 10, Py As Integer = 10, Pw As Integer = 480, Ph As Integer = 480
    ''' <summary>
    ''' Exdt is the date of the last photo read; RR counts quarter turns applied to myImage and not
    ''' yet saved.
    ''' </summary>
    Dim ExDate As String, Exdt As Date, RR As Integer
    ''' <summary>
    ''' GPR = 0 makes Time_Chg skip GPS tags. WbH is 1 for a landscape or square photo and HbW is
    ''' its complement, so layout formulas choose a branch by multiplying with them.
    ''' </summary>
    Dim GPR As Integer = 1, WbH, HbW As Integer
    Private Sub Form1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ComboBox1.Items.Add("白") : ComboBox1.Items.Add("金")
        ComboBox1.Items.Add("水") : ComboBox1.Items.Add("赤")
        ComboBox1.Items.Add("緑") : ComboBox1.Items.Add("青")
        ComboBox1.Items.Add("茶") : ComboBox1.Items.Add("無")
        ComboBox1.SelectedIndex = 0
        IRO(0) = "255,255,255" : IRO(1) = "255,215,000" '白 金
        IRO(2) = "000,255,255" : IRO(3) = "255,000,000" '水 赤
        IRO(4) = "000,208,000" : IRO(5) = "000,000,255" '緑 青
        ' Index 7 has red 256, which fails the R < 256 test in Get_Picture, so that choice stamps
        ' no date.
        IRO(6) = "165,042,042" : IRO(7) = "256,000,000" '茶 無
        Location = New Point((Rect.Width - 701 * Zm) / 4, 50 * Zm)
        Zoom(1)
        PictureBox1.Location = New Point(Px * Zm, Py * Zm)
        PictureBox1.Size = New Size(Pw * Zm, Ph * Zm)
        ' Until a photo loads, the preview shows a bitmap with the drop instructions drawn at the
        ' scaled size.
        Dim FileMK As New Bitmap(PictureBox1.Width, PictureBox1.Height) 'Bitmapを新規作成
        Dim gr As Graphics = Graphics.FromImage(FileMK) 'ImageオブジェクトのGraphicsオブジェクトを作成する 
        Dim ft As New Font("MS UI Gothic", 18 * Zm, Button1.Font.Style, GraphicsUnit.Pixel)
        Dim ft2 As New Font("MS UI Gothic", 14 * Zm, Button1.Font.Style, GraphicsUnit.Pixel)
        gr.DrawString("ここに写真の入ったフォルダーをドロップして下さい", ft, Brushes.Blue, 40 * Zm, 200 * Zm) 'MS UI Gothic
        gr.DrawString("ダブルクリックで使用方法が表示されます。", ft2, Brushes.Blue, 150 * Zm, 240 * Zm) 'MS UI Gothic
        gr.DrawString("Photo_Utility.exe Ver.1.00", ft2, Brushes.Blue, 300 * Zm, 450 * Zm) 'MS UI Gothic
        PictureBox1.Image = FileMK
        PictureBox1.SizeMode = PictureBoxSizeMode.StretchImage
        Label1.BackColor = Color.FromArgb(225, 255, 225)
        Label2.BackColor = Label1.BackColor : Label3.BackColor = Label1.BackColor
        Label4.BackColor = Color.FromArgb(225, 225, 255)
        Label5.BackColor = Label4.BackColor : Label6.BackColor = Label4.BackColor
        Button1.BackColor = Color.FromArgb(196, 216, 242)
        Button2.BackColor = Button1.BackColor
        Button3.BackColor = Button1.BackColor
        Button4.BackColor = Color.FromArgb(255, 225, 225)
        ft.Dispose() : ft2.Dispose() : gr.Dispose()
        ToolTip1.SetToolTip(Label9, "左クリック一回で９０°回転" & KAI & "右クリックで元ファイルに保存")
        Label9.BackgroundImageLayout = ImageLayout.Zoom
        Label9.BackgroundImage = My.Resources.回転
        ' The rotate button stays hidden until Get_file finds photos.
        Label9.Visible = False
    End Sub
    ''' <summary>
    ''' Recomputes Zm from the wheel factor and places every control at fixed layout coordinates
    ''' times Zm; font pixel sizes are truncated, e.g. 14 * 1.2 = 16.8 gives 16.
    ''' </summary>
    Private Sub Zoom(ByVal Az As Single)
        Zm = Az * Rect.Height / 1024
        Dim f1 As Integer = Int(14 * Zm), f2 As Integer = Int(13 * Zm)
        Dim ft As New Font("MS UI Gothic", f1, Button1.Font.Style, GraphicsUnit.Pixel)
        Dim ft2 As New Font("MS Gothic", f1, Button1.Font.Style, GraphicsUnit.Pixel)
        Dim ft3 As New Font("MS Gothic", f2, Button1.Font.Style, GraphicsUnit.Pixel)
        ClientSize = New Size(685 * Zm, 520 * Zm)
        Panel1.Location = New Point(175 * Zm, 10 * Zm)
        Panel1.Size = New Size(500 * Zm, 500 * Zm)
        Button1.Location = New Point(25 * Zm, 30 * Zm)
        Button1.Size = New Size(120 * Zm, 28 * Zm)
        Button1.Font = ft
        Button2.Location = New Point(25 * Zm, 73 * Zm)
        Button2.Size = Button1.Size : Button2.Font = ft
        Button3.Location = New Point(25 * Zm, 116 * Zm)
        Button3.Size = Button1.Size : Button3.Font = ft
        Button4.Location = New Point(25 * Zm, 159 * Zm)
        Button4.Size = Button1.Size : Button4.Font = ft
        CheckBox1.Location = New Point(22 * Zm, 205 * Zm)
        CheckBox1.Size = New Size(56 * Zm, 19 * Zm) : CheckBox1.Font = ft2
        CheckBox2.Location = New Point(94 * Zm, 205 * Zm)
        CheckBox2.Size = CheckBox1.Size : CheckBox2.Font = ft2
        CheckBox3.Location = New Point(170 * Zm, 477 * Zm) 'GPS
        CheckBox3.Size = New Size(50 * Zm, 19 * Zm) : CheckBox3.Font = ft2
        Label1.Location = New Point(8 * Zm, 362 * Zm)
        Label1.Size = New Size(159 * Zm, 24 * Zm) : Label1.Font = ft3
        Label2.Location = New Point(8 * Zm, 399 * Zm)
        Label2.Size = Label1.Size : Label2.Font = ft3
        Label3.Location = New Point(8 * Zm, 436 * Zm)
        Label3.Size = Label1.Size : Label3.Font = ft3
        Label4.Location = New Point(10 * Zm, 244 * Zm)
        Label4.Size = New Size(108 * Zm, 24 * Zm) : Label4.Font = ft3
        Label5.Location = New Point(10 * Zm, 282 * Zm)
        Label5.Size = Label4.Size : Label5.Font = ft3
        Label6.Location = New Point(10 * Zm, 320 * Zm)
        Label6.Size = Label4.Size : Label6.Font = ft3
        Label7.Location = New Point(10 * Zm, 473 * Zm)
        Label7.Size = Label4.Size : Label7.Font = ft3
        Label8.Location = New Point(125 * Zm, 473 * Zm)
        Label8.Size = New Size(40 * Zm, 24 * Zm) : Label8.Font = ft3
        Label9.Location = New Point(472 * Zm, 0 * Zm)
        Label9.Size = New Size(28 * Zm, 28 * Zm)
        ComboBox1.Location = New Point(125 * Zm, 246 * Zm)
        ComboBox1.Size = New Size(40 * Zm, 23 * Zm) : ComboBox1.Font = ft
        NumericUpDown1.Location = New Point(125 * Zm, 284 * Zm)
        NumericUpDown1.Size = New Size(40 * Zm, 23 * Zm) : NumericUpDown1.Font = ft3
        TextBox1.Location = New Point(125 * Zm, 322 * Zm)
        TextBox1.Size = New Size(40 * Zm, 23 * Zm) : TextBox1.Font = ft
        TextBox2.Location = New Point(5 * Zm, 475 * Zm)
        TextBox2.Size = New Size(155 * Zm, 24 * Zm) : TextBox2.Font = ft3
        GC.Collect() : GC.WaitForPendingFinalizers()  '不要なメモリー解放
    End Sub
    Private Sub Panel1_DragEnter(ByVal sender As System.Object, _
      ByVal e As System.Windows.Forms.DragEventArgs) Handles Panel1.DragEnter
        ' Only file drops are accepted; anything else shows the no-drop cursor.
        If e.Data.GetDataPresent(DataFormats.FileDrop) Then
            e.Effect = DragDropEffects.Copy
        Else
            e.Effect = DragDropEffects.None
        End If
    End Sub
    Private Sub Panel1_DragDrop(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles Panel1.DragDrop
        Dim IFile As String() = e.Data.GetData(DataFormats.FileDrop, False)
        ' A name with a dot in its last five characters is taken as a file and accepted only with
        ' a jpg ending, so e.g. "a.png" or "a.jpeg" returns here.
        If InStr(Rdol(IFile(0), 5), ".") <> 0 And Rdol(IFile(0), 3) <> "jpg" Then Exit Sub
        SCdir = IFile(0)
        ' A dot in the last four characters marks a dropped file, and SCdir is cut back to its
        ' folder, e.g. ...\P\a.jpg gives ...\P.
        If InStr(Rdol(SCdir, 4), ".") <> 0 Then SCdir = Mid(SCdir, 1, InStrRev(SCdir, Path.DirectorySeparatorChar) - 1)
        Fname0 = IFile(0)
        ' Hozon ends in a separator because file names are appended to it by plain concatenation.
        Hozon = Path.Combine(SCdir, "DatePrint") & Path.DirectorySeparatorChar : TempF = Path.Combine(SCdir, "Temp.jpg")
        Call Get_file(SCdir)
    End Sub
    Private Sub Get_file(ByVal Scdir As String)
        Dim DInfo As New IO.DirectoryInfo(Scdir)
        Dim Fi As IO.FileInfo, Fis As IO.FileInfo() '指定ｶﾚﾝﾄﾌｫﾙﾀﾞ内のファイル情報
        Dim ps As IO.FileAttributes
        ' FName is 1-based and made anew with one spare entry, so FName(1) = "" marks a folder
        ' without photos.
        Fis = Array.FindAll(DInfo.GetFiles(), Function(F) Rdol(F.Name, 4) = ".jpg") : ReDim FName(Fis.Length + 1), C(Fis.Length + 1), NoEx(Fis.Length + 1)
        M = 1 : N = 0
        For Each Fi In Fis
            N = N + 1
            FName(N) = Fi.FullName
            ' When a file was dropped, M selects it; for a folder drop no path matches and M stays
            ' 1.
            If FName(N) = Fname0 Then M = N
            ' Every photo starts with the color currently selected.
            C(N) = ComboBox1.SelectedIndex '初期色
            '属性のビットAND用の値をビットNOT演算子で反転
            IO.File.SetAttributes(FName(N), ps And (Not IO.FileAttributes.ReadOnly))
            IO.File.SetAttributes(FName(N), ps Or FileAttributes.Archive)
        Next
        If FName(1) = "" Then
            MessageBox.Show("画像フォルダーをドロップして下さい。")
            Label9.Visible = False : PictureBox1.Image = Nothing : Wake = 0 : Exit Sub
        End If
        Label9.Visible = True
        If Rdol(FName(1), 4) = ".jpg" Then Call Get_Picture(FName(M), IRO(C(M)), 0)
    End Sub
    ''' <summary>
    ''' Rt = 0 loads the file, shows it and disposes myImage; Rt = 1 loads it and keeps myImage for
    ''' the caller to save or rotate; Rt = 2 reuses the image already in myImage, e.g. after a
    ''' quarter turn.
    ''' </summary>
    Private Sub Get_Picture(ByVal Fnm As String, ByVal IRO As String, Optional ByVal Rt As Integer = 0)
        If Rt <> 2 Then myImage = Bitmap.FromFile(Fnm)
        ' The color string is read by position, characters 1-3, 5-7 and 9-11, so "255,215,000"
        ' gives 255, 215 and 0.
        Dim R As Integer = Val(Mid(IRO, 1, 3)), G As Integer = Val(Mid(IRO, 5, 3))
        Dim B As Integer = Val(Mid(IRO, 9, 3)), W As Integer, H As Integer
        W = myImage.Width : H = myImage.Height
        ' With the extra 1 in the numerator, 4000x3000 gives Int(104001/103000) = 1, 3000x4000
        ' gives Int(103001/104000) = 0, and a square image gives 1.
        WbH = Int((W + 100001) / (H + 100000)) : HbW = 1 - WbH
        Dim Gra As Graphics = Graphics.FromImage(myImage)
        ' Font height grows with the image, e.g. 4000 + 3000 gives 58 * 7000 / 4536 ≈ 89.5, stored
        ' as 90 pixels.
        Dim S As Integer = 58 * (W + H) / 4536
        Dim ft As New Font("MS Gothic", S, FontStyle.Bold, GraphicsUnit.Pixel)
        ' Get_Date refreshes Label1 with make and model and flags NoEx(M), so callers must set M
        ' to the photo being processed first.
        Exdt = Get_Date(Fnm, Label1.Text, NoEx(M))
        Dim ExDate As String = Format(Exdt, "yy/MM/dd HH:mm:ss")
        If CheckBox1.Checked And R < 256 Then 'A Bを即値で設定
            Dim sb As New SolidBrush(Color.FromArgb(255, R, G, B))
            ' The stamp starts at 75% of the width and 90% of the height on landscape images, and
            ' at 66% and 94% on portrait ones.
            Gra.DrawString(ExDate, ft, sb, (0.75 - 0.09 * HbW) * W, (0.9 + 0.04 * HbW) * H)
        End If
        If Save = 0 Then
            ' The preview keeps the photo's shape inside a 480-unit square: 4000x3000 gives Pw =
            ' 480, Ph = 360, Px = 10 and Py = 70.
            Pw = 480 - 480 * (1 - W / H) * HbW
            Ph = 480 - 480 * (1 - H / W) * WbH
            Px = 10 + (480 - Pw) / 2 * HbW
            Py = 10 + (480 - Ph) / 2 * WbH
            PictureBox1.Image = Nothing
            PictureBox1.Location = New Point(Px * Zm, Py * Zm)
            PictureBox1.Size = New Size(Pw * Zm, Ph * Zm)
            ' The preview gets a copy at most 1024 pixels on its long side, so myImage itself
            ' keeps full size.
            Dim bmp As Image = New Bitmap(myImage), S2 As Integer = Math.Max(W, H)
            If S2 > 1024 Then S2 = 1024
            PictureBox1.Image = Re_Size(bmp, S2)
        End If
        Gra.Dispose()
        ' Disposing myImage drops any pending quarter turns, so the next turn reloads the file.
        If Rt = 0 Then myImage.Dispose() : RR = 0
        ' Forg is also the output name used under Hozon.
        Forg = Mid(Fnm, InStrRev(Fnm, Path.DirectorySeparatorChar) + 1)
        Label2.Text = Forg
        Label3.Text = "サイズ" & Str(W) & " x" & Str(H)
        GC.Collect() : GC.WaitForPendingFinalizers()  '不要なメモリー解放
        Wake = 1
    End Sub
    ''' <summary>
    ''' Crops the preview image around its centre to the width-to-height ratio s and shrinks the
    ''' preview box on its short axis by the same ratio; the photo file is untouched. E.g. a
    ''' 1024x768 preview becomes 1024x718 cut from y = 25, shown in a box 480 by 336 units at Py =
    ''' 82.
    ''' </summary>
    Private Sub LSize(ByVal imga As Image)
        If IsNothing(imga) Then Exit Sub
        Dim wd As Image = New Bitmap(imga)
        Dim s As Double = 0.7007874015748031
        Dim w As Integer = wd.Width, h As Integer = wd.Height, Lw As Integer = w, Lh As Integer = h
        Pw = 480 - 480 * (1 - s) * HbW
        Ph = 480 - 480 * (1 - s) * WbH
        Px = 10 + (480 - Pw) / 2 * HbW
        Py = 10 + (480 - Ph) / 2 * WbH
        ' The four tests first trim the longer side so the crop fits inside the image, then derive
        ' the other side from s.
        If Lw * s >= Lh Then Lw = Lh / s
        If Lw <= Lh * s Then Lh = Lw / s
        If Lw >= Lh Then Lh = Lw * s
        If Lw < Lh Then Lw = Lh * s
        Dim Bmp As New Bitmap(wd)
        Dim Rect As New Rectangle((w - Lw) / 2, (h - Lh) / 2, Lw, Lh)
        Dim imgCln As Image = Bmp.Clone(Rect, Bmp.PixelFormat)
        PictureBox1.Image = Nothing
        PictureBox1.Location = New Point(Px * Zm, Py * Zm)
        PictureBox1.Size = New Size(Pw * Zm, Ph * Zm)
        PictureBox1.Image = New Bitmap(imgCln)
        ' The image passed in, the previous preview, is disposed here.
        wd.Dispose() : imga.Dispose() : imgCln.Dispose() : Bmp.Dispose()
        GC.Collect() : GC.WaitForPendingFinalizers()  '不要なメモリー解放
    End Sub
    ''' <summary>
    ''' Reads DateTimeOriginal (tag 36867) as "yyyy:MM:dd HH:mm:ss" and also stores it in Exdt and
    ''' the ExDate field. Make (271) and Model (272) are read only when the incoming Mk is not
    ''' empty, and Mk returns them joined by a space.
    ''' </summary>
    Private Function Get_Date(ByVal Fnm As String, Optional ByRef Mk As String = "", Optional ByRef P As Integer = 0) As Date
        Dim Mk1 As String = "", Mk2 As String = "", Dt0 As Date
        Dim bmp As New Bitmap(Fnm)
        For Each Pi As Imaging.PropertyItem In bmp.PropertyItems
            If Mk <> "" Then
                If Pi.Id = 271 And Pi.Type = 2 Then
                    Dim Memo As String = System.Text.Encoding.ASCII.GetString(Pi.Value)
                    Mk1 = Memo.Trim(Chr(0))
                    ' Only the first word of the make is kept, and it is dropped when the model
                    ' contains it: make "ABC Co" with model "ABC X1" gives " ABC X1".
                    If InStr(Mk1, " ") <> 0 Then Mk1 = Mid(Mk1, 1, InStr(Mk1, " ") - 1)
                End If
                If Pi.Id = 272 And Pi.Type = 2 Then
                    Dim Memo As String = System.Text.Encoding.ASCII.GetString(Pi.Value)
                    Mk2 = Memo.Trim(Chr(0))
                    If InStr(Mk2, Mk1) <> 0 Then Mk1 = ""
                End If
            End If
            If Pi.Id = 36867 And Pi.Type = 2 Then
                ExDate = System.Text.Encoding.ASCII.GetString(Pi.Value)
                ExDate = ExDate.Trim(Chr(0))
                ' A date text shorter than 17 characters is not parsed, leaving Dt0 unset for the
                ' fallback below.
                If Len(ExDate) < 17 Then Exit For
                DateTime.TryParseExact(ExDate, "yyyy:MM:dd HH:mm:ss", Nothing, Globalization.DateTimeStyles.None, Dt0)
                Exit For
            End If
        Next
        bmp.Dispose()
        Mk = Mk1 & " " & Mk2
        If Mk = " " Then Mk = "情報が有りません"
        ' An unset Date formats as 010101_000000, so this catches a missing, too short or unreadable
        ' date tag and falls back to the file's last write time.
        If Format(Dt0, "yyMMdd_HHmmss") = "010101_000000" Then
            Dt0 = System.IO.File.GetLastWriteTime(Fnm)
            ExDate = Format(Dt0, "yyyy:MM:dd HH:mm:ss")
            ' P is only ever set to 1 here, so NoEx entries stay 1 until Get_file rebuilds the
            ' arrays.
            P = 1
        End If
        Exdt = Dt0
        Return Dt0
    End Function
    ''' <summary>
    ''' Moves to the next photo, wrapping from N to 1, and shows its date in TextBox2; Button2 does
    ''' the same backwards.
    ''' </summary>
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        If N = 0 Then Exit Sub
        M = M + 1 : If M > N Then M = 1
        PictureBox1.Image = Nothing
        ' The combo box follows the color stored for this photo.
        ComboBox1.Text = ComboBox1.GetItemText(ComboBox1.Items.Item(C(M)))
        Call Get_Picture(FName(M), IRO(C(M)))
        TextBox2.Text = Format(Exdt, "yyyy/MM/dd HH:mm:ss") : RR = 0
    End Sub

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        If N = 0 Then Exit Sub
        M = M - 1 : If M < 1 Then M = N
        PictureBox1.Image = Nothing
        ComboBox1.Text = ComboBox1.GetItemText(ComboBox1.Items.Item(C(M)))
        Call Get_Picture(FName(M), IRO(C(M)))
        TextBox2.Text = Format(Exdt, "yyyy/MM/dd HH:mm:ss") : RR = 0
    End Sub
    Private Sub Button3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button3.Click
        If N = 0 Then Exit Sub
        Call LSize(PictureBox1.Image)
    End Sub
    Private Sub Button4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button4.Click
        ' myImage is disposed after display but not cleared, so this only tests that some photo
        ' has been loaded since start.
        If IsNothing(myImage) Then Exit Sub
        If FName(1) = "" Then Exit Sub
        If Directory.Exists(Hozon) Then
        Else
            Directory.CreateDirectory(Hozon)
        End If
        Dim MK As Integer = M, Q, S, i As Integer
        ' S from TextBox1 and Q from NumericUpDown1 choose the mode: Q = 100 picks each file's
        ' quality with Get_Quality, S = 5 with another Q writes test copies of the current photo,
        ' and otherwise every photo is saved at Q. S from 32 to 3264 sets the long side in pixels.
        Q = NumericUpDown1.Value : S = Val(TextBox1.Text)
        ' Save = 1 keeps Get_Picture from redrawing the preview while M walks the list.
        TextBox2.Visible = True : Save = 1
        ' Quality 100 means matching each source's size through Get_Quality, not encoding at 100.
        If Q = 100 Then
            For i = 1 To N
                ' M must be i so Get_Date records NoEx and Exdt for this photo; Rt = 1 keeps the
                ' stamped image in myImage.
                M = i : Call Get_Picture(FName(i), IRO(C(i)), 1)
                If 31 < S And S < 3265 Then myImage = Re_Size(myImage, S)
                ' Get_Quality encodes myImage, so it runs after any resize, on the image actually
                ' saved.
                Dim QL As Integer = Get_Quality(FName(i))
                Call Image_Save(myImage, Hozon & Forg, QL) : myImage.Dispose()
                ' A zero offset writes the photo's date into the date tags, for sources that had no
                ' EXIF date; Time_Chg reads it from the file time set just before.
                If NoEx(i) = 1 And CheckBox2.Checked = True Then Call Date_Set(Hozon & Forg, Exdt) : Call Time_Chg(Hozon & Forg, Exdt - Exdt)
                If S <> 0 And CheckBox2.Checked = True Then Call Set_Exif(FName(i), Hozon & Forg, QL)
                If S = 0 And CheckBox2.Checked = False Then Call Del_Exif(Hozon & Forg, QL)
                ' Each copy's file times end at its photo's date.
                Call Date_Set(Hozon & Forg, Exdt)
                TextBox2.Text = "変更保存 " & Str(i) & " /" & Str(N)
                Application.DoEvents()
            Next
        End If
        If S = 5 And Q <> 100 Then
            Dim ST As String = "Org  " & Get_FSize(FName(M)).ToString("N0") & KAI & KAI, Fs As String
            Call Get_Picture(FName(M), IRO(C(M)), 1)
            ' Qualities run 20, 25, up to 100, one Test file each, and the text file lists each
            ' size beside the original's.
            For i = 1 To 17
                Dim MSz As Integer = (i + 3) * 5
                Fs = "Test_" & Mid(Str(MSz), 2) & ".jpg"
                Call Image_Save(myImage, Hozon & Fs, MSz)
                Application.DoEvents()
                ST = ST & MSz.ToString("D3") & "  " & Get_FSize(Hozon & Fs).ToString("N0") & KAI
                TextBox2.Text = "変更保存 " & Str(i) & " /" & Str(17)
            Next
            Using sw As New System.IO.StreamWriter(Hozon & "品質.txt")
                sw.WriteLine(ST)
            End Using
            myImage.Dispose()
        End If
        If Q <> 100 And S <> 5 Then
            ' Sizes outside 32 to 3264 mean no resizing.
            If S < 32 Or S > 3264 Then S = 0
            For i = 1 To N
                M = i : Call Get_Picture(FName(i), IRO(C(i)), 1)
                If S <> 0 Then myImage = Re_Size(myImage, S)
                Call Image_Save(myImage, Hozon & Forg, NumericUpDown1.Value) : myImage.Dispose()
                If NoEx(i) = 1 And CheckBox2.Checked = True Then Call Date_Set(Hozon & Forg, Exdt) : Call Time_Chg(Hozon & Forg, Exdt - Exdt)
                If S <> 0 And CheckBox2.Checked = True Then Call Set_Exif(FName(i), Hozon & Forg, NumericUpDown1.Value)
                If S = 0 And CheckBox2.Checked = False Then Call Del_Exif(Hozon & Forg, NumericUpDown1.Value)
                Call Date_Set(Hozon & Forg, Exdt)
                TextBox2.Text = "変更保存 " & Str(i) & " /" & Str(N)
                Application.DoEvents()
            Next
        End If
        MessageBox.Show("Current\DatePrint\ に保存しました。")
        ' Returns to the photo the user was on and redraws its preview.
        TextBox2.Visible = False : Save = 0 : M = MK : Call Get_Picture(FName(M), IRO(C(M)), 0)
    End Sub
    Private Sub CheckBox1_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles CheckBox1.CheckedChanged
        ' Wake stays 0 until the first photo is shown, and again after a folder without photos, so
        ' events raised while the form loads redraw nothing.
        If Wake = 1 Then Call Get_Picture(FName(M), IRO(C(M)), 0)
    End Sub
    Private Sub TextBox1_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TextBox1.TextChanged
        Call LBL_Chg()
    End Sub
    Private Sub NumericUpDown1_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles NumericUpDown1.ValueChanged
        If Wake = 1 Then Call LBL_Chg()
    End Sub
    Private Sub LBL_Chg()
        If IsNothing(myImage) Then Exit Sub
        Dim S As Integer = Val(TextBox1.Text)
        Dim FO As String = Forg
        ' In mode 5 Label2 previews a name with the quality appended, e.g. a.jpg at 80 shows
        ' a_80.jpg; Mid(Str(x), 2) drops the space Str puts before positive numbers.
        If S = 5 Then FO = Mid(Forg, 1, InStr(Forg, ".") - 1) & "_" & Mid(Str(NumericUpDown1.Value), 2) & ".jpg"
        Label2.Text = FO
        If S <> 5 Then Label2.Text = Forg
    End Sub
    Private Sub ComboBox1_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ComboBox1.SelectedIndexChanged
        If Wake = 1 Then
            On Error GoTo hell0
            ' The new color applies to the current photo only; any error skips the redraw.
            C(M) = ComboBox1.SelectedIndex
            Call Get_Picture(FName(M), IRO(C(M)), 0)
hell0:
        End If
        Me.ActiveControl = Nothing
    End Sub
    Private Sub form1_MouseWheel(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MyBase.MouseWheel
        ' Each wheel event moves Ak by 0.1 within 1 to 1.8, whatever the delta size.
        If e.Delta > 0 Then Ak += 0.1
        If e.Delta < 0 Then Ak -= 0.1
        If Ak < 1 Then Ak = 1
        If Ak > 1.8 Then Ak = 1.8
        Zoom(Ak)
        PictureBox1.Location = New Point(Px * Zm, Py * Zm)
        PictureBox1.Size = New Size(Pw * Zm, Ph * Zm)
    End Sub
    ''' <summary>
    ''' Returns a new bitmap whose long side is S and disposes Img. Orientation comes from the WbH
    ''' and HbW of the last Get_Picture, e.g. 4000x3000 with S = 1024 gives 1024x768; S below 65
    ''' gives an S by S square.
    ''' </summary>
    Private Function Re_Size(ByVal Img As Image, ByVal S As Integer) As Image
        Dim w As Integer = Img.Width, h As Integer = Img.Height
        Dim Rect As Rectangle
        Rect.Width = S - S * (1 - w / h) * HbW
        Rect.Height = S - S * (1 - h / w) * WbH
        If S < 65 Then Rect.Width = S : Rect.Height = S
        Dim Bmp As New Bitmap(Rect.Width, Rect.Height)
        Dim gr As Graphics = Graphics.FromImage(Bmp)
        gr.DrawImage(Img, Rect)
        Img.Dispose()
        Return Bmp
    End Function

    ''' <summary>
    ''' Encodes Img with the platform JPEG encoder at quality Q, writing to File.
    ''' </summary>
    Private Sub Image_Save(ByVal Img As System.Drawing.Image, ByVal File As String, ByVal Q As Long)
        Dim jpgCodec As System.Drawing.Imaging.ImageCodecInfo = Nothing
        For Each codec As System.Drawing.Imaging.ImageCodecInfo In
        System.Drawing.Imaging.ImageCodecInfo.GetImageEncoders()
            If codec.FormatID = System.Drawing.Imaging.ImageFormat.Jpeg.Guid Then
                jpgCodec = codec
                Exit For
            End If
        Next
        Dim qualityEncoder As System.Drawing.Imaging.Encoder = System.Drawing.Imaging.Encoder.Quality
        Dim encoderParameter As New System.Drawing.Imaging.EncoderParameter(qualityEncoder, Q) '品質指定　0は品質最低、100は最高
        Dim encoderParameters As New System.Drawing.Imaging.EncoderParameters(1)
        encoderParameters.Param(0) = encoderParameter
        Img.Save(File, jpgCodec, encoderParameters)
    End Sub
    ''' <summary>
    ''' Copies every property item of the original File1 onto the saved File2, then adds GPS date
    ''' and time from the original's DateTimeOriginal or, lacking it, its last write time. File2 is
    ''' held open by bmpItg, so the result goes to TempF and replaces File2 only after both bitmaps
    ''' are disposed.
    ''' </summary>
    Private Sub Set_Exif(ByVal File1 As String, ByVal File2 As String, ByVal Q As Long)
        Dim bmpOK As New Bitmap(File1)
        Dim bmpItg As New Bitmap(File2)
        Dim Nd As Date
        For Each Pitem As Imaging.PropertyItem In bmpOK.PropertyItems
            bmpItg.SetPropertyItem(Pitem)
            If Pitem.Id = 36867 And Pitem.Type = 2 Then
                Dim Memo As String = System.Text.Encoding.ASCII.GetString(Pitem.Value)
                Memo = Memo.Trim(Chr(0))
                DateTime.TryParseExact(Memo, "yyyy:MM:dd HH:mm:ss", Nothing, Globalization.DateTimeStyles.None, Nd)
            End If
        Next
        If Format(Nd, "yyMMdd_HHmmss") = "010101_000000" Then Nd = System.IO.File.GetLastWriteTime(File1)
        ' A failure while writing the GPS tags skips them and still saves the copied items.
        On Error GoTo hell
        Set_GPS(Nd, bmpItg, 1)
hell:
        Call Image_Save(bmpItg, TempF, Q)
        bmpOK.Dispose() : bmpItg.Dispose()
        Call File_Exch(File2, TempF)
    End Sub

    ''' <summary>
    ''' Shows or hides the date box and the GPS option that Label8 uses.
    ''' </summary>
    Private Sub Label7_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Label7.Click
        If IsNothing(myImage) Then Exit Sub
        If FName(1) = "" Then Exit Sub
        If TextBox2.Visible Then
            TextBox2.Visible = False : CheckBox3.Visible = False
        Else
            TextBox2.Visible = True
            TextBox2.Text = Format(Exdt, "yyyy/MM/dd HH:mm:ss")
            CheckBox3.Visible = True
        End If
    End Sub
    ''' <summary>
    ''' Shifts the date of every photo in the folder by the difference between the typed date and
    ''' the current photo's date, then offers to copy all photos under date-based names.
    ''' </summary>
    Private Sub Label8_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Label8.Click
        If IsNothing(myImage) Then Exit Sub
        If Not TextBox2.Visible Then Exit Sub
        On Error GoTo hell
        ' Text that is not a date raises an error and lands at hell, which restores the box.
        Dim dt As Date = TextBox2.Text, FH As String = ""
        ' Custom TimeSpan formats print no sign, so a minus is prefixed when the new date is
        ' earlier.
        If Exdt > dt Then FH = "-"
        Dim ts As TimeSpan = dt - Exdt, i As Integer
        ' Unchecked GPS stops Time_Chg from writing GPS tags; GPR goes back to 1 on both exit
        ' paths.
        If CheckBox3.Checked = False Then GPR = 0
        Dim Msg As Integer = MBox_YN(FH & Jisa(ts) & " 加算します。よろしいですか？", "時刻調整")
        If Msg = 1 Then
            For i = 1 To N
                TextBox2.Text = "時刻調整中 " & Str(i) & " /" & Str(N)
                Application.DoEvents() : Call Time_Chg(FName(i), ts)
            Next
            Call Get_Picture(FName(M), IRO(C(M)), 0)
            MessageBox.Show("Exifの時刻を変更しました。")
        End If
        GPR = 1
        Msg = MBox_YN("続いて、ファイル名を時刻に変換しますか？", "名前変更保存")
        If Msg = 1 Then Call Chg_Name() : MessageBox.Show("ファイル名を時刻に変換しました。")
        TextBox2.Visible = False : CheckBox3.Visible = False
        Exit Sub
hell:
        GPR = 1 : MessageBox.Show("時刻を正しく入力して下さい。")
        TextBox2.Text = Format(Exdt, "yyyy/MM/dd HH:mm:ss")
    End Sub
    Private Sub PictureBox1_doubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles PictureBox1.DoubleClick
        ' The readme opens only while no photo has been loaded.
        If IsNothing(myImage) = True Then
        Else
            Exit Sub
        End If
        Dim Path As String = System.IO.Path.Combine(System.Environment.CurrentDirectory, "Readme.txt")
        If System.IO.File.Exists(Path) = True Then
            System.Diagnostics.Process.Start(Path)
        Else
            MessageBox.Show("添付のReadme.txtを[写真日付追加]と同じ場所に配置してください")
        End If
    End Sub
    ''' <summary>
    ''' Re-encodes File2 from a new bitmap copy through TempF at quality Q and swaps it in.
    ''' </summary>
    Private Sub Del_Exif(ByVal File2 As String, ByVal Q As Long)
        Dim imga As Image = Image.FromFile(File2), bmpItg As New Bitmap(imga)
        Call Image_Save(bmpItg, TempF, Q)
        imga.Dispose() : bmpItg.Dispose()
        Call File_Exch(File2, TempF)
    End Sub
    ''' <summary>
    ''' Adds Ofst to the photo's DateTimeOriginal, or to its last write time when the tag is
    ''' missing, writes the result to DateTime (306), DateTimeOriginal (36867) and DateTimeDigitized
    ''' (36868), plus GPS stamps when GPR is 1, then sets the file times to it.
    ''' </summary>
    Private Sub Time_Chg(ByVal Fnm As String, ByVal Ofst As TimeSpan)
        Dim Dt0 As Date, Dt1 As Date, DtS As String
        Dim bmp As New Bitmap(Fnm)
        For Each Pitem As Imaging.PropertyItem In bmp.PropertyItems
            If Pitem.Id = 36867 And Pitem.Type = 2 Then
                Dim Memo As String = System.Text.Encoding.ASCII.GetString(Pitem.Value)
                Memo = Memo.Trim(Chr(0))
                DateTime.TryParseExact(Memo, "yyyy:MM:dd HH:mm:ss", Nothing, Globalization.DateTimeStyles.None, Dt0)
                Exit For
            End If
        Next
        If Format(Dt0, "yyMMdd_HHmmss") = "010101_000000" Then Dt0 = System.IO.File.GetLastWriteTime(Fnm)
        Dt1 = Dt0 + Ofst : DtS = Format(Dt1, "yyyy:MM:dd HH:mm:ss")
        ' PropertyItem has no public constructor, so the file's first item serves as a template;
        ' the file needs at least one property item.
        Dim Pi As Imaging.PropertyItem = bmp.PropertyItems(0)
        ' ASCII tags end with a null byte, so the 19-character date gives Len = 20.
        Pi.Type = 2 : Pi.Value = System.Text.Encoding.ASCII.GetBytes(DtS & vbNullChar)
        Pi.Len = Pi.Value.Length : Pi.Id = 306 : bmp.SetPropertyItem(Pi) '日付時刻
        Pi.Id = 36867 : bmp.SetPropertyItem(Pi) '原画像の作成日時
        Pi.Id = 36868 : bmp.SetPropertyItem(Pi) 'デジタル化日時
        Set_GPS(Dt1, bmp, GPR)
        ' GDI+ keeps the source locked while bmp is open, so the result goes to TempF and
        ' File_Exch swaps it in after Dispose. It is saved at a quality no larger than the file.
        myImage = bmp : Call Image_Save(bmp, TempF, Get_Quality(Fnm)) : bmp.Dispose()
        If File_Exch(Fnm, TempF) = 1 Then Exit Sub
        Call Date_Set(Fnm, Dt1)
    End Sub
    ''' <summary>
    ''' Copies every photo into a DateName folder as yyMMdd_HHmmss.jpg from its date and sets the
    ''' copy's file times to that date. A name already used in this run moves the date one second
    ''' later and tries again, so three photos from the same second get names one second apart.
    ''' </summary>
    Private Sub Chg_Name()
        Dim S As Integer, Stm As String = "", FH As String = Path.Combine(SCdir, "DateName") & Path.DirectorySeparatorChar
        If Directory.Exists(FH) Then
        Else
            Directory.CreateDirectory(FH)
        End If
        ' Get_Date sets Exdt, so the shown photo's date is kept and set back after the loop.
        Dim Ex0 As Date = Exdt
        For S = 1 To N
            Dim Dt As Date, S4 As String
            Dt = Get_Date(FName(S))
            If Format(Dt, "yyMMdd_HHmmss") = "010101_000000" Then Dt = System.IO.File.GetLastWriteTime(FName(S))
TryName:    S4 = Format(Dt, "yyMMdd_HHmmss")
            If InStr(Stm, S4) <> 0 Then Dt = Dt.AddSeconds(1) : GoTo TryName
            Stm = Stm & S4 : S4 = S4 & ".jpg" : Label2.Text = S4
            TextBox2.Text = "名前変更 " & Str(S) & " /" & Str(N)
            System.IO.File.Copy(FName(S), FH & S4, True)
            Application.DoEvents() : Call Date_Set(FH & S4, Dt)
        Next
        Exdt = Ex0
    End Sub
    ''' <summary>
    ''' Writes GPSDateStamp (29, ASCII) and GPSTimeStamp (7, three rationals) from Edt moved back 9
    ''' hours, reusing the first property item as a template; GP = 0 writes nothing.
    ''' </summary>
    Private Sub Set_GPS(ByVal Edt As Date, ByVal bmp As Bitmap, Optional ByVal GP As Integer = 0)
        If GP = 0 Then Exit Sub
        Dim pi As Imaging.PropertyItem = bmp.PropertyItems(0)
        Edt = Edt.AddHours(-9) : Dim DS As String = Format(Edt, "yyyy:MM:dd")
        pi.Id = 29 : pi.Type = 2 : pi.Value = System.Text.Encoding.ASCII.GetBytes(DS & vbNullChar)
        pi.Len = pi.Value.Length : bmp.SetPropertyItem(pi)
        pi.Id = 7 : pi.Type = 5 : pi.Value = Rational(Edt)
        pi.Len = pi.Value.Length : bmp.SetPropertyItem(pi)
    End Sub
    ''' <summary>
    ''' Packs hour, minute and second as numerator and denominator pairs with denominator 1, e.g.
    ''' 14:05:30 gives 14/1, 5/1 and 30/1; each numerator takes the first four bytes of a Long, its
    ''' low bytes on a little-endian machine.
    ''' </summary>
    Private Function Rational(ByVal GPSdt As Date) As Byte()
        Dim RZ(24) As Byte, RD(4) As Byte, RM(4) As Byte
        Dim h As Long = Val(Format(GPSdt, "HH"))
        Dim s As Long = Val(Format(GPSdt, "ss"))
        Dim m As Long = Val(Format(GPSdt, "mm"))
        RM = BitConverter.GetBytes(1)
        RD = BitConverter.GetBytes(h)
        Array.Copy(RD, 0, RZ, 0, 4) : Array.Copy(RM, 0, RZ, 4, 4)
        RD = BitConverter.GetBytes(m)
        Array.Copy(RD, 0, RZ, 8, 4) : Array.Copy(RM, 0, RZ, 12, 4)
        RD = BitConverter.GetBytes(s)
        Array.Copy(RD, 0, RZ, 16, 4) : Array.Copy(RM, 0, RZ, 20, 4)
        Return RZ
    End Function
    ''' <summary>
    ''' Estimates the JPEG quality that reproduces the file's size for the image in myImage. G
    ''' compares the source size with myImage encoded at 75 and picks a start from the table, e.g. G
    ''' = 1.1 gives 80; the search then starts 5 higher and lowers quality by 1 until the output is
    ''' no larger than the source times H, stopping at 40.
    ''' </summary>
    Private Function Get_Quality(ByVal Fil As String) As Integer
        Dim FSS As Integer = Get_FSize(Fil), FS As Integer
        Image_Save(myImage, TempF, 75) : FS = Get_FSize(TempF)
        Dim G As Double = FSS / FS, Fz As Integer
        Fz = 40 : If G > 0.621 Then Fz = 45
        ' In a one-line If every statement after Then is conditional, so each nested test is
        ' reached only when the one before it passed.
        If G > 0.784 Then Fz = 50 : If G > 0.888 Then Fz = 55
        If G > 0.916 Then Fz = 60 : If G > 0.949 Then Fz = 65
        If G > 0.979 Then Fz = 70 : If G > 1.001 Then Fz = 75
        If G > 1.045 Then Fz = 80 : If G > 1.291 Then Fz = 85
        If G > 1.432 Then Fz = 90 : If G > 1.874 Then Fz = 94
        ' H allows a little more growth at high quality: a start of 80 gives 1 + 0.55^5 / 10 ≈
        ' 1.005, a start of 45 about 1.00003.
        Dim H As Double = 1 + ((Fz - 25) / 100) ^ 5 / 10 : Fz = Fz + 5
TryQuality: Image_Save(myImage, TempF, Fz) : FS = Get_FSize(TempF)
        If FS > FSS * H Then
            Fz = Fz - 1 : If Fz > 40 Then GoTo TryQuality
        End If
        ' With one argument File_Exch only deletes TempF.
        Call File_Exch(TempF) : Return Fz
    End Function
    Private Function Get_FSize(ByVal Fnm As String) As Long
        Return New System.IO.FileInfo(Fnm).Length
    End Function
    ''' <summary>
    ''' Left click turns the picture 90° in memory without a date stamp; right click saves the
    ''' turned image over the original, or just reloads it when the turns make whole circles.
    ''' </summary>
    Private Sub Label9_Click(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Label9.Click
        Select Case e.Button
            Case Windows.Forms.MouseButtons.Left
                ' Only the first turn loads the file; later turns rotate the image already kept in
                ' myImage.
                If RR = 0 Then Call Get_Picture(FName(M), IRO(7), 1)
                myImage.RotateFlip(RotateFlipType.Rotate90FlipNone) : RR += 1
                Call Get_Picture(FName(M), IRO(7), 2)
            Case Windows.Forms.MouseButtons.Right
                ' RR of 0, 4, 8 and so on means no net rotation, so the photo is shown again
                ' unchanged.
                If Int(RR / 4) = RR / 4 Then RR = 0 : Call Get_Picture(FName(M), IRO(C(M))) : Exit Sub
                Dim Msg As Integer = MBox_YN("元ファイルを書き換えますか？", "回転画像保存")
                If Msg = 1 Then
                    ' Get_Quality runs before saving because it encodes myImage, which is disposed
                    ' right after.
                    Dim QL As Integer = Get_Quality(FName(M)) : Call Image_Save(myImage, TempF, QL) : myImage.Dispose()
                    If File_Exch(FName(M), TempF) = 1 Then Exit Sub
                    ' Thumbnail rebuilds the embedded preview and orientation from the saved
                    ' pixels, and the file times go back to the photo's date.
                    RR = 0 : Call Thumbnail(FName(M), QL) : Call Date_Set(FName(M), Exdt)
                    Call Get_Picture(FName(M), IRO(C(M))) : MessageBox.Show("回転画像を保存しました。")
                End If
        End Select
    End Sub
    Private Sub Date_Set(ByVal File As String, ByVal dt As Date)
        System.IO.File.SetCreationTime(File, dt) : System.IO.File.SetLastWriteTime(File, dt)
        System.IO.File.SetLastAccessTime(File, dt)
    End Sub
    Private Function MBox_YN(ByVal M As String, ByVal C As String) As Integer
        Dim r As Integer = 0
        Dim result As DialogResult = MessageBox.Show(M, C, MessageBoxButtons.YesNo)
        If result = Windows.Forms.DialogResult.Yes Then r = 1
        Return r
    End Function
    ''' <summary>
    ''' Replaces the embedded thumbnail (20507) with a 160-px copy, or 320 px at quality 30 when the
    ''' chosen quality is 50 or less, and sets Orientation (274) and ThumbnailOrientation (20521) to
    ''' 1 because the pixels are already turned. The file is saved again at the quality Qs given.
    ''' </summary>
    Private Sub Thumbnail(ByVal File As String, Optional ByVal Qs As Integer = 75)
        Dim Img As Image = Image.FromFile(File), S As Integer = 160, Q As Integer = Qs
        ' The thumbnail quality is 9 below the photo's but not under 75: 90 gives 81, 80 gives 75.
        Qs = Qs - 9 : If Qs < 75 Then Qs = 75
        If NumericUpDown1.Value <= 50 Then Qs = 30
        If NumericUpDown1.Value <= 50 Then S = 320
        ' Thum.jpg is written in the current directory and deleted at the end.
        Call Image_Save(Re_Size(Img, S), "Thum.jpg", Qs) : Img.Dispose()
        Dim bmp As New Bitmap(File), PI As Imaging.PropertyItem = bmp.PropertyItems(0)
        Img = Image.FromFile("Thum.jpg")
        PI.Id = 20507 : PI.Type = 1 : PI.Value = ImageToByteArray(Img)
        PI.Len = PI.Value.Length : bmp.SetPropertyItem(PI)
        PI.Id = 274 : PI.Type = 3 : Dim a As Int16 = 1 : PI.Value = BitConverter.GetBytes(a)
        PI.Len = PI.Value.Length : bmp.SetPropertyItem(PI)
        PI.Id = 20521 : bmp.SetPropertyItem(PI)
        Img.Dispose()
        Call Image_Save(bmp, TempF, Q) : bmp.Dispose()
        Call File_Exch("Thum.jpg") : Call File_Exch(File, TempF)
    End Sub
    ''' <summary>
    ''' Returns the image's encoded bytes through ImageConverter, here the JPEG data read from
    ''' Thum.jpg.
    ''' </summary>
    Public Shared Function ImageToByteArray(ByVal img As Image) As Byte()
        Dim conv As New ImageConverter()
        Return DirectCast(conv.ConvertTo(img, GetType(Byte())), Byte())
    End Function
    ''' <summary>
    ''' Deletes Fnm and, when Fd is given, moves Fd to its name. Returns 0 on success; on any error
    ''' Fd is deleted, a message is shown and 1 is returned.
    ''' </summary>
    Private Function File_Exch(ByVal Fnm As String, Optional ByVal Fd As String = "") As Integer
        On Error GoTo hell
        System.IO.File.Delete(Fnm) : If Fd <> "" Then System.IO.File.Move(Fd, Fnm)
        Return 0
hell:   If Fd <> "" Then System.IO.File.Delete(Fd)
        MessageBox.Show(Fnm & " は他で使用されています。プログラムを停止後やり直して下さい。")
        Return 1
    End Function
    ''' <summary>
    ''' Spells a span in Japanese day, hour, minute and second units, dropping a zero day and then
    ''' zero hours: 1 day 2:03:04 gives "1日02時03分04秒", 5 minutes 6 seconds gives "05分06秒".
    ''' </summary>
    Private Function Jisa(ByVal Ts As TimeSpan) As String
        Dim s As String = Ts.ToString("d\ hh\/mm\:ss")
        If Mid(s, 1, 2) = "0 " Then s = Mid(s, 3)
        If Mid(s, 1, 3) = "00/" Then s = Mid(s, 4)
        s = s.Replace(" ", "日") : s = s.Replace("/", "時")
        s = s.Replace(":", "分") & "秒"
        Return s
    End Function
    ''' <summary>
    ''' Returns the last MS characters in lower case, e.g. ("A.JPG", 4) gives ".jpg"; RT needs at
    ''' least MS characters, since Mid rejects a start below 1.
    ''' </summary>
    Private Shared Function Rdol(ByVal RT As String, ByVal MS As Integer) As String
        RT = Mid(RT, Len(RT) + 1 - MS)
        Return RT.ToLower
    End Function
End Class
