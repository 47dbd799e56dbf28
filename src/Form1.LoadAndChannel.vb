' Resets the shared state on load and sets up the toolbar for the mode chosen in
' ToolStripComboBox1 ("ASC", "HP" or "MS"). When the channel selector changes while something is
' displayed, the trace is redrawn into a new bitmap on PictureBox1. In overlay mode, listNo stored
' segments are drawn in different colours with the current scale. Otherwise one full channel is
' drawn with a newly computed y scale, and the result arrays and the K history arrays are cleared,
' with the full view stored as the first history entry. Both paths map a value v to v/Ypp*500
' pixels and sample s to s*time/60 on a minute axis across the form width minus 60 pixels.
Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    Public WithEvents ToolStrip3 As System.Windows.Forms.ToolStrip
    Public WithEvents ToolStrip1 As ToolStrip
    Public WithEvents ToolStrip2 As ToolStrip

    ''' <summary>
    ''' Clears the open-file, display and channel flags and the counters, so handlers that test
    ''' display or ch2 behave as if nothing is loaded. It then enables controls by the mode text;
    ''' any other text leaves the designer settings.
    ''' </summary>
    Private Sub Form1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        F1 = Me

        QTFopenfile = False
        ASCopenfile = False
        monoisotopicfileopen = False
        multDisplay = False
        display = False
        baseline = False
        ch1 = False
        ch2 = False
        KKcounter = 0
        Nbl = 0
        Npl = 0
        Narea = 0
        Nbaseline = 0
        downclick = False
        big = True
        small = True

        If ToolStripComboBox1.Text = "ASC" Then

            ToolStripComboBox2.Enabled = True
            ToolStripTextBox1.Enabled = True
            ToolStripButton2.Enabled = True

            ToolStripButton14.Enabled = True
            ToolStripButton8.Enabled = True

            ' ASC starts on channel 1. Setting this text can raise ToolStripComboBox2_TextChanged,
            ' which does nothing yet because display was just set False.
            ToolStripComboBox2.Text = "CH1"
            ToolStripButton14.Text = "Designate the Range of area for calculation "
            ToolStripButton8.Text = "Designate the Range of area for calculation "

        ElseIf ToolStripComboBox1.Text = "HP" Then

            ToolStripComboBox2.Enabled = True
            ToolStripTextBox1.Enabled = True
            ToolStripButton2.Enabled = True

            ToolStripButton14.Enabled = True
            ToolStripButton8.Enabled = True

            ' HP starts on channel 2 and empties the text box.
            ToolStripComboBox2.Text = "CH2"
            ToolStripTextBox1.Text = ""
            ToolStripButton14.Text = "Designate the Range of area for calculation "
            ToolStripButton8.Text = "Designate the Range of area for calculation "

        ElseIf ToolStripComboBox1.Text = "MS" Then

            ' MS turns off channel choice and the range buttons and relabels buttons 14 and 8 as
            ' "Calculate", leaving 13 and 7 enabled.
            ToolStripComboBox2.Enabled = False
            ToolStripTextBox1.Enabled = False
            ToolStripButton2.Enabled = False
            ToolStripButton1.Enabled = False
            ToolStripButton6.Enabled = False
            ToolStripButton14.Enabled = False
            ToolStripButton14.Text = "Calculate  "
            ToolStripButton8.Enabled = False
            ToolStripButton8.Text = "Calculate  "

            ToolStripButton13.Enabled = True
            ToolStripButton7.Enabled = True

            ToolStripButton8.Enabled = False
            ToolStripButton8.Text = "Calculate  "

            ToolStripButton7.Enabled = True
            ToolStripButton15.Enabled = False
            ToolStripButton16.Enabled = False
            ToolStripButton17.Enabled = False
            ToolStripButton4.Enabled = False
            ToolStripButton11.Enabled = False
        End If

    End Sub

    ''' <summary>
    ''' Runs on every change of the channel text, including changes made in code, and does nothing
    ''' unless display is True. The wait cursor is reset at the end and also on the early exit for
    ''' an empty channel 2.
    ''' </summary>
    Private Sub ToolStripComboBox2_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripComboBox2.TextChanged

        Me.Cursor = Cursors.WaitCursor
        Dim i, j, x As Integer
        Dim xxx, yyy As Single
        Dim px1, py1, px2, py2 As Integer
        Dim ii, k, SSS As Integer
        Dim myGraphics As Drawing.Graphics
        Dim wbaseX, wbaseY, cant As Integer
        Dim MybrushW As SolidBrush
        Dim OpenFont As Font
        Dim myPen As Pen
        Dim time8 As DateTime

        If display = True Then

            ' Overlay path: Ypp and Xmax are used as they stand, so the scale matches the one set
            ' when the segments were shown.
            If multDisplay = True Then

                'PictureBox1をPictureBoxに使用する
                With PictureBox1
                    '画像を格納するBitmapの作成
                    If .Image IsNot Nothing Then .Image.Dispose()
                    ' The old bitmap is disposed before it is replaced, so repeated redraws don't
                    ' keep earlier images alive.
                    .Image = New Bitmap(.Width, .Height)

                    'ImageオブジェクトのGraphicsオブジェクトを作成する
                    myGraphics = Graphics.FromImage(.Image)
                End With
                myPen = New Pen(Color.Blue, 1)
                MybrushW = New SolidBrush(Color.Blue)

                OpenFont = New Font("times new roman", 12)

                ' The origin sits 30 px from the left and at 80% of the height; with a height of
                ' 500 the axis lies at y = 400, leaving 400 px for positive values.
                myGraphics.TranslateTransform(30, PictureBox1.Height * 0.8)
                myGraphics.ScaleTransform(1, -1)

                myGraphics.DrawLine(myPen, 0, 0, Me.Size.Width, 0)

                ' This second flip cancels the one above, so tick labels are drawn upright and
                ' negative offsets such as -10*i land above the axis.
                myGraphics.ScaleTransform(1, -1)

                myGraphics.DrawLine(myPen, 0, PictureBox1.Height, 0, -PictureBox1.Height)

                ' The y axis has 50 ticks 10 px apart, which is 500 px for Ypp. Every fifth tick
                ' is labelled i*Ypp/50; for example, with Ypp = 2.0 the tick at 250 px reads 1,
                ' and the one 250 px below the axis -1.
                For i = 0 To 50
                    If i Mod 5 = 0 Then
                        myGraphics.DrawLine(myPen, 0, -10 * i, 7, -10 * i)
                        myGraphics.DrawString(CStr(Math.Round(i * Ypp / 50, 3)), OpenFont, MybrushW, -30, -10 * i - 6)
                        myGraphics.DrawLine(myPen, 0, 10 * i, 7, 10 * i)
                        myGraphics.DrawString(CStr(Math.Round(-i * Ypp / 50, 3)), OpenFont, MybrushW, -30, 10 * i - 6)
                    Else
                        myGraphics.DrawLine(myPen, 0, 10 * i, 4, 10 * i)
                        myGraphics.DrawLine(myPen, 0, -10 * i, 4, -10 * i)
                    End If
                Next

                XX = 0
                ' The plot width is divided into 100 steps; with a form width of 1060 each step is
                ' 10 px. Every fifth tick reads XX + i*Xmax/100, so with Xmax = 20 the tick at i =
                ' 50 reads 10.
                kizami = (Me.Size.Width - 60) / 100

                For i = 0 To 100
                    If i Mod 5 = 0 Then
                        myGraphics.DrawLine(myPen, i * kizami, 0, i * kizami, 7)
                        myGraphics.DrawString(CStr(Math.Round(XX + i * Xmax / 100, 2)), OpenFont, MybrushW, i * kizami, 4)
                    Else
                        myGraphics.DrawLine(myPen, i * kizami, 0, i * kizami, 4)
                    End If
                Next
                myGraphics.DrawString("min", OpenFont, MybrushW, Me.Size.Width - 70, 14)

                ' The y flip is applied again before the traces, so positive py values go upward
                ' from the axis.
                myGraphics.ScaleTransform(1, -1)

                ' Only the first five segments get their own colours; with no Case Else, any later
                ' segment keeps the pen colour of segment 4.
                For ii = 0 To listNo - 1
                    Select Case ii
                        Case 0
                            myPen.Color = Color.Blue
                        Case 1
                            myPen.Color = ColorTranslator.FromOle(RGB(0, 172, 216))
                        Case 2
                            myPen.Color = ColorTranslator.FromOle(RGB(68, 166, 70))
                        Case 3
                            myPen.Color = ColorTranslator.FromOle(RGB(250, 138, 16))
                        Case 4
                            myPen.Color = ColorTranslator.FromOle(RGB(250, 198, 64))
                    End Select
                    ' Each segment is copied to Y and YH from index 0, so every segment starts at
                    ' time zero on the shared axis. After the loop, j holds the segment's sample
                    ' count.
                    Array.Clear(Y, 0, Y.Length)
                    Array.Clear(YH, 0, YH.Length)

                    j = 0
                    For i = fileStart(ii) To fileOver(ii)
                        If ToolStripComboBox2.Text = "CH1" Then
                            Y(j) = fileCh1(i)
                            YH(j) = fileCh1(i)
                            j = j + 1
                        Else
                            Y(j) = fileCh2(i)
                            YH(j) = fileCh2(i)
                            j = j + 1
                        End If
                    Next
                    ' Neighbouring samples are joined. Example: time = 6, Xmax = 10 and width 1060
                    ' put sample 50 at 5 min, which is 500 px. With Ypp = 2, a value of 1 rises
                    ' 250 px. The assignments to Integer round the pixel values.
                    For SSS = 0 To j - 2
                        py1 = Y(SSS) / Ypp * 500
                        py2 = Y(SSS + 1) / Ypp * 500
                        xxx = SSS * time / 60
                        px1 = xxx * (Me.Size.Width - 60) / Xmax
                        xxx = (SSS + 1) * time / 60
                        px2 = xxx * (Me.Size.Width - 60) / Xmax
                        myGraphics.DrawLine(myPen, px1, py1, px2, py2)
                    Next
                Next
                myGraphics.Dispose()
                myPen.Dispose()
                MybrushW.Dispose()
                OpenFont.Dispose()

            Else
                ' Single-channel path: the chosen channel's Hrow samples are copied to a work
                ' array, and its minimum and maximum are found.
                If ToolStripComboBox2.Text = "CH1" Then

                    Array.Clear(Y, 0, Y.Length)
                    Array.Clear(YH, 0, YH.Length)

                    For i = 0 To Hrow - 1
                        Y11(i) = fileCh1(i)
                    Next
                    yyy = Y11(0)
                    xxx = Y11(0)
                    For i = 0 To Hrow - 1
                        If Y11(i) > yyy Then
                            yyy = Y11(i)
                        End If
                        If Y11(i) < xxx Then
                            xxx = Y11(i)
                        End If
                    Next
                    ' The channel's largest magnitude becomes the y scale, 1 for a channel of zeros.
                    ' HYpp and MYpp keep copies of it, and Ypp is restored from HYpp further down.
                    If yyy = 0 And xxx = 0 Then yyy = 1
                    Ypp = Math.Max(Math.Abs(yyy), Math.Abs(xxx))     'yはYの最大値を示す。
                    HYpp = Ypp
                    MYpp = Ypp
                    ' Y, YH and YR all receive the same samples; the drawing below reads YH.
                    For i = 0 To Hrow - 1
                        Y(i) = Y11(i)
                        YH(i) = Y11(i)
                        YR(i) = Y11(i)
                    Next
                Else
                    ' An empty channel 2 gives a warning and leaves the previous image, scale and
                    ' arrays unchanged.
                    If ch2 = False Then
                        MessageBox.Show("ch2にはデータがない。", "エラー", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                        Me.Cursor = Cursors.Default
                        Exit Sub
                    End If
                    Array.Clear(Y, 0, Y.Length)
                    Array.Clear(YH, 0, YH.Length)

                    For i = 0 To Hrow - 1
                        Y22(i) = fileCh2(i)
                    Next
                    yyy = Y22(0)
                    xxx = Y22(0)
                    For i = 0 To Hrow - 1
                        If Y22(i) > yyy Then
                            yyy = Y22(i)
                        End If
                        If Y22(i) < xxx Then
                            xxx = Y22(i)
                        End If
                    Next
                    ' For example, values from -3 to 2 give Ypp = 3, so the outer ticks at ±500 px
                    ' read ±3.
                    If yyy = 0 And xxx = 0 Then yyy = 1
                    Ypp = Math.Max(Math.Abs(yyy), Math.Abs(xxx))     'yはYの最大値を示す。
                    HYpp = Ypp
                    MYpp = Ypp
                    For i = 0 To Hrow - 1
                        Y(i) = Y22(i)
                        YH(i) = Y22(i)
                        YR(i) = Y22(i)
                    Next
                End If

                'PictureBox1をPictureBoxに使用する
                With PictureBox1
                    '画像を格納するBitmapの作成
                    If .Image IsNot Nothing Then .Image.Dispose()
                    .Image = New Bitmap(.Width, .Height)

                    'ImageオブジェクトのGraphicsオブジェクトを作成する
                    myGraphics = Graphics.FromImage(.Image)
                End With
                myPen = New Pen(Color.Blue, 1)
                MybrushW = New SolidBrush(Color.Blue)

                OpenFont = New Font("times new roman", 12)

                ' No flip is made before the axes here. This gives the same drawing as the overlay
                ' path, whose two flips cancel out.
                myGraphics.TranslateTransform(30, PictureBox1.Height * 0.8)

                myGraphics.DrawLine(myPen, 0, 0, Me.Size.Width, 0)

                myGraphics.DrawLine(myPen, 0, PictureBox1.Height, 0, -PictureBox1.Height)

                For i = 0 To 50
                    If i Mod 5 = 0 Then

                        myGraphics.DrawLine(myPen, 0, -10 * i, 7, -10 * i)
                        myGraphics.DrawString(CStr(Math.Round(i * Ypp / 50, 3)), OpenFont, MybrushW, -30, -10 * i - 6)
                        myGraphics.DrawLine(myPen, 0, 10 * i, 7, 10 * i)
                        myGraphics.DrawString(CStr(Math.Round(-i * Ypp / 50, 3)), OpenFont, MybrushW, -30, 10 * i - 6)
                    Else
                        myGraphics.DrawLine(myPen, 0, 10 * i, 4, 10 * i)
                        myGraphics.DrawLine(myPen, 0, -10 * i, 4, -10 * i)
                    End If
                Next

                XX = 0
                MXX = 0
                ' The x range is the series length in minutes, rounded up; Hrow = 1000 at time =
                ' 0.5 gives 8.33, so Xmax = 9. XX and MXX reset the axis start to 0.
                Xmax = Math.Ceiling(Hrow * time / 60)
                MXmax = Xmax
                kizami = (Me.Size.Width - 60) / 100

                For i = 0 To 100
                    If i Mod 5 = 0 Then
                        myGraphics.DrawLine(myPen, i * kizami, 0, i * kizami, 7)
                        myGraphics.DrawString(CStr(Math.Round(XX + i * Xmax / 100, 2)), OpenFont, MybrushW, i * kizami, 4)
                    Else
                        myGraphics.DrawLine(myPen, i * kizami, 0, i * kizami, 4)
                    End If
                Next
                myGraphics.DrawString("min", OpenFont, MybrushW, Me.Size.Width - 70, 14)

                myGraphics.ScaleTransform(1, -1)

                ' Hrow samples give Hrow-1 segments, mapped as in the overlay path but with the
                ' Ypp and Xmax just computed.
                For SSS = 0 To Hrow - 2
                    'YHは再描画用の配列
                    py1 = YH(SSS) / Ypp * 500
                    py2 = YH(SSS + 1) / Ypp * 500
                    xxx = SSS * time / 60
                    px1 = xxx * (Me.Size.Width - 60) / Xmax
                    xxx = (SSS + 1) * time / 60
                    px2 = xxx * (Me.Size.Width - 60) / Xmax
                    myGraphics.DrawLine(myPen, px1, py1, px2, py2)
                Next
                myGraphics.Dispose()
                myPen.Dispose()
                MybrushW.Dispose()
                OpenFont.Dispose()

                For i = row To UBound(Y)
                    Y(i) = 0
                Next
                ' BL, PL, Area and the PosArea arrays are zeroed, so nothing from the previous
                ' channel stays in them.
                For i = 0 To UBound(BL)
                    BL(i) = 0
                Next
                For i = 0 To UBound(PL)
                    PL(i) = 0
                Next
                For i = 0 To UBound(Area)
                    Area(i) = 0
                Next
                For i = 0 To UBound(PosAreaX)
                    PosAreaX(i) = 0
                Next
                For i = 0 To UBound(PosAreaY)
                    PosAreaY(i) = 0
                Next

                ' Y is copied from YH over the whole length of YH, so afterwards Y matches the
                ' plotted series.
                For i = 0 To UBound(YH)
                    Y(i) = YH(i)
                Next
                ' All K arrays are zeroed and KKcounter is reset. Entry 0 is then written below,
                ' and KK ends at 1.
                For i = 0 To UBound(Krow)
                    Krow(i) = 0
                Next
                For i = 0 To UBound(KXmax)
                    KXmax(i) = 0
                Next
                For i = 0 To UBound(KYpp)
                    KYpp(i) = 0
                Next
                For i = 0 To UBound(KXX)
                    KXX(i) = 0
                Next
                For i = 0 To UBound(Kposition1)
                    Kposition1(i) = 0
                Next
                For i = 0 To UBound(Kposition2)
                    Kposition2(i) = 0
                Next
                KKcounter = 0
                ' Ypp takes back the HYpp value computed above, and row and Mrow are set to the
                ' full length Hrow.
                Ypp = HYpp
                row = Hrow
                Mrow = row

                KK = 0
                ' The first history entry holds the whole series: Hrow rows, positions 0 to Hrow,
                ' HYpp and HXmax. HXmax is not the Xmax computed just above.
                Krow(KK) = Hrow
                KXmax(KK) = HXmax
                KYpp(KK) = HYpp
                Kposition1(KK) = 0
                Kposition2(KK) = Hrow
                KK = KK + 1

                time8 = Now
            End If

        End If

        ' The cursor is reset on every path that reaches the end, including when display is False.
        Me.Cursor = Cursors.Default

    End Sub


End Class
