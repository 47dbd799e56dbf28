' Computes peak areas for a loaded spectrum, writes them to a text file and trims the peak list
' shown on the graph. meseki integrates the spectrum Ax/Ay around one peak and stores the area in
' Ssize and the peak's position in SpositionX and SpositionY, at the same index as the peak.
' ToolStripButton12_Click runs it for every peak in Apeakx. ToolStripButton5_Click and
' ToolStripButton12_Click write the non-zero areas as "x,area" lines. Other handlers clear or
' refill Apeakx and Apeaky inside the zoomed range XXmin..XXmax, then redraw.
Imports System.Drawing.Imaging
Imports Microsoft
Imports System.Drawing.Drawing2D
Imports System.Math
Imports System.Drawing.Printing
Imports System.IO

Partial Public Class Form1
    Inherits System.Windows.Forms.Form

#Region " フィールド定義 "

    ''全てのデータを取り出す
    ''閾値処理用ワーク

#End Region

#Region " ピーク面積にするサブルーチン "

    Private Sub ToolStripButton5_Click(sender As System.Object, e As System.EventArgs) Handles ToolStripButton5.Click

        ''ファイルに結果を書き出す
        Dim writefile As IO.StreamWriter = IO.File.CreateText(folderpath + myFile + "Threshold=" + ToolStripTextBox2.Text + ".txt")

        Me.Cursor = Cursors.WaitCursor

        Dim k As Integer
        For k = 0 To UBound(Ssize)
            ' A zero area marks an index with no peak, and no line is written for it.
            If Ssize(k) = 0 Then
            Else
                ''Textファイルに書き出す
                writefile.WriteLine(SpositionX(k) & "," & Ssize(k))
            End If
        Next
        writefile.Close()
        Me.Cursor = Cursors.Default

    End Sub

    Private Sub Form1_SizeChanged(sender As System.Object, e As System.EventArgs) Handles Me.SizeChanged
        ' The graph is redrawn with the stored range only when a QTF file is open and the window
        ' is not minimized.
        If QTFopenfile = True Then
            If Not WindowState = FormWindowState.Minimized Then
                ''ウインドウサイズを変えるたびにグラフィックを変更する
                drawgraphic(Nspotstart0, Nspotend0, XXmin, XXmax, YYmin, YYmax)
            End If
        ElseIf ASCopenfile = True Then

        End If
    End Sub

    Private Sub ToolStripTextBox2_TextChanged(sender As System.Object, e As System.EventArgs) Handles ToolStripTextBox2.TextChanged
        ' A new threshold enables ToolStripButton1 and ToolStripButton6 and disables
        ' ToolStripButton13 and ToolStripButton7.
        ToolStripButton1.Enabled = True
        ToolStripButton13.Enabled = False
        ToolStripButton6.Enabled = True
        ToolStripButton7.Enabled = False
    End Sub

    Private Sub flash()

        Dim n As Integer
        ' The loop toggles ten times, an even count, so a label that starts black ends black.
        For n = 1 To 10 Step +1

            If ToolStripLabel4.ForeColor = Color.Black Then
                ToolStripLabel4.ForeColor = Color.Magenta
            Else
                ToolStripLabel4.ForeColor = Color.Black

            End If

        Next

    End Sub

    Private Sub ToolStripLabel4_Click(sender As System.Object, e As System.EventArgs) Handles ToolStripLabel4.Click

    End Sub

#End Region

#Region " ピーク面積化を行う meseki、SpositionY 、SpositionX、Ssize"

    Private Sub meseki(middle As Integer)

        Dim AAAA1 As Single = 0.0
        Dim AAAA5 As Single = 0.0
        Dim AAAA8 As Single = 0.0

        SpositionY(middle) = Ay(middle)
        SpositionX(middle) = Ax(middle)

        Dim AFWHM As Single

        ' The half-width is interpolated linearly over m/z. With FWHMmin 0.1, FWHMmax 0.3,
        ' FWHMMZmin 100, FWHMMZmax 1100 and Ax 600, it is 0.2 * 500 / 1000 + 0.1 = 0.2.
        AFWHM = ((FWHMmax - FWHMmin) * (Ax(middle) - FWHMMZmin) / (FWHMMZmax - FWHMMZmin) + FWHMmin)

        Dim keta As Integer
        ' Trapezoids are summed leftward while the neighbour lies within 2 * AFWHM of the peak.
        ' For middle 0 the loop does not run.
        For keta = middle To 1 Step -1

            If Abs(Ax(middle) - Ax(keta - 1)) <= (2 * AFWHM) Then

                ' With heights 10 and 20 and spacing 0.1, this trapezoid adds 1.5.
                AAAA1 = AAAA1 + (((Ay(keta) + Ay(keta - 1)) * Abs(Ax(keta) - Ax(keta - 1))) / 2)

            Else

                Exit For

            End If

        Next

        ''  右側の面積を計算する

        For keta = middle To Ax.GetUpperBound(0) - 1 Step +1

            ' The right side follows the same rule and stops before the last index.
            If Abs(Ax(middle) - Ax(keta + 1)) <= (2 * AFWHM) Then

                AAAA5 = AAAA5 + (((Ay(keta) + Ay(keta + 1)) * Abs(Ax(keta) - Ax(keta + 1))) / 2)

            Else

                Exit For

            End If

        Next

        AAAA8 = AAAA1 + AAAA5
        ' Rounding to two decimals means an area below 0.005 is stored as 0 and is not written.
        Ssize(middle) = Round(AAAA8, 2)

    End Sub

#End Region

#Region " 手動積分 "

    Private Sub ToolStripButton12_Click(sender As System.Object, e As System.EventArgs)
        Me.Cursor = Cursors.WaitCursor
        ' This toggles ToolStripButton8, and checking it unchecks ToolStripButton2.
        If ToolStripButton8.Checked = True Then
            ToolStripButton8.Checked = False
        Else
            ToolStripButton8.Checked = True
            ToolStripButton2.Checked = False
        End If
        If ToolStripComboBox1.Text = "MS" Then
            ' The arrays are reallocated with zeroes, so areas from an earlier run do not survive.
            ReDim SpositionX(2000000)
            ReDim SpositionY(2000000)
            ReDim Ssize(2000000)

            ' The box holds a percent of AYYmax, so 5 with AYYmax 2000 gives 100. Val reads
            ' non-numeric text as 0.
            Threshold = Val(ToolStripTextBox2.Text) / 100 * AYYmax

            Dim k As Integer
            For k = 0 To UBound(Apeakx)
                ' The index k of Apeakx is passed as an index into Ax and Ay, so both arrays must
                ' share the same indexing.
                If Not Apeakx(k) = 0 Then
                    Call meseki(k)

                End If
            Next

            ''ファイルに結果を書き出す
            Dim writefile As IO.StreamWriter = IO.File.CreateText(folderpath + myFile + "Threshold=" + ToolStripTextBox2.Text + ".txt")
            Dim j As Integer

            For j = 0 To UBound(Ax)
                If Not Ssize(j) = 0 Then
                    writefile.WriteLine(SpositionX(j) & "," & Ssize(j))
                End If
            Next
            writefile.Close()

            ''全てのスペクトルにおいて、ピーク面積をとりだしたあとの全体図を描画する
            Nspotstart0 = 0
            ' Clears the whole spectrum's range for drawing.
            Nspotend0 = Ax.GetUpperBound(0)
            drawgraphic(Nspotstart0, Nspotend0, XXmin, XXmax, YYmin, YYmax)
        End If
        Me.Cursor = Cursors.Default

    End Sub

#End Region

#Region " 印刷 "

    Private Sub 印刷PToolStripButton1_Click(sender As System.Object, e As System.EventArgs)

        '印刷の設定を行う
        Me.PrintDialog1.PrinterSettings = New System.Drawing.Printing.PrinterSettings()
        '印刷ダイアログを表示し、ユーザーの操作を待つ
        'OK ボタンがクリックされた時は DialogResult.OK が返される
        If Me.PrintDialog1.ShowDialog() = DialogResult.OK Then

            ''印刷するPrintDocumentオブジェクトを指定する
            Me.PrintDocument1.PrinterSettings = Me.PrintDialog1.PrinterSettings
            'PrintDocumentを印刷
            'PrintPageイベントが発生し、印刷される
            Me.PrintDocument1.Print()

        End If
    End Sub

#End Region

    Private Sub ToolStripButton13_Click(sender As System.Object, e As System.EventArgs)

        '選択したグラフのピークを消す
        Dim i As Integer

        ' Peaks inside the view are removed first. The second loop then refills them from
        ' ALLApeakx/ALLApeaky, keeping only those at or above Threshold. Both loops use the same
        ' index i.
        For i = 0 To UBound(Apeakx)
            ''拡大しているものの中で
            If Apeakx(i) >= XXmin And Apeakx(i) <= XXmax Then
                Apeakx(i) = 0
                Apeaky(i) = 0
            End If
        Next

        For i = 0 To UBound(ALLApeakx)

            If ALLApeaky(i) >= Threshold And ALLApeakx(i) >= XXmin And ALLApeakx(i) <= XXmax Then
                Apeakx(i) = ALLApeakx(i)
                Apeaky(i) = ALLApeaky(i)
            End If

        Next
        ''グラフ全体を描画する
        drawgraphic(Nspotstart0, Nspotend0, XXmin, XXmax, YYmin, YYmax)


    End Sub

    Private Sub ToolStripButton1_Click(sender As System.Object, e As System.EventArgs)
        Dim i As Integer

        For i = 0 To UBound(Apeakx)
            ' Unlike ToolStripButton13_Click, this removes the peaks in the view and does not
            ' restore any.
            If Apeakx(i) >= XXmin And Apeakx(i) <= XXmax Then
                Apeakx(i) = 0
                Apeaky(i) = 0

            End If
        Next
        ''グラフ全体を描画する
        drawgraphic(Nspotstart0, Nspotend0, XXmin, XXmax, YYmin, YYmax)

    End Sub
End Class
