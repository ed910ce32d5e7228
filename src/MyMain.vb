Option Strict On
Option Explicit On

Imports CompilerBasic
Imports UserDefault


Module MyMain

#Region "DEFAULT SOURCECODE"
    Private MYUSER As cUserDefault
#End Region 'TOLLE OBJEKTE

#Region "COG"

#Region "COG > Cog Init / Move"

    Dim XP As Integer
    Dim YP As Integer
    Dim PL As Integer

    ''' <summary>
    ''' PRIVATE Run through all map_array to get startposition for sprite
    ''' </summary>
    ''' <param name="DualPlayField"></param>
    ''' <remarks></remarks>
    Private Sub CogInitAll(ByVal DualPlayField As Boolean)

        ' Walks the 240 entries of the map's start table. Only code 1 creates a sprite, so if
        ' several entries hold 1, PL keeps the slot of the last one.
        For i = 0 To 240 - 1 'CogInitAll

            Dim MapAmal As Integer = MYUSER.MYFASTVGAANIMATION.MYFASTVGA.GetMapAmal(i)
            Dim MapAmalX As Integer = MYUSER.MYFASTVGAANIMATION.MYFASTVGA.GetMapAmalX(i)
            Dim MapAmalY As Integer = MYUSER.MYFASTVGAANIMATION.MYFASTVGA.GetMapAmalY(i)

            Select Case (MapAmal) 'CogInitAll
                Case 1
                    PL = COGTestSpriteInit(MapAmalX, MapAmalY, "TestSprite", "")
                Case 2

                Case 0

            End Select

        Next i 'CogInitAll
    End Sub

    ''' <summary>
    ''' PRIVATE Run through all object and check the idee for init the object move and write
    ''' </summary>
    ''' <param name="DualPlayField"></param>
    ''' <remarks></remarks>
    Private Sub CogMoveAll(ByVal DualPlayField As Boolean)

        ' The upper bound is inclusive. CByte throws OverflowException if an index goes above 255.
        For i = 0 To MYUSER.MYFASTVGAANIMATION.ObjekteMaximal 'CogMoveAll

            ' Slots with an empty Idee are skipped, so only slots set up by COGTestSpriteInit are
            ' run.
            If (MYUSER.MYFASTVGAANIMATION.LeseIdee(CByte(i)) <> "") Then

                If (MYUSER.MYFASTVGAANIMATION.LeseEnabled(CByte(i))) Then

                    Select Case (MYUSER.MYFASTVGAANIMATION.LeseIdee(CByte(i))) 'CogMoveAll

                        Case "TestSprite" : COGTestSpritePlay(i, DualPlayField)
                        Case "" :

                    End Select 'CogMoveAll

                End If

            End If

        Next i 'CogMoveAll

    End Sub

#End Region 'COG > Cog Init / Move

#Region "COG > Cog Functions"

    ''' <summary>
    ''' PRIVATE Add a new object to the main object list
    ''' </summary>
    ''' <param name="X">start position x</param>
    ''' <param name="Y">start position y object</param>
    ''' <param name="Idee">string idee for deside the creat method</param>
    ''' <param name="Info">string information in special case it have the a link for reference </param>
    ''' <returns>The function return an integer value that show which object slot is selected or filled </returns>
    ''' <remarks></remarks>
    Private Function COGTestSpriteInit(ByVal X As Integer, ByVal Y As Integer, ByVal Idee As String, ByVal Info As String) As Integer
        '--- INITS
        Dim SELFMAX As Integer : SELFMAX = MYUSER.MYFASTVGAANIMATION.ObjektReservieren()
        ' The slot from ObjektReservieren must fit in a byte, or CByte throws.
        MYUSER.MYFASTVGAANIMATION.SetzeIdee(Idee, CByte(SELFMAX)) : MYUSER.MYFASTVGAANIMATION.SetzeInfo(Info, CByte(SELFMAX))
        MYUSER.MYFASTVGAANIMATION.SetzeEnabled(True, CByte(SELFMAX)) : MYUSER.MYFASTVGAANIMATION.SetzeVisibled(True, CByte(SELFMAX))
        MYUSER.MYFASTVGAANIMATION.SetzeSteuerrung(True, CByte(SELFMAX))
        MYUSER.MYFASTVGAANIMATION.SetzeExist(True, CByte(SELFMAX)) 'INIT THE OBJEKT
        ' The sprite is 32 by 32, which is why the wall check and the camera use an offset of 16.
        MYUSER.MYFASTVGAANIMATION.SetzeAnimation(1, 2, 5, True, CByte(SELFMAX)) : MYUSER.MYFASTVGAANIMATION.SetzeObjekt(X, Y, 2, 1, 0, 32, 32, CByte(SELFMAX))

        Return SELFMAX
    End Function 'COG TestSprite

    ''' <summary>
    ''' PRIVATE Object spiel selfnummer and so produce it for special game routine,here update all functions in spezial object
    ''' </summary>
    ''' <param name="Self">Actuell objeckt lauf variable</param>
    ''' <param name="PlayField">Dualplayfield = true</param>
    ''' <remarks>Write all special game rules here</remarks>
    Private Sub COGTestSpritePlay(ByVal Self As Integer, ByVal PlayField As Boolean)
        'VARS
        'INIT
        If Not (MYUSER.MYFASTVGAANIMATION.LeseEnabled(CByte(Self))) Then Return
        'LOOP
        'UPDATE
        'SETZE VARS
        'OBJEKT UPDATE
        'OBJEKT INHALT MOVING
        MYUSER.MYFASTVGAANIMATION.BackupPosition(CByte(Self))
        ' The direction is reset every frame, so it is only set while a key is held. Later checks
        ' overwrite earlier ones, so a held up or down key wins over left or right.
        MYUSER.MYFASTVGAANIMATION.SetzeRichtung(0, CByte(Self))

        'AUTO STEUERUNG
        If (MYUSER.MYFASTVGAANIMATION.LeseSteuerrung(CByte(Self))) Then

            'Sprite Test    
            If (MYUSER.GetKeyScann(Keys.Left) AndAlso MYUSER.MYFASTVGAANIMATION.LeseObjektX(CByte(Self)) > 2) Then
                MYUSER.MYFASTVGAANIMATION.SetzeRichtung(4, CByte(Self))
            End If

            If (MYUSER.GetKeyScann(Keys.Right) AndAlso MYUSER.MYFASTVGAANIMATION.LeseObjektX(CByte(Self)) < 606) Then
                MYUSER.MYFASTVGAANIMATION.SetzeRichtung(6, CByte(Self))
            End If

            If (MYUSER.GetKeyScann(Keys.Up) AndAlso MYUSER.MYFASTVGAANIMATION.LeseObjektY(CByte(Self)) > 1) Then
                MYUSER.MYFASTVGAANIMATION.SetzeRichtung(8, CByte(Self))
            End If

            If (MYUSER.GetKeyScann(Keys.Down) AndAlso MYUSER.MYFASTVGAANIMATION.LeseObjektY(CByte(Self)) < 351) Then
                MYUSER.MYFASTVGAANIMATION.SetzeRichtung(2, CByte(Self))
            End If

            ' BackupPosition must come before this move so that RestorePosition can undo it.
            MYUSER.MYFASTVGAANIMATION.MoveObjekt(CByte(Self))

            ' Tests the map tile under the sprite's centre. For example, X=100 and Y=50 test the
            ' point (116, 66).
            Dim ptx As Integer = MYUSER.MYFASTVGAANIMATION.LeseObjektX(CByte(Self)) + 16
            Dim pty As Integer = MYUSER.MYFASTVGAANIMATION.LeseObjektY(CByte(Self)) + 16
            Dim ptmap As Integer = MYUSER.MYFASTVGAANIMATION.MYFASTVGA.GetMap(MYUSER.MYFASTVGAANIMATION.MYFASTVGA.GetMapOffset(ptx, pty))

            ' Tile 2 blocks the sprite: the move is undone for this frame.
            If (ptmap = 2) Then
                'BEEP
                MYUSER.MYFASTVGAANIMATION.RestorePosition(CByte(Self))
                Beep()

            End If

        End If
        'SPRITE UPDATE
        If (Not MYUSER.MYFASTVGAANIMATION.LeseVisibled(CByte(Self))) Then Return
        'DRAW ALL OBJEKTS
        MYUSER.MYFASTVGAANIMATION.Animation(CByte(Self), PlayField, True)
    End Sub 'COG TestSprite

#End Region 'COG > Cog Functions

#End Region 'COG

#Region "SOURCECODE"

    Private Sub USERMAIN()

        Dim DualPlayField As Boolean = True : MYUSER.ShowViewPort() : MYUSER.MYFASTVGAANIMATION.Aktiviere(MYUSER.GETPictureBox.Width, MYUSER.GETPictureBox.Height)

        'LADE DIE VIRTUELLEN MUSTER
        MYUSER.MYFASTVGAANIMATION.MYFASTVGA.LoadSprite(MYUSER.MYFASTVGAANIMATION.MYFASTVGA.APIPath & "SPR\Sprite.bmp", MYUSER.MYFASTVGAANIMATION.MYFASTVGA.APIPath & "SPR\SpriteShadow.bmp")
        MYUSER.MYFASTVGAANIMATION.MYFASTVGA.LoadIcon(MYUSER.MYFASTVGAANIMATION.MYFASTVGA.APIPath & "ICO\Icon.bmp")
        MYUSER.MYFASTVGAANIMATION.MYFASTVGA.LoadMap(MYUSER.MYFASTVGAANIMATION.MYFASTVGA.APIPath & "MAP\Test.map", MYUSER.MYFASTVGAANIMATION.MYFASTVGA.APIPath & "AMA\Test.ama")
        ' The map must be loaded and built before CogInitAll reads its start table.
        MYUSER.MYFASTVGAANIMATION.MYFASTVGA.MakeMap()

        'SYSTEMSCHLEIFE
        CogInitAll(DualPlayField)

        Do

            ' The map is copied first, and the objects are drawn after it within the same frame.
            MYUSER.MYFASTVGAANIMATION.MYFASTVGA.StartSynchronisation() : MYUSER.MYFASTVGAANIMATION.MYFASTVGA.KopiereMap(DualPlayField)

            CogMoveAll(DualPlayField)

            ' Centres the 32-pixel sprite in a 320x240 view. X=300 gives 300-160+16=156. If no
            ' start entry held 1, PL stays 0 and the view follows slot 0.
            XP = MYUSER.MYFASTVGAANIMATION.LeseObjektX(CByte(PL)) - (320 \ 2) + (32 \ 2)
            YP = MYUSER.MYFASTVGAANIMATION.LeseObjektY(CByte(PL)) - (240 \ 2) + (32 \ 2)

            ' Clamps the view to 0..400 and 0..300.
            If XP <= 0 Then XP = 0
            If YP <= 0 Then YP = 0
            If XP >= 400 Then XP = 400
            If YP >= 300 Then YP = 300

            MYUSER.MYFASTVGAANIMATION.MYFASTVGA.SchaueZBuffer(XP, YP)
            'SCHREIBE DIE TEXTE
            MYUSER.MYFASTVGAANIMATION.MYFASTVGA.TextAusgabe(0, 5, "Objeckt Test", True, True)

            MYUSER.MYFASTVGAANIMATION.MYFASTVGA.EndeSynchronisation(MYUSER.GETPictureG, 40)

        Loop Until MYUSER.CheckViewPort

        ' Objects are freed first, then sprites, map and icon, then the animation system, and the
        ' viewport last, which is the reverse of setup.
        For i = 0 To MYUSER.MYFASTVGAANIMATION.ObjekteMaximal 'FREE OBJEKTE
            MYUSER.MYFASTVGAANIMATION.ObjektFreigabe(CByte(i))
        Next i
        MYUSER.MYFASTVGAANIMATION.MYFASTVGA.FreeSprite()
        MYUSER.MYFASTVGAANIMATION.MYFASTVGA.FreeMap()
        MYUSER.MYFASTVGAANIMATION.MYFASTVGA.FreeIcon()
        MYUSER.MYFASTVGAANIMATION.DeAktiviere()
        MYUSER.DeleteViewPort()
    End Sub

#End Region 'SOURCECODE

#Region "DEFAULT"
    ''' <summary>
    ''' PUBLIC Default MK-DOS call interrupt 1,234,512 (c64,sinclair or pc1500)
    ''' </summary>
    ''' <remarks>Init object system compilerbasic for 2d funktionen</remarks>
    <STAThread()>
    Public Sub Main()

        'FUNNY MESSENGE
        Console.WriteLine(" ")
        Console.WriteLine(" " + " *************************************")
        Console.WriteLine(" " + " * MK-DOS (C) BY MAX MUSTERMANN 2006 *")
        Console.WriteLine(" " + " *************************************")
        Console.WriteLine(" ")
        Console.WriteLine(" ")
        Console.WriteLine(" " + " " + "MK-DOS" + " > " + "Programm is running ...")
        Console.WriteLine(" ")
        Console.WriteLine(" " + " " + "MK-DOS" + " > " + "Init Liberray for Programm ...")

        'INIT NEW OBJECT
        MYUSER = New cUserDefault()

        'START PROGRAMM
        Console.WriteLine(" " + " " + "MK-DOS" + " > " + "Prozess the Programm ...")
        ' MYUSER must already exist, because everything in USERMAIN goes through it.
        USERMAIN()

        'END MESSENGE
        Console.WriteLine(" ")
        Console.WriteLine(" " + " " + "MK-DOS" + " > " + "Programm is terminated ... ")
        Console.WriteLine(" ")

        'PROZESS END 
        End

    End Sub
#End Region 'Default MKDOS Hauptfunktion aufruf

End Module 'MyMain
