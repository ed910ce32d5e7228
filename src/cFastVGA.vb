Namespace CompilerBasic

    ''' <summary>
    ''' PUBLIC Sprite, icon and map sheets, the Z buffer with its second playfield, the screen buffer, text and frame timing
    ''' </summary>
    Public Class cFastVGA

#Region "VARS"
        Public ReadOnly APIPath As String = AppDomain.CurrentDomain.BaseDirectory.TrimEnd(IO.Path.DirectorySeparatorChar) & IO.Path.DirectorySeparatorChar
        Public ScreenBuffer As Bitmap 'the window's size, made by Aktiviere
        Private Const ZELLE As Integer = 32, MAPBREITE As Integer = 20, MAPHOEHE As Integer = 12
        Private SPRITEBILD, SCHATTENBILD, ICONBILD, MAPBILD, ZBUFFER, PLAYFIELD2 As Bitmap
        Private MAPCODES(), AMALCODES() As Integer
        Private SYNCHRONISATION As Stopwatch
        Private ReadOnly SCHRIFT As New Font(FontFamily.GenericMonospace, 8)
#End Region 'VARS

#Region "LADEN / FREIGEBEN"
        Private Function LadeBild(Datei As String) As Bitmap
            Using Strom = IO.File.OpenRead(Datei), Bild As New Bitmap(Strom)
                Return New Bitmap(Bild)
            End Using
        End Function

        'Codes separated by commas, one line a map row
        Private Function LadeCodes(Datei As String) As Integer()
            Return Array.ConvertAll(IO.File.ReadAllText(Datei).Split({","c, ControlChars.Cr, ControlChars.Lf}, StringSplitOptions.RemoveEmptyEntries), AddressOf Integer.Parse)
        End Function

        Public Sub LoadSprite(Sprite As String, Schatten As String)
            SPRITEBILD = LadeBild(Sprite) : SPRITEBILD.MakeTransparent(Color.Magenta)
            SCHATTENBILD = LadeBild(Schatten) : SCHATTENBILD.MakeTransparent(Color.Magenta)
        End Sub

        Public Sub LoadIcon(Datei As String)
            ICONBILD = LadeBild(Datei)
        End Sub

        Public Sub LoadMap(Map As String, Ama As String)
            MAPCODES = LadeCodes(Map) : AMALCODES = LadeCodes(Ama)
        End Sub

        'Builds the map image from the icons, and the Z buffer and second playfield of its size
        Public Sub MakeMap()
            MAPBILD = New Bitmap(MAPBREITE * ZELLE, MAPHOEHE * ZELLE)
            ZBUFFER = New Bitmap(MAPBILD.Width, MAPBILD.Height) : PLAYFIELD2 = New Bitmap(MAPBILD.Width, MAPBILD.Height)
            Using g = Graphics.FromImage(MAPBILD)
                For i = 0 To MAPBREITE * MAPHOEHE - 1
                    g.DrawImage(ICONBILD, New Rectangle(GetMapAmalX(i), GetMapAmalY(i), ZELLE, ZELLE), New Rectangle(MAPCODES(i) * ZELLE, 0, ZELLE, ZELLE), GraphicsUnit.Pixel)
                Next i
            End Using
        End Sub

        Public Sub FreeSprite()
            SPRITEBILD.Dispose() : SCHATTENBILD.Dispose()
        End Sub

        Public Sub FreeMap()
            MAPBILD.Dispose() : ZBUFFER.Dispose() : PLAYFIELD2.Dispose()
        End Sub

        Public Sub FreeIcon()
            ICONBILD.Dispose()
        End Sub
#End Region 'LADEN / FREIGEBEN

#Region "MAP"
        Public Function GetMap(Offset As Integer) As Integer
            Return MAPCODES(Offset)
        End Function

        Public Function GetMapOffset(X As Integer, Y As Integer) As Integer
            Return (Y \ ZELLE) * MAPBREITE + X \ ZELLE
        End Function

        'Start table: entry i is cell i, row by row
        Public Function GetMapAmal(i As Integer) As Integer
            Return AMALCODES(i)
        End Function

        Public Function GetMapAmalX(i As Integer) As Integer
            Return (i Mod MAPBREITE) * ZELLE
        End Function

        Public Function GetMapAmalY(i As Integer) As Integer
            Return (i \ MAPBREITE) * ZELLE
        End Function
#End Region 'MAP

#Region "ZEICHNEN"
        Public Sub KopiereMap(DualPlayField As Boolean)
            Using g = Graphics.FromImage(ZBUFFER) : g.DrawImageUnscaled(MAPBILD, 0, 0) : End Using
            If DualPlayField Then
                Using g = Graphics.FromImage(PLAYFIELD2) : g.Clear(Color.Transparent) : End Using
            End If
        End Sub

        'Sprite frame Frame at X/Y on the second playfield (PlayField) or the map, its shadow frame under it
        Public Sub ZeichneSprite(Frame As Integer, X As Integer, Y As Integer, Breite As Integer, Hoehe As Integer, PlayField As Boolean, Schatten As Boolean)
            Using g = Graphics.FromImage(If(PlayField, PLAYFIELD2, ZBUFFER))
                Dim Quelle As New Rectangle(Frame * Breite, 0, Breite, Hoehe), Ziel As New Rectangle(X, Y, Breite, Hoehe)
                If Schatten Then g.DrawImage(SCHATTENBILD, Ziel, Quelle, GraphicsUnit.Pixel)
                g.DrawImage(SPRITEBILD, Ziel, Quelle, GraphicsUnit.Pixel)
            End Using
        End Sub

        'The world from X/Y on, the second playfield over the map, black past the map
        Public Sub SchaueZBuffer(X As Integer, Y As Integer)
            Using g = Graphics.FromImage(ScreenBuffer)
                g.Clear(Color.Black) : g.DrawImageUnscaled(ZBUFFER, -X, -Y) : g.DrawImageUnscaled(PLAYFIELD2, -X, -Y)
            End Using
        End Sub

        Public Sub TextAusgabe(X As Integer, Y As Integer, Text As String, Transparent As Boolean, Schatten As Boolean)
            Using g = Graphics.FromImage(ScreenBuffer)
                If Not Transparent Then g.FillRectangle(Brushes.Black, New RectangleF(New PointF(X, Y), g.MeasureString(Text, SCHRIFT)))
                If Schatten Then g.DrawString(Text, SCHRIFT, Brushes.Black, X + 1, Y + 1)
                g.DrawString(Text, SCHRIFT, Brushes.White, X, Y)
            End Using
        End Sub
#End Region 'ZEICHNEN

#Region "SYNCHRONISATION"
        Public Sub StartSynchronisation()
            SYNCHRONISATION = Stopwatch.StartNew()
        End Sub

        'Shows the screen buffer on g, then waits until Millisekunden have passed since StartSynchronisation
        Public Sub EndeSynchronisation(g As Graphics, Millisekunden As Integer)
            g.DrawImageUnscaled(ScreenBuffer, 0, 0)
            Dim Rest As Long = Millisekunden - SYNCHRONISATION.ElapsedMilliseconds
            If Rest > 0 Then Threading.Thread.Sleep(CInt(Rest))
        End Sub
#End Region 'SYNCHRONISATION

    End Class

End Namespace
