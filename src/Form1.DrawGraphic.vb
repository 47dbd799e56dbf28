' Draws a complete plot into PictureBox1 in one pass from arrays and fields the form holds: scale,
' axes, data bars, peak marks, then text labels. It uses one Graphics whose Y axis is flipped back
' and forth, pointing up while bars are drawn and down while text is drawn so the text stays
' upright. The method also writes to shared state: it sets AYYmax and Threshold, copies FixApeakx
' and FixApeaky over the start of Apeakx and Apeaky, resizes a run of arrays to p elements, and
' rewrites drawAredx while labelling. The label stage has twelve branches, chosen by the Checked
' states of four toolbar buttons. The four combinations with both ToolStripButton16 and
' ToolStripButton4 checked match no branch and draw no labels. Option Strict Off lets rounded
' numbers go straight to DrawString as text and lets Single values land in Integer variables.
Option Strict Off
Option Explicit On
Imports System.IO.MemoryStream
Imports System.CodeDom


Partial Public Class Form1
    Inherits System.Windows.Forms.Form
    ''' <summary>
    ''' Draws the whole chromatogram into a fresh bitmap on PictureBox1. It draws the axes with
    ''' ticks, the threshold line and one vertical bar per point in view from Nspotstart0 to Nspotend0.
    ''' It then draws blue bars for ALLApeakx peaks at or over the threshold and red bars for Apeakx
    ''' peaks. Last come the text labels chosen by ToolStripButton15, 16, 17 and 4. XXmin and XXmax
    ''' bound the retention time window. Of the Y range only YYmin is used, because YYmax is
    ''' replaced by 1 further down. The plot area is the box less 100 px on each axis, with the
    ''' origin 40 px in from the left and bottom edges.
    ''' </summary>
    Private Sub drawgraphic(ByVal Nspotstart0 As Integer, ByVal Nspotend0 As Integer, ByVal XXmin As Single, ByVal XXmax As Single, ByVal YYmin As Single, ByVal YYmax As Single)
        ' BX and BY are scratch pixel offsets from the plot origin. Every stage overwrites them,
        ' so a value read after a loop is whatever the last loop pass left there.
        Dim BX, BY As Single
        Dim myGraphics As Graphics
        ' ghgJ holds the first index in daAredx whose value equals the current label position, or
        ' -1 when there is none.
        Dim ghgJ As Integer
        Dim drawbrush As SolidBrush
        Dim drawfont As Font
        Dim drawpen As Pen
        ' tttt is the outer index in every loop. ssss scans daAredx inside the label branches.
        Dim tttt, ssss As Integer
        ' leglegend is the extra upward shift, in pixels, that stacks several markers found at one
        ' position so they do not print on top of each other.
        Dim leglegend As Single
        ' N holds the y of the last drawn label in the Y-down text frame. Together with j it
        ' decides whether the next label fits.
        Dim N As Integer
        Dim dBX, dBY As Single
        ' j holds the x up to which the last drawn label claims space. A new label at a smaller x
        ' is drawn only if it is far enough above or below the previous one.
        Dim j As Integer
        '为线图新建一个“画布”
        With PictureBox1
            ' A new bitmap the size of the box is made on every call, so nothing from an earlier
            ' drawing survives; the earlier one is released. A resize of the box takes effect on
            ' the next call.
            If .Image IsNot Nothing Then .Image.Dispose()
            ' The bitmap matches the box's current Width and Height, so every pixel offset below
            ' is derived from the same Size values.
            .Image = New Bitmap(.Width, .Height)
            ' This Graphics draws only into the new bitmap and is disposed at the end of the
            ' method. The bitmap itself stays on as PictureBox1.Image.
            myGraphics = Graphics.FromImage(.Image)
        End With
        ' The pen, brush and font are each made once and then recoloured in place at each stage.
        ' The Dispose calls at the end release them.
        drawpen = New Pen(Color.Black, 1) '定义一个宽为1的黑笔
        drawbrush = New SolidBrush(Color.Black) '定义一个黑色的刷子
        ' The label branches reassign drawfont many times. The Dispose at the end releases
        ' whichever font it holds at that point.
        drawfont = New Font("times new roman", 12) '定义字体
        ' The cursor is set back to Default as the last step of the method.
        Me.Cursor = System.Windows.Forms.Cursors.WaitCursor '让光标成“漏斗”形，表示程序正在运行

        ' The plot width used below is Width - 100, measured from this origin. A 630 px box
        ' therefore spans bitmap x 40 to 570, which leaves 60 px free on the right.
        myGraphics.TranslateTransform(40, PictureBox1.Size.Height - 40)  '坐标(0,0)向右移动40个单位，向上移动40个单位，即将原点定在左下角的（40,40）处
        myGraphics.ScaleTransform(1, -1) '由于横纵坐标系的刻度间距不同，所以先将Y轴的负方向上向上
        ' The axis starts at -40, the bitmap's left edge, and ends at Width - 50, 10 px past the
        ' right end of the plot area.
        myGraphics.DrawLine(drawpen, -40, 0, PictureBox1.Size.Width - 50, 0) 'Draw X Axis
        ' The Y axis is drawn in the Y-up frame, so it rises to Height - 50, which ends 10 px
        ' below the top edge of the bitmap.
        myGraphics.DrawLine(drawpen, 0, 0, 0, PictureBox1.Size.Height - 50) 'Draw Y Axis
        ' The two flips cancel, so from here Y grows downward. Positive y is below the X axis and
        ' negative y is above it, which is why the ticks and threshold below use negated offsets.
        myGraphics.ScaleTransform(1, -1) 'reverse Y Axis
        '------------------------------- 开始画X坐标---------------------------------------
        For tttt = 0 To 50   '50个Scale单位，从X轴零点向正方向每个单位要画一个刻度
            ' The 50 ticks span the same width as the data. A box 630 px wide gives 530 / 50 =
            ' 10.6 px per tick. Every fifth tick gets a label; with XXmin 0 and XXmax 20 the
            ' labels read 0, 2, 4 and so on up to 20.
            dBX = (PictureBox1.Size.Width - 100) / 50 '每个Scale单位的象素宽度。线图宽度为整个X轴宽度刨去两边空白 100个象素 再除以50
            If tttt Mod 5 = 0 Then
                ' In the Y-down frame a tick from 0 to 6 hangs below the axis.
                myGraphics.DrawLine(drawpen, tttt * dBX, 0, tttt * dBX, 6) '每5个刻度加一个长刻度
                ' The label is placed at y 7, just under the tick, and 7 px to its left so it sits
                ' roughly centred. Its value is interpolated linearly between XXmin and XXmax and
                ' rounded to three places.
                myGraphics.DrawString(Math.Round(tttt * (XXmax - XXmin) / 50 + XXmin, 3), drawfont, drawbrush, tttt * dBX - 7, 7)
            Else
                ' Minor ticks are 2 px long, against 6 px for the labelled ticks.
                myGraphics.DrawLine(drawpen, tttt * dBX, 0, tttt * dBX, 2) '其余画短刻度
            End If
        Next
        '------------------------------------------------------------------------------------
        ' 找最大值，即MAXimum Y
        AYYmax = 0
        ' AYYmax is the tallest AAy among points whose AAx is non-zero and inside the X window, so
        ' the vertical scale follows the visible part only. If no point qualifies, AYYmax is 1, so
        ' the heights below, all divided by it, stay 0.
        For tttt = Nspotstart0 To Nspotend0
            ' VB's And evaluates all three tests. A point whose AAx is exactly 0 is skipped even
            ' when the window includes 0.
            If AAx(tttt) <> 0 And AAx(tttt) >= XXmin And AAx(tttt) <= XXmax Then
                ' AYYmax starts at 0, so negative AAy values never raise it. Example: in-window
                ' values 300, 5000 and 1200 leave AYYmax at 5000. AYYmax is not declared in this
                ' method, so its value outlives the call.
                If AAy(tttt) > AYYmax Then
                    AYYmax = AAy(tttt)
                End If
            End If
        Next tttt
        ' A zero maximum is replaced before any division, so later divisions by AYYmax never
        ' divide by 0.
        If AYYmax = 0 Then AYYmax = 1

        ' From here on, heights are fractions of AYYmax, so the Y axis runs from YYmin up to 1
        ' whatever YYmax was passed in. The Threshold line after this reads ToolStripTextBox2 as a
        ' percent of AYYmax: "10" with AYYmax 5000 gives 500. Val reads empty or non-numeric text
        ' as 0.
        YYmax = 1

        '新增加阈值设定 This section has been added to set threshold value for peak identification
        Threshold = Val(ToolStripTextBox2.Text) / 100 * AYYmax
        ' The threshold line is drawn in pale blue so it stands apart from the black bars and
        ' ticks.
        drawpen.Color = Color.PowderBlue
        ' Every height in this method uses this formula: (value / AYYmax * YYmax - YYmin) / (YYmax
        ' - YYmin) * (Height - 100). Example: YYmin 0.2, a threshold fraction of 0.1 and a 500 px
        ' box give (0.1 - 0.2) / 0.8 * 400 = -50, so the line falls 50 px below the axis. YYmin
        ' has to stay below 1, or the divisor is zero or negative.
        BY = (Threshold / AYYmax * YYmax - YYmin) / (YYmax - YYmin) * (PictureBox1.Size.Height - 100)
        ' The frame is Y-down at this point, so -BY puts a positive height above the axis. The
        ' line spans the same width as the X axis.
        myGraphics.DrawLine(drawpen, -40, -BY, PictureBox1.Size.Width - 50, -BY)
        ' The shared pen goes back to black before the Y ticks use it.
        drawpen.Color = Color.Black
        '-------------------------------开始画Y轴刻度---------------------------------------
        For tttt = 0 To 25
            ' As for the X ticks, the 25 ticks span the data's height: a box 500 px high gives
            ' 400 / 25 = 16 px per tick. With YYmin 0 the labels read 0, 0.2, 0.4 and so on up to 1.
            dBY = (PictureBox1.Size.Height - 100) / 25
            If tttt Mod 5 = 0 Then
                ' Y ticks point left from the axis: 4 px for labelled ticks here, 2 px for the
                ' others. The negated y puts tick k at k * dBY above the origin.
                myGraphics.DrawLine(drawpen, 0, -tttt * dBY, -4, -tttt * dBY) '画Y轴正半轴
                ' x -40 is the bitmap's left edge. The -8 raises the text so its middle sits near
                ' the tick. The value runs from YYmin at the axis to 1 at the top, rounded to
                ' three places.
                myGraphics.DrawString(Math.Round(tttt * (YYmax - YYmin) / 25 + YYmin, 3), drawfont, drawbrush, -40, -tttt * dBY - 8)
            Else
                ' Unlabelled tick, 2 px long.
                myGraphics.DrawLine(drawpen, 0, -tttt * dBY, -2, -tttt * dBY)
            End If
        Next
        '----------------------------------------------------------------------------------------
        '------------------------------开始画谱图----------------------------------------------
        myGraphics.ScaleTransform(1, -1) ' make Y Axis Positive
        ' The flip just before this makes Y point up again, so bars are drawn with positive
        ' heights. The pen is black for the data bars.
        drawpen.Color = Color.Black
        ' Nspotstart0 and Nspotend0 must be valid indices into AAx and AAy. If the start exceeds
        ' the end, no bars are drawn.
        For tttt = Nspotstart0 To Nspotend0
            ' A point outside the window, or one with AAx of 0, gets no bar.
            If AAx(tttt) <> 0 And AAx(tttt) >= XXmin And AAx(tttt) <= XXmax Then
                ' Example: XXmin 0, XXmax 20 and a 630 px box put AAx 5 at 5 / 20 * 530 = 132.5
                ' px. XXmax must exceed XXmin, because the scale divides by their difference.
                BX = (AAx(tttt) - XXmin) / (XXmax - XXmin) * (PictureBox1.Size.Width - 100)
            Else : Continue For
            End If

            ' Example: AAy 2500, AYYmax 5000, YYmin 0 and a 500 px box give 0.5 * 400 = 200 px.
            If AAy(tttt) <> 0 Then
                ' A zero AAy skips this formula. With YYmin 0.2 the formula would give (0 - 0.2) /
                ' 0.8 * 400 = -100 px, a bar reaching below the axis. The shortcut keeps such
                ' points flat on the axis.
                BY = (AAy(tttt) / AYYmax * YYmax - YYmin) / (YYmax - YYmin) * (PictureBox1.Size.Height - 100)
            Else : BY = 0
            End If
            ' Each bar runs from the axis to BY. A value whose fraction of AAy to AYYmax is below
            ' YYmin gives a negative BY, so its bar points down.
            myGraphics.DrawLine(drawpen, BX, 0, BX, BY)
        Next tttt

        '------------------Mark Peaks' positions on graph with vertical bars at ALLA(For all peaks more than the threhold)-------------
        drawpen.Color = Color.Blue
        ' This loop covers the whole ALLApeakx array, not just the Nspotstart0 to Nspotend0 range.
        ' ALLApeaky must have at least as many entries.
        For tttt = 0 To UBound(ALLApeakx)
            ' ALLApeaky is compared raw against Threshold, which is in the same units as AAy.
            ' Example: with Threshold 500, a peak of 480 is skipped and one of 520 is drawn.
            ' Unlike the AAx bars, a peak at x 0 is not excluded.
            If ALLApeaky(tttt) >= Threshold And ALLApeakx(tttt) >= XXmin And ALLApeakx(tttt) <= XXmax Then
                BX = (ALLApeakx(tttt) - XXmin) / (XXmax - XXmin) * (PictureBox1.Size.Width - 100)
                ' The same height scaling as the data bars means a blue mark ends where the
                ' matching black bar would. Blue is drawn after black and covers it at the same x.
                BY = (ALLApeaky(tttt) / AYYmax * YYmax - YYmin) / (YYmax - YYmin) * (PictureBox1.Size.Height - 100)
                myGraphics.DrawLine(drawpen, BX, 0, BX, BY)
            End If
        Next tttt
        '-------------------------------------------------------------------
        'make a copy of Apeakx() that saves all original peaks retention time ,the original Apeakx will change a lot later 
        drawpen.Color = Color.Red
        ' Array.Copy writes FixApeakx.Length elements from index 0. Apeakx must be at least that
        ' long, or the call throws ArgumentException. Entries past that length keep their old
        ' values. Because the copy runs on every redraw, any change made to Apeakx and Apeaky
        ' between calls is overwritten here.
        Array.Copy(FixApeakx, Apeakx, FixApeakx.Length)
        Array.Copy(FixApeaky, Apeaky, FixApeaky.Length) 'make a copy of Apeaky() that saves all original peaks area ,the original Apeaky will change varibale
        '----------------------Mark Peaks' positions on graph with vertical bars-------------------
        '-----------------------------------------------------------------------
        For tttt = 0 To UBound(Apeakx)
            ' Red marks have no threshold filter: every Apeakx inside the window is drawn. They
            ' come last, so red covers blue and black at the same x.
            If Apeakx(tttt) >= XXmin And Apeakx(tttt) <= XXmax Then
                BX = (Apeakx(tttt) - XXmin) / (XXmax - XXmin) * (PictureBox1.Size.Width - 100)
                ' Apeaky must be at least as long as Apeakx, since both are read with the same
                ' index.
                BY = (Apeaky(tttt) / AYYmax * YYmax - YYmin) / (YYmax - YYmin) * (PictureBox1.Size.Height - 100)
                myGraphics.DrawLine(drawpen, BX, 0, BX, BY)
            End If
        Next tttt
        '--------------------------------Finally%bp is shared with %p , I want to add next code-------------------------------
        ReDim Preserve Aredx(p - 1)
        ' ReDim Preserve gives each array p elements and keeps the values below index p. Entries
        ' above that are dropped, and new slots start at 0 or Nothing. If p is 0, the upper bound
        ' of -1 leaves an empty array.
        ReDim Preserve Aredy(p - 1)
        ReDim Preserve AMARK(p - 1)
        ' daAredx, daAredy and daAMARK are read by the label branches below. Sizing them here
        ' decides how many entries those loops scan, since they run to UBound(daAredx), which is p
        ' - 1.
        ReDim Preserve daAredx(p - 1)
        ReDim Preserve daAredy(p - 1)
        ' daAMARK and daAredx share the size p, so an index found in daAredx is always valid in
        ' daAMARK.
        ReDim Preserve daAMARK(p - 1)
        ReDim Preserve Agroup(p - 1)
        ReDim Preserve ABBposition(p - 1)
        ' drawAredx is also sized to p, so ghgJ, which is an index into daAredx, always fits in
        ' it.
        ReDim Preserve drawAredx(p - 1)
        ReDim Preserve CAMARK(p - 1)
        ReDim Preserve CAgMARK(p - 1)
        ReDim Preserve AgMARK(p - 1)
        ReDim Preserve AcgMARK(p - 1)
        ReDim Preserve CCAgMARK(p - 1)
        ReDim Preserve CCAcgMARK(p - 1)
        ReDim Preserve Aggrouppile(p - 1)
        ReDim Preserve CAggrouppile(p - 1)
        ReDim Preserve Agrouppile(p - 1)
        ReDim Preserve AgDECON1x(p - 1)
        ReDim Preserve AgDECON1y(p - 1)
        ReDim Preserve AcgDECON1x(p - 1)
        ReDim Preserve AcgDECON1y(p - 1)
        ReDim Preserve CAgDECON1x(p - 1)
        ReDim Preserve CAgDECON1y(p - 1)
        ReDim Preserve CCAgDECON1y(p - 1)
        ReDim Preserve CAcgDECON1x(p - 1)
        ReDim Preserve CAcgDECON1y(p - 1)
        ReDim Preserve sameposition(p - 1)
        '------------------------------End of addition----------------------------------------
        '-------------------------------将Peak Position Name 信息数组中的Peak放在图例上---------------
        j = 0
        ' With j at 0, the first label passes the spacing test whenever BX is at least 0, which
        ' holds for any point inside the window. The first label is therefore always drawn.
        N = 0

        ' The frame is Y-down again, so text is drawn upright. Labels use -BY to land above the
        ' axis at their bar's height.
        myGraphics.ScaleTransform(1, -1)
        '-----------------------------------------------------------------------------
        ' -- 1.Response--2.Time --3.Group --4.All:Response  Time Group
        If ToolStripButton15.Checked = False And ToolStripButton16.Checked = False And ToolStripButton17.Checked = False And ToolStripButton4.Checked = False Then
            '---------------Name Peaks' positions on reading result without Name-------------------
        ElseIf ToolStripButton15.Checked = False And ToolStripButton16.Checked = False And ToolStripButton17.Checked = True And ToolStripButton4.Checked = False Then
            ' ToolStripButton17 alone draws each Ssize text in aqua at its position. SpositionX
            ' and SpositionY are read with Ssize's indices, so they need at least as many entries
            ' as Ssize.
            For tttt = 0 To UBound(Ssize)
                ' As with the bars, a position of exactly 0 or one outside the window gets no
                ' label.
                If SpositionX(tttt) <> 0 And SpositionX(tttt) >= XXmin And SpositionX(tttt) <= XXmax Then
                    BX = (SpositionX(tttt) - XXmin) / (XXmax - XXmin) * (PictureBox1.Size.Width - 100)
                    ' SpositionY is scaled exactly like AAy, so a label anchors at the height its
                    ' bar would have.
                    BY = (SpositionY(tttt) / AYYmax * YYmax - YYmin) / (YYmax - YYmin) * (PictureBox1.Size.Height - 100)
                    ' Low labels are raised 30 px. Without this, a Ssize text at BY 5 would print
                    ' at y 5 + 12 = 17, over the X tick labels that start at y 7. Raised to 35, it
                    ' prints at y -23, above the axis.
                    If BY < 20 Then
                        BY = BY + 30
                    End If
                    ' And binds tighter than Or, so the test reads: past the last label, or left
                    ' of it but at least 33 px higher, or more than 100 px lower. Example: a label
                    ' at BX 100 and BY 200 sets j 140 and N -200. A point at BX 120 and BY 250
                    ' gives -250 + 200 = -50 and is drawn. Then a point at BX 130 and BY 240 gives
                    ' -240 + 250 = 10 and is skipped.
                    If BX - j >= 0 Or BX - j < 0 And -BY - N < -33 Or BX - j < 0 And -BY - N > 100 Then
                        drawbrush.Color = Color.Aqua
                        ' The text starts 3 px right of the bar. Its top is 12 px below the anchor
                        ' height, which stays 18 px or more above the axis after the lift.
                        myGraphics.DrawString(Ssize(tttt), drawfont, drawbrush, BX + 3, -BY + 12 + 0)
                        ' The brush is shared, so it returns to black before other text uses it.
                        drawbrush.Color = Color.Black
                        ' Each drawn label claims 40 px to its right. The Single result is rounded
                        ' into the Integer j.
                        j = BX + 40
                        N = CInt(-BY)
                    End If
                End If
            Next
        ElseIf ToolStripButton15.Checked = True And ToolStripButton16.Checked = False And ToolStripButton17.Checked = False And ToolStripButton4.Checked = False Then
            '-----------------------------------------------------------------------------
            For tttt = 0 To UBound(Ssize)
                ' ToolStripButton15 alone labels each position with its own X value rounded to two
                ' places, in black. Example: 12.3456 prints as 12.35.
                If SpositionX(tttt) <> 0 And SpositionX(tttt) >= XXmin And SpositionX(tttt) <= XXmax Then
                    BX = (SpositionX(tttt) - XXmin) / (XXmax - XXmin) * (PictureBox1.Size.Width - 100)
                    BY = (SpositionY(tttt) / AYYmax * YYmax - YYmin) / (YYmax - YYmin) * (PictureBox1.Size.Height - 100)
                    ' The same 30 px lift as the Ssize labels keeps low numbers off the X tick
                    ' labels.
                    If BY < 20 Then
                        BY = BY + 30
                    End If
                    ' Same spacing rule as the Ssize-only branch: a 33 px gap upward or a 100 px
                    ' gap downward lets a label overlap the previous one horizontally.
                    If BX - j >= 0 Or BX - j < 0 And -BY - N < -33 Or BX - j < 0 And -BY - N > 100 Then
                        drawbrush.Color = Color.Black
                        ' The number's top sits at the anchor height, 3 px right of the bar.
                        myGraphics.DrawString(Math.Round(SpositionX(tttt), 2), drawfont, drawbrush, BX + 3, -BY)
                        ' j and N are updated only when a label is drawn, so a skipped label
                        ' leaves the space claim of the last drawn one in place.
                        j = BX + 40
                        N = CInt(-BY)
                    End If
                End If
            Next
        ElseIf ToolStripButton15.Checked = True And ToolStripButton16.Checked = False And ToolStripButton17.Checked = True And ToolStripButton4.Checked = False Then
            ' ToolStripButton15 and 17 together draw both texts at each accepted position: the
            ' rounded X value at the anchor and the aqua Ssize text 12 px below it.
            For tttt = 0 To UBound(Ssize)
                If SpositionX(tttt) <> 0 And SpositionX(tttt) >= XXmin And SpositionX(tttt) <= XXmax Then
                    BX = (SpositionX(tttt) - XXmin) / (XXmax - XXmin) * (PictureBox1.Size.Width - 100)
                    BY = (SpositionY(tttt) / AYYmax * YYmax - YYmin) / (YYmax - YYmin) * (PictureBox1.Size.Height - 100)
                    ' One lift applies to both texts, so they move together.
                    If BY < 20 Then
                        BY = BY + 30
                    End If
                    ' Both texts share one spacing test, so they are drawn or skipped as a pair.
                    If BX - j >= 0 Or BX - j < 0 And -BY - N < -33 Or BX - j < 0 And -BY - N > 100 Then
                        drawbrush.Color = Color.Aqua
                        ' The Ssize text goes 12 px below the number drawn next, so the two lines
                        ' stack under the anchor.
                        myGraphics.DrawString(Ssize(tttt), drawfont, drawbrush, BX + 3, -BY + 12 + 0)
                        drawbrush.Color = Color.Black
                        ' The brush was set back to black on the line before, so the number prints
                        ' in black.
                        myGraphics.DrawString(Math.Round(SpositionX(tttt), 2), drawfont, drawbrush, BX + 3, -BY)
                        ' Both texts share the 40 px claim.
                        j = BX + 40
                        N = CInt(-BY)
                    End If
                End If
            Next
            '-----------------------------------------------------------------------------------
        ElseIf ToolStripButton15.Checked = False And ToolStripButton16.Checked = True And ToolStripButton17.Checked = False And ToolStripButton4.Checked = False Then
            '--------------------------------------------------------------------
            For tttt = 0 To UBound(Ssize)
                ' ToolStripButton16 alone prints the daAMARK texts at each label position,
                ' coloured and styled by their first two characters. This branch has no 30 px
                ' lift.
                If SpositionX(tttt) <> 0 And SpositionX(tttt) >= XXmin And SpositionX(tttt) <= XXmax Then
                    BX = (SpositionX(tttt) - XXmin) / (XXmax - XXmin) * (PictureBox1.Size.Width - 100)
                    BY = (SpositionY(tttt) / AYYmax * YYmax - YYmin) / (YYmax - YYmin) * (PictureBox1.Size.Height - 100)
                    ' This branch uses looser limits: 20 px upward or 50 px downward lets a label
                    ' overlap the previous one horizontally, and j advances only 5 px. Example:
                    ' the previous label at BX 100 and BY 200 sets j 105. A point at BX 103 and BY
                    ' 230 gives -30 and is drawn.
                    If BX - j >= 0 Or BX - j < 0 And -BY - N < -20 Or BX - j < 0 And -BY - N > 50 Then
                        ' A plain font is made for each label because the marker loop below
                        ' replaces drawfont with styled fonts.
                        drawfont = New Font("times new roman", 12) '定义字体
                        drawbrush.Color = Color.Aqua
                        drawbrush.Color = Color.Black
                        drawpen.Color = Color.Red
                        ' The stack counters are cleared for each label position, so stacking
                        ' starts again at 12 px for each one.
                        Array.Clear(drawAredx, 0, drawAredx.Length)
                        ' Array.IndexOf needs an exact match with SpositionX. A position with no
                        ' equal entry in daAredx prints no marker text.
                        ghgJ = Array.IndexOf(daAredx, SpositionX(tttt))
                        If ghgJ <> -1 Then
                            ' Matching entries need not be adjacent, so the scan runs from the
                            ' first match to the end of daAredx and prints every entry equal to
                            ' this position.
                            For ssss = ghgJ To UBound(daAredx)
                                If daAredx(ssss) = SpositionX(tttt) Then
                                    If daAredx(ssss) >= XXmin And daAredx(ssss) <= XXmax Then
                                        ' These values overwrite the outer BX and BY, so the j and
                                        ' N update after the loop uses the last matched marker's
                                        ' coordinates.
                                        BX = (daAredx(ssss) - XXmin) / (XXmax - XXmin) * (PictureBox1.Size.Width - 100)
                                        ' A marker's height comes from its own daAredy value, not
                                        ' from SpositionY.
                                        BY = (daAredy(ssss) / AYYmax * YYmax - YYmin) / (YYmax - YYmin) * (PictureBox1.Size.Height - 100)
                                    Else
                                        ' An entry outside the window is placed at the plot origin
                                        ' instead.
                                        BX = 0
                                        BY = 0
                                    End If
                                    ' The counter belongs to the first match. Example: three
                                    ' entries at one position, with a non-empty marker at the
                                    ' first, get offsets 12, 24 and 36. With BY 200 they print at
                                    ' y -218, -230 and -242.
                                    leglegend = (drawAredx(ghgJ) + 1) * 12 '自动显示重峰时，图例后退（图例左边框线 X AXIS坐标$leglend）
                                    ' The counter grows only when the first match's marker is
                                    ' non-empty. VB's string comparison treats Nothing as empty,
                                    ' so a Nothing marker behaves like an empty one and every
                                    ' entry keeps the 12 px offset.
                                    If daAMARK(ghgJ) <> "" Then
                                        drawAredx(ghgJ) = drawAredx(ghgJ) + 1
                                    End If
                                    ' The first character picks the colour: R red, A blue, O
                                    ' orange, V violet, anything else black. Mid on an empty
                                    ' string returns empty, so a blank marker falls through to
                                    ' black.
                                    If Mid(daAMARK(ssss), 1, 1) = "R" Then
                                        drawbrush.Color = Color.Red
                                        If Mid(daAMARK(ssss), 2, 1) = "U" Then
                                            drawfont = New Font("times new roman", 12, FontStyle.Underline)
                                        ElseIf Mid(daAMARK(ssss), 2, 1) = "B" Then
                                            drawfont = New Font("times new roman", 12, FontStyle.Bold)
                                        ElseIf Mid(daAMARK(ssss), 2, 1) = "I" Then
                                            drawfont = New Font("times new roman", 12, FontStyle.Italic)
                                        ElseIf Mid(daAMARK(ssss), 2, 1) = "S" Then
                                            drawfont = New Font("times new roman", 12, FontStyle.Strikeout)
                                        Else
                                            ' An unrecognised style character, or a one-character
                                            ' marker, gives a regular 12 pt font.
                                            drawfont = New Font("times new roman", 12)
                                        End If
                                    ElseIf Mid(daAMARK(ssss), 1, 1) = "A" Then
                                        ' A marker starting with A prints in blue, with the same
                                        ' style rules.
                                        drawbrush.Color = Color.Blue
                                        If Mid(daAMARK(ssss), 2, 1) = "U" Then
                                            drawfont = New Font("times new roman", 12, FontStyle.Underline)
                                        ElseIf Mid(daAMARK(ssss), 2, 1) = "B" Then
                                            drawfont = New Font("times new roman", 12, FontStyle.Bold)
                                        ElseIf Mid(daAMARK(ssss), 2, 1) = "I" Then
                                            drawfont = New Font("times new roman", 12, FontStyle.Italic)
                                        ElseIf Mid(daAMARK(ssss), 2, 1) = "S" Then
                                            drawfont = New Font("times new roman", 12, FontStyle.Strikeout)
                                        Else
                                            drawfont = New Font("times new roman", 12)
                                        End If
                                    ElseIf Mid(daAMARK(ssss), 1, 1) = "O" Then
                                        ' A marker starting with O prints in orange.
                                        drawbrush.Color = Color.Orange
                                        If Mid(daAMARK(ssss), 2, 1) = "U" Then
                                            drawfont = New Font("times new roman", 12, FontStyle.Underline)
                                        ElseIf Mid(daAMARK(ssss), 2, 1) = "B" Then
                                            drawfont = New Font("times new roman", 12, FontStyle.Bold)
                                        ElseIf Mid(daAMARK(ssss), 2, 1) = "I" Then
                                            drawfont = New Font("times new roman", 12, FontStyle.Italic)
                                        ElseIf Mid(daAMARK(ssss), 2, 1) = "S" Then
                                            drawfont = New Font("times new roman", 12, FontStyle.Strikeout)
                                        Else
                                            drawfont = New Font("times new roman", 12)
                                        End If
                                    ElseIf Mid(daAMARK(ssss), 1, 1) = "V" Then
                                        ' A marker starting with V prints in violet.
                                        drawbrush.Color = Color.Violet
                                        If Mid(daAMARK(ssss), 2, 1) = "U" Then
                                            drawfont = New Font("times new roman", 12, FontStyle.Underline)
                                        ElseIf Mid(daAMARK(ssss), 2, 1) = "B" Then
                                            drawfont = New Font("times new roman", 12, FontStyle.Bold)
                                        ElseIf Mid(daAMARK(ssss), 2, 1) = "I" Then
                                            drawfont = New Font("times new roman", 12, FontStyle.Italic)
                                        ElseIf Mid(daAMARK(ssss), 2, 1) = "S" Then
                                            drawfont = New Font("times new roman", 12, FontStyle.Strikeout)
                                        Else
                                            drawfont = New Font("times new roman", 12)
                                        End If
                                    Else
                                        ' Any other first character prints in black. The style
                                        ' character still applies.
                                        drawbrush.Color = Color.Black
                                        If Mid(daAMARK(ssss), 2, 1) = "U" Then
                                            drawfont = New Font("times new roman", 12, FontStyle.Underline)
                                        ElseIf Mid(daAMARK(ssss), 2, 1) = "B" Then
                                            drawfont = New Font("times new roman", 12, FontStyle.Bold)
                                        ElseIf Mid(daAMARK(ssss), 2, 1) = "I" Then
                                            drawfont = New Font("times new roman", 12, FontStyle.Italic)
                                        ElseIf Mid(daAMARK(ssss), 2, 1) = "S" Then
                                            drawfont = New Font("times new roman", 12, FontStyle.Strikeout)
                                        Else
                                            drawfont = New Font("times new roman", 12)
                                        End If
                                    End If
                                    ' Only the text from the third character on is printed.
                                    ' Example: "RBabc" prints "abc" in red bold. The text sits 3
                                    ' px left of the bar and 6 px plus the stack offset above the
                                    ' marker's height.
                                    myGraphics.DrawString(Mid(daAMARK(ssss), 3), drawfont, drawbrush, BX - 3, -BY - 6 - leglegend)
                                End If
                            Next ssss
                        End If
                        ' The 5 px claim allows markers at close positions to sit side by side.
                        j = BX + 5
                        ' N takes the last marker's height, or the outer SpositionY height when no
                        ' entry matched.
                        N = CInt(-BY)
                    End If
                End If
            Next
        ElseIf ToolStripButton15.Checked = False And ToolStripButton16.Checked = True And ToolStripButton17.Checked = True And ToolStripButton4.Checked = False Then
            ' ToolStripButton16 and 17 together print the aqua Ssize text, then the coloured
            ' daAMARK markers at the same position.
            For tttt = 0 To UBound(Ssize)
                If SpositionX(tttt) <> 0 And SpositionX(tttt) >= XXmin And SpositionX(tttt) <= XXmax Then
                    BX = (SpositionX(tttt) - XXmin) / (XXmax - XXmin) * (PictureBox1.Size.Width - 100)
                    BY = (SpositionY(tttt) / AYYmax * YYmax - YYmin) / (YYmax - YYmin) * (PictureBox1.Size.Height - 100)
                    ' The lift applies only to the Ssize text. The markers below compute their own
                    ' heights from daAredy.
                    If BY < 20 Then
                        BY = BY + 30
                    End If
                    ' This combination uses the 33 and 100 px limits of the Ssize branches, not
                    ' the 20 and 50 px limits of the marker-only branch.
                    If BX - j >= 0 Or BX - j < 0 And -BY - N < -33 Or BX - j < 0 And -BY - N > 100 Then
                        drawfont = New Font("times new roman", 12) '定义字体
                        drawbrush.Color = Color.Aqua
                        ' The Ssize text is drawn at the lifted height before the marker loop
                        ' overwrites BY.
                        myGraphics.DrawString(Ssize(tttt), drawfont, drawbrush, BX + 3, -BY + 12 + 0)
                        drawbrush.Color = Color.Black
                        drawpen.Color = Color.Red
                        ' The stack counters are cleared for each label position, as in the
                        ' marker-only branch.
                        Array.Clear(drawAredx, 0, drawAredx.Length)
                        ' Lookup by exact match with SpositionX, as in the marker-only branch.
                        ghgJ = Array.IndexOf(daAredx, SpositionX(tttt))
                        If ghgJ <> -1 Then
                            For ssss = ghgJ To UBound(daAredx)
                                If daAredx(ssss) = SpositionX(tttt) Then
                                    If daAredx(ssss) >= XXmin And daAredx(ssss) <= XXmax Then
                                        BX = (daAredx(ssss) - XXmin) / (XXmax - XXmin) * (PictureBox1.Size.Width - 100)
                                        ' From here BX and BY hold the marker's coordinates, not
                                        ' the lifted label's.
                                        BY = (daAredy(ssss) / AYYmax * YYmax - YYmin) / (YYmax - YYmin) * (PictureBox1.Size.Height - 100)
                                    Else
                                        BX = 0
                                        BY = 0
                                    End If
                                    ' Same stacking as in the marker-only branch: 12 px for the
                                    ' first match, 12 px more for each later one.
                                    leglegend = (drawAredx(ghgJ) + 1) * 12 '自动显示重峰时，图例后退（图例左边框线 X AXIS坐标$leglend）
                                    ' The counter again depends on the first match's marker only.
                                    If daAMARK(ghgJ) <> "" Then drawAredx(ghgJ) = drawAredx(ghgJ) + 1
                                    ' Same colour and style codes as in the marker-only branch.
                                    If Mid(daAMARK(ssss), 1, 1) = "R" Then
                                        drawbrush.Color = Color.Red
                                        If Mid(daAMARK(ssss), 2, 1) = "U" Then
                                            drawfont = New Font("times new roman", 12, FontStyle.Underline)
                                        ElseIf Mid(daAMARK(ssss), 2, 1) = "B" Then
                                            drawfont = New Font("times new roman", 12, FontStyle.Bold)
                                        ElseIf Mid(daAMARK(ssss), 2, 1) = "I" Then
                                            drawfont = New Font("times new roman", 12, FontStyle.Italic)
                                        ElseIf Mid(daAMARK(ssss), 2, 1) = "S" Then
                                            drawfont = New Font("times new roman", 12, FontStyle.Strikeout)
                                        Else
                                            drawfont = New Font("times new roman", 12)
                                        End If
                                    ElseIf Mid(daAMARK(ssss), 1, 1) = "A" Then
                                        drawbrush.Color = Color.Blue
                                        If Mid(daAMARK(ssss), 2, 1) = "U" Then
                                            drawfont = New Font("times new roman", 12, FontStyle.Underline)
                                        ElseIf Mid(daAMARK(ssss), 2, 1) = "B" Then
                                            drawfont = New Font("times new roman", 12, FontStyle.Bold)
                                        ElseIf Mid(daAMARK(ssss), 2, 1) = "I" Then
                                            drawfont = New Font("times new roman", 12, FontStyle.Italic)
                                        ElseIf Mid(daAMARK(ssss), 2, 1) = "S" Then
                                            drawfont = New Font("times new roman", 12, FontStyle.Strikeout)
                                        Else
                                            drawfont = New Font("times new roman", 12)
                                        End If
                                    ElseIf Mid(daAMARK(ssss), 1, 1) = "O" Then
                                        drawbrush.Color = Color.Orange
                                        If Mid(daAMARK(ssss), 2, 1) = "U" Then
                                            drawfont = New Font("times new roman", 12, FontStyle.Underline)
                                        ElseIf Mid(daAMARK(ssss), 2, 1) = "B" Then
                                            drawfont = New Font("times new roman", 12, FontStyle.Bold)
                                        ElseIf Mid(daAMARK(ssss), 2, 1) = "I" Then
                                            drawfont = New Font("times new roman", 12, FontStyle.Italic)
                                        ElseIf Mid(daAMARK(ssss), 2, 1) = "S" Then
                                            drawfont = New Font("times new roman", 12, FontStyle.Strikeout)
                                        Else
                                            drawfont = New Font("times new roman", 12)
                                        End If
                                    ElseIf Mid(daAMARK(ssss), 1, 1) = "V" Then
                                        drawbrush.Color = Color.Violet
                                        If Mid(daAMARK(ssss), 2, 1) = "U" Then
                                            drawfont = New Font("times new roman", 12, FontStyle.Underline)
                                        ElseIf Mid(daAMARK(ssss), 2, 1) = "B" Then
                                            drawfont = New Font("times new roman", 12, FontStyle.Bold)
                                        ElseIf Mid(daAMARK(ssss), 2, 1) = "I" Then
                                            drawfont = New Font("times new roman", 12, FontStyle.Italic)
                                        ElseIf Mid(daAMARK(ssss), 2, 1) = "S" Then
                                            drawfont = New Font("times new roman", 12, FontStyle.Strikeout)
                                        Else
                                            drawfont = New Font("times new roman", 12)
                                        End If
                                    Else
                                        drawbrush.Color = Color.Black
                                        If Mid(daAMARK(ssss), 2, 1) = "U" Then
                                            drawfont = New Font("times new roman", 12, FontStyle.Underline)
                                        ElseIf Mid(daAMARK(ssss), 2, 1) = "B" Then
                                            drawfont = New Font("times new roman", 12, FontStyle.Bold)
                                        ElseIf Mid(daAMARK(ssss), 2, 1) = "I" Then
                                            drawfont = New Font("times new roman", 12, FontStyle.Italic)
                                        ElseIf Mid(daAMARK(ssss), 2, 1) = "S" Then
                                            drawfont = New Font("times new roman", 12, FontStyle.Strikeout)
                                        Else
                                            drawfont = New Font("times new roman", 12)
                                        End If
                                    End If
                                    ' Marker text from the third character on, raised above its
                                    ' height by 6 px plus the stack offset.
                                    myGraphics.DrawString(Mid(daAMARK(ssss), 3), drawfont, drawbrush, BX - 3, -BY - 6 - leglegend)
                                End If
                            Next ssss
                        End If
                        ' With markers present, j and N come from the last marker, not from the
                        ' lifted Ssize label. This branch claims 40 px.
                        j = BX + 40
                        N = CInt(-BY)
                    End If
                End If
            Next
        ElseIf ToolStripButton15.Checked = True And ToolStripButton16.Checked = True And ToolStripButton17.Checked = False And ToolStripButton4.Checked = False Then
            ' ToolStripButton15 and 16 together print the rounded X value in black, then the
            ' coloured markers.
            For tttt = 0 To UBound(Ssize)
                If SpositionX(tttt) <> 0 And SpositionX(tttt) >= XXmin And SpositionX(tttt) <= XXmax Then
                    BX = (SpositionX(tttt) - XXmin) / (XXmax - XXmin) * (PictureBox1.Size.Width - 100)
                    BY = (SpositionY(tttt) / AYYmax * YYmax - YYmin) / (YYmax - YYmin) * (PictureBox1.Size.Height - 100)
                    ' The lift moves only the number. The markers use daAredy heights.
                    If BY < 20 Then
                        BY = BY + 30
                    End If
                    ' Spacing limits of 33 and 100 px, with a 40 px claim after drawing.
                    If BX - j >= 0 Or BX - j < 0 And -BY - N < -33 Or BX - j < 0 And -BY - N > 100 Then
                        drawfont = New Font("times new roman", 12) '定义字体
                        drawbrush.Color = Color.Black
                        ' The number is drawn before the marker loop changes BX and BY.
                        myGraphics.DrawString(Math.Round(SpositionX(tttt), 2), drawfont, drawbrush, BX + 3, -BY)
                        drawpen.Color = Color.Red
                        ' The stack counters restart for each position.
                        Array.Clear(drawAredx, 0, drawAredx.Length)
                        ' Markers are found by exact match with SpositionX.
                        ghgJ = Array.IndexOf(daAredx, SpositionX(tttt))
                        If ghgJ <> -1 Then
                            For ssss = ghgJ To UBound(daAredx)
                                If daAredx(ssss) = SpositionX(tttt) Then
                                    If daAredx(ssss) >= XXmin And daAredx(ssss) <= XXmax Then
                                        BX = (daAredx(ssss) - XXmin) / (XXmax - XXmin) * (PictureBox1.Size.Width - 100)
                                        BY = (daAredy(ssss) / AYYmax * YYmax - YYmin) / (YYmax - YYmin) * (PictureBox1.Size.Height - 100)
                                    Else
                                        BX = 0
                                        BY = 0
                                    End If
                                    ' Stack offsets grow 12, 24, 36 and so on when the first
                                    ' match's marker is non-empty.
                                    leglegend = (drawAredx(ghgJ) + 1) * 12 '自动显示重峰时，图例后退（图例左边框线 X AXIS坐标$leglend）
                                    If daAMARK(ghgJ) <> "" Then drawAredx(ghgJ) = drawAredx(ghgJ) + 1
                                    ' Colour and style follow the first two marker characters, as
                                    ' in the marker-only branch.
                                    If Mid(daAMARK(ssss), 1, 1) = "R" Then
                                        drawbrush.Color = Color.Red
                                        If Mid(daAMARK(ssss), 2, 1) = "U" Then
                                            drawfont = New Font("times new roman", 12, FontStyle.Underline)
                                        ElseIf Mid(daAMARK(ssss), 2, 1) = "B" Then
                                            drawfont = New Font("times new roman", 12, FontStyle.Bold)
                                        ElseIf Mid(daAMARK(ssss), 2, 1) = "I" Then
                                            drawfont = New Font("times new roman", 12, FontStyle.Italic)
                                        ElseIf Mid(daAMARK(ssss), 2, 1) = "S" Then
                                            drawfont = New Font("times new roman", 12, FontStyle.Strikeout)
                                        Else
                                            drawfont = New Font("times new roman", 12)
                                        End If
                                    ElseIf Mid(daAMARK(ssss), 1, 1) = "A" Then
                                        drawbrush.Color = Color.Blue
                                        If Mid(daAMARK(ssss), 2, 1) = "U" Then
                                            drawfont = New Font("times new roman", 12, FontStyle.Underline)
                                        ElseIf Mid(daAMARK(ssss), 2, 1) = "B" Then
                                            drawfont = New Font("times new roman", 12, FontStyle.Bold)
                                        ElseIf Mid(daAMARK(ssss), 2, 1) = "I" Then
                                            drawfont = New Font("times new roman", 12, FontStyle.Italic)
                                        ElseIf Mid(daAMARK(ssss), 2, 1) = "S" Then
                                            drawfont = New Font("times new roman", 12, FontStyle.Strikeout)
                                        Else
                                            drawfont = New Font("times new roman", 12)
                                        End If
                                    ElseIf Mid(daAMARK(ssss), 1, 1) = "O" Then
                                        drawbrush.Color = Color.Orange
                                        If Mid(daAMARK(ssss), 2, 1) = "U" Then
                                            drawfont = New Font("times new roman", 12, FontStyle.Underline)
                                        ElseIf Mid(daAMARK(ssss), 2, 1) = "B" Then
                                            drawfont = New Font("times new roman", 12, FontStyle.Bold)
                                        ElseIf Mid(daAMARK(ssss), 2, 1) = "I" Then
                                            drawfont = New Font("times new roman", 12, FontStyle.Italic)
                                        ElseIf Mid(daAMARK(ssss), 2, 1) = "S" Then
                                            drawfont = New Font("times new roman", 12, FontStyle.Strikeout)
                                        Else
                                            drawfont = New Font("times new roman", 12)
                                        End If
                                    ElseIf Mid(daAMARK(ssss), 1, 1) = "V" Then
                                        drawbrush.Color = Color.Violet
                                        If Mid(daAMARK(ssss), 2, 1) = "U" Then
                                            drawfont = New Font("times new roman", 12, FontStyle.Underline)
                                        ElseIf Mid(daAMARK(ssss), 2, 1) = "B" Then
                                            drawfont = New Font("times new roman", 12, FontStyle.Bold)
                                        ElseIf Mid(daAMARK(ssss), 2, 1) = "I" Then
                                            drawfont = New Font("times new roman", 12, FontStyle.Italic)
                                        ElseIf Mid(daAMARK(ssss), 2, 1) = "S" Then
                                            drawfont = New Font("times new roman", 12, FontStyle.Strikeout)
                                        Else
                                            drawfont = New Font("times new roman", 12)
                                        End If
                                    Else
                                        drawbrush.Color = Color.Black
                                        If Mid(daAMARK(ssss), 2, 1) = "U" Then
                                            drawfont = New Font("times new roman", 12, FontStyle.Underline)
                                        ElseIf Mid(daAMARK(ssss), 2, 1) = "B" Then
                                            drawfont = New Font("times new roman", 12, FontStyle.Bold)
                                        ElseIf Mid(daAMARK(ssss), 2, 1) = "I" Then
                                            drawfont = New Font("times new roman", 12, FontStyle.Italic)
                                        ElseIf Mid(daAMARK(ssss), 2, 1) = "S" Then
                                            drawfont = New Font("times new roman", 12, FontStyle.Strikeout)
                                        Else
                                            drawfont = New Font("times new roman", 12)
                                        End If
                                    End If
                                    ' Each marker prints its text from the third character on,
                                    ' above its own height.
                                    myGraphics.DrawString(Mid(daAMARK(ssss), 3), drawfont, drawbrush, BX - 3, -BY - 6 - leglegend)
                                End If
                            Next ssss
                        End If
                        ' The 40 px claim starts from the last marker's x.
                        j = BX + 40
                        N = CInt(-BY)
                    End If
                End If
            Next
        ElseIf ToolStripButton15.Checked = True And ToolStripButton16.Checked = True And ToolStripButton17.Checked = True And ToolStripButton4.Checked = False Then
            ' All three of ToolStripButton15, 16 and 17: aqua Ssize text, the black rounded X
            ' value, then the coloured markers.
            For tttt = 0 To UBound(Ssize)
                If SpositionX(tttt) <> 0 And SpositionX(tttt) >= XXmin And SpositionX(tttt) <= XXmax Then
                    BX = (SpositionX(tttt) - XXmin) / (XXmax - XXmin) * (PictureBox1.Size.Width - 100)
                    BY = (SpositionY(tttt) / AYYmax * YYmax - YYmin) / (YYmax - YYmin) * (PictureBox1.Size.Height - 100)
                    ' The lift moves the two fixed texts together. The markers use daAredy.
                    If BY < 20 Then
                        BY = BY + 30
                    End If
                    ' One spacing test governs all three kinds of text at this position.
                    If BX - j >= 0 Or BX - j < 0 And -BY - N < -33 Or BX - j < 0 And -BY - N > 100 Then
                        drawfont = New Font("times new roman", 12) '定义字体
                        drawbrush.Color = Color.Aqua
                        ' Ssize text 12 px below the anchor, with the number at the anchor itself.
                        myGraphics.DrawString(Ssize(tttt), drawfont, drawbrush, BX + 3, -BY + 12 + 0)
                        drawbrush.Color = Color.Black
                        ' The brush was reset to black on the line before, so the number prints in
                        ' black.
                        myGraphics.DrawString(Math.Round(SpositionX(tttt), 2), drawfont, drawbrush, BX + 3, -BY)
                        drawpen.Color = Color.Red
                        ' The stack counters restart for each position.
                        Array.Clear(drawAredx, 0, drawAredx.Length)
                        ' Markers are found by exact match with SpositionX.
                        ghgJ = Array.IndexOf(daAredx, SpositionX(tttt))
                        If ghgJ <> -1 Then
                            For ssss = ghgJ To UBound(daAredx)
                                If daAredx(ssss) = SpositionX(tttt) Then
                                    If daAredx(ssss) >= XXmin And daAredx(ssss) <= XXmax Then
                                        BX = (daAredx(ssss) - XXmin) / (XXmax - XXmin) * (PictureBox1.Size.Width - 100)
                                        BY = (daAredy(ssss) / AYYmax * YYmax - YYmin) / (YYmax - YYmin) * (PictureBox1.Size.Height - 100)

                                    Else
                                        BX = 0
                                        BY = 0
                                    End If
                                    ' The stack offset starts at 12 px and grows only when the
                                    ' first match's marker is non-empty.
                                    leglegend = (drawAredx(ghgJ) + 1) * 12 '自动显示重峰时，图例后退（图例左边框线 X AXIS坐标$leglend）
                                    If daAMARK(ghgJ) <> "" Then drawAredx(ghgJ) = drawAredx(ghgJ) + 1
                                    ' The same R, A, O and V colour codes apply, with black for
                                    ' anything else.
                                    If Mid(daAMARK(ssss), 1, 1) = "R" Then
                                        drawbrush.Color = Color.Red
                                        If Mid(daAMARK(ssss), 2, 1) = "U" Then
                                            drawfont = New Font("times new roman", 12, FontStyle.Underline)
                                        ElseIf Mid(daAMARK(ssss), 2, 1) = "B" Then
                                            drawfont = New Font("times new roman", 12, FontStyle.Bold)
                                        ElseIf Mid(daAMARK(ssss), 2, 1) = "I" Then
                                            drawfont = New Font("times new roman", 12, FontStyle.Italic)
                                        ElseIf Mid(daAMARK(ssss), 2, 1) = "S" Then
                                            drawfont = New Font("times new roman", 12, FontStyle.Strikeout)
                                        Else
                                            drawfont = New Font("times new roman", 12)
                                        End If
                                    ElseIf Mid(daAMARK(ssss), 1, 1) = "A" Then
                                        drawbrush.Color = Color.Blue
                                        If Mid(daAMARK(ssss), 2, 1) = "U" Then
                                            drawfont = New Font("times new roman", 12, FontStyle.Underline)
                                        ElseIf Mid(daAMARK(ssss), 2, 1) = "B" Then
                                            drawfont = New Font("times new roman", 12, FontStyle.Bold)
                                        ElseIf Mid(daAMARK(ssss), 2, 1) = "I" Then
                                            drawfont = New Font("times new roman", 12, FontStyle.Italic)
                                        ElseIf Mid(daAMARK(ssss), 2, 1) = "S" Then
                                            drawfont = New Font("times new roman", 12, FontStyle.Strikeout)
                                        Else
                                            drawfont = New Font("times new roman", 12)
                                        End If
                                    ElseIf Mid(daAMARK(ssss), 1, 1) = "O" Then
                                        drawbrush.Color = Color.Orange
                                        If Mid(daAMARK(ssss), 2, 1) = "U" Then
                                            drawfont = New Font("times new roman", 12, FontStyle.Underline)
                                        ElseIf Mid(daAMARK(ssss), 2, 1) = "B" Then
                                            drawfont = New Font("times new roman", 12, FontStyle.Bold)
                                        ElseIf Mid(daAMARK(ssss), 2, 1) = "I" Then
                                            drawfont = New Font("times new roman", 12, FontStyle.Italic)
                                        ElseIf Mid(daAMARK(ssss), 2, 1) = "S" Then
                                            drawfont = New Font("times new roman", 12, FontStyle.Strikeout)
                                        Else
                                            drawfont = New Font("times new roman", 12)
                                        End If
                                    ElseIf Mid(daAMARK(ssss), 1, 1) = "V" Then
                                        drawbrush.Color = Color.Violet
                                        If Mid(daAMARK(ssss), 2, 1) = "U" Then
                                            drawfont = New Font("times new roman", 12, FontStyle.Underline)
                                        ElseIf Mid(daAMARK(ssss), 2, 1) = "B" Then
                                            drawfont = New Font("times new roman", 12, FontStyle.Bold)
                                        ElseIf Mid(daAMARK(ssss), 2, 1) = "I" Then
                                            drawfont = New Font("times new roman", 12, FontStyle.Italic)
                                        ElseIf Mid(daAMARK(ssss), 2, 1) = "S" Then
                                            drawfont = New Font("times new roman", 12, FontStyle.Strikeout)
                                        Else
                                            drawfont = New Font("times new roman", 12)
                                        End If
                                    Else
                                        drawbrush.Color = Color.Black
                                        If Mid(daAMARK(ssss), 2, 1) = "U" Then
                                            drawfont = New Font("times new roman", 12, FontStyle.Underline)
                                        ElseIf Mid(daAMARK(ssss), 2, 1) = "B" Then
                                            drawfont = New Font("times new roman", 12, FontStyle.Bold)
                                        ElseIf Mid(daAMARK(ssss), 2, 1) = "I" Then
                                            drawfont = New Font("times new roman", 12, FontStyle.Italic)
                                        ElseIf Mid(daAMARK(ssss), 2, 1) = "S" Then
                                            drawfont = New Font("times new roman", 12, FontStyle.Strikeout)
                                        Else
                                            drawfont = New Font("times new roman", 12)
                                        End If
                                    End If
                                    ' Marker text printed 3 px left of its bar and raised 6 px
                                    ' plus the stack offset.
                                    myGraphics.DrawString(Mid(daAMARK(ssss), 3), drawfont, drawbrush, BX - 3, -BY - 6 - leglegend)
                                End If
                            Next ssss
                        End If
                        ' j and N follow the last marker when one matched, and the lifted label
                        ' otherwise.
                        j = BX + 40
                        N = CInt(-BY)
                    End If
                End If
            Next
        ElseIf ToolStripButton15.Checked = False And ToolStripButton16.Checked = False And ToolStripButton17.Checked = False And ToolStripButton4.Checked = True Then
            ' ToolStripButton4 alone works like ToolStripButton16 alone, but every colour code
            ' prints in black. Only the style character changes how markers look.
            For tttt = 0 To UBound(Ssize)
                If SpositionX(tttt) <> 0 And SpositionX(tttt) >= XXmin And SpositionX(tttt) <= XXmax Then
                    BX = (SpositionX(tttt) - XXmin) / (XXmax - XXmin) * (PictureBox1.Size.Width - 100)
                    BY = (SpositionY(tttt) / AYYmax * YYmax - YYmin) / (YYmax - YYmin) * (PictureBox1.Size.Height - 100)
                    ' Same looser limits as the ToolStripButton16-only branch: 20 px upward, 50 px
                    ' downward, and no lift.
                    If BX - j >= 0 Or BX - j < 0 And -BY - N < -20 Or BX - j < 0 And -BY - N > 50 Then
                        ' A plain font is restored before the marker loop replaces it.
                        drawfont = New Font("times new roman", 12) '定义字体
                        drawbrush.Color = Color.Aqua
                        drawbrush.Color = Color.Black
                        drawpen.Color = Color.Red
                        ' The stack counters restart for each position.
                        Array.Clear(drawAredx, 0, drawAredx.Length)
                        ' Markers are found by exact match with SpositionX.
                        ghgJ = Array.IndexOf(daAredx, SpositionX(tttt))
                        If ghgJ <> -1 Then
                            For ssss = ghgJ To UBound(daAredx)
                                If daAredx(ssss) = SpositionX(tttt) Then
                                    If daAredx(ssss) >= XXmin And daAredx(ssss) <= XXmax Then
                                        BX = (daAredx(ssss) - XXmin) / (XXmax - XXmin) * (PictureBox1.Size.Width - 100)
                                        BY = (daAredy(ssss) / AYYmax * YYmax - YYmin) / (YYmax - YYmin) * (PictureBox1.Size.Height - 100)
                                    Else
                                        BX = 0
                                        BY = 0
                                    End If
                                    ' Stack offsets of 12 px, then 24, 36 and so on, as in the
                                    ' coloured branches.
                                    leglegend = (drawAredx(ghgJ) + 1) * 12 '自动显示重峰时，图例后退（图例左边框线 X AXIS坐标$leglend）
                                    If daAMARK(ghgJ) <> "" Then drawAredx(ghgJ) = drawAredx(ghgJ) + 1
                                    ' The colour character is still tested, but every colour
                                    ' branch here sets black. Only the second character matters.
                                    If Mid(daAMARK(ssss), 1, 1) = "R" Then
                                        drawbrush.Color = Color.Black
                                        If Mid(daAMARK(ssss), 2, 1) = "U" Then
                                            drawfont = New Font("times new roman", 12, FontStyle.Underline)
                                        ElseIf Mid(daAMARK(ssss), 2, 1) = "B" Then
                                            drawfont = New Font("times new roman", 12, FontStyle.Bold)
                                        ElseIf Mid(daAMARK(ssss), 2, 1) = "I" Then
                                            drawfont = New Font("times new roman", 12, FontStyle.Italic)
                                        ElseIf Mid(daAMARK(ssss), 2, 1) = "S" Then
                                            drawfont = New Font("times new roman", 12, FontStyle.Strikeout)
                                        Else
                                            drawfont = New Font("times new roman", 12)
                                        End If
                                    ElseIf Mid(daAMARK(ssss), 1, 1) = "A" Then
                                        drawbrush.Color = Color.Black
                                        If Mid(daAMARK(ssss), 2, 1) = "U" Then
                                            drawfont = New Font("times new roman", 12, FontStyle.Underline)
                                        ElseIf Mid(daAMARK(ssss), 2, 1) = "B" Then
                                            drawfont = New Font("times new roman", 12, FontStyle.Bold)
                                        ElseIf Mid(daAMARK(ssss), 2, 1) = "I" Then
                                            drawfont = New Font("times new roman", 12, FontStyle.Italic)
                                        ElseIf Mid(daAMARK(ssss), 2, 1) = "S" Then
                                            drawfont = New Font("times new roman", 12, FontStyle.Strikeout)
                                        Else
                                            drawfont = New Font("times new roman", 12)
                                        End If
                                    ElseIf Mid(daAMARK(ssss), 1, 1) = "O" Then
                                        drawbrush.Color = Color.Black
                                        If Mid(daAMARK(ssss), 2, 1) = "U" Then
                                            drawfont = New Font("times new roman", 12, FontStyle.Underline)
                                        ElseIf Mid(daAMARK(ssss), 2, 1) = "B" Then
                                            drawfont = New Font("times new roman", 12, FontStyle.Bold)
                                        ElseIf Mid(daAMARK(ssss), 2, 1) = "I" Then
                                            drawfont = New Font("times new roman", 12, FontStyle.Italic)
                                        ElseIf Mid(daAMARK(ssss), 2, 1) = "S" Then
                                            drawfont = New Font("times new roman", 12, FontStyle.Strikeout)
                                        Else
                                            drawfont = New Font("times new roman", 12)
                                        End If
                                    ElseIf Mid(daAMARK(ssss), 1, 1) = "V" Then
                                        drawbrush.Color = Color.Black
                                        If Mid(daAMARK(ssss), 2, 1) = "U" Then
                                            drawfont = New Font("times new roman", 12, FontStyle.Underline)
                                        ElseIf Mid(daAMARK(ssss), 2, 1) = "B" Then
                                            drawfont = New Font("times new roman", 12, FontStyle.Bold)
                                        ElseIf Mid(daAMARK(ssss), 2, 1) = "I" Then
                                            drawfont = New Font("times new roman", 12, FontStyle.Italic)
                                        ElseIf Mid(daAMARK(ssss), 2, 1) = "S" Then
                                            drawfont = New Font("times new roman", 12, FontStyle.Strikeout)
                                        Else
                                            drawfont = New Font("times new roman", 12)
                                        End If
                                    Else
                                        drawbrush.Color = Color.Black
                                        If Mid(daAMARK(ssss), 2, 1) = "U" Then
                                            drawfont = New Font("times new roman", 12, FontStyle.Underline)
                                        ElseIf Mid(daAMARK(ssss), 2, 1) = "B" Then
                                            drawfont = New Font("times new roman", 12, FontStyle.Bold)
                                        ElseIf Mid(daAMARK(ssss), 2, 1) = "I" Then
                                            drawfont = New Font("times new roman", 12, FontStyle.Italic)
                                        ElseIf Mid(daAMARK(ssss), 2, 1) = "S" Then
                                            drawfont = New Font("times new roman", 12, FontStyle.Strikeout)
                                        Else
                                            drawfont = New Font("times new roman", 12)
                                        End If
                                    End If
                                    ' Marker text from the third character on, in black.
                                    myGraphics.DrawString(Mid(daAMARK(ssss), 3), drawfont, drawbrush, BX - 3, -BY - 6 - leglegend)
                                End If
                            Next ssss
                        End If
                        ' Same 5 px claim as the ToolStripButton16-only branch.
                        j = BX + 5
                        ' N takes the last marker's height, or the outer height when none matched.
                        N = CInt(-BY)
                    End If
                End If
            Next
        ElseIf ToolStripButton15.Checked = False And ToolStripButton16.Checked = False And ToolStripButton17.Checked = True And ToolStripButton4.Checked = True Then
            ' ToolStripButton17 and 4 together print the aqua Ssize text, then the markers in
            ' black.
            For tttt = 0 To UBound(Ssize)
                If SpositionX(tttt) <> 0 And SpositionX(tttt) >= XXmin And SpositionX(tttt) <= XXmax Then
                    BX = (SpositionX(tttt) - XXmin) / (XXmax - XXmin) * (PictureBox1.Size.Width - 100)
                    BY = (SpositionY(tttt) / AYYmax * YYmax - YYmin) / (YYmax - YYmin) * (PictureBox1.Size.Height - 100)
                    ' The lift applies to the Ssize text only.
                    If BY < 20 Then
                        BY = BY + 30
                    End If
                    ' Limits of 33 and 100 px, like the other Ssize branches.
                    If BX - j >= 0 Or BX - j < 0 And -BY - N < -33 Or BX - j < 0 And -BY - N > 100 Then
                        drawfont = New Font("times new roman", 12) '定义字体
                        drawbrush.Color = Color.Aqua
                        ' Ssize text is drawn before the marker loop overwrites BX and BY.
                        myGraphics.DrawString(Ssize(tttt), drawfont, drawbrush, BX + 3, -BY + 12 + 0)
                        drawbrush.Color = Color.Black
                        drawpen.Color = Color.Red
                        ' The stack counters restart for each position.
                        Array.Clear(drawAredx, 0, drawAredx.Length)
                        ' Markers are found by exact match with SpositionX.
                        ghgJ = Array.IndexOf(daAredx, SpositionX(tttt))
                        If ghgJ <> -1 Then
                            For ssss = ghgJ To UBound(daAredx)
                                If daAredx(ssss) = SpositionX(tttt) Then
                                    If daAredx(ssss) >= XXmin And daAredx(ssss) <= XXmax Then
                                        BX = (daAredx(ssss) - XXmin) / (XXmax - XXmin) * (PictureBox1.Size.Width - 100)
                                        BY = (daAredy(ssss) / AYYmax * YYmax - YYmin) / (YYmax - YYmin) * (PictureBox1.Size.Height - 100)
                                    Else
                                        BX = 0
                                        BY = 0
                                    End If
                                    ' Stack offsets grow by 12 px for each further match.
                                    leglegend = (drawAredx(ghgJ) + 1) * 12 '自动显示重峰时，图例后退（图例左边框线 X AXIS坐标$leglend）
                                    If daAMARK(ghgJ) <> "" Then drawAredx(ghgJ) = drawAredx(ghgJ) + 1
                                    ' All colour codes print black here. The style character still
                                    ' selects the font.
                                    If Mid(daAMARK(ssss), 1, 1) = "R" Then
                                        drawbrush.Color = Color.Black
                                        If Mid(daAMARK(ssss), 2, 1) = "U" Then
                                            drawfont = New Font("times new roman", 12, FontStyle.Underline)
                                        ElseIf Mid(daAMARK(ssss), 2, 1) = "B" Then
                                            drawfont = New Font("times new roman", 12, FontStyle.Bold)
                                        ElseIf Mid(daAMARK(ssss), 2, 1) = "I" Then
                                            drawfont = New Font("times new roman", 12, FontStyle.Italic)
                                        ElseIf Mid(daAMARK(ssss), 2, 1) = "S" Then
                                            drawfont = New Font("times new roman", 12, FontStyle.Strikeout)
                                        Else
                                            drawfont = New Font("times new roman", 12)
                                        End If
                                    ElseIf Mid(daAMARK(ssss), 1, 1) = "A" Then
                                        drawbrush.Color = Color.Black
                                        If Mid(daAMARK(ssss), 2, 1) = "U" Then
                                            drawfont = New Font("times new roman", 12, FontStyle.Underline)
                                        ElseIf Mid(daAMARK(ssss), 2, 1) = "B" Then
                                            drawfont = New Font("times new roman", 12, FontStyle.Bold)
                                        ElseIf Mid(daAMARK(ssss), 2, 1) = "I" Then
                                            drawfont = New Font("times new roman", 12, FontStyle.Italic)
                                        ElseIf Mid(daAMARK(ssss), 2, 1) = "S" Then
                                            drawfont = New Font("times new roman", 12, FontStyle.Strikeout)
                                        Else
                                            drawfont = New Font("times new roman", 12)
                                        End If
                                    ElseIf Mid(daAMARK(ssss), 1, 1) = "O" Then
                                        drawbrush.Color = Color.Black
                                        If Mid(daAMARK(ssss), 2, 1) = "U" Then
                                            drawfont = New Font("times new roman", 12, FontStyle.Underline)
                                        ElseIf Mid(daAMARK(ssss), 2, 1) = "B" Then
                                            drawfont = New Font("times new roman", 12, FontStyle.Bold)
                                        ElseIf Mid(daAMARK(ssss), 2, 1) = "I" Then
                                            drawfont = New Font("times new roman", 12, FontStyle.Italic)
                                        ElseIf Mid(daAMARK(ssss), 2, 1) = "S" Then
                                            drawfont = New Font("times new roman", 12, FontStyle.Strikeout)
                                        Else
                                            drawfont = New Font("times new roman", 12)
                                        End If
                                    ElseIf Mid(daAMARK(ssss), 1, 1) = "V" Then
                                        drawbrush.Color = Color.Black
                                        If Mid(daAMARK(ssss), 2, 1) = "U" Then
                                            drawfont = New Font("times new roman", 12, FontStyle.Underline)
                                        ElseIf Mid(daAMARK(ssss), 2, 1) = "B" Then
                                            drawfont = New Font("times new roman", 12, FontStyle.Bold)
                                        ElseIf Mid(daAMARK(ssss), 2, 1) = "I" Then
                                            drawfont = New Font("times new roman", 12, FontStyle.Italic)
                                        ElseIf Mid(daAMARK(ssss), 2, 1) = "S" Then
                                            drawfont = New Font("times new roman", 12, FontStyle.Strikeout)
                                        Else
                                            drawfont = New Font("times new roman", 12)
                                        End If
                                    Else
                                        drawbrush.Color = Color.Black
                                        If Mid(daAMARK(ssss), 2, 1) = "U" Then
                                            drawfont = New Font("times new roman", 12, FontStyle.Underline)
                                        ElseIf Mid(daAMARK(ssss), 2, 1) = "B" Then
                                            drawfont = New Font("times new roman", 12, FontStyle.Bold)
                                        ElseIf Mid(daAMARK(ssss), 2, 1) = "I" Then
                                            drawfont = New Font("times new roman", 12, FontStyle.Italic)
                                        ElseIf Mid(daAMARK(ssss), 2, 1) = "S" Then
                                            drawfont = New Font("times new roman", 12, FontStyle.Strikeout)
                                        Else
                                            drawfont = New Font("times new roman", 12)
                                        End If
                                    End If
                                    ' Marker text from the third character on, above its own
                                    ' height.
                                    myGraphics.DrawString(Mid(daAMARK(ssss), 3), drawfont, drawbrush, BX - 3, -BY - 6 - leglegend)
                                End If
                            Next ssss
                        End If
                        ' The 40 px claim follows the last marker's x.
                        j = BX + 40
                        N = CInt(-BY)
                    End If
                End If
            Next
        ElseIf ToolStripButton15.Checked = True And ToolStripButton16.Checked = False And ToolStripButton17.Checked = False And ToolStripButton4.Checked = True Then
            ' ToolStripButton15 and 4 together print the rounded X value, then the markers in
            ' black.
            For tttt = 0 To UBound(Ssize)
                If SpositionX(tttt) <> 0 And SpositionX(tttt) >= XXmin And SpositionX(tttt) <= XXmax Then
                    BX = (SpositionX(tttt) - XXmin) / (XXmax - XXmin) * (PictureBox1.Size.Width - 100)
                    BY = (SpositionY(tttt) / AYYmax * YYmax - YYmin) / (YYmax - YYmin) * (PictureBox1.Size.Height - 100)
                    ' The lift applies to the number only.
                    If BY < 20 Then
                        BY = BY + 30
                    End If
                    ' Limits of 33 and 100 px.
                    If BX - j >= 0 Or BX - j < 0 And -BY - N < -33 Or BX - j < 0 And -BY - N > 100 Then
                        drawfont = New Font("times new roman", 12) '定义字体
                        drawbrush.Color = Color.Black
                        ' The number sits at the lifted anchor, 3 px right of the bar.
                        myGraphics.DrawString(Math.Round(SpositionX(tttt), 2), drawfont, drawbrush, BX + 3, -BY)
                        drawpen.Color = Color.Red
                        ' The stack counters restart for each position.
                        Array.Clear(drawAredx, 0, drawAredx.Length)
                        ' Markers are found by exact match with SpositionX.
                        ghgJ = Array.IndexOf(daAredx, SpositionX(tttt))
                        If ghgJ <> -1 Then
                            For ssss = ghgJ To UBound(daAredx)
                                If daAredx(ssss) = SpositionX(tttt) Then
                                    If daAredx(ssss) >= XXmin And daAredx(ssss) <= XXmax Then
                                        BX = (daAredx(ssss) - XXmin) / (XXmax - XXmin) * (PictureBox1.Size.Width - 100)
                                        BY = (daAredy(ssss) / AYYmax * YYmax - YYmin) / (YYmax - YYmin) * (PictureBox1.Size.Height - 100)
                                    Else
                                        BX = 0
                                        BY = 0
                                    End If
                                    ' Stack offsets of 12, 24, 36 and so on, as in the other
                                    ' branches.
                                    leglegend = (drawAredx(ghgJ) + 1) * 12 '自动显示重峰时，图例后退（图例左边框线 X AXIS坐标$leglend）
                                    If daAMARK(ghgJ) <> "" Then drawAredx(ghgJ) = drawAredx(ghgJ) + 1
                                    ' All colour codes print black here. The style character still
                                    ' applies.
                                    If Mid(daAMARK(ssss), 1, 1) = "R" Then
                                        drawbrush.Color = Color.Black
                                        If Mid(daAMARK(ssss), 2, 1) = "U" Then
                                            drawfont = New Font("times new roman", 12, FontStyle.Underline)
                                        ElseIf Mid(daAMARK(ssss), 2, 1) = "B" Then
                                            drawfont = New Font("times new roman", 12, FontStyle.Bold)
                                        ElseIf Mid(daAMARK(ssss), 2, 1) = "I" Then
                                            drawfont = New Font("times new roman", 12, FontStyle.Italic)
                                        ElseIf Mid(daAMARK(ssss), 2, 1) = "S" Then
                                            drawfont = New Font("times new roman", 12, FontStyle.Strikeout)
                                        Else
                                            drawfont = New Font("times new roman", 12)
                                        End If
                                    ElseIf Mid(daAMARK(ssss), 1, 1) = "A" Then
                                        drawbrush.Color = Color.Black
                                        If Mid(daAMARK(ssss), 2, 1) = "U" Then
                                            drawfont = New Font("times new roman", 12, FontStyle.Underline)
                                        ElseIf Mid(daAMARK(ssss), 2, 1) = "B" Then
                                            drawfont = New Font("times new roman", 12, FontStyle.Bold)
                                        ElseIf Mid(daAMARK(ssss), 2, 1) = "I" Then
                                            drawfont = New Font("times new roman", 12, FontStyle.Italic)
                                        ElseIf Mid(daAMARK(ssss), 2, 1) = "S" Then
                                            drawfont = New Font("times new roman", 12, FontStyle.Strikeout)
                                        Else
                                            drawfont = New Font("times new roman", 12)
                                        End If
                                    ElseIf Mid(daAMARK(ssss), 1, 1) = "O" Then
                                        drawbrush.Color = Color.Black
                                        If Mid(daAMARK(ssss), 2, 1) = "U" Then
                                            drawfont = New Font("times new roman", 12, FontStyle.Underline)
                                        ElseIf Mid(daAMARK(ssss), 2, 1) = "B" Then
                                            drawfont = New Font("times new roman", 12, FontStyle.Bold)
                                        ElseIf Mid(daAMARK(ssss), 2, 1) = "I" Then
                                            drawfont = New Font("times new roman", 12, FontStyle.Italic)
                                        ElseIf Mid(daAMARK(ssss), 2, 1) = "S" Then
                                            drawfont = New Font("times new roman", 12, FontStyle.Strikeout)
                                        Else
                                            drawfont = New Font("times new roman", 12)
                                        End If
                                    ElseIf Mid(daAMARK(ssss), 1, 1) = "V" Then
                                        drawbrush.Color = Color.Black
                                        If Mid(daAMARK(ssss), 2, 1) = "U" Then
                                            drawfont = New Font("times new roman", 12, FontStyle.Underline)
                                        ElseIf Mid(daAMARK(ssss), 2, 1) = "B" Then
                                            drawfont = New Font("times new roman", 12, FontStyle.Bold)
                                        ElseIf Mid(daAMARK(ssss), 2, 1) = "I" Then
                                            drawfont = New Font("times new roman", 12, FontStyle.Italic)
                                        ElseIf Mid(daAMARK(ssss), 2, 1) = "S" Then
                                            drawfont = New Font("times new roman", 12, FontStyle.Strikeout)
                                        Else
                                            drawfont = New Font("times new roman", 12)
                                        End If
                                    Else
                                        drawbrush.Color = Color.Black
                                        If Mid(daAMARK(ssss), 2, 1) = "U" Then
                                            drawfont = New Font("times new roman", 12, FontStyle.Underline)
                                        ElseIf Mid(daAMARK(ssss), 2, 1) = "B" Then
                                            drawfont = New Font("times new roman", 12, FontStyle.Bold)
                                        ElseIf Mid(daAMARK(ssss), 2, 1) = "I" Then
                                            drawfont = New Font("times new roman", 12, FontStyle.Italic)
                                        ElseIf Mid(daAMARK(ssss), 2, 1) = "S" Then
                                            drawfont = New Font("times new roman", 12, FontStyle.Strikeout)
                                        Else
                                            drawfont = New Font("times new roman", 12)
                                        End If
                                    End If
                                    ' Marker text printed above its own daAredy height.
                                    myGraphics.DrawString(Mid(daAMARK(ssss), 3), drawfont, drawbrush, BX - 3, -BY - 6 - leglegend)
                                End If
                            Next ssss
                        End If
                        ' The 40 px claim follows the last marker, or the number when no marker
                        ' matched.
                        j = BX + 40
                        N = CInt(-BY)
                    End If
                End If
            Next
        ElseIf ToolStripButton15.Checked = True And ToolStripButton16.Checked = False And ToolStripButton17.Checked = True And ToolStripButton4.Checked = True Then
            ' ToolStripButton15, 17 and 4 together print the aqua Ssize text, the black rounded X
            ' value, then the markers in black.
            For tttt = 0 To UBound(Ssize)
                If SpositionX(tttt) <> 0 And SpositionX(tttt) >= XXmin And SpositionX(tttt) <= XXmax Then
                    BX = (SpositionX(tttt) - XXmin) / (XXmax - XXmin) * (PictureBox1.Size.Width - 100)
                    BY = (SpositionY(tttt) / AYYmax * YYmax - YYmin) / (YYmax - YYmin) * (PictureBox1.Size.Height - 100)
                    ' The lift moves the two fixed texts together.
                    If BY < 20 Then
                        BY = BY + 30
                    End If
                    ' One spacing test for all the texts at this position, with limits of 33 and
                    ' 100 px.
                    If BX - j >= 0 Or BX - j < 0 And -BY - N < -33 Or BX - j < 0 And -BY - N > 100 Then
                        drawfont = New Font("times new roman", 12) '定义字体
                        drawbrush.Color = Color.Aqua
                        ' Ssize text 12 px below the anchor.
                        myGraphics.DrawString(Ssize(tttt), drawfont, drawbrush, BX + 3, -BY + 12 + 0)
                        drawbrush.Color = Color.Black
                        ' The number sits at the anchor, in black.
                        myGraphics.DrawString(Math.Round(SpositionX(tttt), 2), drawfont, drawbrush, BX + 3, -BY)
                        drawpen.Color = Color.Red
                        ' The stack counters restart for each position.
                        Array.Clear(drawAredx, 0, drawAredx.Length)
                        ' Markers are found by exact match with SpositionX.
                        ghgJ = Array.IndexOf(daAredx, SpositionX(tttt))
                        If ghgJ <> -1 Then
                            For ssss = ghgJ To UBound(daAredx)
                                If daAredx(ssss) = SpositionX(tttt) Then
                                    If daAredx(ssss) >= XXmin And daAredx(ssss) <= XXmax Then
                                        BX = (daAredx(ssss) - XXmin) / (XXmax - XXmin) * (PictureBox1.Size.Width - 100)
                                        BY = (daAredy(ssss) / AYYmax * YYmax - YYmin) / (YYmax - YYmin) * (PictureBox1.Size.Height - 100)
                                    Else
                                        BX = 0
                                        BY = 0
                                    End If
                                    ' Stack offsets grow 12 px per further match when the first
                                    ' match's marker is non-empty.
                                    leglegend = (drawAredx(ghgJ) + 1) * 12 '自动显示重峰时，图例后退（图例左边框线 X AXIS坐标$leglend）
                                    If daAMARK(ghgJ) <> "" Then drawAredx(ghgJ) = drawAredx(ghgJ) + 1
                                    ' All colour codes print black. Only the style character
                                    ' matters.
                                    If Mid(daAMARK(ssss), 1, 1) = "R" Then
                                        drawbrush.Color = Color.Black
                                        If Mid(daAMARK(ssss), 2, 1) = "U" Then
                                            drawfont = New Font("times new roman", 12, FontStyle.Underline)
                                        ElseIf Mid(daAMARK(ssss), 2, 1) = "B" Then
                                            drawfont = New Font("times new roman", 12, FontStyle.Bold)
                                        ElseIf Mid(daAMARK(ssss), 2, 1) = "I" Then
                                            drawfont = New Font("times new roman", 12, FontStyle.Italic)
                                        ElseIf Mid(daAMARK(ssss), 2, 1) = "S" Then
                                            drawfont = New Font("times new roman", 12, FontStyle.Strikeout)
                                        Else
                                            drawfont = New Font("times new roman", 12)
                                        End If
                                    ElseIf Mid(daAMARK(ssss), 1, 1) = "A" Then
                                        drawbrush.Color = Color.Black
                                        If Mid(daAMARK(ssss), 2, 1) = "U" Then
                                            drawfont = New Font("times new roman", 12, FontStyle.Underline)
                                        ElseIf Mid(daAMARK(ssss), 2, 1) = "B" Then
                                            drawfont = New Font("times new roman", 12, FontStyle.Bold)
                                        ElseIf Mid(daAMARK(ssss), 2, 1) = "I" Then
                                            drawfont = New Font("times new roman", 12, FontStyle.Italic)
                                        ElseIf Mid(daAMARK(ssss), 2, 1) = "S" Then
                                            drawfont = New Font("times new roman", 12, FontStyle.Strikeout)
                                        Else
                                            drawfont = New Font("times new roman", 12)
                                        End If
                                    ElseIf Mid(daAMARK(ssss), 1, 1) = "O" Then
                                        drawbrush.Color = Color.Black
                                        If Mid(daAMARK(ssss), 2, 1) = "U" Then
                                            drawfont = New Font("times new roman", 12, FontStyle.Underline)
                                        ElseIf Mid(daAMARK(ssss), 2, 1) = "B" Then
                                            drawfont = New Font("times new roman", 12, FontStyle.Bold)
                                        ElseIf Mid(daAMARK(ssss), 2, 1) = "I" Then
                                            drawfont = New Font("times new roman", 12, FontStyle.Italic)
                                        ElseIf Mid(daAMARK(ssss), 2, 1) = "S" Then
                                            drawfont = New Font("times new roman", 12, FontStyle.Strikeout)
                                        Else
                                            drawfont = New Font("times new roman", 12)
                                        End If
                                    ElseIf Mid(daAMARK(ssss), 1, 1) = "V" Then
                                        drawbrush.Color = Color.Black
                                        If Mid(daAMARK(ssss), 2, 1) = "U" Then
                                            drawfont = New Font("times new roman", 12, FontStyle.Underline)
                                        ElseIf Mid(daAMARK(ssss), 2, 1) = "B" Then
                                            drawfont = New Font("times new roman", 12, FontStyle.Bold)
                                        ElseIf Mid(daAMARK(ssss), 2, 1) = "I" Then
                                            drawfont = New Font("times new roman", 12, FontStyle.Italic)
                                        ElseIf Mid(daAMARK(ssss), 2, 1) = "S" Then
                                            drawfont = New Font("times new roman", 12, FontStyle.Strikeout)
                                        Else
                                            drawfont = New Font("times new roman", 12)
                                        End If
                                    Else
                                        drawbrush.Color = Color.Black
                                        If Mid(daAMARK(ssss), 2, 1) = "U" Then
                                            drawfont = New Font("times new roman", 12, FontStyle.Underline)
                                        ElseIf Mid(daAMARK(ssss), 2, 1) = "B" Then
                                            drawfont = New Font("times new roman", 12, FontStyle.Bold)
                                        ElseIf Mid(daAMARK(ssss), 2, 1) = "I" Then
                                            drawfont = New Font("times new roman", 12, FontStyle.Italic)
                                        ElseIf Mid(daAMARK(ssss), 2, 1) = "S" Then
                                            drawfont = New Font("times new roman", 12, FontStyle.Strikeout)
                                        Else
                                            drawfont = New Font("times new roman", 12)
                                        End If
                                    End If
                                    ' Marker text from the third character on, raised 6 px plus
                                    ' the stack offset.
                                    myGraphics.DrawString(Mid(daAMARK(ssss), 3), drawfont, drawbrush, BX - 3, -BY - 6 - leglegend)
                                End If
                            Next ssss
                        End If
                        ' j and N follow the last marker when one matched.
                        j = BX + 40
                        N = CInt(-BY)
                    End If
                End If
            Next
        End If

        ' Disposing the Graphics ends drawing. The finished bitmap stays on as PictureBox1.Image
        ' until the next call replaces it.
        myGraphics.Dispose()
        drawpen.Dispose()
        drawbrush.Dispose()
        ' This releases the font drawfont holds at the end, which the label branches may have
        ' replaced.
        drawfont.Dispose()
        ' The cursor set to the wait cursor at the start goes back to the default.
        Me.Cursor = System.Windows.Forms.Cursors.Default
    End Sub
End Class
