''' <summary>
''' Checks the hint image shown at start and how the mouse wheel grows the form up to a limit.
''' </summary>
Public Class StartTests
    <Fact>
    Public Sub StartShowsHintAndWheelZoomsWithinLimits()
        Using D As New Driver()
            Dim Hint As Bitmap = CType(D.Ctl("PictureBox1"), PictureBox).Image
            Dim Inked As Integer = 0
            ' Sampling every second pixel, over 100 non-transparent ones show the hint was drawn.
            For y As Integer = 0 To Hint.Height - 1 Step 2
                For x As Integer = 0 To Hint.Width - 1 Step 2
                    If Hint.GetPixel(x, y).A > 0 Then Inked += 1
                Next
            Next
            Assert.True(Inked > 100)
            Assert.False(D.Ctl("Label9").Visible)
            Dim W As Integer = D.Form.ClientSize.Width
            D.Raise(D.Form, "OnMouseWheel", New MouseEventArgs(MouseButtons.None, 0, 0, 0, 120))
            Assert.True(D.Form.ClientSize.Width > W)
            For i As Integer = 1 To 12
                D.Raise(D.Form, "OnMouseWheel", New MouseEventArgs(MouseButtons.None, 0, 0, 0, 120))
            Next
            ' Thirteen notches in all reach the cap of 685 times 1.8 scaled by screen height over
            ' 1024, 1233 on a 1024-high screen, with 1 allowed for rounding.
            Assert.InRange(D.Form.ClientSize.Width, CInt(685 * 1.8 * Screen.PrimaryScreen.Bounds.Height / 1024) - 1, CInt(685 * 1.8 * Screen.PrimaryScreen.Bounds.Height / 1024) + 1)
        End Using
    End Sub
End Class
