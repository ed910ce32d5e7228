''' <summary>
''' What the program does, run through MyMain's own subs as Main joins them
''' </summary>
Public Class AppTests

    ''' <summary>
    ''' MyMain is found by name in the program's assembly, so its private members can be reached by
    ''' reflection.
    ''' </summary>
    Private Shared ReadOnly MYMAIN As Type = GetType(cUserDefault).Assembly.GetType("MyMain")
    ''' <summary>
    ''' Covers both the private shared members of MyMain and the protected key handlers of Control.
    ''' </summary>
    Private Const VERBORGEN = BindingFlags.NonPublic Or BindingFlags.Static Or BindingFlags.Instance
    Private MYUSER As cUserDefault

    'Runs USERMAIN with a new cUserDefault as Main does, Schritt(0 .. Ticks - 1) on a timer's ticks, then closes the window
    Private Sub Spiele(Ticks As Integer, Optional Schritt As Action(Of Integer) = Nothing)
        ' MyMain's shared MYUSER is replaced before USERMAIN runs, so the test reads the same
        ' window, keys and objects the program uses.
        MYUSER = New cUserDefault() : MYMAIN.GetField("MYUSER", VERBORGEN).SetValue(Nothing, MYUSER)
        Dim Nr = 0, Uhr As New Timer With {.Interval = 150}
        AddHandler Uhr.Tick, Sub()
                                 ' Tick Nr calls Schritt(Nr) while Nr < Ticks; the next tick
                                 ' closes the form, which ends the window loop.
                                 If Nr < Ticks Then Schritt(Nr) : Nr += 1 Else Uhr.Stop() : MYUSER.GETPictureBox.FindForm().Close()
                             End Sub
        Uhr.Start()
        ' Blocks until USERMAIN returns; the timer only ticks while that loop handles the window's
        ' events.
        MYMAIN.GetMethod("USERMAIN", VERBORGEN).Invoke(Nothing, Nothing)
    End Sub

    Private Sub Taste(Code As Keys, Gedrueckt As Boolean)
        ' Raises the form's KeyDown or KeyUp, so the handlers attached by ShowViewPort update the
        ' held keys as a real key press would.
        GetType(Control).GetMethod(If(Gedrueckt, "OnKeyDown", "OnKeyUp"), VERBORGEN).Invoke(MYUSER.GETPictureBox.FindForm(), {New KeyEventArgs(Code)})
    End Sub

    Private Function Position() As Point
        Return New Point(MYUSER.MYFASTVGAANIMATION.LeseObjektX(0), MYUSER.MYFASTVGAANIMATION.LeseObjektY(0))
    End Function

    <Fact>
    Public Sub Start_PrintsTheBannerAndRunsTheWindowLoop()
        Using Prozess = Process.Start(New ProcessStartInfo("mono", """" & AppDomain.CurrentDomain.BaseDirectory & "/App.exe""") With {.UseShellExecute = False, .RedirectStandardOutput = True})
            ' The banner is taken from the first three output lines; the process must still be
            ' running 3 s later.
            Dim Banner = Prozess.StandardOutput.ReadLine() & Prozess.StandardOutput.ReadLine() & Prozess.StandardOutput.ReadLine()
            Threading.Thread.Sleep(3000)
            Dim Laeuft = Not Prozess.HasExited
            If Laeuft Then Prozess.Kill()
            Assert.Contains("* MK-DOS (C) BY MAX MUSTERMANN 2006 *", Banner)
            Assert.True(Laeuft)
        End Using
    End Sub

    <Fact>
    Public Sub Load_ShowsTheMapBuiltFromTheFiles()
        Dim Bild As Bitmap = Nothing
        ' Copied at once because later frames redraw the shared buffer.
        Spiele(1, Sub(Nr) Bild = New Bitmap(MYUSER.MYFASTVGAANIMATION.MYFASTVGA.ScreenBuffer))
        Assert.Equal({Color.FromArgb(128, 128, 128), Color.FromArgb(0, 96, 0), Color.FromArgb(0, 128, 0)}, {Bild.GetPixel(5, 100), Bild.GetPixel(48, 208), Bild.GetPixel(80, 208)}) 'codes 2, 1, 0
    End Sub

    <Fact>
    Public Sub Place_MakesATestSpriteAtTheStartCell()
        Dim Idee = "", Platz As Point
        Spiele(1, Sub(Nr)
                      Idee = MYUSER.MYFASTVGAANIMATION.LeseIdee(0) : Platz = Position()
                  End Sub)
        Assert.Equal("TestSprite", Idee)
        Assert.Equal(New Point(32, 32), Platz) 'cell (1, 1)
    End Sub

    <Fact>
    Public Sub Frame_DrawsTheAnimatedSpriteAndShadowInTheClampedViewWithTheText()
        Dim Farben As New HashSet(Of Color), Bild As Bitmap = Nothing
        ' Tick 0 places the object with Richtung 0, so it stands still; ticks 1 to 7 sample its
        ' centre, offset (16, 16) in the 32x32 sprite.
        Spiele(8, Sub(Nr)
                      'X 600, Y 340: view (400, 236), the sprite at (200, 104) in it
                      If Nr = 0 Then MYUSER.MYFASTVGAANIMATION.SetzeObjekt(600, 340, 2, 1, 0, 32, 32, 0) Else Bild = New Bitmap(MYUSER.MYFASTVGAANIMATION.MYFASTVGA.ScreenBuffer) : Farben.Add(Bild.GetPixel(216, 120))
                  End Sub)
        ' Sorting by green puts red (G 0) before yellow (G 255), which shows both animation frames
        ' appeared at the centre.
        Assert.Equal({Color.FromArgb(255, 0, 0), Color.FromArgb(255, 255, 0)}, Farben.OrderBy(Function(c) c.G))
        Assert.Equal({Color.FromArgb(0, 0, 0), Color.FromArgb(0, 0, 0), Color.FromArgb(128, 128, 128)}, {Bild.GetPixel(228, 132), Bild.GetPixel(319, 239), Bild.GetPixel(10, 130)}) 'shadow, past the map, wall row 11
        ' i covers a 90x10 block, x = i Mod 90 and y = 5 + i \ 90, so rows 5 to 14; the white text
        ' has blue above 200.
        Assert.Contains(Enumerable.Range(0, 900).Select(Function(i) Bild.GetPixel(i Mod 90, 5 + i \ 90)), Function(c) c.B > 200) 'the white text
    End Sub

    <Fact>
    Public Sub Steer_MovesTwoPixelsAFrameWhileHeldAndUpOrDownWins()
        Dim Uhr As New Stopwatch, P(6) As Point
        Spiele(7, Sub(Nr)
                      P(Nr) = Position()
                      Select Case Nr
                          ' P(Nr) is read before the keys change, so P(1) is the position after
                          ' Right was held for about one tick.
                          Case 0 : Taste(Keys.Right, True) : Uhr.Start()
                          Case 1 : Uhr.Stop() : Taste(Keys.Right, False) : Taste(Keys.Left, True) : Taste(Keys.Down, True)
                          Case 4 : Taste(Keys.Left, False) : Taste(Keys.Down, False)
                      End Select
                  End Sub)
        Assert.Equal(32, P(1).Y)
        ' Each frame moves 2 px: holding for 150 ms allows at most 2 * (150 \ 40 + 1) = 8 px, and
        ' at least one frame's 2 px.
        Assert.InRange(P(1).X - 32, 2, 2 * (Uhr.ElapsedMilliseconds \ 40 + 1)) 'a frame each 40 ms
        ' Left and Down are held together from tick 1, yet between ticks 3 and 4 only Y grows.
        Assert.True(P(3).X = P(4).X AndAlso P(4).Y > P(3).Y)
        ' Both keys were released at tick 4, so the object no longer moves.
        Assert.Equal(P(5), P(6))
    End Sub

    <Fact>
    Public Sub Walls_StopTheSpriteBeforeItsCentreReachesAWall()
        Dim Wand As Point
        Spiele(10, Sub(Nr)
                      ' Left stays held until the window closes, so Wand is the last position
                      ' seen.
                      If Nr = 0 Then Taste(Keys.Left, True) Else Wand = Position()
                  End Sub)
        Assert.Equal(New Point(16, 32), Wand) 'centre x 32: the first floor pixel beside the wall
    End Sub

    <Fact>
    Public Sub Close_EndsTheLoopAndFreesObjectsAndWindow()
        ' No steps: the first tick closes the window at once.
        Spiele(0)
        Assert.True(MYUSER.GETPictureBox.IsDisposed)
        ' 0 means slot 0 no longer exists once the program has ended.
        Assert.Equal(0, MYUSER.MYFASTVGAANIMATION.ObjektReservieren())
    End Sub

End Class
