' Toolbar handlers that reset the plot, export spot data, print or preview the form, and save a
' screen capture. The reset handler branches on the mode combo text. In ASC or HP mode it restores
' the held trace arrays and redraws the axes and curve into PictureBox1. In MS mode it clears the
' peak and spot arrays, recomputes Threshold and calls drawgraphic over the full range. Printing
' and preview call CaptureScreen first, because PrintPage draws whatever memoryImage holds.
Imports System.Drawing.Printing
Partial Public Class Form1
    Inherits System.Windows.Forms.Form


    Private Sub ToolStripButton18_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripButton18.Click
        Dim G As Graphics
        Dim x1, y1, x2, y2 As Integer
        Dim Bluebr As SolidBrush
        Dim drawFont As Font
        Dim Pn As Pen


        Dim A As Integer
        If ToolStripComboBox1.Text = "ASC" Or ToolStripComboBox1.Text = "HP" Then
            With PictureBox1
                ' The old bitmap is disposed before it is replaced, so repeated resets do not
                ' build up undisposed images.
                If .Image IsNot Nothing Then .Image.Dispose()
                .Image = New Bitmap(.Width, .Height)
                G = Graphics.FromImage(.Image)
            End With
            Pn = New Pen(Color.Red, 1)
            Bluebr = New SolidBrush(Color.Blue)
            drawFont = New Font("times new roman", 12)
            ' The origin goes 30 px from the left and 80% of the way down, and the y flip makes
            ' positive values rise. For a 500 px high box the axis sits at y=400.
            G.TranslateTransform(30, PictureBox1.Height * 0.8)
            G.ScaleTransform(1, -1)
            Pn.Color = Color.Blue
            ' Entries from the current row onward are zeroed before row is set back to Hrow. The
            ' loop below then copies YH over the front of Y, so Y must be at least as long as YH.
            For A = row To UBound(Y)    'Y軸配列全用 FFT用
                Y(A) = 0
            Next
            For A = 0 To UBound(BL)
                BL(A) = 0
            Next
            For A = 0 To UBound(PL)
                PL(A) = 0
            Next
            For A = 0 To UBound(Area)
                Area(A) = 0
            Next
            For A = 0 To UBound(PosAreaX)
                PosAreaX(A) = 0
            Next
            For A = 0 To UBound(PosAreaY)
                PosAreaY(A) = 0
            Next
            For A = 0 To UBound(areaCal)
                areaCal(A) = 0
            Next
            For A = 0 To UBound(YH)
                Y(A) = YH(A)
            Next
            ' The held values are restored, and each M-prefixed copy is set to match them.
            Ypp = HYpp
            MYpp = Ypp
            row = Hrow
            Mrow = row
            Xmax = HXmax
            MXmax = Xmax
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
            G.DrawLine(Pn, 0, 0, Me.Size.Width, 0)          'X軸
            G.DrawLine(Pn, 0, -60, 0, PictureBox1.Height)       'Y軸 +-
            G.DrawLine(Pn, 0, PictureBox1.Height, 0, -PictureBox1.Height)   'Y軸 -
            ' Unflipping keeps the label text upright, so the ticks in this section use negative y
            ' for points above the axis.
            G.ScaleTransform(1, -1)
            For A = 0 To 50
                If A Mod 5 = 0 Then
                    G.DrawLine(Pn, 0, -10 * A, 7, -10 * A)
                    ' Ten pixels per tick and a label every fifth tick, so A=50 (500 px) reads
                    ' HYpp, matching the *500 scaling of the trace, and -HYpp below the axis.
                    G.DrawString(Math.Round(A * HYpp / 50, 3), drawFont, Bluebr, -30, -10 * A - 6)

                    G.DrawLine(Pn, 0, 10 * A, 7, 10 * A)
                    G.DrawString(Math.Round(-A * HYpp / 50, 3), drawFont, Bluebr, -30, 10 * A - 6)

                Else
                    G.DrawLine(Pn, 0, 10 * A, 4, 10 * A)
                    G.DrawLine(Pn, 0, -10 * A, 4, -10 * A)

                End If


            Next
            ' X ticks are kizami px apart, with a label every fifth tick reading A*HXmax/100. With
            ' HXmax=30 the labels read 0, 1.5, 3 and so on.
            For A = 0 To 100
                If A Mod 5 = 0 Then
                    G.DrawLine(Pn, A * kizami, 0, A * kizami, 7)
                    G.DrawString(Math.Round(A * HXmax / 100, 2), drawFont, Bluebr, A * kizami, 4)
                Else
                    G.DrawLine(Pn, A * kizami, 0, A * kizami, 4)

                End If

            Next
            G.DrawString("min", drawFont, Bluebr, Size.Width - 70, 14)
            ' The y axis is flipped again so the trace is drawn with y pointing up.
            G.ScaleTransform(1, -1)


            ' Stopping at Hrow-2 keeps A+1 inside the Hrow samples.
            For A = 0 To Hrow - 2

                ' A value equal to HYpp lands 500 px up. Assigning to an Integer rounds to the
                ' nearest pixel.
                y1 = YH(A) / HYpp * 500
                y2 = YH(A + 1) / HYpp * 500
                ' time/60 turns the index into the units on the "min" axis, scaled so HXmax
                ' reaches Width-60. With Width 860, HXmax 20 and time 0.5, A=2400 gives x=800.
                x1 = A * time / 60 * (Size.Width - 60) / HXmax
                x2 = (A + 1) * time / 60 * (Size.Width - 60) / HXmax
                G.DrawLine(Pn, x1, y1, x2, y2)
            Next
            G.Dispose()
            Pn.Dispose()
            Bluebr.Dispose()
            drawFont.Dispose()
            ' YR gets a copy of the restored trace, so it must hold at least YH.Length entries.
            Array.Copy(YH, YR, YH.Length)
            XX = 0
            MXX = 0
        ElseIf ToolStripComboBox1.Text = "MS" Then


            ' ReDim without Preserve replaces each array with a fresh zeroed one of 2,000,001
            ' entries, dropping every earlier peak and spot.
            ReDim Apeakx(0 To 2000000)
            ReDim Apeaky(0 To 2000000)

            ReDim CApeakx(0 To 2000000)
            ReDim CApeaky(0 To 2000000)

            ReDim FixApeakx(0 To 2000000)
            ReDim FixApeaky(0 To 2000000)

            ReDim SpositionX(0 To 2000000)
            ReDim SpositionY(0 To 2000000)
            ReDim Ssize(0 To 2000000)


            ' The box holds a percentage: 5 gives 0.05*fitYYmax. Val reads non-numeric text as
            ' 0.
            Threshold = Val(ToolStripTextBox2.Text) / 100 * fitYYmax

            ' The view returns to the stored full X bounds.
            XXmin = XXminreset
            XXmax = XXmaxreset

            Nspotstart0 = 0  'Nspotstart0 元データの開始cm
            Nspotend0 = Ax.GetUpperBound(0) 'Nspotend0 元データの終わりcm


            ' The zoom history restarts with the full min and max as its two entries, leaving Npos
            ' at 2 as the next free slot.
            ReDim syukusyou(0 To 400)
            Npos = 0

            syukusyou(Npos) = XXminreset
            Npos = Npos + 1

            syukusyou(Npos) = XXmaxreset
            Npos = Npos + 1

            big = True
            small = True

            drawgraphic(Nspotstart0, Nspotend0, XXmin, XXmax, YYmin, YYmax)

        End If

    End Sub

    ''' <summary>
    ''' Each spot with a non-zero size is written as a "position,size" line, and the file is named
    ''' after the current threshold text. A process is then started on that file's path.
    ''' </summary>
    Private Sub ToolStripButton19_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripButton19.Click

        Dim i As Integer

        Dim Nfile As System.IO.StreamWriter = System.IO.File.CreateText(folderpath + myFile + "Threshold=" + ToolStripTextBox2.Text + ".txt")
        For i = 0 To UBound(SpositionX)

            ' Zero sizes are skipped, so unused array slots add no lines.
            If Ssize(i) <> 0 Then
                Nfile.WriteLine(CStr(SpositionX(i)) & "," & CStr(Ssize(i)))
            End If
        Next


        Nfile.Close()

        Dim exp As New System.Diagnostics.Process
        Dim expwith As String = folderpath + myFile + "Threshold=" + ToolStripTextBox2.Text + ".txt"
        exp.StartInfo.FileName = expwith
        exp.Start()


    End Sub


    ''' <summary>
    ''' BitBlt copies the form's client area from the screen DC into memoryImage. The bitmap is
    ''' sized to the whole form, but only the ClientRectangle part is filled. Both HDCs are released
    ''' before their Graphics objects are disposed.
    ''' </summary>
    Private Sub CaptureScreen()
        Dim myGraphics As Graphics = Me.CreateGraphics()
        Dim s As Size = Me.Size
        If memoryImage IsNot Nothing Then memoryImage.Dispose()
        memoryImage = New Bitmap(s.Width, s.Height, myGraphics)
        Dim memoryGraphics As Graphics = Graphics.FromImage(memoryImage)
        Dim dc1 As IntPtr = myGraphics.GetHdc()
        Dim dc2 As IntPtr = memoryGraphics.GetHdc()
        BitBlt(dc2, 0, 0, ClientRectangle.Width, ClientRectangle.Height, dc1, 0, 0, CopyPixelOperation.SourceCopy)
        myGraphics.ReleaseHdc(dc1)
        memoryGraphics.ReleaseHdc(dc2)
        myGraphics.Dispose()
        memoryGraphics.Dispose()
    End Sub

    Private Sub PrintDocument1_PrintPage(ByVal sender As System.Object, ByVal e As System.Drawing.Printing.PrintPageEventArgs) Handles PrintDocument1.PrintPage
        ' The capture is drawn at a 60 px offset from the page's top-left corner.
        e.Graphics.DrawImage(memoryImage, 60, 60)
    End Sub

    ''' <summary>
    ''' Fresh landscape printer settings are created and the page prints straight away, with no
    ''' dialog shown.
    ''' </summary>
    Private Sub ToolStripButton21_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripButton21.Click
        'プリントダイアログ問題設定

        PrintDialog1.PrinterSettings = New System.Drawing.Printing.PrinterSettings
        PrintDialog1.PrinterSettings.DefaultPageSettings.Landscape = True


        'ページ設定ダイアログでの設定付加
        PrintDocument1.PrinterSettings = PrintDialog1.PrinterSettings
        CaptureScreen()
        PrintDocument1.Print()

    End Sub

    Private Sub ToolStripButton10_Click_1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripButton10.Click
        'プリントダイアログ問題設定

        'プリントダイアログをする場合の設定
        PrintDialog1.PrinterSettings.DefaultPageSettings.Landscape = True

        'ページ設定ダイアログでの設定付加
        PrintDocument1.PrinterSettings = PrintDialog1.PrinterSettings
        CaptureScreen()
        PrintPreviewDialog1.Document = PrintDocument1
        PrintPreviewDialog1.Show()

    End Sub

    Private Sub ToolStripButton10_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        'プリントダイアログ問題設定


        PrintDialog1.PrinterSettings = New System.Drawing.Printing.PrinterSettings
        ' This variant shows the preview in portrait.
        PrintDialog1.PrinterSettings.DefaultPageSettings.Landscape = False

        'ページ設定ダイアログでの設定付加
        PrintDocument1.PrinterSettings = PrintDialog1.PrinterSettings
        CaptureScreen()
        PrintPreviewDialog1.Document = PrintDocument1
        PrintPreviewDialog1.Show()

    End Sub

    Private Sub ToolStripButton2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripButton2.Click
        ' The button toggles itself, and checking it unchecks ToolStripButton8, so this path never
        ' leaves both checked.
        If ToolStripButton2.Checked = True Then
            ToolStripButton2.Checked = False
        Else
            ToolStripButton2.Checked = True
            ToolStripButton8.Checked = False


        End If
    End Sub


    Private Sub ToolStripButton20_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripButton20.Click
        'クリップボードに画面キャプチャを取り込ませる
        SendKeys.Send("%{PRTSC}")
        ' Alt+PrintScreen puts the active window on the clipboard. DoEvents lets that keystroke be
        ' processed before the clipboard is read.
        System.Windows.Forms.Application.DoEvents()

        'クリップボードに取り込まれたデータを取得
        Clipboard.GetDataObject.GetData(DataFormats.Bitmap)
        With SaveFileDialog1
            .RestoreDirectory = True

            .OverwritePrompt = True

            'フィルタと初期表示フィルタ番号の指定
            .Filter = "すべてのファイル(*.*)|*.*|イメージ(*.jpg)|*.jpg"
            ' FilterIndex counts from 1, so 2 selects the jpg filter.
            .FilterIndex = 2

            'ダイアログを表示する
            If .ShowDialog() = System.Windows.Forms.DialogResult.OK Then
                '指定された拡張子が「.jpg」でない場合にはエラー表示を行い処理を終える。
                If System.IO.Path.GetExtension(.FileName) <> ".jpg" Then
                    MessageBox.Show("拡張子はjpgにしてください", "エラー")
                    Exit Sub
                End If

                ' The bitmap is read from the clipboard again here and saved in JPEG format.
                Clipboard.GetDataObject.GetData(DataFormats.Bitmap).Save(.FileName, Imaging.ImageFormat.Jpeg)

            End If
        End With

    End Sub

End Class
