' Stand-in for ToastNotificationDesktop.dll, the Windows 10 toast component that turboExecutive
' loads by file name. Show() opens a small window without a frame at the bottom right of the
' screen for a few seconds instead of a Windows toast; a click on it raises Activated and
' closes it.
Namespace ToastNotificationDesktop
    Public Class Toast
        Implements IToast

        Public Property AppID As String Implements IToast.AppID
        Public Property Title As String Implements IToast.Title
        Public Property Line1 As String Implements IToast.Line1
        Public Property Line2 As String Implements IToast.Line2
        Public Property Image As String Implements IToast.Image

        Public Event Activated(ByVal sender As Object, ByVal args As Object) Implements IToast.Activated

        Public Sub Show() Implements IToast.Show
            Dim oForm As New Form With {.FormBorderStyle = FormBorderStyle.None, .ShowInTaskbar = False, .TopMost = True,
                                        .StartPosition = FormStartPosition.Manual, .Size = New Size(360, 92),
                                        .BackColor = Color.WhiteSmoke, .Text = Title}
            Dim oArea As Rectangle = Screen.PrimaryScreen.WorkingArea
            oForm.Location = New Point(oArea.Right - oForm.Width - 8, oArea.Bottom - oForm.Height - 8)

            ' turboExecutive passes "file:///" followed by the image's path.
            Dim sImage As String = If(Image, String.Empty).Replace("file:///", String.Empty)
            Dim iLeft As Integer = 10
            If IO.File.Exists(sImage) Then
                oForm.Controls.Add(New PictureBox With {.Image = Drawing.Image.FromFile(sImage),
                                                        .SizeMode = PictureBoxSizeMode.Zoom, .Bounds = New Rectangle(10, 10, 72, 72)})
                iLeft = 92
            End If
            oForm.Controls.Add(New Label With {.Text = Title, .Font = New Font(oForm.Font, FontStyle.Bold), .Bounds = New Rectangle(iLeft, 10, 350 - iLeft, 22)})
            oForm.Controls.Add(New Label With {.Text = Line1, .Bounds = New Rectangle(iLeft, 36, 350 - iLeft, 20)})
            oForm.Controls.Add(New Label With {.Text = Line2, .Bounds = New Rectangle(iLeft, 60, 350 - iLeft, 20)})

            Dim oTimer As New Timer With {.Interval = 6000}
            AddHandler oTimer.Tick, Sub() oForm.Close()
            AddHandler oForm.FormClosed, Sub() oTimer.Dispose()
            Dim oClick As EventHandler = Sub()
                                             RaiseEvent Activated(Me, EventArgs.Empty)
                                             oForm.Close()
                                         End Sub
            AddHandler oForm.Click, oClick
            For Each oControl As Control In oForm.Controls
                AddHandler oControl.Click, oClick
            Next

            oForm.Show()
            oTimer.Start()
        End Sub
    End Class
End Namespace
