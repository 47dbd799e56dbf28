' Redraws a sampled signal with its axes, the line being dragged, the stored BL and PL lines and
' the area labels while the mouse moves with ToolStripButton8 checked, and computes the areas
' those labels show. AreaCalculation and PAreaCalculation each read one four-value group from BL
' or PL, integrate the YH samples between its two x positions, and append results to the shared
' Area, PosAreaX and PosAreaY arrays at Narea. Each call also writes how many areas it added into
' areaCal at Nbaseline and then advances Nbaseline, so there is one entry per call, in call order.
' The mouse handler walks those entries in that same order, consuming Area labels one after
' another, and colours each entry by the BL group with the same index.
Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' The line end follows the mouse only while ToolStripButton8 is checked, and the picture is
    ''' rebuilt only when baseline is True; otherwise the end point changes but nothing is redrawn.
    ''' </summary>
    Private Sub PictureBox1_MouseMove(ByVal sender As Object, ByVal e As MouseEventArgs) Handles PictureBox1.MouseMove
        If ToolStripButton8.Checked = True Then
            ' Mouse pixels become plot pixels, with x measured from the axis 30 px in and y
            ' measured upward from the axis at 80% of the height. For example, in a 500 px high
            ' box, e.Y = 300 gives posY22 = 400 - 300 = 100.
            posX22 = e.X - 30
            posY22 = PictureBox1.Height * 0.8 - e.Y
            If baseline = True Then
                With PictureBox1
                    ' The previous bitmap is released before it is replaced, because a new one is
                    ' created on every mouse move.
                    If .Image IsNot Nothing Then .Image.Dispose()
                    .Image = New Bitmap(.Width, .Height)
                    Dim g As Graphics = Graphics.FromImage(.Image)
                    Dim Pen1 As New Pen(Color.Blue, 1)
                    Dim jb As New SolidBrush(Color.Blue)
                    Dim f1 As New Font("times new roman", 12)
                    ' The origin moves to the axis crossing and y is flipped so that it grows
                    ' upward. Each later ScaleTransform(1, -1) toggles the flip: text is drawn
                    ' unflipped so it is not mirrored, and the trace and lines are drawn flipped.
                    g.TranslateTransform(30, PictureBox1.Height * 0.8)
                    g.ScaleTransform(1, -1)
                    g.DrawLine(Pen1, 0, 0, Size.Width, 0)
                    g.DrawLine(Pen1, 0, -PictureBox1.Height, 0, PictureBox1.Height)
                    ' Unflipped again, so tick marks and labels use positive y below the x axis.
                    g.ScaleTransform(1, -1)
                    ' 101 ticks kizami px apart; every fifth is longer and labelled MXX + kk *
                    ' MXmax / 100. For example, MXX = 2 and MXmax = 10 give 4.5 at kk = 25, and
                    ' MXX + MXmax at the last tick.
                    For kk = 0 To 100
                        If kk Mod 5 = 0 Then
                            g.DrawLine(Pen1, kk * kizami, 0, kk * kizami, 7)
                            g.DrawString(Math.Round(MXX + kk * MXmax / 100, 2), f1, jb, kk * kizami, 4)
                        Else
                            g.DrawLine(Pen1, kk * kizami, 0, kk * kizami, 4)
                        End If
                    Next
                    g.DrawString("min", f1, jb, Size.Width - 70, 14)

                    For kk = 0 To 50
                        If kk Mod 5 = 0 Then
                            g.DrawLine(Pen1, 0, -10 * kk, 7, -10 * kk)
                            ' Ticks are 10 px apart up to 500 px, so 500 px stands for MYpp, and
                            ' kk = 25 is labelled MYpp/2. Both signs are drawn, the negative
                            ' values below the axis.
                            g.DrawString(Math.Round(kk * MYpp / 50, 3), f1, jb, -30, -10 * kk - 6)
                            g.DrawLine(Pen1, 0, 10 * kk, 7, 10 * kk)
                            g.DrawString(Math.Round(-kk * MYpp / 50, 3), f1, jb, -30, 10 * kk - 6)
                        Else
                            g.DrawLine(Pen1, 0, 10 * kk, 4, 10 * kk)
                            g.DrawLine(Pen1, 0, -10 * kk, 4, -10 * kk)
                        End If
                    Next
                    ' Flipped again so the trace and the stored lines plot upward, with a value of
                    ' MYpp mapping to 500 px.
                    g.ScaleTransform(1, -1)
                    Dim x1, x2, y1, y2, m As Integer
                    ' Mrow samples of YR are joined by Mrow - 1 segments. Sample kk sits at kk *
                    ' time / 60 axis units, scaled by (Width - 60) / MXmax. For example, time = 6
                    ' and kk = 50 give 5 units, which is 250 px with Width 560 and MXmax 10.
                    For kk = 0 To Mrow - 2
                        y1 = YR(kk) / MYpp * 500
                        y2 = YR(kk + 1) / MYpp * 500
                        x1 = kk * time / 60 * (Size.Width - 60) / MXmax
                        x2 = (kk + 1) * time / 60 * (Size.Width - 60) / MXmax
                        g.DrawLine(Pen1, x1, y1, x2, y2)
                    Next

                    Pen1.Color = Color.Red
                    ' posX11 and posY11 are already in this flipped pixel frame, so the segment
                    ' runs straight to the current mouse point.
                    g.DrawLine(Pen1, posX11, posY11, posX22, posY22)
                    Pen1.Color = Color.Red
                    ' BL holds four values per line (x1, y1, x2, y2). kk = kk + 3 together with
                    ' Next makes the loop step by 4, so Nbl counts values, not lines. x values are
                    ' shifted by MXX before scaling.
                    For kk = 0 To Nbl - 1
                        g.DrawLine(Pen1, (BL(kk) - MXX) * (Size.Width - 60) / MXmax, BL(kk + 1) / MYpp * 500, (BL(kk + 2) - MXX) * (Size.Width - 60) / MXmax, BL(kk + 3) / MYpp * 500)
                        kk = kk + 3
                    Next
                    Pen1.Color = Color.Green
                    ' PL uses the same four-value layout, but each line is drawn from its x on the
                    ' axis (y = 0) to (PL(kk + 2), PL(kk + 3)); PL(kk + 1) plays no part in the
                    ' drawing.
                    For kk = 0 To Npl - 1
                        g.DrawLine(Pen1, (PL(kk) - MXX) * (Size.Width - 60) / MXmax, 0, (PL(kk + 2) - MXX) * (Size.Width - 60) / MXmax, PL(kk + 3) / MYpp * 500)
                        kk = kk + 3
                    Next
                    Pen1.Color = Color.Red
                    ' Unflipped for text, so each label's y is negated and raised 20 px above its
                    ' point.
                    g.ScaleTransform(1, -1)
                    ' m walks Area in storage order. Entry kk consumes areaCal(kk - 1) labels, so
                    ' labels pair with points only if the area routines stored them in entry
                    ' order.
                    m = 0
                    For kk = 1 To Nbaseline


                        ' Entries whose BL start x is nonzero get red labels; the others get
                        ' green, the colour of the PL lines.
                        If BL((kk - 1) * 4) <> 0 Then
                            jb.Color = Color.Red
                            For jj = 1 To areaCal(kk - 1)
                                g.DrawString(Area(m), f1, jb, (PosAreaX(m) - MXX) * (Size.Width - 60) / MXmax, -PosAreaY(m) / MYpp * 500 - 20)
                                m = m + 1
                            Next
                        Else
                            jb.Color = Color.Green
                            For jj = 1 To areaCal(kk - 1)
                                g.DrawString(Area(m), f1, jb, (PosAreaX(m) - MXX) * (Size.Width - 60) / MXmax, -PosAreaY(m) / MYpp * 500 - 20)
                                m = m + 1
                            Next
                            jb.Color = Color.Red
                        End If
                    Next
                    g.Dispose()
                    Pen1.Dispose()
                    jb.Dispose()
                    f1.Dispose()
                    End With
            End If
        End If
    End Sub

    ''' <summary>
    ''' Mbl indexes a line's first value in BL. The method sums YH minus that line over the samples
    ''' between its two x positions, stores one area per run of samples at or above the line, and
    ''' records the run count for this entry.
    ''' </summary>
    Private Sub AreaCalculation(ByVal Mbl As Integer)
        Dim X10 As Single, X11 As Single, Y11 As Single, X12 As Single, Y12 As Single
        Dim X20 As Single, X21 As Single, Y21 As Single, X22 As Single, Y22 As Single
        Dim TXver1 As Single, TXver2 As Single
        Dim baseline1 As Single, baseline2 As Single
        Dim TXver As Single
        Dim k, kk, kkk As Integer

        X11 = BL(Mbl)

        ' Sample k lies at k * time / 60, so this gives a fractional sample index. For example,
        ' time = 0.5 and X11 = 1.2 give 144, and Ceiling picks the first sample at or after the
        ' start.
        TXver1 = X11 * 60 / time
        X10 = (Math.Floor(TXver1)) * time / 60
        X12 = (Math.Ceiling(TXver1)) * time / 60
        Y11 = (X11 * YH(Math.Ceiling(TXver1)) - X10 * YH(Math.Ceiling(TXver1)) + X12 * YH(Math.Floor(TXver1)) - (X11 * YH(Math.Floor(TXver1)))) / (X12 - X10)

        X21 = BL(Mbl + 2)
        TXver2 = X21 * 60 / time
        X20 = (Math.Floor(TXver2)) * time / 60
        X22 = (Math.Ceiling(TXver2)) * time / 60
        Y21 = (X21 * YH(Math.Ceiling(TXver2)) - X20 * YH(Math.Ceiling(TXver2)) + X22 * YH(Math.Floor(TXver2)) - (X21 * YH(Math.Floor(TXver2)))) / (X22 - X20)

        Dim Area1, Area0, Area2 As Single
        Area0 = 0
        Area1 = 0
        Area2 = 0
        kk = 0
        kkk = 0
        ' The line's value at x is (x*y2 - x1*y2 + x2*y1 - x*y1) / (x2 - x1). For example, the
        ' points (0,0) and (2,4) give 2 at x = 1. The first sample in range picks the branch: at
        ' or above the line begins with a run to sum, below the line begins by skipping.
        If (YH(Math.Ceiling(TXver1))) - ((Math.Ceiling(TXver1) * time / 60 * BL(Mbl + 3) - BL(Mbl) * BL(Mbl + 3) + BL(Mbl + 2) * BL(Mbl + 1) - Math.Ceiling(TXver1) * time / 60 * BL(Mbl + 1)) / (BL(Mbl + 2) - BL(Mbl))) >= 0 Then
            'ベースラインより上のピ－クの場合
            For k = Math.Ceiling(TXver1) To Math.Floor(TXver2)
                ' This sums the excess over the line while samples stay at or above it; Area1 and
                ' TXver track the highest sample seen in the run.
                Do While YH(k) - (((k * time / 60) * BL(Mbl + 3) - (BL(Mbl) * BL(Mbl + 3)) + (BL(Mbl + 2) * BL(Mbl + 1)) - ((k * time / 60) * BL(Mbl + 1))) / (BL(Mbl + 2) - BL(Mbl))) >= 0 And k <= Math.Floor(TXver2)
                    Area0 = Area0 + YH(k) - (((k * time / 60) * BL(Mbl + 3) - (BL(Mbl) * BL(Mbl + 3)) + (BL(Mbl + 2) * BL(Mbl + 1)) - ((k * time / 60) * BL(Mbl + 1))) / (BL(Mbl + 2) - BL(Mbl)))
                    ' Changing the For variable inside the body is legal in VB. Next k still adds
                    ' 1 afterwards, which the step back at the end of the body makes up for.
                    k = k + 1
                    If YH(k) >= Area1 Then
                        Area1 = YH(k)
                        TXver = (k * time / 60)
                    End If
                Loop
                ' A run still at or above the line at the last sample in range ends the For here,
                ' so that run is never stored.
                If k > Math.Floor(TXver2) Then Exit For
                ' Every run is stored, the one the baseline starts in too.
                If kk >= 0 Then
                    ' The summed excess is multiplied by time. For example, excesses 1, 3 and 2
                    ' with time = 0.5 store 3. The label goes at the run's last sample, at that
                    ' sample's signal height.
                    Area0 = Area0 * time
                    Area(Narea) = Math.Round(Area0, 2)
                    PosAreaX(Narea) = (k - 1) * time / 60
                    PosAreaY(Narea) = YH(k - 1)
                    Narea = Narea + 1
                    kkk = kkk + 1
                    Area0 = 0
                    TXver = 0
                    Area1 = 0
                End If
                Area0 = 0
                TXver = 0
                Area1 = 0
                kk = kk + 1
                ' Skips samples at or below the line until the next run or the end of the range.
                Do While YH(k) - (((k * time / 60) * BL(Mbl + 3) - (BL(Mbl) * BL(Mbl + 3)) + (BL(Mbl + 2) * BL(Mbl + 1)) - ((k * time / 60) * BL(Mbl + 1))) / (BL(Mbl + 2) - BL(Mbl))) <= 0 And k <= Math.Floor(TXver2)
                    k = k + 1
                Loop
                If k > Math.Floor(TXver2) Then Exit For
                kk = kk + 1
                Area0 = 0
                TXver = 0
                Area1 = 0
                ' Steps back one, so after Next k the first sample above the baseline opens the
                ' next run.
                k = k - 1
            Next k
        Else
            'ベースラインより下のピ－クの場合
            For k = Math.Ceiling(TXver1) To Math.Floor(TXver2)
                ' With the first sample below the line, each pass first skips to a sample above it
                ' and then sums that run.
                Do While YH(k) - (((k * time / 60) * BL(Mbl + 3) - (BL(Mbl) * BL(Mbl + 3)) + (BL(Mbl + 2) * BL(Mbl + 1)) - ((k * time / 60) * BL(Mbl + 1))) / (BL(Mbl + 2) - BL(Mbl))) <= 0 And k <= Math.Floor(TXver2)
                    k = k + 1
                Loop
                If k > Math.Floor(TXver2) Then Exit For
                kk = kk + 1
                Area0 = 0
                TXver = 0
                Area1 = 0
                Do While YH(k) - (((k * time / 60) * BL(Mbl + 3) - (BL(Mbl) * BL(Mbl + 3)) + (BL(Mbl + 2) * BL(Mbl + 1)) - ((k * time / 60) * BL(Mbl + 1))) / (BL(Mbl + 2) - BL(Mbl))) >= 0 And k <= Math.Floor(TXver2)
                    Area0 = Area0 + YH(k) - (((k * time / 60) * BL(Mbl + 3) - (BL(Mbl) * BL(Mbl + 3)) + (BL(Mbl + 2) * BL(Mbl + 1)) - ((k * time / 60) * BL(Mbl + 1))) / (BL(Mbl + 2) - BL(Mbl)))
                    k = k + 1
                    If YH(k) >= Area1 Then
                        Area1 = YH(k)
                        TXver = (k * time / 60)
                    End If
                Loop
                If k > Math.Floor(TXver2) Then Exit For
                ' kk was already raised before the run, so this test holds for every run that ends
                ' on a sample below the line. No step back is needed, because the sample Next
                ' passes over is that known-below one.
                If kk >= 1 Then
                    Area0 = Area0 * time
                    Area(Narea) = Math.Round(Area0, 2)
                    PosAreaX(Narea) = (k - 1) * time / 60
                    PosAreaY(Narea) = YH(k - 1)
                    Narea = Narea + 1
                    kkk = kkk + 1
                    Area0 = 0
                    TXver = 0
                    Area1 = 0
                End If
                Area0 = 0
                TXver = 0
                Area1 = 0
                kk = kk + 1
            Next k
        End If
        ' Records how many areas this entry added, so the drawing loop knows how many labels to
        ' consume.
        areaCal(Nbaseline) = kkk
        Nbaseline = Nbaseline + 1
    End Sub
    ''' <summary>
    ''' Mpl indexes a line's first value in PL, and the area lies between the previous line (Mpl -
    ''' 4) and this one. With Mpl = 0 there is no previous line, and only an empty entry is
    ''' recorded.
    ''' </summary>
    Private Sub PAreaCalculation(ByVal Mpl As Integer)
        Dim X10 As Single, X11 As Single, Y11 As Single, X12 As Single, Y12 As Single
        Dim X20 As Single, X21 As Single, Y21 As Single, X22 As Single, Y22 As Single
        Dim TXver1 As Single, TXver2 As Single
        Dim baseline1 As Single, baseline2 As Single
        Dim k, ll, kkk As Integer
        Dim Area1, Area0, Area2, Tver1, Tver2 As Single
        Dim kkkk As Integer
        Dim Tn As Boolean
        Area0 = 0
        Tn = False
        kkk = 0
        kkkk = Nbaseline
        If Mpl > 0 Then
            X11 = PL(Mpl - 4)
            TXver1 = X11 * 60 / time
            X10 = (Math.Floor(TXver1)) * time / 60
            X12 = (Math.Ceiling(TXver1)) * time / 60
            ' Y11 and Y21 interpolate the signal at the two lines' x positions. For example,
            ' samples 2 and 4 at times 1 and 2 give (1.5*4 - 1*4 + 2*2 - 1.5*2) / 1 = 3 at x =
            ' 1.5.
            Y11 = (X11 * YH(Math.Ceiling(TXver1)) - X10 * YH(Math.Ceiling(TXver1)) + X12 * YH(Math.Floor(TXver1)) - (X11 * YH(Math.Floor(TXver1)))) / (X12 - X10)

            X21 = PL(Mpl)
            TXver2 = X21 * 60 / time
            X20 = (Math.Floor(TXver2)) * time / 60
            X22 = (Math.Ceiling(TXver2)) * time / 60
            Y21 = (X21 * YH(Math.Ceiling(TXver2)) - X20 * YH(Math.Ceiling(TXver2)) + X22 * YH(Math.Floor(TXver2)) - (X21 * YH(Math.Floor(TXver2)))) / (X22 - X20)


                ' A BL line qualifies when its x range holds both lines and it lies at or below
                ' both lines' second values (PL(Mpl - 3) and PL(Mpl + 1)). Every qualifying line
                ' adds its own area.
                For k = 1 To Nbaseline
                    If (PL(Mpl) >= BL((k - 1) * 4)) And (PL(Mpl) <= BL((k - 1) * 4 + 2)) And (PL(Mpl - 4) >= BL((k - 1) * 4)) And (PL(Mpl - 4) <= BL((k - 1) * 4 + 2)) Then
                        If PL(Mpl - 4 + 1) - ((X11 * BL((k - 1) * 4 + 3) - (BL((k - 1) * 4) * BL((k - 1) * 4 + 3)) + (BL((k - 1) * 4 + 2) * BL((k - 1) * 4 + 1)) - (X11 * BL((k - 1) * 4 + 1))) / (BL((k - 1) * 4 + 2) - BL((k - 1) * 4))) >= 0 And PL(Mpl + 1) - ((X21 * BL((k - 1) * 4 + 3) - (BL((k - 1) * 4) * BL((k - 1) * 4 + 3)) + (BL((k - 1) * 4 + 2) * BL((k - 1) * 4 + 1)) - (X21 * BL((k - 1) * 4 + 1))) / (BL((k - 1) * 4 + 2) - BL((k - 1) * 4))) >= 0 Then
                            Tn = True
                            Area0 = 0

                            ' Only samples above the line add to the sum; samples below it add
                            ' nothing rather than reduce the total.
                            For ll = Math.Ceiling(TXver1) To Math.Floor(TXver2)
                            If YH(ll) - ((ll * time / 60 * BL((k - 1) * 4 + 3) - (BL((k - 1) * 4) * BL((k - 1) * 4 + 3)) + (BL((k - 1) * 4 + 2) * BL((k - 1) * 4 + 1)) - (ll * time / 60 * BL((k - 1) * 4 + 1))) / (BL((k - 1) * 4 + 2) - BL((k - 1) * 4))) >= 0 Then
                                Area0 = Area0 + YH(ll) - ((ll * time / 60 * BL((k - 1) * 4 + 3) - (BL((k - 1) * 4) * BL((k - 1) * 4 + 3)) + (BL((k - 1) * 4 + 2) * BL((k - 1) * 4 + 1)) - (ll * time / 60 * BL((k - 1) * 4 + 1))) / (BL((k - 1) * 4 + 2) - BL((k - 1) * 4)))
                            End If
                            Next ll

                        ' TXver1 * time / 60 equals X11, so the interpolated end points add half
                        ' their positive excess, weighting each end the way a trapezoid does.
                        If Y11 - ((TXver1 * time / 60 * BL((k - 1) * 4 + 3) - (BL((k - 1) * 4) * BL((k - 1) * 4 + 3)) + (BL((k - 1) * 4 + 2) * BL((k - 1) * 4 + 1)) - (TXver1 * time / 60 * BL((k - 1) * 4 + 1))) / (BL((k - 1) * 4 + 2) - BL((k - 1) * 4))) >= 0 Then
                            Area0 = Area0 + (Y11 - ((TXver1 * time / 60 * BL((k - 1) * 4 + 3) - (BL((k - 1) * 4) * BL((k - 1) * 4 + 3)) + (BL((k - 1) * 4 + 2) * BL((k - 1) * 4 + 1)) - (TXver1 * time / 60 * BL((k - 1) * 4 + 1))) / (BL((k - 1) * 4 + 2) - BL((k - 1) * 4)))) / 2
                        End If

                        If Y21 - ((TXver2 * time / 60 * BL((k - 1) * 4 + 3) - (BL((k - 1) * 4) * BL((k - 1) * 4 + 3)) + (BL((k - 1) * 4 + 2) * BL((k - 1) * 4 + 1)) - (TXver2 * time / 60 * BL((k - 1) * 4 + 1))) / (BL((k - 1) * 4 + 2) - BL((k - 1) * 4))) >= 0 Then
                            Area0 = Area0 + (Y21 - ((TXver2 * time / 60 * BL((k - 1) * 4 + 3) - (BL((k - 1) * 4) * BL((k - 1) * 4 + 3)) + (BL((k - 1) * 4 + 2) * BL((k - 1) * 4 + 1)) - (TXver2 * time / 60 * BL((k - 1) * 4 + 1))) / (BL((k - 1) * 4 + 2) - BL((k - 1) * 4)))) / 2
                        End If

                        Area0 = Area0 * time
                        Area(Narea) = Math.Round(Area0, 2)
                        ' The label height is the mean of the line's heights at the two x
                        ' positions, and the label x sits a third of the way from the previous
                        ' line.
                        Area2 = (((TXver1 * time / 60 * BL((k - 1) * 4 + 3) - (BL((k - 1) * 4) * BL((k - 1) * 4 + 3)) + (BL((k - 1) * 4 + 2) * BL((k - 1) * 4 + 1)) - (TXver1 * time / 60 * BL((k - 1) * 4 + 1))) / (BL((k - 1) * 4 + 2) - BL((k - 1) * 4))) + ((TXver2 * time / 60 * BL((k - 1) * 4 + 3) - (BL((k - 1) * 4) * BL((k - 1) * 4 + 3)) + (BL((k - 1) * 4 + 2) * BL((k - 1) * 4 + 1)) - (TXver2 * time / 60 * BL((k - 1) * 4 + 1))) / (BL((k - 1) * 4 + 2) - BL((k - 1) * 4)))) / 2
                        PosAreaY(Narea) = Area2
                        PosAreaX(Narea) = (TXver1 + (TXver2 - TXver1) / 3) * time / 60
                        Narea = Narea + 1
                        kkk = kkk + 1

                    End If

                End If
            Next k
            ' When no baseline lies under both lines, the signal is summed against zero, times
            ' the sample interval, and the label sits on the time axis.
            If Tn = False Then
                ' The raw sum is stored only when the previous line's x and its second value are
                ' both nonzero.
                If (PL(Mpl - 4) <> 0) And (PL(Mpl - 4 + 1) <> 0) Then
                Area0 = 0
                For k = Math.Ceiling(TXver1) To Math.Floor(TXver2)
                    Area0 = Area0 + YH(k)
                Next k
                Area0 = Area0 * time
                Area(Narea) = Math.Round(Area0, 2)
                PosAreaX(Narea) = (TXver1 + (TXver2 - TXver1) / 3) * time / 60
                PosAreaY(Narea) = 0
                Narea = Narea + 1
                kkk = kkk + 1
                Area0 = 0
            End If
            End If

            areaCal(Nbaseline) = kkk
            Nbaseline = Nbaseline + 1

            Area0 = 0

        Else
            ' The first line has no partner, so it gets an entry of zero areas, which keeps later
            ' areaCal entries aligned with the call order.
            areaCal(Nbaseline) = kkk
            Nbaseline = Nbaseline + 1
            Area0 = 0
        End If
    End Sub

End Class
