''' <summary>
''' Animates a snapshot of the screen until the mouse moves. Main copies the display that contains
''' point (0,0) into a bitmap, then redraws that bitmap on ScreenSaverForm frame after frame,
''' changing its position, size and rotation. All the effect blocks share w_cut, h_cut, cd_x, cd_y
''' and rotor, so each effect starts from wherever the previous one left the picture. After each
''' block, a random number picks the next label; an empty case falls through into the next block in
''' the text. SetCursorPos parks the cursor first, and the saved position is the baseline that every
''' loop's exit check compares against.
''' </summary>
Class screeneffect_main
    ''' <summary>
    ''' Captures the screen, then chains effects through GoTo labels until the cursor moves more
    ''' than 10 pixels. Label leave is the only exit.
    ''' </summary>
    Public Sub Main()
        ' Angle in degrees passed to RotateTransform each frame. RotateTransform adds to the
        ' Graphics object's existing transform, so this is the turn per frame, not an absolute
        ' angle.
        Dim rotor As Single
        Dim blak As Form
        Dim blackdraw As Graphics
        Dim effectnum As Integer
        Dim cp As Point
        ' Top-left corner of the drawn picture; with w_cut and h_cut it describes the current
        ' frame's rectangle.
        Dim cd_x, cd_y As Integer
        Dim h_cut As Integer
        Dim w_cut As Integer

        Dim captureheight As Integer ' height of screen
        Dim capturewidth As Integer ' width of screen
        Dim scrbm As Bitmap

        ' GetBounds returns the display containing (0,0), while the form and the cursor parking
        ' use the primary screen.
        capturewidth = Screen.GetBounds(New Point(0, 0)).Width
        captureheight = Screen.GetBounds(New Point(0, 0)).Height
        scrbm = New Bitmap(capturewidth, captureheight)

        ' This Graphics targets the bitmap only so that CopyFromScreen can fill it; it is replaced
        ' by the form's Graphics below.
        blackdraw = Graphics.FromImage(scrbm)

        ' Randomize reseeds Rnd from the system timer; it is repeated before every random choice.
        Randomize()
        blackdraw.CopyFromScreen(0, 0, 0, 0, New Size(capturewidth, captureheight))

        ' Uses Visual Basic's default instance of ScreenSaverForm; the drawing and the Close below
        ' act on that instance.
        blak = ScreenSaverForm

        Cursor.Hide()
        ' Sends the cursor toward the bottom-right corner. Reading Cursor.Position afterwards
        ' records where it actually landed, so the exit checks measure movement from there.
        SetCursorPos(Screen.PrimaryScreen.Bounds.Width, Screen.PrimaryScreen.Bounds.Height)

        cp = Cursor.Position

        blak.Opacity = 100

        blackdraw.Dispose()
        ' From here on, every DrawImage paints the form's surface, and the bitmap stays the
        ' unchanged source for all frames.
        blackdraw = blak.CreateGraphics

        ' The first effect starts from the full-size picture at the origin.
        cd_x = 0
        cd_y = 0
        h_cut = captureheight
        w_cut = capturewidth

        rotor = 1

        Randomize()
        ' Gives 1 to 6. Case 1 has no jump and falls through into twistin.
        effectnum = Int(6 * Rnd() + 1)

        Select Case effectnum
            Case 1
            Case 2
                GoTo spinin
            Case 3
                GoTo shrink
            Case 4
                GoTo settle
            Case 5
                GoTo rainy
            Case 6
                GoTo grow
        End Select

twistin:
        ' twistin turns by rotor, shrinks by 3 and drifts right 2 and up 1 each frame, while rotor
        ' falls by 0.1. A 1920-wide capture takes 640 frames, leaving rotor near 1 - 64 = -63.
        ' Passing Prepend matches the default order used by the other RotateTransform calls.
        Do Until w_cut <= 0
            blackdraw.RotateTransform(rotor, System.Drawing.Drawing2D.MatrixOrder.Prepend)

            blackdraw.DrawImage(scrbm, cd_x, cd_y, w_cut, h_cut)

            rotor -= 0.1F
            cd_x += 2
            cd_y -= 1
            w_cut -= 3
            h_cut -= 3
            ' Together with the next three checks, this leaves once the cursor is more than 10
            ' pixels from cp on either axis; a move of exactly 10 does not count.
            If (Cursor.Position.X - cp.X > 10) Then
                GoTo leave
            End If
            If (cp.X - Cursor.Position.X > 10) Then
                GoTo leave
            End If
            If (Cursor.Position.Y - cp.Y > 10) Then
                GoTo leave
            End If
            If (cp.Y - Cursor.Position.Y > 10) Then
                GoTo leave
            End If

        Loop
        Randomize()
        ' Gives 11 to 13. Case 11 falls through into twistout.
        effectnum = Int(3 * Rnd() + 11)
        Select Case effectnum
            Case 11
            Case 12
                GoTo spinout
            Case 13
                GoTo grow
        End Select

twistout:
        ' twistout grows by 3 and moves left 2 and down 2 while rotor rises by 0.1. If it is
        ' entered with the width already at the capture width or more, the body never runs.
        Do Until w_cut >= capturewidth
            blackdraw.RotateTransform(rotor)
            blackdraw.DrawImage(scrbm, cd_x, cd_y, w_cut, h_cut)

            rotor += 0.1F
            cd_x -= 2
            cd_y += 2
            w_cut += 3
            h_cut += 3

            If (Cursor.Position.X - cp.X > 10) Then
                GoTo leave
            End If
            If (cp.X - Cursor.Position.X > 10) Then
                GoTo leave
            End If
            If (Cursor.Position.Y - cp.Y > 10) Then
                GoTo leave
            End If
            If (cp.Y - Cursor.Position.Y > 10) Then
                GoTo leave
            End If
        Loop

        ' Draws the full capture width, offset 100 up and left. Here w_cut only counts frames:
        ' entering at exactly capturewidth gives 31 frames.
        Do Until w_cut >= capturewidth + 31
            blackdraw.RotateTransform(rotor)
            blackdraw.DrawImage(scrbm, cd_x - 100, cd_y - 100, capturewidth, h_cut)
            rotor += 0.1F
            w_cut += 1
            If (Cursor.Position.X - cp.X > 10) Then
                GoTo leave
            End If
            If (cp.X - Cursor.Position.X > 10) Then
                GoTo leave
            End If
            If (Cursor.Position.Y - cp.Y > 10) Then
                GoTo leave
            End If
            If (cp.Y - Cursor.Position.Y > 10) Then
                GoTo leave
            End If
        Loop
        ' Gives 1 to 5; an empty case 2 falls through into spinin, and grow is never chosen from
        ' here.
        Randomize()
        effectnum = Int(5 * Rnd() + 1)
        Select Case effectnum
            Case 1
                GoTo twistin

            Case 2 'nothing
            Case 3
                GoTo shrink

            Case 4
                GoTo settle

            Case 5
                GoTo rainy
        End Select

spinin:
        ' spinin shrinks by 8 while moving 4 right and down, keeping the picture centred, so a
        ' 1920 width lasts 240 frames. rotor moves one whole degree per frame toward 1: -3 becomes
        ' -2, -1, 0, then stays at 1.
        Do Until w_cut <= 0
            blackdraw.RotateTransform(rotor)
            blackdraw.DrawImage(scrbm, cd_x, cd_y, w_cut, h_cut)

            cd_x += 4
            cd_y += 4
            w_cut -= 8
            h_cut -= 8

            If (rotor < 1) Then
                rotor += 1
            End If
            If (rotor > 1) Then
                rotor -= 1
            End If
            If (Cursor.Position.X - cp.X > 10) Then
                GoTo leave
            End If
            If (cp.X - Cursor.Position.X > 10) Then
                GoTo leave
            End If
            If (Cursor.Position.Y - cp.Y > 10) Then
                GoTo leave
            End If
            If (cp.Y - Cursor.Position.Y > 10) Then
                GoTo leave
            End If
        Loop

        ' Gives 11 to 14; an empty case 12 falls through into spinout.
        Randomize()
        effectnum = Int(4 * Rnd() + 11)
        Select Case effectnum
            Case 11
                GoTo twistout

            Case 12
            Case 13
                GoTo grow

            Case 14
                GoTo settle
        End Select

spinout:
        ' spinout mirrors spinin and pulls rotor toward -1, so the spin reverses: 1 becomes 0,
        ' then stays at -1.
        Do Until w_cut >= capturewidth
            blackdraw.RotateTransform(rotor)
            blackdraw.DrawImage(scrbm, cd_x, cd_y, w_cut, h_cut)

            cd_x -= 4
            cd_y -= 4
            w_cut += 8
            h_cut += 8

            If (rotor < -1) Then
                rotor += 1
            End If
            If (rotor > -1) Then
                rotor -= 1
            End If
            If (Cursor.Position.X - cp.X > 10) Then
                GoTo leave
            End If
            If (cp.X - Cursor.Position.X > 10) Then
                GoTo leave
            End If
            If (Cursor.Position.Y - cp.Y > 10) Then
                GoTo leave
            End If
            If (cp.Y - Cursor.Position.Y > 10) Then
                GoTo leave
            End If

        Loop
        Randomize()
        ' Case 3 falls through into shrink.
        effectnum = Int(5 * Rnd() + 1)
        Select Case effectnum
            Case 1
                GoTo twistin

            Case 2
                GoTo spinin

            Case 3
            Case 4
                GoTo settle

            Case 5
                GoTo rainy
        End Select

shrink:
        ' No rotation call here, but turns already added to the Graphics object still apply.
        ' Dividing by 1.06 and truncating takes a 1920 width below 20 in at most about 79 frames,
        ' for example 1920, 1811, 1708.
        Do Until w_cut <= 20
            blackdraw.DrawImage(scrbm, cd_x, cd_y, w_cut, h_cut)
            cd_x += 3
            cd_y += 3
            w_cut = Int(w_cut / 1.06)
            h_cut = Int(h_cut / 1.06)

            If (Cursor.Position.X - cp.X > 10) Then
                GoTo leave
            End If
            If (cp.X - Cursor.Position.X > 10) Then
                GoTo leave
            End If
            If (Cursor.Position.Y - cp.Y > 10) Then
                GoTo leave
            End If
            If (cp.Y - Cursor.Position.Y > 10) Then
                GoTo leave
            End If

        Loop
        Randomize()
        ' Gives 11 to 13; an empty case 13 falls through into grow.
        effectnum = Int(3 * Rnd() + 11)
        Select Case effectnum
            Case 11
                GoTo twistout

            Case 12
                GoTo spinout

            Case 13
        End Select

grow:
        ' Grows by 10 but moves only 3 up and left, so the right edge advances 7 per frame; going
        ' from 20 to 1920 takes 190 frames.
        Do Until w_cut >= capturewidth
            blackdraw.DrawImage(scrbm, cd_x, cd_y, w_cut, h_cut)
            cd_x -= 3
            cd_y -= 3
            w_cut += 10
            h_cut += 10
            If (Cursor.Position.X - cp.X > 10) Then
                GoTo leave
            End If
            If (cp.X - Cursor.Position.X > 10) Then
                GoTo leave
            End If
            If (Cursor.Position.Y - cp.Y > 10) Then
                GoTo leave
            End If
            If (cp.Y - Cursor.Position.Y > 10) Then
                GoTo leave
            End If

        Loop
        Randomize()
        ' Gives 1 to 7. Cases 6 and 7 repeat 1 and 2, which doubles the odds of twistin and
        ' spinin. Case 4 falls through into settle.
        effectnum = Int(7 * Rnd() + 1)
        Select Case effectnum
            Case 1
                GoTo twistin
            Case 2
                GoTo spinin
            Case 3
                GoTo shrink
            Case 4
            Case 5
                GoTo rainy
            Case 6
                GoTo twistin
            Case 7
                GoTo spinin
        End Select

settle:
        ' Grows the width by 10 each frame and moves rotor, h_cut, cd_x and cd_y one step toward
        ' 1, captureheight, 0 and 0. A value less than one step from its target, such as a cd_x of
        ' 5, is pushed past it and straight back in the same frame, so it stays where it is.
        Do Until w_cut >= capturewidth
            blackdraw.DrawImage(scrbm, cd_x, cd_y, w_cut, h_cut)
            blackdraw.RotateTransform(rotor)
            w_cut += 10

            If (rotor > 1) Then
                rotor -= 0.01F
            End If
            If (rotor < 1) Then
                rotor += 0.01F
            End If

            If (h_cut > captureheight) Then
                h_cut -= 10
            End If
            If (h_cut < captureheight) Then
                h_cut += 10
            End If

            If (cd_x > 0) Then
                cd_x -= 10
            End If
            If (cd_x < 0) Then
                cd_x += 10
            End If

            If (cd_y > 0) Then
                cd_y -= 10
            End If
            If (cd_y < 0) Then
                cd_y += 10
            End If

            If (Cursor.Position.X - cp.X > 10) Then
                GoTo leave
            End If
            If (cp.X - Cursor.Position.X > 10) Then
                GoTo leave
            End If
            If (Cursor.Position.Y - cp.Y > 10) Then
                GoTo leave
            End If
            If (cp.Y - Cursor.Position.Y > 10) Then
                GoTo leave
            End If
        Loop

        ' Runs only when the width is strictly above the capture width, for example after rainy.
        ' It then steps the width back down by 10 with the same nudges.
        Do Until w_cut <= capturewidth
            blackdraw.DrawImage(scrbm, cd_x, cd_y, w_cut, h_cut)
            blackdraw.RotateTransform(rotor)
            w_cut -= 10

            If (rotor > 1) Then
                rotor -= 0.01F
            End If
            If (rotor < 1) Then
                rotor += 0.01F
            End If

            If (h_cut > captureheight) Then
                h_cut -= 10
            End If
            If (h_cut < captureheight) Then
                h_cut += 10
            End If

            If (cd_x > 0) Then
                cd_x -= 10
            End If
            If (cd_x < 0) Then
                cd_x += 10
            End If

            If (cd_y > 0) Then
                cd_y -= 10
            End If
            If (cd_y < 0) Then
                cd_y += 10
            End If

            If (Cursor.Position.X - cp.X > 10) Then
                GoTo leave
            End If
            If (cp.X - Cursor.Position.X > 10) Then
                GoTo leave
            End If
            If (Cursor.Position.Y - cp.Y > 10) Then
                GoTo leave
            End If
            If (cp.Y - Cursor.Position.Y > 10) Then
                GoTo leave
            End If
        Loop
        ' Int gives 1 to 4 and every case jumps, so rainy below is reached only through GoTo.
        Randomize()
        effectnum = Int(4 * Rnd() + 1)
        Select Case effectnum
            Case 1
                GoTo twistin
            Case 2
                GoTo spinin
            Case 3
                GoTo shrink
            Case 4
                GoTo settle
        End Select

rainy:
        ' Grows the picture toward three times the screen size, 10 per frame, while drifting
        ' up-left by 2. rotor is pulled toward 1 in whole degrees, as in spinin. A 1920 width
        ' reaches 5760 after 384 frames.
        Do Until w_cut >= capturewidth * 3
            blackdraw.RotateTransform(rotor)
            blackdraw.DrawImage(scrbm, cd_x, cd_y, w_cut, h_cut)
            If (rotor > 1) Then
                rotor -= 1
            End If
            If (rotor < 1) Then
                rotor += 1
            End If

            w_cut += 10
            If (h_cut < captureheight * 3) Then
                h_cut += 10
            End If

            cd_x -= 2
            cd_y -= 2

            If (Cursor.Position.X - cp.X > 10) Then
                GoTo leave
            End If
            If (cp.X - Cursor.Position.X > 10) Then
                GoTo leave
            End If
            If (Cursor.Position.Y - cp.Y > 10) Then
                GoTo leave
            End If
            If (cp.Y - Cursor.Position.Y > 10) Then
                GoTo leave
            End If
        Loop
        ' The first loop in settle is skipped because the width is already past the screen width.
        ' Its second loop shrinks the picture back.
        GoTo settle
' The form's Graphics and the bitmap are disposed before the form closes, because no later frame
' uses them.
leave:
        blackdraw.Dispose()
        scrbm.Dispose()
        blak.Close()
    End Sub

    ''' <summary>
    ''' The user32 function takes screen coordinates; its return value is ignored by the call in
    ''' Main.
    ''' </summary>
    Private Declare Function SetCursorPos Lib "user32" (ByVal X As Integer, ByVal Y As Integer) As Integer
End Class
