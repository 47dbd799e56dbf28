' Redraws the chart in PictureBox1 when a mouse button is released. What happens depends on the
' mode text in ToolStripComboBox1 and on which tool button is checked. In "ASC"/"HP" mode with
' ToolStripButton2, a left release zooms to the span between posX1 and the release point and saves
' a snapshot in the K arrays, and a right release restores the previous snapshot. With
' ToolStripButton8, a left release records a line in BL or PL and a right release removes the
' newest one. In "MS" mode, X windows are pushed onto or popped from syukusyou and passed to
' drawgraphic.
Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' All drawing goes into a new bitmap assigned to PictureBox1.Image, so what is drawn stays on
    ''' screen until the next release replaces it.
    ''' </summary>
    Private Sub PictureBox1_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles PictureBox1.MouseUp

        ' "ASC" and "HP" share the sample-chart code below; any mode text other than these and
        ' "MS" makes the handler do nothing.
        If ToolStripComboBox1.Text = "ASC" Or ToolStripComboBox1.Text = "HP" Then


            Dim i As Integer
            Dim pos1, pos2 As Integer

            ' A right release steps back one level: one zoom with ToolStripButton2, or one
            ' recorded line with ToolStripButton8. If both buttons are checked, only the zoom
            ' branch runs, because it is tested first.
            If e.Button = Windows.Forms.MouseButtons.Right Then

                ' Label1 is hidden only when neither tool is active; with a tool active, its
                ' visibility is left as it was.
                If ToolStripButton2.Checked = False And ToolStripButton8.Checked = False Then
                    Label1.Visible = False
                End If


                Dim KKpos As Integer

                ' KKpos is the write index into YR for the restored samples, so the restored view
                ' begins at YR(0).
                KKpos = 0
                If ToolStripButton2.Checked = True Then
                    ' A zoom can be undone only while KKcounter is above 0; at 0 the handler exits
                    ' and the picture is left as it was.
                    If KKcounter <> 0 Then
                        With PictureBox1
                            ' Every redraw replaces the picture with a new bitmap the size of the
                            ' control, disposing the old one first so its GDI+ resources are
                            ' released at once.
                            If .Image IsNot Nothing Then .Image.Dispose()
                            .Image = New Bitmap(.Width, .Height)
                            Dim myGraphics As Graphics = Graphics.FromImage(.Image)
                            Dim myPen As New Pen(System.Drawing.Color.Blue, 1)
                            Dim myBrush As New SolidBrush(Color.Blue)
                            Dim myfont As New Font("times new roman", 12)

                            '現時点のインデックスに分割ペアーを取得
                            KKcounter = KKcounter - 1
                            ' After the decrement, KKcounter indexes the snapshot of the view the
                            ' current one was zoomed from. With KKcounter at 1 this is slot 0,
                            ' which this handler never writes. As the loop below shows, Kposition1
                            ' and Kposition2 are inclusive sample indexes into YH.
                            pos1 = Kposition1(KKcounter)
                            pos2 = Kposition2(KKcounter)

                            Dim ii As Integer

                            ' Re-copies the inclusive range: pos1 120 and pos2 300 fill YR(0) to
                            ' YR(180) and leave KKpos at 181. Entries of YR past that keep their
                            ' old values.
                            For ii = pos1 To pos2
                                YR(KKpos) = YH(ii) '分割活用値を生成
                                KKpos = KKpos + 1
                            Next

                            '傾向グラフの計算
                            YRpp = KYpp(KKcounter)
                            ' The snapshot is applied twice: to YRpp, Xmax and XX, which draw this
                            ' redraw's trace, lines and ticks, and to the M fields, which the area
                            ' labels and the ToolStripButton8 branches read as the current view.
                            Xmax = KXmax(KKcounter) ' X軸数値：分単位
                            XX = KXX(KKcounter)

                            MYpp = KYpp(KKcounter)
                            MXmax = KXmax(KKcounter) ' X軸数値：分単位
                            MXX = KXX(KKcounter)
                            Mrow = Krow(KKcounter)

                            '座標設定とグラフ表示
                            myGraphics.TranslateTransform(30, PictureBox1.Height * 0.8)
                            ' The origin moves 30 px in from the left and down to 80% of the
                            ' control height, and the flip makes positive values go up. For
                            ' example, with a 500 px tall box the zero line sits at pixel row 400.
                            myGraphics.ScaleTransform(1, -1)
                            ' The horizontal axis spans the form width, and the vertical axis runs
                            ' a full control height both above and below the origin; whatever
                            ' falls outside the bitmap is clipped.
                            myGraphics.DrawLine(myPen, 0, 0, Me.Size.Width, 0)
                            myGraphics.DrawLine(myPen, 0, -1 * PictureBox1.Height, 0, PictureBox1.Height)
                            ' Flipped back before drawing text so strings are not mirrored. Ticks
                            ' at -10 * i therefore appear above the axis and those at +10 * i
                            ' below it, labelled as negative values.
                            myGraphics.ScaleTransform(1, -1)

                            'X軸目盛
                            For i = 0 To 100
                                ' Draws 101 X ticks spaced kizami px apart. Every fifth tick is
                                ' longer and labelled XX + i * Xmax / 100, so the labels run from
                                ' XX to XX + Xmax; with XX 2 and Xmax 10, tick 50 reads 7.
                                If i Mod 5 = 0 Then
                                    myGraphics.DrawLine(myPen, i * kizami, 0, i * kizami, 7)
                                    myGraphics.DrawString(Math.Round(XX + i * Xmax / 100, 2), myfont, myBrush, i * kizami, 4)
                                Else
                                    myGraphics.DrawLine(myPen, i * kizami, 0, i * kizami, 4)
                                End If
                            Next

                            ' The unit label sits 70 px left of the form's right edge. Text is
                            ' drawn in the Y-down state here, so the offset of 14 places it below
                            ' the axis.
                            myGraphics.DrawString("min", myfont, myBrush, Me.Size.Width - 70, 14)

                            'Y軸目盛

                            For i = 0 To 50
                                ' Every fifth tick gets a label rounded to three decimals, with
                                ' the negated value on the matching tick below the axis. Shorter
                                ' unlabelled ticks fill the gaps on both sides.
                                If i Mod 5 = 0 Then
                                    myGraphics.DrawLine(myPen, 0, -10 * i, 7, -10 * i)
                                    myGraphics.DrawString(Math.Round(i * YRpp / 50, 3), myfont, myBrush, -30, -10 * i - 6)
                                    myGraphics.DrawLine(myPen, 0, +10 * i, 7, +10 * i)
                                    myGraphics.DrawString(Math.Round(-i * YRpp / 50, 3), myfont, myBrush, -30, +10 * i - 6)

                                Else
                                    myGraphics.DrawLine(myPen, 0, +10 * i, 4, +10 * i)
                                    myGraphics.DrawLine(myPen, 0, -10 * i, 4, -10 * i)
                                End If
                            Next

                            ' Flips back to Y-up so that the trace and the stored lines can use
                            ' positive heights directly.
                            myGraphics.ScaleTransform(1, -1)
                            '型取り
                            For i = 0 To Krow(KKcounter) - 2
                                ' Each neighbouring pair of YR samples becomes one segment, so
                                ' Krow(KKcounter) - 1 segments are drawn, none for 0 or 1 rows. Y
                                ' is value / YRpp * 500 px. X is the offset i * time / 60 in axis
                                ' units, scaled by (width - 60) / Xmax. For example, time 1, width
                                ' 660 and Xmax 10 place sample 300 at 5 units, 300 px. The Integer
                                ' targets round to whole pixels.
                                Dim Yd1, Yd2, Xd1, Xd2 As Integer
                                Yd1 = (YR(i) / YRpp) * 500
                                Yd2 = (YR(i + 1) / YRpp) * 500
                                Xd1 = ((i * time / 60) * (Me.Size.Width - 60) / Xmax)
                                Xd2 = (((i + 1) * time / 60) * (Me.Size.Width - 60) / Xmax)
                                myGraphics.DrawLine(myPen, Xd1, Yd1, Xd2, Yd2)
                            Next

                            '基線表示1

                            myPen.Color = Color.Red

                            ' BL is read in groups of four: start X, start Y, end X, end Y. X is
                            ' shifted by the view start XX and scaled like the trace; Y is scaled
                            ' by YRpp to the same 500 px height.
                            For i = 0 To Nbl - 1 Step 4
                                myGraphics.DrawLine(myPen, (BL(i) - XX) * (Me.Size.Width - 60) / Xmax, BL(i + 1) / YRpp * 500, (BL(i + 2) - XX) * (Me.Size.Width - 60) / Xmax, BL(i + 3) / YRpp * 500)
                            Next

                            'ピーク表示1

                            myPen.Color = Color.Green

                            ' Each PL group is drawn from the axis at its first X up to the point
                            ' (third value, fourth value); its second value is not used for
                            ' drawing.
                            For i = 0 To Npl - 1 Step 4
                                myGraphics.DrawLine(myPen, (PL(i) - XX) * (Me.Size.Width - 60) / Xmax, 0, (PL(i + 2) - XX) * (Me.Size.Width - 60) / Xmax, (PL(i + 3) / YRpp * 500))
                            Next

                            myPen.Color = Color.Red

                            ' Returns to Y-down so the label text is upright, which is why each
                            ' label's Y is negated below.
                            myGraphics.ScaleTransform(1, -1)

                            '面積表示1
                            Dim ee, k As Integer
                            ' ee walks Area, PosAreaX and PosAreaY across all groups, with group k
                            ' owning the next areaCal(k - 1) entries. A non-zero first BL value
                            ' marks a baseline group, labelled red; a zero marks a peak-split
                            ' group, labelled green. Labels sit 20 px above their point, so
                            ' PosAreaY equal to MYpp lands at 520 px above the axis.
                            ee = 0
                            For k = 1 To Nbaseline
                                If BL((k - 1) * 4) <> 0 Then
                                    myBrush.Color = Color.Red
                                    For i = 1 To areaCal(k - 1)
                                        myGraphics.DrawString(Area(ee), myfont, myBrush, (PosAreaX(ee) - MXX) * (Me.Size.Width - 60) / MXmax, (PosAreaY(ee) / MYpp * 500 * -1) - 20)
                                        ee = ee + 1
                                    Next
                                Else
                                    myBrush.Color = Color.Green
                                    For i = 1 To areaCal(k - 1)
                                        myGraphics.DrawString(Area(ee), myfont, myBrush, (PosAreaX(ee) - MXX) * (Me.Size.Width - 60) / MXmax, (PosAreaY(ee) / MYpp * 500 * -1) - 20)
                                        ee = ee + 1
                                    Next
                                    myBrush.Color = Color.Red
                                End If
                            Next

                            ' The Graphics, pen, brush and font are created for each redraw and
                            ' disposed here; the bitmap itself stays with PictureBox1.
                            myGraphics.Dispose()
                            myPen.Dispose()
                            myBrush.Dispose()
                            myfont.Dispose()

                        End With
                    Else
                        Exit Sub
                    End If

                ElseIf ToolStripButton8.Checked = True Then
                    ' A recorded line can be removed only while Nbaseline is non-zero; otherwise
                    ' the handler exits and the picture is left as it was.
                    If Nbaseline <> 0 Then
                        With PictureBox1
                            If .Image IsNot Nothing Then .Image.Dispose()
                            .Image = New Bitmap(.Width, .Height)
                            Dim myGraphics As Graphics = Graphics.FromImage(.Image)
                            Dim myPen As New Pen(System.Drawing.Color.Blue, 1)
                            Dim myBrush As New SolidBrush(Color.Blue)
                            Dim myfont As New Font("times new roman", 12)

                            '座標設定とグラフ表示
                            myGraphics.TranslateTransform(30, PictureBox1.Height * 0.8)
                            myGraphics.ScaleTransform(1, -1)
                            myGraphics.DrawLine(myPen, 0, 0, Me.Size.Width, 0)
                            myGraphics.DrawLine(myPen, 0, -1 * PictureBox1.Height, 0, PictureBox1.Height)

                            ' Each add below writes four values to both BL and PL, one group real
                            ' and the other zeros. Dropping the last four of each therefore keeps
                            ' the two arrays aligned group for group.
                            If Nbl > 0 Then
                                BL(Nbl - 1) = 0
                                BL(Nbl - 2) = 0
                                BL(Nbl - 3) = 0
                                BL(Nbl - 4) = 0

                                Nbl = Nbl - 4
                            End If

                            ' Nbaseline is decremented first so that areaCal(Nbaseline) is the
                            ' label count of the removed group. For example, going from 3 to 2
                            ' subtracts areaCal(2) from Narea.
                            Nbaseline = Nbaseline - 1
                            Narea = Narea - areaCal(Nbaseline)

                            If Npl > 0 Then
                                PL(Npl - 1) = 0
                                PL(Npl - 2) = 0
                                PL(Npl - 3) = 0
                                PL(Npl - 4) = 0

                                Npl = Npl - 4
                            End If

                            ' The removal happens before anything is drawn, so the redraw below no
                            ' longer shows the removed line or its area labels.
                            myGraphics.ScaleTransform(1, -1)

                            'X軸目盛
                            For i = 0 To 100
                                If i Mod 5 = 0 Then
                                    myGraphics.DrawLine(myPen, i * kizami, 0, i * kizami, 7)
                                    ' Ticks here use MXX and MXmax, the view set by the last zoom
                                    ' or undo; this branch never changes them.
                                    myGraphics.DrawString(Math.Round(MXX + i * MXmax / 100, 2), myfont, myBrush, i * kizami, 4)
                                Else
                                    myGraphics.DrawLine(myPen, i * kizami, 0, i * kizami, 4)
                                End If
                            Next

                            myGraphics.DrawString("min", myfont, myBrush, Me.Size.Width - 70, 14)

                            'Y軸目盛

                            For i = 0 To 50
                                If i Mod 5 = 0 Then
                                    myGraphics.DrawLine(myPen, 0, -10 * i, 7, -10 * i)
                                    myGraphics.DrawString(Math.Round(i * MYpp / 50, 3), myfont, myBrush, -30, -10 * i - 6)
                                    myGraphics.DrawLine(myPen, 0, +10 * i, 7, +10 * i)
                                    myGraphics.DrawString(Math.Round(-i * MYpp / 50, 3), myfont, myBrush, -30, +10 * i - 6)

                                Else
                                    myGraphics.DrawLine(myPen, 0, +10 * i, 4, +10 * i)
                                    myGraphics.DrawLine(myPen, 0, -10 * i, 4, -10 * i)
                                End If
                            Next

                            myGraphics.ScaleTransform(1, -1)
                            ''型取り
                            For i = 0 To Mrow - 2
                                Dim Yd1, Yd2, Xd1, Xd2 As Integer
                                Yd1 = (YR(i) / MYpp) * 500
                                Yd2 = (YR(i + 1) / MYpp) * 500
                                Xd1 = ((i * time / 60) * (Me.Size.Width - 60) / MXmax)
                                Xd2 = (((i + 1) * time / 60) * (Me.Size.Width - 60) / MXmax)
                                myGraphics.DrawLine(myPen, Xd1, Yd1, Xd2, Yd2)

                            Next
                            ''基線表示2

                            myPen.Color = Color.Red

                            For i = 0 To Nbl - 1 Step 4
                                myGraphics.DrawLine(myPen, (BL(i) - MXX) * (Me.Size.Width - 60) / MXmax, BL(i + 1) / MYpp * 500, (BL(i + 2) - MXX) * (Me.Size.Width - 60) / MXmax, BL(i + 3) / MYpp * 500)
                            Next

                            ''ピーク表示2

                            myPen.Color = Color.Green

                            For i = 0 To Npl - 1 Step 4
                                myGraphics.DrawLine(myPen, (PL(i) - MXX) * (Me.Size.Width - 60) / MXmax, 0, (PL(i + 2) - MXX) * (Me.Size.Width - 60) / MXmax, (PL(i + 3) / MYpp * 500))
                            Next

                            myPen.Color = Color.Red

                            myGraphics.ScaleTransform(1, -1)

                            ''面積表示2
                            Dim ee, k As Integer
                            ee = 0
                            ' This is the same label pass as in the zoom branch, now covering one
                            ' group fewer.
                            For k = 1 To Nbaseline
                                If BL((k - 1) * 4) <> 0 Then
                                    myBrush.Color = Color.Red
                                    For i = 1 To areaCal(k - 1)
                                        myGraphics.DrawString(Area(ee), myfont, myBrush, (PosAreaX(ee) - MXX) * (Me.Size.Width - 60) / MXmax, (PosAreaY(ee) / MYpp * 500 * -1) - 20)
                                        ee = ee + 1
                                    Next
                                Else
                                    myBrush.Color = Color.Green
                                    For i = 1 To areaCal(k - 1)
                                        myGraphics.DrawString(Area(ee), myfont, myBrush, (PosAreaX(ee) - MXX) * (Me.Size.Width - 60) / MXmax, (PosAreaY(ee) / MYpp * 500 * -1) - 20)
                                        ee = ee + 1
                                    Next
                                    myBrush.Color = Color.Red
                                End If
                            Next
                            myGraphics.Dispose()
                            myPen.Dispose()
                            myBrush.Dispose()
                            myfont.Dispose()

                        End With
                    Else
                        Exit Sub
                    End If
                End If

            ElseIf e.Button = Windows.Forms.MouseButtons.Left Then

                '型取り範囲を選択

                If ToolStripButton2.Checked = True Then

                    ' Converts the release point to chart pixels: X measured from the 30 px left
                    ' margin, Y measured upward from the axis at 80% height. posX1 and posY1 are
                    ' read but not set in this handler.
                    posX2 = e.X - 30
                    posY2 = PictureBox1.Height * 0.8 - e.Y

                    ' A release that shares either its X or its Y with the press point does not
                    ' zoom, so a plain click leaves the picture unchanged.
                    If posX1 <> posX2 And posY1 <> posY2 Then

                        ' Ensures posX1 <= posX2 so that a right-to-left drag selects the same
                        ' span; the Y values are not used after this.
                        If posX2 < posX1 Then
                            Dim temp As Integer
                            temp = posX1
                            posX1 = posX2
                            posX2 = temp
                        End If

                        With PictureBox1

                            If .Image IsNot Nothing Then .Image.Dispose()
                            .Image = New Bitmap(.Width, .Height)
                            Dim myGraphics As Graphics = Graphics.FromImage(.Image)
                            Dim myPen As New Pen(System.Drawing.Color.Blue, 1)
                            Dim myBrush As New SolidBrush(Color.Blue)
                            Dim myfont As New Font("times new roman", 12)

                            '型取りデータのクリア

                            For i = row To UBound(Y)
                                ' Clears Y from index row upward; after drawing, the whole of Y is
                                ' rewritten from YR.
                                Y(i) = 0
                            Next

                            ' Rrow counts the samples copied into YR for the new view.
                            Rrow = 0
                            ' KK is the snapshot slot for the new view, one above the current
                            ' level.
                            KK = KKcounter + 1
                            ' Converts the press X to a sample index: pixels become axis units via
                            ' Xmax / (width - 60), the view start XX is added, and the result is
                            ' multiplied by 60 / time. Width 660, Xmax 10, XX 0, time 1 and posX1
                            ' 120 give 2 units, index 120. These lines use the old XX and Xmax, so
                            ' they must run before both are replaced below.
                            Kposition1(KK) = ((posX1 * Xmax) / (Me.Size.Width - 60) + XX) * 60 / time
                            Kposition2(KK) = ((posX2 * Xmax) / (Me.Size.Width - 60) + XX) * 60 / time

                            ' Uses the same expressions as the two lines above, rounded to
                            ' Integer, so an undo copies exactly these samples.
                            For i = ((posX1 * Xmax) / (Me.Size.Width - 60) + XX) * 60 / time To ((posX2 * Xmax) / (Me.Size.Width - 60) + XX) * 60 / time
                                ' YR is filled from index 0, so the new view starts at the
                                ' selection start; indexes 120 to 300 give Rrow 181.
                                YR(Rrow) = YH(i)
                                Rrow = Rrow + 1
                            Next

                            Dim Xrange, ymax As Single

                            '傾向グラフの計算
                            Xrange = Math.Ceiling(Rrow * time / 60)

                            ' Xrange is the selection length in axis units, rounded up. For
                            ' example, 181 samples at time 1 give 3.02, so 4; this becomes the
                            ' full width of the new view.
                            MXmax = Xrange
                            Mrow = Rrow

                            ' ymax starts at |YR(0)| and keeps the largest magnitude, so negative
                            ' swings set the scale as well.
                            ymax = Math.Abs(YR(0))
                            For i = 0 To Rrow - 1
                                If Math.Abs(YR(i)) > ymax Then
                                    ymax = Math.Abs(YR(i))
                                End If
                            Next
                            If ymax = 0 Then ymax = 1
                            ' The largest magnitude in the selection becomes full scale (1 for a
                            ' flat zero selection). It plots at 500 px, the top Y tick (50 ticks
                            ' of 10 px labelled i * YRpp / 50).
                            YRpp = ymax
                            MYpp = YRpp

                            '傾向グラフの作成
                            myGraphics.TranslateTransform(30, PictureBox1.Height * 0.8)
                            myGraphics.ScaleTransform(1, -1)
                            myGraphics.DrawLine(myPen, 0, 0, Me.Size.Width, 0)
                            myGraphics.DrawLine(myPen, 0, -1 * PictureBox1.Height, 0, PictureBox1.Height)

                            myGraphics.ScaleTransform(1, -1)

                            'X軸目盛
                            Me.XX = (posX1 * Xmax) / (Me.Size.Width - 60) + XX

                            ' XX now holds the axis value at the press point, computed with the
                            ' old Xmax. MXX follows it so that later ToolStripButton8 redraws
                            ' start at the same place.
                            MXX = XX
                            For i = 0 To 100
                                If i Mod 5 = 0 Then
                                    myGraphics.DrawLine(myPen, i * kizami, 0, i * kizami, 7)
                                    ' Labels use Xrange, the new width, because Xmax keeps the old
                                    ' width until drawing is finished.
                                    myGraphics.DrawString(Math.Round(XX + i * Xrange / 100, 2), myfont, myBrush, i * kizami, 4)
                                Else
                                    myGraphics.DrawLine(myPen, i * kizami, 0, i * kizami, 4)
                                End If
                            Next

                            myGraphics.DrawString("min", myfont, myBrush, Me.Size.Width - 70, 14)
                            'Y軸目盛
                            For i = 0 To 50
                                If i Mod 5 = 0 Then
                                    myGraphics.DrawLine(myPen, 0, -10 * i, 7, -10 * i)
                                    myGraphics.DrawString(Math.Round(i * YRpp / 50, 3), myfont, myBrush, -30, -10 * i - 6)
                                    myGraphics.DrawLine(myPen, 0, +10 * i, 7, +10 * i)
                                    myGraphics.DrawString(Math.Round(-i * YRpp / 50, 3), myfont, myBrush, -30, +10 * i - 6)

                                Else
                                    myGraphics.DrawLine(myPen, 0, +10 * i, 4, +10 * i)
                                    myGraphics.DrawLine(myPen, 0, -10 * i, 4, -10 * i)
                                End If

                            Next

                            myGraphics.ScaleTransform(1, -1)

                            '型取り
                            For i = 0 To Rrow - 2
                                Dim Yd1, Yd2, Xd1, Xd2 As Integer
                                Yd1 = (YR(i) / YRpp) * 500
                                Yd2 = (YR(i + 1) / YRpp) * 500
                                ' X is scaled by Xrange, the new view width, so the selection
                                ' fills the plotted span of width - 60 px.
                                Xd1 = ((i * time / 60) * (Me.Size.Width - 60) / Xrange)
                                Xd2 = (((i + 1) * time / 60) * (Me.Size.Width - 60) / Xrange)
                                myGraphics.DrawLine(myPen, Xd1, Yd1, Xd2, Yd2)
                            Next

                            '基線表示1

                            myPen.Color = Color.Red

                            For i = 0 To Nbl - 1 Step 4
                                ' Existing lines are redrawn against the new view, so lines
                                ' outside the selection land beyond the bitmap and are clipped.
                                myGraphics.DrawLine(myPen, (BL(i) - XX) * (Me.Size.Width - 60) / Xrange, BL(i + 1) / YRpp * 500, (BL(i + 2) - XX) * (Me.Size.Width - 60) / Xrange, BL(i + 3) / YRpp * 500)
                            Next

                            'ピーク表示1

                            myPen.Color = Color.Green

                            For i = 0 To Npl - 1 Step 4
                                myGraphics.DrawLine(myPen, (PL(i) - XX) * (Me.Size.Width - 60) / Xrange, 0, (PL(i + 2) - XX) * (Me.Size.Width - 60) / Xrange, (PL(i + 3) / YRpp * 500))
                            Next

                            myPen.Color = Color.Red

                            myGraphics.ScaleTransform(1, -1)

                            '面積表示1
                            Dim ee, k As Integer
                            ee = 0
                            For k = 1 To Nbaseline
                                If BL((k - 1) * 4) <> 0 Then
                                    myBrush.Color = Color.Red
                                    For i = 1 To areaCal(k - 1)
                                        myGraphics.DrawString(Area(ee), myfont, myBrush, (PosAreaX(ee) - MXX) * (Me.Size.Width - 60) / MXmax, (PosAreaY(ee) / MYpp * 500 * -1) - 20)
                                        ee = ee + 1
                                    Next
                                Else
                                    myBrush.Color = Color.Green
                                    For i = 1 To areaCal(k - 1)
                                        myGraphics.DrawString(Area(ee), myfont, myBrush, (PosAreaX(ee) - MXX) * (Me.Size.Width - 60) / MXmax, (PosAreaY(ee) / MYpp * 500 * -1) - 20)
                                        ee = ee + 1
                                    Next
                                    myBrush.Color = Color.Red
                                End If
                            Next

                            myGraphics.Dispose()
                            myPen.Dispose()
                            myBrush.Dispose()
                            myfont.Dispose()

                            ' Y gets the first Rrow values of YR and zeros after them, so it holds
                            ' exactly the zoomed samples.
                            For i = 0 To UBound(Y)
                                If i <= Rrow - 1 Then
                                    Y(i) = YR(i)
                                Else
                                    Y(i) = 0
                                End If

                            Next

                            ' row, Xmax and Ypp take the new view only now, after every drawing
                            ' step has finished reading the old Xmax.
                            row = Rrow
                            Xmax = Xrange

                            Ypp = YRpp
                            ' Stores a snapshot of this view for undo at slot KK, the one above the view
                            ' it was zoomed from, so a zoom after a step back replaces the stale slot.
                            Krow(KK) = row
                            KXmax(KK) = Xmax
                            KYpp(KK) = Ypp
                            KXX(KK) = XX
                            ' KK moves past the slot just filled and KKcounter rises to that
                            ' slot's index, e.g. from 0 to 1 after the first zoom, so the next
                            ' undo reads the slot below it.
                            KK = KK + 1
                            KKcounter += 1
                        End With
                    End If

                ElseIf ToolStripButton8.Checked = True Then

                    ' Uses the same pixel conversion as zooming. posX11 and posY11 are read as the
                    ' press point but are not set in this handler.
                    posX22 = e.X - 30
                    posY22 = PictureBox1.Height * 0.8 - e.Y

                    baseline = False

                    With PictureBox1

                        If .Image IsNot Nothing Then .Image.Dispose()
                        .Image = New Bitmap(.Width, .Height)
                        Dim myGraphics As Graphics = Graphics.FromImage(.Image)
                        Dim myPen As New Pen(System.Drawing.Color.Blue, 1)
                        Dim myBrush As New SolidBrush(Color.Blue)
                        Dim myfont As New Font("times new roman", 12)


                        '座標設定とグラフ表示
                        myGraphics.TranslateTransform(30, PictureBox1.Height * 0.8)
                        myGraphics.ScaleTransform(1, -1)
                        myGraphics.DrawLine(myPen, 0, 0, Me.Size.Width, 0)
                        myGraphics.DrawLine(myPen, 0, -1 * PictureBox1.Height, 0, PictureBox1.Height)

                        myGraphics.ScaleTransform(1, -1)

                        'X軸目盛
                        For i = 0 To 100
                            If i Mod 5 = 0 Then
                                myGraphics.DrawLine(myPen, i * kizami, 0, i * kizami, 7)
                                ' Axes and ticks use the current view in MXX, MXmax and MYpp;
                                ' recording lines never changes the view.
                                myGraphics.DrawString(Math.Round(MXX + i * MXmax / 100, 2), myfont, myBrush, i * kizami, 4)
                            Else
                                myGraphics.DrawLine(myPen, i * kizami, 0, i * kizami, 4)
                            End If
                        Next

                        myGraphics.DrawString("min", myfont, myBrush, Me.Size.Width - 70, 14)

                        'Y軸目盛
                        For i = 0 To 50
                            If i Mod 5 = 0 Then
                                myGraphics.DrawLine(myPen, 0, -10 * i, 7, -10 * i)
                                myGraphics.DrawString(Math.Round(i * MYpp / 50, 3), myfont, myBrush, -30, -10 * i - 6)
                                myGraphics.DrawLine(myPen, 0, +10 * i, 7, +10 * i)
                                myGraphics.DrawString(Math.Round(-i * MYpp / 50, 3), myfont, myBrush, -30, +10 * i - 6)

                            Else
                                myGraphics.DrawLine(myPen, 0, +10 * i, 4, +10 * i)
                                myGraphics.DrawLine(myPen, 0, -10 * i, 4, -10 * i)
                            End If

                        Next

                        '面積表示2
                        Dim ee, k As Integer


                        ee = 0
                        ' This first label pass shows the groups recorded before this release; a
                        ' second pass after the new line is handled also covers any group it adds.
                        For k = 1 To Nbaseline
                            If BL((k - 1) * 4) <> 0 Then
                                myBrush.Color = Color.Red
                                For i = 1 To areaCal(k - 1)
                                    myGraphics.DrawString(Area(ee), myfont, myBrush, (PosAreaX(ee) - MXX) * (Me.Size.Width - 60) / MXmax, (PosAreaY(ee) / MYpp * 500 * -1) - 20)
                                    ee = ee + 1
                                Next
                            Else
                                myBrush.Color = Color.Green
                                For i = 1 To areaCal(k - 1)
                                    myGraphics.DrawString(Area(ee), myfont, myBrush, (PosAreaX(ee) - MXX) * (Me.Size.Width - 60) / MXmax, (PosAreaY(ee) / MYpp * 500 * -1) - 20)
                                    ee = ee + 1
                                Next
                                myBrush.Color = Color.Red
                            End If
                        Next

                        myGraphics.ScaleTransform(1, -1)
                        '型取り
                        For i = 0 To Mrow - 2
                            ' After the flip to Y-up, the trace, the stored lines and the new line
                            ' are all drawn with positive heights.
                            Dim Yd1, Yd2, Xd1, Xd2 As Integer
                            Yd1 = (YR(i) / MYpp) * 500
                            Yd2 = (YR(i + 1) / MYpp) * 500
                            Xd1 = ((i * time / 60) * (Me.Size.Width - 60) / MXmax)
                            Xd2 = (((i + 1) * time / 60) * (Me.Size.Width - 60) / MXmax)
                            myGraphics.DrawLine(myPen, Xd1, Yd1, Xd2, Yd2)
                        Next


                        '基線表示2

                        myPen.Color = Color.Red

                        For i = 0 To Nbl - 1 Step 4
                            myGraphics.DrawLine(myPen, (BL(i) - MXX) * (Me.Size.Width - 60) / MXmax, BL(i + 1) / MYpp * 500, (BL(i + 2) - MXX) * (Me.Size.Width - 60) / MXmax, BL(i + 3) / MYpp * 500)
                        Next

                        'ピーク表示2

                        myPen.Color = Color.Green

                        For i = 0 To Npl - 1 Step 4
                            myGraphics.DrawLine(myPen, (PL(i) - MXX) * (Me.Size.Width - 60) / MXmax, 0, (PL(i + 2) - MXX) * (Me.Size.Width - 60) / MXmax, (PL(i + 3) / MYpp * 500))
                        Next

                        myPen.Color = Color.Red

                        ' A release at a different X from the press records a baseline; a release
                        ' at the same X is treated as a vertical peak split.
                        If posX11 <> posX22 Then

                            '基線書き込み
                            myGraphics.DrawLine(myPen, posX11, posY11, posX22, posY22)

                            ' Each endpoint is converted from pixels to chart values: X = MXX + px
                            ' * MXmax / (width - 60), and Y = px * MYpp / 500. For example, MXX 2,
                            ' MXmax 10, width 660 and posX11 300 give X 7.
                            BL(Nbl) = MXX + (posX11 * MXmax) / (Me.Size.Width - 60)
                            Nbl = Nbl + 1
                            BL(Nbl) = (posY11 * MYpp) / 500
                            Nbl = Nbl + 1
                            BL(Nbl) = MXX + (posX22 * MXmax) / (Me.Size.Width - 60)
                            Nbl = Nbl + 1
                            BL(Nbl) = (posY22 * MYpp) / 500
                            Nbl = Nbl + 1

                            '他の処理用ダミーデータを生成する

                            PL(Npl) = 0
                            ' Four zeros in PL keep it aligned with BL, so group n of each array
                            ' describes the same recorded line.
                            Npl = Npl + 1
                            PL(Npl) = 0
                            Npl = Npl + 1
                            PL(Npl) = 0
                            Npl = Npl + 1
                            PL(Npl) = 0
                            Npl = Npl + 1

                            ' Nbl - 4 is the index of the first value of the group just added.
                            AreaCalculation(Nbl - 4)

                        Else
                            '(ピーク適用)分割点が同じピークの上にある場合の処理
                            If YH(Math.Floor(((MXX + (posX11 * MXmax) / (Me.Size.Width - 60)) * 60 / time))) <= (posY11 * MYpp) / 500 And YH(Math.Ceiling((((MXX + (posX11 * MXmax) / (Me.Size.Width - 60)) * 60 / time)))) <= (posY11 * MYpp) / 500 Then


                                ' This is reached only when YH at both neighbouring samples of the
                                ' press X (the floor and ceiling of its sample index, e.g. 120 and
                                ' 121 for 120.4) is at or below the press height in value units.
                                ' Npl 0 means nothing has been recorded yet, so the split is
                                ' accepted.
                                If Npl = 0 Then
                                    '始めてのピーク

                                    myPen.Color = Color.Green

                                    '基線の作成
                                    myGraphics.DrawLine(myPen, posX11, 0, posX22, posY22)

                                    myPen.Color = Color.Red

                                    ' The split goes into PL as start X, start Y, end X, end Y in
                                    ' chart values. BL gets four zeros, so the label pass colours
                                    ' this group green.
                                    PL(Npl) = MXX + (posX11 * MXmax) / (Me.Size.Width - 60)
                                    Npl = Npl + 1
                                    PL(Npl) = (posY11 * MYpp) / 500
                                    Npl = Npl + 1
                                    PL(Npl) = MXX + (posX22 * MXmax) / (Me.Size.Width - 60)
                                    Npl = Npl + 1
                                    PL(Npl) = (posY22 * MYpp) / 500
                                    Npl = Npl + 1

                                    ''他の処理用ダミーデータを生成する

                                    BL(Nbl) = 0
                                    Nbl = Nbl + 1
                                    BL(Nbl) = 0
                                    Nbl = Nbl + 1
                                    BL(Nbl) = 0
                                    Nbl = Nbl + 1
                                    BL(Nbl) = 0
                                    Nbl = Nbl + 1

                                    ' Npl - 4 is the start index of the group just added.
                                    PAreaCalculation(Npl - 4)

                                Else
                                    '二つ目以降のピーク

                                    If PL(Npl - 4) = 0 Then
                                        '基線の作成

                                        myPen.Color = Color.Green

                                        '基線の作成
                                        myGraphics.DrawLine(myPen, posX11, 0, posX22, posY22)

                                        myPen.Color = Color.Red

                                        ' A zero first value in the previous PL group means the
                                        ' last record was a baseline, so this split is accepted
                                        ' without an order check.
                                        PL(Npl) = MXX + (posX11 * MXmax) / (Me.Size.Width - 60)
                                        Npl = Npl + 1
                                        PL(Npl) = (posY11 * MYpp) / 500
                                        Npl = Npl + 1
                                        PL(Npl) = MXX + (posX22 * MXmax) / (Me.Size.Width - 60)
                                        Npl = Npl + 1
                                        PL(Npl) = (posY22 * MYpp) / 500
                                        Npl = Npl + 1

                                        ''他の処理用ダミーデータを生成する

                                        BL(Nbl) = 0
                                        Nbl = Nbl + 1
                                        BL(Nbl) = 0
                                        Nbl = Nbl + 1
                                        BL(Nbl) = 0
                                        Nbl = Nbl + 1
                                        BL(Nbl) = 0
                                        Nbl = Nbl + 1

                                        PAreaCalculation(Npl - 4)

                                    Else
                                        '基線の作成(ピーク検察)分割点の時点値が前のピークが滅んだ時点値より大きい場合
                                        If PL(Npl - 4) <> 0 And (MXX + (posX11 * MXmax) / (Me.Size.Width - 60)) >= PL(Npl - 4) Then

                                            ' Otherwise the split must be at or right of the
                                            ' previous split's X: with a previous split at 4.5, an
                                            ' X of 4.5 or more is accepted. A smaller X only shows
                                            ' the warning to draw splits from left to right, and
                                            ' nothing is stored.
                                            myPen.Color = Color.Green

                                            '基線の作成
                                            myGraphics.DrawLine(myPen, posX11, 0, posX22, posY22)

                                            myPen.Color = Color.Red

                                            PL(Npl) = MXX + (posX11 * MXmax) / (Me.Size.Width - 60)
                                            Npl = Npl + 1
                                            PL(Npl) = (posY11 * MYpp) / 500
                                            Npl = Npl + 1
                                            PL(Npl) = MXX + (posX22 * MXmax) / (Me.Size.Width - 60)
                                            Npl = Npl + 1
                                            PL(Npl) = (posY22 * MYpp) / 500
                                            Npl = Npl + 1

                                            ''他の処理用ダミーデータを生成する

                                            BL(Nbl) = 0
                                            Nbl = Nbl + 1
                                            BL(Nbl) = 0
                                            Nbl = Nbl + 1
                                            BL(Nbl) = 0
                                            Nbl = Nbl + 1
                                            BL(Nbl) = 0
                                            Nbl = Nbl + 1

                                            PAreaCalculation(Npl - 4)

                                        ElseIf PL(Npl - 4) <> 0 And (MXX + (posX11 * MXmax) / (Me.Size.Width - 60)) <= PL(Npl - 4) Then

                                            MsgBox("ピークを分割する垂直線を右へ順次引いてください！", MsgBoxStyle.Exclamation, "警告")

                                        End If

                                    End If

                                End If

                            Else

                                ' The signal lies above the press height on at least one side, so
                                ' the vertical line does not cross it; only a warning is shown and
                                ' nothing is stored.
                                MsgBox("ピークを分割する垂直線はシグナルと交点がない！", MsgBoxStyle.Exclamation, "警告")
                            End If

                        End If

                        ' Back to Y-down for a second label pass, which now includes labels for
                        ' any group recorded on this release.
                        myGraphics.ScaleTransform(1, -1)

                        '面積表示2

                        ee = 0
                        For k = 1 To Nbaseline
                            If BL((k - 1) * 4) <> 0 Then
                                myBrush.Color = Color.Red
                                For i = 1 To areaCal(k - 1)
                                    myGraphics.DrawString(Area(ee), myfont, myBrush, (PosAreaX(ee) - MXX) * (Me.Size.Width - 60) / MXmax, (PosAreaY(ee) / MYpp * 500 * -1) - 20)
                                    ee = ee + 1
                                Next
                            Else
                                myBrush.Color = Color.Green
                                For i = 1 To areaCal(k - 1)
                                    myGraphics.DrawString(Area(ee), myfont, myBrush, (PosAreaX(ee) - MXX) * (Me.Size.Width - 60) / MXmax, (PosAreaY(ee) / MYpp * 500 * -1) - 20)
                                    ee = ee + 1
                                Next
                                myBrush.Color = Color.Red
                            End If
                        Next

                        myGraphics.Dispose()
                        myPen.Dispose()
                        myBrush.Dispose()
                        myfont.Dispose()

                    End With
                End If

            End If

        ElseIf ToolStripComboBox1.Text = "MS" Then

            ' m walks the index range Nspotstart0 to Nspotend0 of AAx and AAy.
            Dim m As Integer

            ' The wait cursor is reset at the end, and also before the early exit when there is no
            ' view to go back to.
            Me.Cursor = Cursors.WaitCursor

            If e.Button = Windows.Forms.MouseButtons.Right Then
                ' syukusyou holds X windows as (min, max) pairs, and Npos is the next free slot;
                ' at 0 there is nothing to go back to.
                If Npos <> 0 Then

                    ' small False means the last action was a zoom. The top pair is then the view
                    ' on screen, and the previous view is the pair at Npos - 4. With only one pair
                    ' stored, the code re-reads that same pair and empties the stack.
                    If small = False Then

                        If Npos < 4 Then
                            XXmin = syukusyou(Npos - 2)
                            XXmax = syukusyou(Npos - 1)

                            Npos = Npos - 2

                        Else
                            XXmin = syukusyou(Npos - 4)
                            XXmax = syukusyou(Npos - 3)

                            Npos = Npos - 4

                        End If

                    Else
                        ' After a step back, the view on screen sits at Npos, so the previous view
                        ' is the pair at Npos - 2.
                        XXmin = syukusyou(Npos - 2)
                        XXmax = syukusyou(Npos - 1)

                        Npos = Npos - 2

                    End If

                    ' The Y maximum is recomputed over the points inside the restored window;
                    ' points with AAx equal to 0 are skipped.
                    AYYmax = 0

                    For m = Nspotstart0 To Nspotend0

                        If AAx(m) <> 0 And AAx(m) >= XXmin And AAx(m) <= XXmax Then
                            If AAy(m) > AYYmax Then
                                AYYmax = AAy(m)
                            End If
                        End If

                    Next

                    ' Threshold is the percentage typed in ToolStripTextBox2 applied to the
                    ' visible maximum, e.g. 5 with AYYmax 2000 gives 100. Val reads empty or
                    ' non-numeric text as 0.
                    Threshold = Val(ToolStripTextBox2.Text) / 100 * AYYmax

                    ' Only the X window is restored; this handler never changes YYmin or YYmax.
                    drawgraphic(Nspotstart0, Nspotend0, XXmin, XXmax, YYmin, YYmax)

                Else

                    Me.Cursor = Cursors.Default
                    Exit Sub

                End If


                ' Marks the last action as a step back; both the next right release and the next
                ' left release read this.
                small = True
                big = False

            ElseIf e.Button = Windows.Forms.MouseButtons.Left Then

                ' Zooming requires downclick to be set; KXXmin is read here but not set in this
                ' handler.
                If downclick = True Then

                    ''見る範囲を倍にします

                    KXXmax = (e.X - 40) / (PictureBox1.Size.Width - 100) * (XXmax - XXmin) + XXmin

                    ' The release X is mapped to a data value using a 40 px left margin and a
                    ' plotted span of width - 100 px. Width 600, e.X 290 and a window from 100 to
                    ' 300 give 250 / 500 * 200 + 100 = 200. This is computed from the old window,
                    ' before XXmin and XXmax change. The swap makes a right-to-left drag work.
                    If KXXmax < KXXmin Then

                        Dim temp6 As Single
                        temp6 = KXXmin
                        KXXmin = KXXmax
                        KXXmax = temp6

                    End If

                    ' Drags of 3 px or less from oldxest are treated as clicks and do not zoom.
                    If Math.Abs(e.X - oldxest) > 3 Then

                        ''画面の中のY軸最大値を確定する
                        AYYmax = 0

                        For m = Nspotstart0 To Nspotend0

                            If AAx(m) <> 0 And AAx(m) >= KXXmin And AAx(m) <= KXXmax Then
                                If AAy(m) > AYYmax Then
                                    AYYmax = AAy(m)
                                End If
                            End If

                        Next

                        Threshold = Val(ToolStripTextBox2.Text) / 100 * AYYmax

                        ' If no point with non-zero AAx lies in the new window, AYYmax stays 0 and
                        ' the window, the stack and the flags are left unchanged.
                        If AYYmax <> 0 Then

                            XXmin = KXXmin
                            XXmax = KXXmax

                            ' After another zoom, the new pair is simply appended. After a step
                            ' back, Npos points at the pair on screen, which pops never clear. The
                            ' new pair therefore goes two slots above it and Npos moves past both,
                            ' keeping the current view as the one to return to.
                            If big = True Then

                                syukusyou(Npos) = XXmin
                                Npos = Npos + 1

                                syukusyou(Npos) = XXmax
                                Npos = Npos + 1

                            Else

                                syukusyou(Npos + 2) = XXmin
                                syukusyou(Npos + 3) = XXmax
                                Npos = Npos + 4

                            End If

                            drawgraphic(Nspotstart0, Nspotend0, XXmin, XXmax, YYmin, YYmax)

                            ' Marks the last action as a zoom, so the next right release steps
                            ' back over the pair just stored.
                            big = True
                            small = False

                        End If

                    End If

                End If

            End If

            Me.Cursor = Cursors.Default

        End If

    End Sub
End Class
