' Finds isotope series in a peak list for each charge state, checks each series' height pattern
' against a binomial isotope model, and stores the results in shared parallel arrays for drawing.
' ToolStripButton8 in MS mode drives the search: for each charge it restores the working peaks
' from CApeakx, chains peaks spaced 1/charge apart within a ppm window, lets pilecharge flag peaks
' already held at a higher charge, and hands surviving chains to Aselection. Aselection writes
' Aredx, Aredy, AMARK and Agroup at the shared index p and grades each peak with ERRcolor, which
' builds on CHNOS and KUMIAWASE. ToolStripButton6 and ToolStripButton7 reset those arrays and the
' peaks inside the displayed window before redrawing, and ABBdeletion blanks whole stored series
' found by m/z.
Option Explicit On
Partial Public Class Form1
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' Predicts the height of the k-th isotope peak relative to the first for mass MZ. It estimates
    ''' carbon, hydrogen, nitrogen and oxygen counts as rounded fixed fractions of MZ, then sums the
    ''' probabilities of every way to place a 13C atoms, b 15N atoms and c 18O atoms with a + b + 2c
    ''' = k, each weighted by binomial counts from KUMIAWASE, and divides by allP. With k = 0 the
    ''' only term matches allP, so the result is about 1.
    ''' </summary>
    Private Function CHNOS(ByVal MZ As Single, ByVal k As Integer)
        Me.Cursor = Cursors.WaitCursor
        Dim allP As Single
        Dim p As Single
        Dim q As Single
        Dim r As Single
        Dim i As Integer
        Dim c As Single
        Dim H As Single
        Dim N As Single
        Dim O As Single
        Dim S As Single
        Dim Rh As Single
        Dim Hc As Single
        Dim Hh As Integer
        Dim Nc As Single
        Dim Nh As Single
        Dim Oc As Single
        Dim Sc As Single
        Dim Sh As Single
        Dim Rc As Single
        Const Carbon12 As Single = 0.988922
        Const Carbon13 As Single = 0.011078
        Const Hydrogen1 As Single = 0.999844
        Const Hydrogen2 As Single = 0.000156
        Const Nitrogen14 As Single = 0.996337
        Const Nitrogen15 As Single = 0.003663
        Const Oxygen16 As Single = 0.997628
        Const Oxygen18 As Single = 0.002

        ' For MZ = 1000 this gives c = 44, H = 71, N = 12 and O = 13; Math.Round uses banker's
        ' rounding on exact halves.
        c = Math.Round(MZ * 0.0443, 0)
        H = Math.Round(MZ * 0.071, 0)
        N = Math.Round(MZ * 0.0124, 0)
        O = Math.Round(MZ * 0.0134, 0)

        ' Probability that every atom is its lightest isotope; each summed term also carries
        ' Hydrogen1 ^ H, so hydrogen cancels out of the final ratio.
        allP = (Carbon12 ^ c) * (Hydrogen1 ^ H) * (Nitrogen14 ^ N) * (Oxygen16 ^ O)
        Rh = 0
        ' The outer loop fixes Hc, the number of 13C atoms; the first test covers the case where
        ' carbon supplies all k steps, and the inner loop splits the remainder between 15N (one
        ' step each) and 18O (two steps each).
        For i = 0 To k
            Hc = i
            Nc = 0
            Oc = 0
            If Hc + Nc + Oc = k Then Rh = Rh + (Carbon12 ^ (c - Hc) * Carbon13 ^ Hc) * KUMIAWASE(CInt(c), CInt(Hc)) * (Hydrogen1 ^ H) * (Nitrogen14 ^ (N - Nc)) * (Nitrogen15 ^ Nc) * KUMIAWASE(CInt(N), CInt(Nc)) * (Oxygen16 ^ (O - Oc)) * (Oxygen18 ^ Oc) * KUMIAWASE(CInt(O), CInt(Oc))
            If k - Hc > 0 Then
                For Hh = 0 To CInt(k - Hc)
                    Nc = Hh
                    Oc = (k - Hc - Nc) / 2
                    ' An Oc term is kept only when the remainder is even; for an odd remainder Oc
                    ' ends in .5, CInt lands 0.5 away and the test fails. Worked for k = 1, MZ =
                    ' 1000: Hc = 0, Nc = 1 adds about 12 × 0.003663 / 0.996337 ≈ 0.044 and Hc = 1
                    ' adds about 44 × 0.011078 / 0.988922 ≈ 0.493, so CHNOS returns about 0.537.
                    If Math.Abs(CInt(Oc) - CSng(Oc)) < 0.1 Then Rh = Rh + (Carbon12 ^ (c - Hc) * Carbon13 ^ Hc) * KUMIAWASE(CInt(c), CInt(Hc)) * (Hydrogen1 ^ H) * (Nitrogen14 ^ (N - Nc)) * (Nitrogen15 ^ Nc) * KUMIAWASE(CInt(N), CInt(Nc)) * (Oxygen16 ^ (O - Oc)) * (Oxygen18 ^ Oc) * KUMIAWASE(CInt(O), CInt(Oc))
                Next
            End If
        Next

        CHNOS = Rh / allP
        Me.Cursor = Cursors.Default
    End Function
    '☆CCCCC☆        KUMIAWASE***************************************
    Private Function KUMIAWASE(ByVal a As Integer, ByVal b As Integer)
        Me.Cursor = Cursors.WaitCursor
        Dim rt As Single
        Dim rb As Single
        Dim c As Integer
        ' Binomial coefficient a choose b as a(a-1)…(a-b+1) divided by b!, held in Single; b = 0
        ' skips the loop and returns 1, and a = 44, b = 2 gives 44 × 43 / 2 = 946.
        rt = 1
        rb = 1
        For c = 1 To b
            rb = rb * c
            rt = rt * (a - c + 1)
        Next c
        KUMIAWASE = rt / rb
        Me.Cursor = Cursors.Default
    End Function

    ''' <summary>
    ''' Blanks every stored series holding a peak at exactly blackMZ between indices start and last
    ''' of Aredx. For each hit it extends backward and forward over neighbours with the same Agroup
    ''' and the same AMARK text after the second character, where Aselection puts the charge, and
    ''' zeroes that run in Aredx, Aredy and AMARK.
    ''' </summary>
    Private Sub ABBdeletion(ByVal blackMZ As Double, ByVal start As Integer, ByVal last As Integer, ByVal Vka As Integer)

        Dim Nb2 As Integer
        Dim sendan As Integer
        Dim leftCount As Integer
        Dim rightCount As Integer
        Dim i As Integer
        Dim Sp0 As Integer
        Dim MZi As Integer
        Sp0 = 0
        sendan = 0
        rightCount = 0
        leftCount = 0
        Nb2 = Array.IndexOf(Aredx, blackMZ, start, last - start + 1)

        ' Each pass resumes the search just after the previous hit, so the loop ends once IndexOf
        ' finds no further exact match in the range.
        Do While Nb2 <> -1
            i = Nb2
            rightCount = 0
            If i <> 0 Then
                ' rightCount counts run entries before the hit; the scan stops at index 0 so no
                ' index below the array is read.
                Do While Agroup(i - 1) = Agroup(i) And Mid(AMARK(i - 1), 3) = Mid(AMARK(i), 3)

                    rightCount = rightCount + 1
                    i = i - 1
                    If i = 0 Then
                        Exit Do
                    End If

                Loop
            End If
            i = Nb2
            leftCount = 0
            If i < last Then
                ' leftCount counts run entries after the hit and stops at last; a hit exactly at
                ' last skips this scan.
                Do While Agroup(i + 1) = Agroup(i) And Mid(AMARK(i + 1), 3) = Mid(AMARK(i), 3)
                    leftCount = leftCount + 1
                    i = i + 1
                    If i = last Then
                        Exit Do
                    End If

                Loop
            End If

            sendan = leftCount + rightCount + 1
            ' Sp0 is the run's first index and sendan its length: a hit at 10 with two matching
            ' entries before it and one after gives Sp0 = 8 and sendan = 4.
            Sp0 = Nb2 - rightCount
            ' The empty Then branch keeps runs whose first two marks both begin with "B"; every
            ' other run is wiped.
            If Mid(AMARK(Sp0), 1, 1) = Mid(AMARK(Sp0 + 1), 1, 1) And Mid(AMARK(Sp0), 1, 1) = "B" Then

            Else
                For MZi = Sp0 To Sp0 + sendan - 1
                    Aredx(MZi) = 0
                    Aredy(MZi) = 0
                    AMARK(MZi) = " "
                Next
            End If

            start = Nb2 + 1
            Nb2 = Array.IndexOf(Aredx, blackMZ, start, last - start + 1)

            sendan = 0
        Loop
    End Sub

    Private Sub ToolStrip3_ItemClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.ToolStripItemClickedEventArgs) Handles ToolStrip3.ItemClicked

    End Sub

    ''' <summary>
    ''' ReDim without Preserve gives each result array 2000001 fresh empty slots. Peaks inside
    ''' XXmin..XXmax are wiped, then those in ALLApeakx inside the window and at or above Threshold
    ''' are restored at the same indices, which needs Apeakx to be at least as long as ALLApeakx.
    ''' The rebuilt list becomes both CApeakx, which ToolStripButton8 restores from, and FixApeakx,
    ''' before redrawing.
    ''' </summary>
    Private Sub ToolStripButton7_Click_1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripButton7.Click
        Dim k As Integer
        F2.Close()
        ReDim Aredx(2000000)
        ReDim Aredy(2000000)
        ReDim AMARK(2000000)
        ReDim daAredx(2000000)
        ReDim daAredy(2000000)
        ReDim daAMARK(2000000)
        ReDim Agroup(2000000)
        ReDim ABBposition(2000000)

        ReDim drawAredx(2000000)

        ReDim SpositionX(total)
        ReDim SpositionY(total)
        ReDim Ssize(total)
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

        ' p is the next free slot Aselection writes to, so it restarts at 0 along with the emptied
        ' arrays.
        p = 0
        For k = 0 To UBound(Apeakx) ' 20130202
            If Apeakx(k) >= XXmin And Apeakx(k) <= XXmax Then ' 20130202
                Apeakx(k) = 0 ' 20130208
                Apeaky(k) = 0 ' 20130208
            End If
        Next
        ' 20130210
        For k = 0 To UBound(ALLApeakx)
            If ALLApeaky(k) >= Threshold And ALLApeakx(k) >= XXmin And ALLApeakx(k) <= XXmax Then
                Apeakx(k) = ALLApeakx(k)
                Apeaky(k) = ALLApeaky(k)

            End If
        Next

        ToolStripButton15.Checked = False
        ToolStripButton16.Checked = False
        ToolStripButton17.Checked = False
        ToolStripButton4.Checked = False


        ToolStripButton15.Enabled = False
        ToolStripButton16.Enabled = False
        ToolStripButton17.Enabled = False
        ToolStripButton4.Enabled = False

        ToolStripButton8.Enabled = True
        ToolStripButton11.Enabled = False

        ' 20130210 ☆reduceFQ☆のためにコピー
        Array.Copy(Apeakx, CApeakx, Apeakx.Length)
        Array.Copy(Apeaky, CApeaky, Apeaky.Length)

        Array.Copy(Apeakx, FixApeakx, Apeakx.Length)
        Array.Copy(Apeaky, FixApeaky, Apeaky.Length)

        drawgraphic(Nspotstart0, Nspotend0, XXmin, XXmax, YYmin, YYmax)

    End Sub

    ''' <summary>
    ''' Same reset as ToolStripButton7 but with no refill from ALLApeakx, so peaks inside the window
    ''' stay zero in the working, C and Fix copies; it then disables itself and enables
    ''' ToolStripButton7, which rebuilds them.
    ''' </summary>
    Private Sub ToolStripButton6_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripButton6.Click
        Dim k As Integer
        F2.Close()
        ReDim Aredx(2000000)
        ReDim Aredy(2000000)
        ReDim AMARK(2000000)
        ReDim daAredx(2000000)
        ReDim daAredy(2000000)
        ReDim daAMARK(2000000)
        ReDim Agroup(2000000)
        ReDim ABBposition(2000000)

        ReDim drawAredx(2000000)

        ReDim SpositionX(total)
        ReDim SpositionY(total)
        ReDim Ssize(total)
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

        p = 0
        For k = 0 To UBound(Apeakx) ' 20130202
            If Apeakx(k) >= XXmin And Apeakx(k) <= XXmax Then ' 20130202
                Apeakx(k) = 0 ' 20130208
                Apeaky(k) = 0 ' 20130208
            End If
        Next
        Array.Copy(Apeakx, CApeakx, Apeakx.Length)
        Array.Copy(Apeaky, CApeaky, Apeaky.Length)

        Array.Copy(Apeakx, FixApeakx, Apeakx.Length)
        Array.Copy(Apeaky, FixApeaky, Apeaky.Length)
        ToolStripButton15.Checked = False
        ToolStripButton16.Checked = False
        ToolStripButton17.Checked = False
        ToolStripButton4.Checked = False


        ToolStripButton15.Enabled = False
        ToolStripButton16.Enabled = False
        ToolStripButton17.Enabled = False
        ToolStripButton4.Enabled = False

        ToolStripButton6.Enabled = False
        ToolStripButton7.Enabled = True
        ToolStripButton11.Enabled = False

        drawgraphic(Nspotstart0, Nspotend0, XXmin, XXmax, YYmin, YYmax)

    End Sub


    ''' <summary>
    ''' In ASC or HP mode the button only toggles its checked state, clearing ToolStripButton2 when
    ''' it turns on. In MS mode it empties the result arrays, reads the colour limits, threshold and
    ''' charge range, and searches charges from value2 down to value1; because pilecharge flags
    ''' peaks already held at a higher charge, this descending order decides which charge keeps a
    ''' shared peak.
    ''' </summary>
    Private Sub ToolStripButton8_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripButton8.Click '分子式探しへとびつきボタン☆

        Me.Cursor = Cursors.WaitCursor
        F2.Close()

        Dim i As Integer
        Dim N As Integer
        Dim k As Integer
        Dim MZ As Integer
        Dim CHECKmz As String
        Dim checkN As Integer
        Dim s1 As Single
        Dim s2 As Single
        Dim n1 As Integer
        Dim counter1 As Integer
        Dim counter2 As Integer
        Dim counter3 As Integer


        If ToolStripComboBox1.Text = "ASC" Or ToolStripComboBox1.Text = "HP" Then

            If ToolStripButton8.Checked = True Then
                ToolStripButton8.Checked = False

            Else
                ToolStripButton8.Checked = True
                ToolStripButton2.Checked = False
            End If
        ElseIf ToolStripComboBox1.Text = "MS" Then
            ReDim Aredx(2000000)
            ReDim Aredy(2000000)
            ReDim AMARK(2000000)
            ReDim daAredx(2000000)
            ReDim daAredy(2000000)
            ReDim daAMARK(2000000)
            ReDim Agroup(2000000)
            ReDim ABBposition(2000000)

            ReDim drawAredx(2000000)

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


            ' Percent limits that ERRcolor compares each peak's error against.
            ERRviolet = ToolStripTextBox6.Text
            ERRred = ToolStripTextBox10.Text
            ERRblue = ToolStripTextBox7.Text


            '指定したスレッショルド
            '20141125
            Threshold = Val(ToolStripTextBox2.Text) / 100 * AYYmax
            For k = 0 To UBound(Apeakx)
                If Apeakx(k) <> 0 Then
                    meseki(k)
                End If
            Next


            p = 0
            counter1 = 0
            counter2 = 0
            CHECKmz = ""
            N = 0
            checkN = 0
            value1 = ToolStripTextBox8.Text
            value2 = ToolStripTextBox9.Text
            ' window is the relative tolerance: 5 in the box gives 5e-6, so a peak at 500 adds
            ' 0.0025 to the spacing tolerance.
            window = ToolStripTextBox11.Text * 0.000001
            For n1 = value2 To value1 Step -1
                counter2 = 0    ' カウンターの初期化
                counter3 = 0
                ' Each charge pass restarts from the full list in CApeakx, because Aselection
                ' zeroes claimed peaks only for the rest of the current pass.
                Array.Copy(CApeakx, Apeakx, CApeakx.Length)
                Array.Copy(CApeaky, Apeaky, CApeaky.Length)
                For i = 0 To UBound(Apeakx) - 2
                    Array.Clear(count, 0, count.Length)
                    Array.Clear(bigCHARGE, 0, bigCHARGE.Length)
                    counter2 = 0
                    ' counter1 counts the peaks in the current chain (1 means only the start peak)
                    ' and N is its last peak; count holds their indices and bigCHARGE their flags,
                    ' both cleared for each start peak.
                    counter1 = 1
                    N = i

                    If Apeakx(N) <> 0 Then

                        For k = N + 1 To UBound(Apeakx)

                            If Apeakx(k) <> 0 Then

                                ' Two peaks chain when their gap is 1/n1 within s1 + s2: for n1 =
                                ' 2 and peaks near 500 at 5 ppm, gaps from 0.495 to 0.505 qualify.
                                s1 = Apeakx(N) * window
                                s2 = Apeakx(k) * window

                                '指定されたチャージ以下
                                If Math.Abs(Apeakx(N) - Apeakx(k)) <= 1 / n1 + s1 + s2 And Math.Abs(Apeakx(N) - Apeakx(k)) >= 1 / n1 - s1 - s2 Then


                                    ' カウンター 1 は DECON とリストコントロールの重複を区別するため

                                    If counter1 < 4 Then
                                        ' The first match stores both the start peak and the new
                                        ' one; later matches append only the new peak. Since the
                                        ' test is counter1 < 4, a chain holds at most four peaks
                                        ' and further matches are ignored.
                                        If counter1 = 1 Then
                                            counter1 = counter1 + 1
                                            count(counter2) = N
                                            counter2 = counter2 + 1
                                            count(counter2) = k
                                            counter2 = counter2 + 1
                                            N = k
                                        Else
                                            counter1 = counter1 + 1
                                            count(counter2) = k
                                            counter2 = counter2 + 1
                                            N = k
                                        End If
                                    End If

                                Else
                                    ' Peaks below the lower bound are passed over, but the first
                                    ' nonzero peak beyond the upper bound ends the chain and jumps
                                    ' to line1, skipping the end-of-list handling below.
                                    If Math.Abs(Apeakx(N) - Apeakx(k)) >= 1 / n1 + s1 + s2 Then

                                        If CHECKmz = "" Then ' 2012/06/27
                                            CHECKmz = "S" & n1 '2013/6/6
                                        End If

                                        ' A chain of two or more peaks goes to pilecharge and is
                                        ' recorded by Aselection only if at least two of its peaks
                                        ' are not held by a higher charge.
                                        If counter1 >= 2 Then
                                            pilecharge(counter1, n1)
                                            If leftCHARGE >= 2 Then
                                                Aselection(counter1, n1, CHECKmz, checkN)
                                            End If

                                        End If
                                        GoTo line1
                                    End If
                                End If
                            End If
                        Next k

                        ' カウンタの数が2未満でもチェック数をインクリメントする


                        If CHECKmz = "" Then ' 2012/06/27
                            CHECKmz = "S" & n1
                        End If

                        ' Same handling when the scan reaches the end of the list without meeting
                        ' a too-wide gap.
                        If counter1 >= 2 Then
                            pilecharge(counter1, n1)
                            If leftCHARGE >= 2 Then
                                Aselection(counter1, n1, CHECKmz, checkN)
                            End If

                        End If

                    End If
line1:
                    checkN = checkN + 1

                    counter3 = checkN Mod 5
                    If counter3 = 0 Then
                        CHECKmz = "S" & n1  '2013/6/6
                    ElseIf counter3 = 1 Then
                        CHECKmz = "U" & n1  '2013/6/6
                    ElseIf counter3 = 2 Then
                        CHECKmz = "B" & n1  '2013/6/6
                    ElseIf counter3 = 3 Then
                        CHECKmz = "I" & n1  '2013/6/6
                    ElseIf counter3 >= 4 Then
                        CHECKmz = "N" & n1  '2013/6/6
                    End If

                Next i

            Next n1
            ' Trims every result array to the p entries written; with p = 0 the upper bound -1
            ' leaves them empty.
            ReDim Preserve Aredx(p - 1)
            ReDim Preserve Aredy(p - 1)
            ReDim Preserve AMARK(p - 1)
            ReDim Preserve daAredx(p - 1)
            ReDim Preserve daAredy(p - 1)
            ReDim Preserve daAMARK(p - 1)
            ReDim Preserve Agroup(p - 1)
            ReDim Preserve ABBposition(p - 1)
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


            Nspotstart0 = 0
            Nspotend0 = Ax.GetUpperBound(0)
            ToolStripButton15.Enabled = True
            ToolStripButton15.Checked = True

            drawgraphic(Nspotstart0, Nspotend0, XXmin, XXmax, YYmin, YYmax)
        End If

        ' These buttons are enabled in every mode, not only after an MS search.
        ToolStripButton16.Enabled = True
        ToolStripButton17.Enabled = True
        ToolStripButton4.Enabled = True
        ToolStripButton11.Enabled = True

        Me.Cursor = Cursors.Default

    End Sub
    ''' <summary>
    ''' Flags with "*" each chain peak whose m/z already appears in Aredx with a higher charge than
    ''' V1, reading that charge from the mark text after its second character, and leaves in
    ''' leftCHARGE how many peaks stay unflagged. Only the first Aredx entry with that exact m/z is
    ''' checked. If just one peak stays unflagged, every peak of the chain is flagged.
    ''' </summary>
    Private Sub pilecharge(ByVal counter1 As Integer, ByVal V1 As Integer)
        Dim i As Integer
        Dim t As Integer
        Dim checkins As Integer
        leftCHARGE = counter1
        For t = 0 To counter1 - 1
            checkins = Array.IndexOf(Aredx, Apeakx(count(t)))
            If checkins <> -1 Then
                If V1 < CDbl(Mid(AMARK(checkins), 3)) Then
                    bigCHARGE(t) = "*"
                    leftCHARGE = leftCHARGE - 1
                End If
            End If
        Next
        If leftCHARGE = 1 Then
            For t = 0 To counter1 - 1
                bigCHARGE(t) = "*"
            Next
        End If
    End Sub

    ''' <summary>
    ''' Records the chain count(0 .. counter1 - 1) as one isotope series of charge V1 from index p
    ''' on, marked MARK in group, and takes its peaks out of Apeakx and Apeaky for the rest of the
    ''' charge pass. A peak pilecharge flagged "*" is marked "B"; the others get the colour of
    ''' ERRcolor.
    ''' </summary>
    Private Sub Aselection(ByVal counter1 As Integer, ByVal V1 As Integer, ByVal MARK As String, ByVal group As Integer)
        Dim t As Integer
        ' first keeps the series' starting slot, so each peak's height is compared with the first
        ' peak's, and the mass passed to ERRcolor is that peak's m/z times the charge.
        Dim first As Integer = p
        For t = 0 To counter1 - 1
            Aredx(p) = Apeakx(count(t))
            Aredy(p) = Apeaky(count(t))
            daAredx(p) = Aredx(p)
            daAredy(p) = Aredy(p)
            If bigCHARGE(t) = "*" Then
                AMARK(p) = "B" & MARK
            Else
                ' For t = 0 the ratio is 1 and CHNOS(MZ, 0) is about 1, so an unflagged first peak
                ' has an error near zero and normally gets "R".
                AMARK(p) = ERRcolor(Aredy(p) / Aredy(first), Aredx(first) * V1, t) & MARK
            End If
            daAMARK(p) = AMARK(p)
            Agroup(p) = group
            ' Zeroing the source entries keeps later start peaks in the same charge pass from
            ' reusing them.
            Apeakx(count(t)) = 0
            Apeaky(count(t)) = 0
            p = p + 1
        Next
    End Sub

    ''' <summary>
    ''' The colour letter drawgraphic draws for the k-th peak of a series of mass MZ, from the
    ''' error in % of its height relative to the first peak against CHNOS(MZ, k): "R" up to
    ''' ERRred, "A" (blue) up to ERRblue, "V" up to ERRviolet, else "O".
    ''' </summary>
    Private Function ERRcolor(ByVal relative As Double, ByVal MZ As Single, ByVal k As Integer) As String
        Dim expected As Single = CHNOS(MZ, k)
        ' Example: relative 0.5 against an expected 0.537 gives |−0.037| / 0.537 × 100 ≈ 6.9 %,
        ' which is "A" when ERRred is 5 and ERRblue is 10.
        Dim ERRpercent As Single = Math.Abs(relative - expected) / expected * 100
        If ERRpercent <= ERRred Then
            ERRcolor = "R"
        ElseIf ERRpercent <= ERRblue Then
            ERRcolor = "A"
        ElseIf ERRpercent <= ERRviolet Then
            ERRcolor = "V"
        Else
            ERRcolor = "O"
        End If
    End Function

End Class
