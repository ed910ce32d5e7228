Namespace CompilerBasic

    ''' <summary>
    ''' PUBLIC Object slots 0..ObjekteMaximal: steering, moving and animated drawing through MYFASTVGA
    ''' </summary>
    Public Class cFastVGAAnimation

#Region "VARS"
        ''' <summary>
        ''' The drawing engine that every object is drawn through; callers also reach its screen
        ''' buffer and map through this field.
        ''' </summary>
        Public MYFASTVGA As New cFastVGA()
        ''' <summary>
        ''' Highest slot number. Since Nr is passed as Byte, 255 lets every slot from 0 to 255 be
        ''' addressed.
        ''' </summary>
        Public ReadOnly ObjekteMaximal As Integer = 255

        ''' <summary>
        ''' One object's state. Because it is a structure held in the array, each With OBJEKTE(Nr)
        ''' block below changes the slot itself and not a copy.
        ''' </summary>
        Private Structure sObjekt
            Dim Idee, Info As String
            Dim Enabled, Visibled, Steuerrung, Exist, AnimLoop As Boolean
            ''' <summary>
            ''' AltX/AltY hold the position saved by BackupPosition. Frame is the column in the
            ''' sprite sheet. AnimZaehler counts calls of Animation since the last frame step.
            ''' </summary>
            Dim X, Y, AltX, AltY, Speed, Frame, Richtung, Breite, Hoehe, AnimErste, AnimLetzte, AnimDelay, AnimZaehler As Integer
        End Structure
        ''' <summary>
        ''' The upper bound ObjekteMaximal gives 256 slots, and ObjekteMaximal is declared above, so
        ''' it is already 255 when this array is sized.
        ''' </summary>
        Private OBJEKTE(ObjekteMaximal) As sObjekt
#End Region 'VARS

#Region "SYSTEM"
        Public Sub New()
            ' Resets every slot so each starts with Exist False and empty strings instead of
            ' Nothing.
            For i = 0 To ObjekteMaximal : ObjektFreigabe(i) : Next i
        End Sub

        'Makes MYFASTVGA's screen buffer of the window's size
        Public Sub Aktiviere(Breite As Integer, Hoehe As Integer)
            ' Needed before any frame is shown, because the map view, the text and the frame
            ' timing all draw into this buffer.
            MYFASTVGA.ScreenBuffer = New Bitmap(Breite, Hoehe)
        End Sub

        Public Sub DeAktiviere()
            MYFASTVGA.ScreenBuffer.Dispose()
        End Sub

        'The first slot that does not exist, ObjekteMaximal + 1 when all do
        Public Function ObjektReservieren() As Integer
            Dim i As Integer = 0
            ' Stops at the first free slot but does not mark it, so the same number comes back
            ' until SetzeExist(True) is called for it.
            Do While i <= ObjekteMaximal AndAlso OBJEKTE(i).Exist : i += 1 : Loop
            Return i
        End Function

        Public Sub ObjektFreigabe(Nr As Byte)
            ' A fresh structure sets every flag, position and animation field to False or 0 at
            ' once.
            OBJEKTE(Nr) = New sObjekt With {.Idee = "", .Info = ""}
        End Sub
#End Region 'SYSTEM

#Region "SETZE / LESE"
        Public Sub SetzeIdee(Idee As String, Nr As Byte)
            OBJEKTE(Nr).Idee = Idee
        End Sub
        Public Function LeseIdee(Nr As Byte) As String
            Return OBJEKTE(Nr).Idee
        End Function
        Public Sub SetzeInfo(Info As String, Nr As Byte)
            OBJEKTE(Nr).Info = Info
        End Sub
        Public Sub SetzeEnabled(Wert As Boolean, Nr As Byte)
            OBJEKTE(Nr).Enabled = Wert
        End Sub
        Public Function LeseEnabled(Nr As Byte) As Boolean
            Return OBJEKTE(Nr).Enabled
        End Function
        Public Sub SetzeVisibled(Wert As Boolean, Nr As Byte)
            OBJEKTE(Nr).Visibled = Wert
        End Sub
        Public Function LeseVisibled(Nr As Byte) As Boolean
            Return OBJEKTE(Nr).Visibled
        End Function
        Public Sub SetzeSteuerrung(Wert As Boolean, Nr As Byte)
            OBJEKTE(Nr).Steuerrung = Wert
        End Sub
        Public Function LeseSteuerrung(Nr As Byte) As Boolean
            Return OBJEKTE(Nr).Steuerrung
        End Function
        Public Sub SetzeExist(Wert As Boolean, Nr As Byte)
            OBJEKTE(Nr).Exist = Wert
        End Sub
        Public Sub SetzeRichtung(Richtung As Integer, Nr As Byte)
            OBJEKTE(Nr).Richtung = Richtung
        End Sub
        Public Function LeseObjektX(Nr As Byte) As Integer
            Return OBJEKTE(Nr).X
        End Function
        Public Function LeseObjektY(Nr As Byte) As Integer
            Return OBJEKTE(Nr).Y
        End Function

        'Frames Erste to Letzte, one step every Delay calls of Animation, back to Erste when Schleife
        Public Sub SetzeAnimation(Erste As Integer, Letzte As Integer, Delay As Integer, Schleife As Boolean, Nr As Byte)
            ' Resets the step counter so the first step comes Delay calls from now. Frame is left
            ' as it is, so the animation starts from the frame set by SetzeObjekt.
            With OBJEKTE(Nr) : .AnimErste = Erste : .AnimLetzte = Letzte : .AnimDelay = Delay : .AnimLoop = Schleife : .AnimZaehler = 0 : End With
        End Sub

        Public Sub SetzeObjekt(X As Integer, Y As Integer, Speed As Integer, Frame As Integer, Richtung As Integer, Breite As Integer, Hoehe As Integer, Nr As Byte)
            With OBJEKTE(Nr) : .X = X : .Y = Y : .Speed = Speed : .Frame = Frame : .Richtung = Richtung : .Breite = Breite : .Hoehe = Hoehe : End With
        End Sub
#End Region 'SETZE / LESE

#Region "MOVE / ANIMATION"
        Public Sub BackupPosition(Nr As Byte)
            ' Paired with RestorePosition, this lets a caller undo a MoveObjekt, e.g. X 34 back to
            ' 32 after a step with Speed 2.
            With OBJEKTE(Nr) : .AltX = .X : .AltY = .Y : End With
        End Sub

        Public Sub RestorePosition(Nr As Byte)
            With OBJEKTE(Nr) : .X = .AltX : .Y = .AltY : End With
        End Sub

        'Moves by Speed in the number-pad direction: 4 left, 6 right, 8 up, 2 down, 0 stands
        Public Sub MoveObjekt(Nr As Byte)
            With OBJEKTE(Nr)
                ' Any other Richtung, such as 0, leaves the position unchanged. With Speed 2 and
                ' Richtung 6, X 32 becomes 34.
                Select Case .Richtung
                    Case 4 : .X -= .Speed
                    Case 6 : .X += .Speed
                    Case 8 : .Y -= .Speed
                    Case 2 : .Y += .Speed
                End Select
            End With
        End Sub

        'Steps the animation, then draws the frame on the second playfield (PlayField) or the map
        Public Sub Animation(Nr As Byte, PlayField As Boolean, Schatten As Boolean)
            With OBJEKTE(Nr)
                .AnimZaehler += 1
                ' With Delay 3 the frame steps on every third call; with Delay 0 or 1 it steps on
                ' every call.
                If .AnimZaehler >= .AnimDelay Then
                    .AnimZaehler = 0
                    ' Past AnimLetzte, a non-looping animation keeps its last frame. A looping one
                    ' with Erste 1 and Letzte 2 runs 1, 2, 1, 2.
                    If .Frame < .AnimLetzte Then
                        .Frame += 1
                    ElseIf .AnimLoop Then
                        .Frame = .AnimErste
                    End If
                End If
                ' Draws on every call, even when the frame did not step.
                MYFASTVGA.ZeichneSprite(.Frame, .X, .Y, .Breite, .Hoehe, PlayField, Schatten)
            End With
        End Sub
#End Region 'MOVE / ANIMATION

    End Class

End Namespace
