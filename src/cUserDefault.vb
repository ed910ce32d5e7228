Namespace UserDefault

    ''' <summary>
    ''' PUBLIC The 320x240 viewport window, its held keys and the animation system
    ''' </summary>
    Public Class cUserDefault

#Region "OBJEKTE"
        Public MYFASTVGAANIMATION As New CompilerBasic.cFastVGAAnimation()
        Private MYFORM As Form
        Private MYPICTUREBOX As PictureBox
        Private MYPICTUREG As Graphics
        Private ReadOnly MYKEYS As New HashSet(Of Integer) 'key codes held down
#End Region 'OBJEKTE

#Region "VIEWPORT"
        Public Sub ShowViewPort()
            MYPICTUREBOX = New PictureBox With {.Size = New Size(320, 240)}
            MYFORM = New Form With {.Text = "MK-DOS", .ClientSize = MYPICTUREBOX.Size, .KeyPreview = True}
            MYFORM.Controls.Add(MYPICTUREBOX)
            AddHandler MYFORM.KeyDown, Sub(s, e) MYKEYS.Add(e.KeyValue)
            AddHandler MYFORM.KeyUp, Sub(s, e) MYKEYS.Remove(e.KeyValue)
            MYFORM.Show()
            MYPICTUREG = MYPICTUREBOX.CreateGraphics()
        End Sub

        Public Function GETPictureBox() As PictureBox
            Return MYPICTUREBOX
        End Function

        Public Function GETPictureG() As Graphics
            Return MYPICTUREG
        End Function

        'True while the key with that code is held
        Public Function GetKeyScann(Code As Integer) As Boolean
            Return MYKEYS.Contains(Code)
        End Function

        'Handles the window's pending events, True once it is closed
        Public Function CheckViewPort() As Boolean
            Application.DoEvents()
            Return MYFORM.IsDisposed
        End Function

        Public Sub DeleteViewPort()
            MYPICTUREG.Dispose() : MYFORM.Dispose()
        End Sub
#End Region 'VIEWPORT

    End Class

End Namespace
