' Opens a data file chosen in a dialog and loads it into the form's shared arrays, in the way set
' by the format in ToolStripComboBox1. ASC and HP text files become two channel sample arrays.
' Their traces are drawn with scaled axes straight into PictureBox1, and the full view is saved as
' the first entry of the K arrays. MS files become x/intensity pairs: repeated x values are
' merged, local maxima are marked as peaks, and the full range goes to drawgraphic. Each path
' first resets flags and sizes arrays to a fixed capacity, then reads with cumulative indices,
' then trims the arrays to the count actually read.
Imports System.IO

Imports System.Runtime.InteropServices

Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Branches on the format text; any other value does nothing beyond closing F2.
    ''' </summary>
    Private Sub ToolStripButton9_Click_1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripButton9.Click
        '-------------------
        '   File open    
        '------------------ 

        F2.Close()

        Dim tempdataR As String
        Dim ABC, ABD, ABE, AB, AC, AA As Integer
        Dim minYH, maxYH As Single
        Dim Y1, Y2, XX1, XX2 As Integer
        Dim tempfileNo() As Integer
        Dim msgc As Integer
        Dim Apoint As Integer
        Dim AYY, AXX As Double
        Dim FWHM As Single

        If ToolStripComboBox1.Text = "ASC" Or ToolStripComboBox1.Text = "HP" Then

            ' Val gives 0 for blank or non-numeric text, so a missing HP pitch is caught below.
            ' For ASC this value is kept when the header has no SAMPLEPITCH line.
            temptime = Val(ToolStripTextBox1.Text)

            ' HP files carry no pitch, so the textbox value is required. The data shown stays.
            If ToolStripComboBox1.Text = "HP" And temptime = 0 Then
                MsgBox("パラメータSAMPLEPITCHの値を入力していない！", MsgBoxStyle.Exclamation, "警告")
                Exit Sub
            End If

            ' From here on the old data is gone, so cancelling the dialog still leaves the arrays
            ' empty and the display flags False. Together, all files can hold at most 1000001
            ' samples, because ii keeps counting across files.
            ReDim fileCh1(1000000)
            ReDim fileCh2(1000000)
            ReDim CfileCh1(1000000)
            ReDim CfileCh2(1000000)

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

            ToolStripButton2.Checked = False
            ToolStripButton8.Checked = False

            ' With Multiselect False, FileNames has one entry, so the per-file loop below runs
            ' once and listNo ends at 1.
            With OpenFileDialog1
                .CheckFileExists = True 'ファイルが存在しない場合に警告を表示
                .RestoreDirectory = True
                .Filter = _
                "すべてのファイル(*.*)|*.*|" + _
                "ファイル(*.csv)|*.csv|" + _
                "ファイル(*.txt)|*.txt"
                .FilterIndex = 2
                .Multiselect = False
                If .ShowDialog = Windows.Forms.DialogResult.OK Then
                    ' The comparison is case-sensitive: only .csv, .CSV, .txt and .TXT pass, and a
                    ' mixed-case extension such as .Csv is rejected.
                    If Path.GetExtension(.FileName) = ".csv" Or Path.GetExtension(.FileName) = ".CSV" Or Path.GetExtension(.FileName) = ".txt" Or Path.GetExtension(.FileName) = ".TXT" Then
                        Me.Text = .FileName
                    Else
                        MessageBox.Show("ファイル(*.csv)かファイル(*.txt)を指定してください")
                        Exit Sub 'ここで処理を中断
                    End If
                Else
                    Exit Sub
                End If
            End With

            Me.Cursor = Cursors.WaitCursor

            Dim ii As Integer
            ii = 0

            listNo = 0

            time = 0
            fen = 0

            Array.Clear(fileCh1, 0, fileCh1.Length)
            Array.Clear(fileCh2, 0, fileCh2.Length)

            For Each path In OpenFileDialog1.FileNames

                myFile = path
                ' Closes the number first, in case a failed read left it open.
                FileClose(listNo + 1)
                ' The VB file number is listNo + 1, so the first file uses number 1.
                FileOpen(listNo + 1, myFile, OpenMode.Input)

                ' fileStart and fileOver hold the first and last index of this file's samples in
                ' the shared arrays; the drawing loop reads each file's slice through them.
                fileStart(listNo) = ii

                If ToolStripComboBox1.Text = "ASC" Then

                    ' The header is scanned in upper case until a line with CH1 is found. A
                    ' SAMPLEPITCH line gives the pitch between ':' and 'SEC'. For
                    ' SAMPLEPITCH:0.5SEC, ':' is at 12 and SEC at 16, so Mid takes 3 characters
                    ' from 13, which is 0.5.
                    Do
                        tempdataR = LineInput(listNo + 1)

                        tempdataR = tempdataR.ToUpper

                        ABC = InStr(1, tempdataR, "SAMPLEPITCH") '検索

                        If Not (ABC = 0) Then
                            ABD = InStr(1, tempdataR, "SEC") '検索
                            ABE = InStr(1, tempdataR, ":") '検索

                            temptime = CSng(Mid(tempdataR, ABE + 1, ABD - ABE - 1))
                            sectime(listNo) = temptime

                        End If

                        ' CH1 is tested after the pitch parse, so the CH1 line itself still counts
                        ' as header and ends the scan.
                        AB = InStr(1, tempdataR, "CH1") '検索

                    Loop Until AB <> 0

                    ch1 = True

                    ' The line after CH1 decides the channel count: if it holds CH2, the file has
                    ' two channels and one more line is read before the data starts.
                    tempdataR = LineInput(listNo + 1)

                    tempdataR = tempdataR.ToUpper
                    AC = InStr(1, tempdataR, "CH2") '検索

                    If Not (AC = 0) Then
                        ch2 = True
                        tempdataR = LineInput(listNo + 1)
                    End If

                    tempRow = 0

                    ' Data lines are not upper-cased, so only an upper-case END is skipped. Blank
                    ' lines and END lines are passed over without ending the loop, which runs to
                    ' end of file.
                    Do Until EOF(listNo + 1)
                        tempdataR = LineInput(listNo + 1)

                        If tempdataR <> "" Then

                            AA = InStr(1, tempdataR, "END") '検索

                            If AA = 0 Then
                                ' The first field is dropped and the second goes to channel 1.
                                ' With two channels the third also goes to channel 2. For
                                ' 1,0.25,-0.10 the rest after the first comma is 0.25,-0.10,
                                ' giving ch1 0.25 and then ch2 -0.10, since the remainder has no
                                ' comma.
                                If ch2 = True Then
                                    AA = InStr(1, tempdataR, ",") '検索

                                    tempdataR = Mid(tempdataR, AA + 1)
                                    AA = InStr(1, tempdataR, ",") '検索

                                    fileCh1(ii) = CSng(Mid(tempdataR, 1, AA - 1))

                                    tempdataR = Mid(tempdataR, AA + 1)
                                    AA = InStr(1, tempdataR, ",") '検索

                                    If AA = 0 Then
                                        fileCh2(ii) = CSng(tempdataR)
                                    Else
                                        fileCh2(ii) = CSng(Mid(tempdataR, 1, AA - 1))

                                    End If
                                Else
                                    AA = InStr(1, tempdataR, ",") '検索

                                    tempdataR = Mid(tempdataR, AA + 1)
                                    AA = InStr(1, tempdataR, ",") '検索

                                    If AA = 0 Then

                                        fileCh1(ii) = CSng(tempdataR)
                                    Else
                                        fileCh1(ii) = CSng(Mid(tempdataR, 1, AA - 1))
                                    End If

                                End If

                                ' ii is the index over all files, while tempRow counts rows of
                                ' this file only.
                                ii = ii + 1
                                tempRow = tempRow + 1

                            End If

                        End If
                    Loop


                ElseIf ToolStripComboBox1.Text = "HP" Then

                    temptime = Val(ToolStripTextBox1.Text)

                    Array.Clear(fileCh1, 0, fileCh1.Length)
                    Array.Clear(fileCh2, 0, fileCh2.Length)

                    ch1 = True
                    ch2 = True
                    tempRow = 0

                    ' Each HP line is two comma-separated values with no header: the part before
                    ' the comma goes to channel 1 and the rest to channel 2, so 0.12,0.34 gives
                    ' 0.12 and 0.34.
                    Do Until EOF(listNo + 1)
                        tempdataR = LineInput(listNo + 1)
                        AA = InStr(1, tempdataR, ",") '検索

                        fileCh1(ii) = CSng(Mid(tempdataR, 1, AA - 1))

                        fileCh2(ii) = CSng(Mid(tempdataR, AA + 1))

                        ii = ii + 1
                        tempRow = tempRow + 1

                    Loop

                End If

                ' FileClose takes a ParamArray of numbers; a one-element array closes just this
                ' file's number.
                ReDim tempfileNo(0)

                tempfileNo(0) = listNo + 1
                FileClose(tempfileNo)

                ' For a file with no samples this is fileStart minus one, so the drawing loop
                ' reads nothing for it.
                fileOver(listNo) = ii - 1

                listNo = listNo + 1

                ' row and time keep the values of the last file read; with a single file they are
                ' its row count and pitch.
                row = tempRow
                time = temptime

            Next path

            ' longH is the last index over all files, and the four arrays shrink to longH + 1
            ' elements with the samples kept.
            longH = ii - 1

            ReDim Preserve fileCh1(longH)
            ReDim Preserve fileCh2(longH)
            ReDim Preserve CfileCh1(longH)
            ReDim Preserve CfileCh2(longH)

            ' Sorted copies are used to find extremes: the lowest sample sits at index 0 and the
            ' highest at longH.
            Array.Copy(fileCh1, CfileCh1, fileCh1.Length)
            Array.Copy(fileCh2, CfileCh2, fileCh2.Length)
            Array.Sort(CfileCh1)
            Array.Sort(CfileCh2)


            '----------------
            '   size of the Y axis
            '--------------- 

            If ToolStripComboBox2.Text = "CH1" Then
                ' For samples from -0.8 to 0.5 this gives minYH 0.8 and maxYH 0.5, so Ypp is 0.8.
                minYH = Math.Abs(CfileCh1(0))
                maxYH = Math.Abs(CfileCh1(longH))

                ' Full scale Ypp is the larger magnitude of the lowest and the largest sample of
                ' the selected channel, 1 for a channel of zeros.
                If minYH = 0 And maxYH = 0 Then maxYH = 1
                Ypp = Math.Max(minYH, maxYH)

                ' HYpp and MYpp keep this full-scale value; Ypp is set back from HYpp at the end
                ' of this branch.
                HYpp = Ypp
                MYpp = Ypp
            Else
                minYH = Math.Abs(CfileCh2(0))
                maxYH = Math.Abs(CfileCh2(longH))

                If minYH = 0 And maxYH = 0 Then maxYH = 1
                Ypp = Math.Max(minYH, maxYH)

                HYpp = Ypp
                MYpp = Ypp
            End If

            ' Xmax is the record length in whole minutes, rounded up: 1000 rows at 0.5 s is 500 s,
            ' or 8.33 min, so Xmax becomes 9.
            Xmax = Math.Ceiling(row * time / 60)

            HXmax = Xmax
            Hrow = row
            MXmax = Xmax
            Mrow = row

            ' The pitch is written back, so an ASC header value shows in the textbox and becomes
            ' the default for the next open.
            ToolStripTextBox1.Text = time

            ' Entry 0 of the K arrays holds the full view: all rows, the full Xmax and Ypp, offset
            ' 0 and positions 0 to Hrow. KK ends at 1.
            KK = 0

            Krow(KK) = Hrow
            KXmax(KK) = HXmax
            KYpp(KK) = HYpp
            KXX(KK) = 0
            Kposition1(KK) = 0
            Kposition2(KK) = Hrow
            KK = KK + 1

            ASCopenfile = True
            ' display the time axis

            Dim myPic2 As PictureBox = PictureBox1
            ' The old bitmap is disposed before it is replaced, which frees its GDI resources.
            If myPic2.Image IsNot Nothing Then myPic2.Image.Dispose()
            myPic2.Image = New Bitmap(myPic2.Width, myPic2.Height)
            Dim myG2 As Graphics = Graphics.FromImage(myPic2.Image)

            Dim myPen2 As Pen = New Pen(Color.Blue, 1)
            Dim myBrush2 As New SolidBrush(Color.Blue)
            Dim myFont2 As New Font("times new roman", 12)

            ' The origin moves 30 px from the left and to 80% of the height. Flipping y makes
            ' positive values point up for the axis line; flipping back keeps the text upright.
            myG2.TranslateTransform(30, PictureBox1.Height * 0.8)
            myG2.ScaleTransform(1, -1)
            myG2.DrawLine(myPen2, 0, 0, Size.Width, 0)

            myG2.ScaleTransform(1, -1)

            myG2.DrawString("min", myFont2, myBrush2, Size.Width - 70, 14)

            ' The vertical axis spans one picture height above and below the origin.
            myG2.DrawLine(myPen2, 0, PictureBox1.Height, 0, -PictureBox1.Height)

            ' Ticks are 10 px apart, so 50 ticks make 500 px, with a label on every fifth tick. K
            ' = 50 carries the label Ypp, matching the 500 px trace scale. Ticks are mirrored below
            ' the axis, labelled as negative values.
            For K = 0 To 50
                If K Mod 5 = 0 Then
                    myG2.DrawLine(myPen2, 0, -10 * K, 7, -10 * K)
                    ' With y pointing down again, -10 * K lies above the axis. For Ypp 0.8, the K
                    ' = 25 label reads 0.4 at 250 px up.
                    myG2.DrawString(Math.Round(K * Ypp / 50, 3), myFont2, myBrush2, -30, -10 * K - 6)

                    myG2.DrawLine(myPen2, 0, 10 * K, 7, 10 * K)
                    myG2.DrawString(Math.Round(-K * Ypp / 50, 3), myFont2, myBrush2, -30, 10 * K - 6)
                Else

                    myG2.DrawLine(myPen2, 0, 10 * K, 4, 10 * K)
                    myG2.DrawLine(myPen2, 0, -10 * K, 4, -10 * K)
                End If

            Next

            XX = 0
            MXX = XX

            ' kizami is the pixel step for 1/100 of the time axis, with 60 px left for margins. A
            ' form 1060 px wide gives 10 px steps, and with Xmax 10 the labels every fifth tick
            ' read 0, 0.5, up to 10 minutes.
            kizami = (Size.Width - 60) / 100

            For K = 0 To 100
                If K Mod 5 = 0 Then
                    myG2.DrawLine(myPen2, K * kizami, 0, K * kizami, 7)
                    myG2.DrawString(Math.Round(XX + K * Xmax / 100, 2), myFont2, myBrush2, K * kizami, 4)
                Else

                    myG2.DrawLine(myPen2, K * kizami, 0, K * kizami, 4)
                End If

            Next

            myG2.DrawString("min", myFont2, myBrush2, Size.Width - 70, 14)
            ' A second flip makes the traces draw with positive values upward, matching the tick
            ' labels.
            myG2.ScaleTransform(1, -1)

            For K = 0 To listNo - 1

                ' Each file gets its own pen colour up to the fifth. Later files keep the fifth
                ' colour, because the pen is not reset. RGB packs an OLE colour that FromOle turns
                ' back into the same red, green and blue.
                Select Case K
                    Case 0
                        myPen2.Color = Color.Blue

                    Case 1
                        myPen2.Color = ColorTranslator.FromOle(RGB(0, 172, 216))
                    Case 2
                        myPen2.Color = ColorTranslator.FromOle(RGB(68, 166, 70))
                    Case 3
                        myPen2.Color = ColorTranslator.FromOle(RGB(250, 138, 16))
                    Case 4
                        myPen2.Color = ColorTranslator.FromOle(RGB(250, 198, 64))


                End Select

                ' The chosen channel's slice for file K is copied from index 0 into Y, YH and YR.
                ' Only Y and YH are zeroed first.
                Array.Clear(Y, 0, Y.Length)
                Array.Clear(YH, 0, YH.Length)

                ii = 0

                For ABI = fileStart(K) To fileOver(K)
                    If ToolStripComboBox2.Text = "CH1" Then
                        Y(ii) = fileCh1(ABI)
                        YH(ii) = fileCh1(ABI)
                        YR(ii) = fileCh1(ABI)
                        ii = ii + 1
                    Else
                        Y(ii) = fileCh2(ABI)
                        YH(ii) = fileCh2(ABI)
                        YR(ii) = fileCh2(ABI)
                        ii = ii + 1
                    End If
                Next

                ii = 0

                ' row - 1 segments join consecutive samples. The height is Y / Ypp * 500, so 0.4
                ' with Ypp 0.8 is 250 px. The x pixel is the sample time in minutes over Xmax:
                ' with 0.5 s pitch, Xmax 10 and width 1060, sample 600 (5 min) lands at 500 px.
                For AA = 0 To row - 2
                    Y1 = CInt(Y(AA) / Ypp * 500)

                    Y2 = CInt(Y(AA + 1) / Ypp * 500)

                    XX1 = CInt((AA * time / 60 * (Size.Width - 60) / Xmax))
                    XX2 = CInt(((AA + 1) * time / 60 * (Size.Width - 60) / Xmax))
                    myG2.DrawLine(myPen2, XX1, Y1, XX2, Y2)
                    ii = ii + 1
                Next

            Next

            ' Only the drawing objects are freed; the bitmap stays in PictureBox1.
            myG2.Dispose()
            myPen2.Dispose()
            myBrush2.Dispose()
            myFont2.Dispose()

            display = True
            Me.Cursor = Cursors.Default

            multDisplay = False

            For i = row To UBound(Y)
                Y(i) = 0
            Next

            ' Every BL, PL, Area and position entry is zeroed, so results from a previous data set
            ' do not carry over.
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

            ' Y is refilled from YH, which holds the last file's samples followed by zeros. Y
            ' needs at least as many elements as YH for this loop.
            For i = 0 To UBound(YH)
                Y(i) = YH(i)
            Next

            Ypp = HYpp
            row = Hrow

        ElseIf ToolStripComboBox1.Text = "MS" Then
            '----------------------------
            '  テキストデータの読み込み
            '---------------------------

            QTFopenfile = True    'ファイルオープン
            ' This sets the toolbar for the MS view: the listed buttons are disabled or unchecked,
            ' and buttons 13 and 7 are enabled.
            ToolStripComboBox2.Enabled = False
            ToolStripTextBox1.Enabled = False

            ToolStripButton2.Enabled = False
            ToolStripButton1.Enabled = False
            ToolStripButton6.Enabled = False 'localReadのボタン

            ToolStripButton14.Enabled = False
            ToolStripButton14.Text = "Calculate  "
            ToolStripButton8.Enabled = False
            ToolStripButton8.Text = "Calculate  "

            ToolStripButton13.Enabled = True
            ToolStripButton7.Enabled = True

            ToolStripButton15.Checked = False 'Totalのボタン
            ToolStripButton16.Checked = False 'Pureのボタン
            ToolStripButton17.Checked = False '確認BLのボタン
            ToolStripButton4.Checked = False

            ToolStripButton15.Enabled = False
            ToolStripButton16.Enabled = False
            ToolStripButton17.Enabled = False
            ToolStripButton4.Enabled = False
            ToolStripButton11.Enabled = False

            ' 2000001 elements is the read capacity. Once reading is done, AAx and AAy are trimmed
            ' with their data kept, and the peak and position arrays are reallocated empty at the
            ' count read. The other arrays keep the full size.
            ReDim AAx(2000000)
            ReDim AAy(2000000)
            ReDim Ax(2000000)
            ReDim Ay(2000000)


            ReDim ALLApeakx(2000000)
            ReDim ALLApeaky(2000000)
            ReDim Apeakx(2000000)
            ReDim Apeaky(2000000)
            ReDim CApeakx(2000000)
            ReDim CApeaky(2000000)
            ReDim FixApeakx(2000000)
            ReDim FixApeaky(2000000)
            ReDim Aredx(2000000)
            ReDim Aredy(2000000)
            ReDim AMARK(2000000)

            ReDim daAredx(2000000)
            ReDim daAredy(2000000)
            ReDim daAMARK(2000000)
            ReDim Agroup(2000000)
            ReDim ABBposition(2000000)
            ReDim drawAredx(2000000)
            ReDim SpositionX(2000000)
            ReDim SpositionY(2000000)
            ReDim Ssize(2000000)
            ReDim CAMARK(2000000)

            ReDim AgMARK(2000000)
            ReDim CAgMARK(2000000)
            ReDim AcgMARK(2000000)
            ReDim CCAgMARK(2000000)
            ReDim CCAcgMARK(2000000)
            ReDim Aggrouppile(2000000)
            ReDim CAggrouppile(2000000)
            ReDim Agrouppile(2000000)
            ReDim AgDECON1x(2000000)
            ReDim AgDECON1y(2000000)
            ReDim AcgDECON1x(2000000)
            ReDim AcgDECON1y(2000000)
            ReDim CAgDECON1x(2000000)
            ReDim CAgDECON1y(2000000)
            ReDim CCAgDECON1y(2000000)
            ReDim CAcgDECON1x(2000000)
            ReDim CAcgDECON1y(2000000)
            ReDim sameposition(2000000)

            ReDim CAmonox(2000000)
            ReDim Amonox(2000000)
            ReDim Amonoy(2000000)
            ReDim AmonoMARK(2000000)
            ReDim AmonoMarustart(2000000)
            ReDim AmonoMaruend(2000000)
            ReDim AmonoMaru(2000000)
            ReDim AmonoMaruHeight(2000000)
            ReDim AmonoCounter(2000000)
            ReDim AredxDECON1x(2000000)
            ReDim AredyDECON1y(2000000)
            ReDim AMARKDECON1(2000000)
            ReDim drawAredx(2000000)
            ReDim drawAredxDECON1x(2000000)
            ReDim mz1(2000000)
            ReDim mz2(2000000)
            ReDim int1(2000000)
            ReDim int2(2000000)
            ReDim intSUM1(2000000)
            ReDim intSUM2(2000000)
            ReDim ratio(2000000)
            ReDim Cratio(2000000)
            ReDim Copyratio(2000000)
            ReDim diffsa(2000000)

            ' syukusyou holds up to 401 range bounds; Npos indexes the next free slot and ends at
            ' 2 after the initial bounds below.
            ReDim syukusyou(400)
            Npos = 0
            downclick = False
            ' Input stores whatever field it reads into this Object, and the reading loop tells
            ' header text from numbers by whether the value is a String.
            Dim Mass As Object = New Object
            Dim fitYY(2000000) As Double

            ' folderpath keeps the previous folder's text unless it is set below.
            folderpath = ""

            With OpenFileDialog1
                .CheckFileExists = True 'ファイルが存在しない場合に警告を表示
                .RestoreDirectory = True
                .Filter = _
                "すべてのファイル(*.*)|*.*|" + _
                "ファイル(*.txt)|*.txt|" + _
                "ファイル(*.csv)|*.csv|" + _
                "ファイル(*.jpf)|*.jpf"
                .FilterIndex = 2 'ファイルの種類を txt に設定
                .Multiselect = False

                If .ShowDialog = Windows.Forms.DialogResult.OK Then

                    If Path.GetExtension(.FileName) = ".csv" Or Path.GetExtension(.FileName) = ".CSV" Or Path.GetExtension(.FileName) = ".txt" Or Path.GetExtension(.FileName) = ".TXT" Or Path.GetExtension(.FileName) = ".jpf" Or Path.GetExtension(.FileName) = ".JPF" Then
                        myFile = .FileName

                        ' folderpath keeps everything up to and including the last directory separator.
                        msgc = myFile.LastIndexOf(Path.DirectorySeparatorChar)
                        If msgc <> -1 Then
                            folderpath = Mid(.FileName, 1, msgc + 1)

                        End If
                        Me.Text = myFile
                    Else
                        MessageBox.Show("ファイル(*.csv)かファイル(*.txt)を指定してください")
                        Exit Sub 'ここで処理を中断
                    End If
                Else

                    Exit Sub
                End If
            End With

            Me.Cursor = Cursors.WaitCursor

            Dim AA1 As Integer
            AA1 = 0
            listNo = 0
            For Each path In OpenFileDialog1.FileNames
                myFile = path
                FileClose(listNo + 1)
                FileOpen(listNo + 1, myFile, OpenMode.Input)

                ' AA1 counts stored pairs over all files, so every file after the first goes
                ' through the later-pair branch.
                fileStart(listNo) = AA1

                Do Until EOF(listNo + 1)

                    ' The first value in the data decides how reading starts. If it is text, lines
                    ' are skipped up to a marker line, and the field after it is read. A number
                    ' there becomes the first x. Text there jumps to the loop end with AA1 still
                    ' 0, so this start logic runs again on the next field.
                    If AA1 = 0 Then

                        Input(listNo + 1, Mass)
                        If Mass.GetType.Name = "String" Then

                            Do Until EOF(listNo + 1)
                                Mass = LineInput(listNo + 1)

                                If Mass = "##DATA=" Or Mass = "TYPE MASSSPEC" Or Mass = "MASSSPEC" Then
                                    Input(listNo + 1, Mass)
                                    If Mass.GetType.Name = "String" Then
                                        GoTo dokomademonaize
                                    Else

                                        GoTo ososugita
                                    End If


                                End If
                            Loop
                        End If

' Mass holds the first numeric x here. The pair counts only when the next field is numeric too.
ososugita:

                        AAx(AA1) = Mass
                        Input(listNo + 1, Mass)
                        If Mass.GetType.Name = "String" Then
                            GoTo dokomademonaize
                        Else

                            AAy(AA1) = Mass
                            AA1 = AA1 + 1

                        End If
                    Else

                        ' A new x value starts a new pair. A repeated x keeps the larger intensity
                        ' in the previous slot, so (100.0, 5) then (100.0, 9) leaves one entry
                        ' 100.0 with 9.
                        Input(listNo + 1, Mass)

                        If Mass.GetType.Name = "String" Then
                            GoTo dokomademonaize
                        Else
                            If Mass <> AAx(AA1 - 1) Then
                                AAx(AA1) = Mass

                                Input(listNo + 1, Mass)
                                AAy(AA1) = Mass

                                AA1 = AA1 + 1

                            Else

                                Input(listNo + 1, Mass)

                                If Mass.GetType.Name = "String" Then
                                    GoTo dokomademonaize
                                Else
                                    If Mass > AAy(AA1 - 1) Then

                                        AAy(AA1 - 1) = Mass

                                    End If
                                End If
                            End If

                        End If


                    End If

' A jump here goes on to the end-of-file check, so a text field is dropped and reading resumes
' with the next field.
dokomademonaize:
                Loop

                ReDim tempfileNo(0)

                tempfileNo(0) = listNo + 1

                FileClose(tempfileNo)

                fileOver(listNo) = AA1 - 1

                listNo = listNo + 1

            Next


            ' For 5000 pairs the arrays keep indices 0 to 4999.
            ReDim Preserve AAx(AA1 - 1)
            ReDim Preserve AAy(AA1 - 1)

            ReDim Ax(AA1 - 1)
            ReDim Ay(AA1 - 1)


            ReDim ALLApeakx(AA1 - 1)
            ReDim ALLApeaky(AA1 - 1)
            ReDim Apeakx(AA1 - 1)
            ReDim Apeaky(AA1 - 1)
            ReDim CApeakx(AA1 - 1)
            ReDim CApeaky(AA1 - 1)
            ReDim FixApeakx(AA1 - 1)
            ReDim FixApeaky(AA1 - 1)

            ReDim SpositionX(AA1 - 1)
            ReDim SpositionY(AA1 - 1)
            ReDim Ssize(AA1 - 1)

            total = AA1 - 1  '注意 ReDim Preserve AAx(AA1 - 1)としているのでAA1 - 1
            p = 0


            Array.Copy(AAx, Ax, AAx.Length)

            Array.Copy(AAy, Ay, AAy.Length)

            ' x is kept in file order, so the first and last x give the range only when the file
            ' lists x in ascending order.
            XXmin = Ax(0)
            XXmax = Ax(AA1 - 1)


            ' The sorted copy gives the largest intensity, AYYmax, at its upper bound. fitYY is
            ' then reallocated at full size, cleared.
            Array.Copy(Ay, fitYY, Ay.Length)
            ReDim Preserve fitYY(AA1 - 1)
            Array.Sort(fitYY)

            fitYYmax = fitYY(fitYY.GetUpperBound(0))
            AYYmax = fitYYmax



            ' The y range passed to drawgraphic is fixed at 0 to 1.
            YYmin = 0
            YYmax = 1


            ReDim fitYY(2000000)

            '縮小戻りに備えて最初のマスフラグメントグラフを設定
            XXmin = Math.Floor(XXmin / 10) * 10
            ' XXmin rounds down to a multiple of 10 and XXmax up to a multiple of 100, so 123.4 to
            ' 987.6 becomes 120 to 1000. Both are stored as the first syukusyou entries.
            XXminreset = XXmin
            syukusyou(Npos) = XXmin
            Npos = Npos + 1

            XXmax = Math.Ceiling(XXmax / 100) * 100
            XXmaxreset = XXmax
            syukusyou(Npos) = XXmax
            Npos = Npos + 1

            ' The textbox is a percentage of the largest intensity: 5 with AYYmax 20000 gives
            ' 1000, and non-numeric text gives 0.
            Threshold = Val(ToolStripTextBox2.Text) / 100 * AYYmax

            ' Replace is case-sensitive, so the folder part and an upper-case .TXT become spaces,
            ' while a lower-case .txt stays.
            myFile = myFile.Replace(folderpath, " ")
            myFile = myFile.Replace(".TXT", " ")

            ' Each textbox holds width/x, so 0.5/100 sets FWHMmin 0.5 at FWHMMZmin 100. Text
            ' without a slash keeps the earlier values.
            ABC = InStr(ToolStripTextBox3.Text, "/") '検索
            If Not (ABC = 0) Then
                FWHMmin = CSng(Mid(ToolStripTextBox3.Text, 1, ABC - 1))
                FWHMMZmin = CSng(Mid(ToolStripTextBox3.Text, ABC + 1))
            End If

            ABC = InStr(ToolStripTextBox4.Text, "/") '検索
            If Not (ABC = 0) Then
                FWHMmax = CSng(Mid(ToolStripTextBox4.Text, 1, ABC - 1))
                FWHMMZmax = CSng(Mid(ToolStripTextBox4.Text, ABC + 1))
            End If

            ' The expected width is interpolated linearly between the two width/x pairs. With 0.5
            ' at 100 and 1.5 at 1100, x = 600 gives 0.5 + 1.0 * 500 / 1000, which is 1.0.
            FWHM = (FWHMmax - FWHMmin) * (Ax(0) - FWHMMZmin) / (FWHMMZmax - FWHMMZmin) + FWHMmin

            ' Apoint is the index of the current candidate peak (-1 for none), and AXX, AYY and
            ' FWHM are its x, intensity and width. Confirmed peaks are written into ALLApeakx/y at
            ' their own index, and other entries stay zero.
            Apoint = -1
            AXX = Ax(0)
            AYY = Ay(0)

            For i = 1 To Ay.GetUpperBound(0)

                ' The rise goes on while intensity does not fall and neighbouring points are
                ' closer than twice the width at the previous x. A wider gap ends the rise even
                ' while intensity climbs, so a distant point starts a separate peak.
                Do While Ay(i) >= Ay(i - 1) And Math.Abs(Ax(i) - Ax(i - 1)) < 2 * ((FWHMmax - FWHMmin) * (Ax(i - 1) - FWHMMZmin) / (FWHMMZmax - FWHMMZmin) + FWHMmin)
                    ' At the last point the rise is settled against the candidate: within 2 * FWHM
                    ' the higher of the two is kept, otherwise both are recorded.
                    If i = Ay.GetUpperBound(0) Then
                        If Math.Abs(Ax(i) - AXX) < 2 * FWHM Then

                            If Ay(i) > AYY Then
                                ALLApeakx(i) = Ax(i)
                                ALLApeaky(i) = Ay(i)
                            Else
                                ALLApeakx(Apoint) = Ax(Apoint)
                                ALLApeaky(Apoint) = Ay(Apoint)
                            End If
                        Else
                            If Apoint <> -1 Then
                                ALLApeakx(Apoint) = Ax(Apoint)
                                ALLApeaky(Apoint) = Ay(Apoint)
                            End If
                            ALLApeakx(i) = Ax(i)
                            ALLApeaky(i) = Ay(i)
                        End If

                        Exit For
                    End If
                    ' Advancing i inside the For skips points already walked; Next then adds one
                    ' more.
                    i = i + 1
                Loop

                ' i - 1 is the top of the rise. Within 2 * FWHM of the candidate, the higher of
                ' the two stays as candidate. Further away, the old candidate is confirmed and
                ' this top becomes the new one.
                If Math.Abs(Ax(i - 1) - AXX) < 2 * FWHM Then

                    If Ay(i - 1) > AYY Then
                        AYY = Ay(i - 1)
                        AXX = Ax(i - 1)
                        FWHM = (FWHMmax - FWHMmin) * (Ax(i - 1) - FWHMMZmin) / (FWHMMZmax - FWHMMZmin) + FWHMmin
                        Apoint = i - 1
                    End If

                Else
                    If Apoint <> -1 Then
                        ALLApeakx(Apoint) = Ax(Apoint)
                        ALLApeaky(Apoint) = Ay(Apoint)
                    End If
                    AYY = Ay(i - 1)
                    AXX = Ax(i - 1)
                    FWHM = (FWHMmax - FWHMmin) * (Ax(i - 1) - FWHMMZmin) / (FWHMMZmax - FWHMMZmin) + FWHMmin
                    Apoint = i - 1
                End If

                ' The fall then runs while intensity does not rise, leaving i at the first rising
                ' point or at the end.
                Do While Ay(i) <= Ay(i - 1)


                    ' When the data starts by falling, the rise step left Apoint at -1, because
                    ' point 0 ties with AYY; here point 0 becomes the candidate.
                    If i = 1 Then
                        AYY = Ay(i - 1)
                        AXX = Ax(i - 1)
                        FWHM = (FWHMmax - FWHMmin) * (Ax(i - 1) - FWHMMZmin) / (FWHMMZmax - FWHMMZmin) + FWHMmin
                        Apoint = i - 1
                    End If

                    ' Reaching the last point while falling confirms the candidate. The extra step
                    ' puts i past the upper bound, so the For ends.
                    If i = Ay.GetUpperBound(0) Then
                        ALLApeakx(Apoint) = Ax(Apoint)
                        ALLApeaky(Apoint) = Ay(Apoint)
                        i = i + 1
                        GoTo kokomadestarticle
                    End If
                    i = i + 1

                    ' A final point that rises after a fall is settled the same way as the end of
                    ' a rise.
                    If i = Ay.GetUpperBound(0) And Ay(i) > Ay(i - 1) Then

                        If Math.Abs(Ax(i) - AXX) < 2 * FWHM Then

                            If Ay(i) > AYY Then
                                ALLApeakx(i) = Ax(i)
                                ALLApeaky(i) = Ay(i)
                                i = i + 1
                            Else
                                ALLApeakx(Apoint) = Ax(Apoint)
                                ALLApeaky(Apoint) = Ay(Apoint)
                                i = i + 1
                            End If
                        Else
                            If Apoint <> -1 Then
                                ALLApeakx(Apoint) = Ax(Apoint)
                                ALLApeaky(Apoint) = Ay(Apoint)
                            End If
                            ALLApeakx(i) = Ax(i)
                            ALLApeaky(i) = Ay(i)
                        End If
                        GoTo kokomadestarticle
                    End If

                Loop
kokomadestarticle:

            Next

            'implementation 20100919

            Nspotstart0 = 0
            ' The full index range of Ax is drawn between the rounded x bounds and the fixed y
            ' range.
            Nspotend0 = Ax.GetUpperBound(0)

            drawgraphic(Nspotstart0, Nspotend0, XXmin, XXmax, YYmin, YYmax)

        End If

    End Sub

End Class
