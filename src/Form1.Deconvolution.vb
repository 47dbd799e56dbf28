' Turns the picked peak list (Aredx, Aredy, AMARK) into singly charged masses and merges peaks
' that fall within one FWHM-derived window. It then chains the merged peaks into isotope series
' spaced one mass unit apart and pairs series whose first peaks differ by the width typed in
' ToolStripTextBox5. Each pair's intensities are integrated into ratio rows for Form2. The click
' handler shares state with AselectionDECON through p, count, peakAcgDECON1x and the Amono arrays.
' The series search must run before the pair search, because the pair search reads the rows that
' AselectionDECON writes.
Option Strict Off
Option Explicit On
Partial Public Class Form1
	Inherits System.Windows.Forms.Form

    Private Sub ToolStripButton11_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripButton11.Click

        monoisotopicfileopen = True  'FWHM
        Dim i, j, ranking, rankj, ii, jj, kk, ll, mm, nn1, oo, pp As Integer 'Chro DECONVOLUTION
        Dim Fmz1, Fmz2, Fmz01, Fmz02, Fmz11, Fmz12 As Single  'Chro DECONVOLUTION
        Dim Form2 As Form2 'Chro DECONVOLUTION
        Dim qq, rr As Integer 'Chro DECONVOLUTION
        Dim AcgDeconInt1, AcgDeconInt2 As Double 'Chro DECONVOLUTION
        Dim sssagdeconint As Single 'Chro DECONVOLUTION
        Dim masssaindex, masssaindexmono, masssaindexmono2, totaldifindex1, totaldifindex2, amonowid, sssEmarkbottom, sssEmarkbottom2, totaldifindexmono, totaldifindexmono2 As Integer 'Chro DECONVOLUTION
        Dim sssEmaruend, sssEmarustart, Emaruend, sEmaruend, difsa, difsamono, totaldifsa, totaldifsamono, totaldifsa1, totaldifsa2, totaldifindex As Single 'Chro DECONVOLUTION
        Dim esssMARK As String 'Chro DECONVOLUTION
        Dim slope, totalsttart1, totalsttart2, totalsttart, totalend, countcounter, sssEcountdeconvoluted, sssEcountdeconvoluted2 As Integer 'Chro DECONVOLUTION
        Dim sttart1, sttart2 As Double
        Dim AcgDECON1xx, AcgDECON1yy As Single
        Dim AcgMARKyy As String
        Dim massdifa, massdifb, massdifc, massdifd, ERRvar1, ERRvar2 As Single
        Dim larea, LMZ, HMZ As Single
        Dim KEG, sKEG, sstart1, sstart2, sEmarustart, sEcountdeconvoluted, sEcountdeconvoluted2, bunshi1, bunshi2, bunbo1, bunbo2, Glycinesa, Glycinecenter, Acetonitrilecenter, droptime, N, NN, NNpeakcounter As Integer
        Dim onoff As Boolean
        Dim info As String
        Dim strs(), str1() As String 'Chro DECONVOLUTION
        Dim removekaiwai2, tt As Integer 'Chro DECONVOLUTION
        Dim drawAredx() As Double 'Chro DECONVOLUTION
        Dim removekaiwai As Integer 'Chro DECONVOLUTION
        Dim kkk As Integer

        'UPPERBOUNDより少ない=AMARKの最大値 AMARKdimは最大値はAMARKより1大きい

        For i = 0 To AMARK.GetUpperBound(0)
            ' Mid from position 3 drops the first two characters of each mark, leaving the charge
            ' label that every later comparison uses; CAMARK starts as that label and gathers
            ' conflicting labels in brackets.
            CAMARK(i) = Mid(AMARK(i), 3)
        Next i

        ' Flags identical m/z values that carry different charge labels. Rows already flagged NG
        ' are skipped, but they can still be flagged again as the partner of a later row.
        For i = 1 To p - 1
            If Agrouppile(i) <> "NG" Then
                ' A start of 0 and a count of i searches only rows 0 to i-1, so only an earlier
                ' copy of the same m/z is found.
                ranking = Array.IndexOf(Aredx, Aredx(i), 0, i)
                If ranking <> -1 Then
                    If Mid(AMARK(i), 3) <> Mid(AMARK(ranking), 3) Then
                        Agrouppile(i) = "NG"
                        Agrouppile(ranking) = "NG"
                        ' The InStr guard stops the same label being appended twice; for example,
                        ' label "2" meeting "3" becomes "2(3)" only once.
                        If InStr(CAMARK(i), Mid(AMARK(ranking), 3), CompareMethod.Binary) = 0 Then
                            CAMARK(i) = CAMARK(i) & "(" & Mid(AMARK(ranking), 3) & ")"
                        End If
                        If InStr(CAMARK(ranking), Mid(AMARK(i), 3), CompareMethod.Binary) = 0 Then
                            CAMARK(ranking) = CAMARK(ranking) & "(" & Mid(AMARK(i), 3) & ")"
                        End If
                    Else
                        ' Searching backward from p-1 over p-1-i elements covers rows i+1 to p-1;
                        ' for example, with p=10 and i=3 it checks rows 9 down to 4.
                        ranking = Array.LastIndexOf(Aredx, Aredx(i), p - 1, p - 1 - i)
                        If ranking <> -1 Then
                            If Mid(AMARK(i), 3) <> Mid(AMARK(ranking), 3) Then
                                Agrouppile(i) = "NG"
                                Agrouppile(ranking) = "NG"
                                If InStr(CAMARK(i), Mid(AMARK(ranking), 3), CompareMethod.Binary) = 0 Then
                                    CAMARK(i) = CAMARK(i) & "(" & Mid(AMARK(ranking), 3) & ")"
                                End If
                                If InStr(CAMARK(ranking), Mid(AMARK(i), 3), CompareMethod.Binary) = 0 Then
                                    CAMARK(ranking) = CAMARK(ranking) & "(" & Mid(AMARK(i), 3) & ")"
                                End If
                            End If
                        End If
                    End If
                Else
                    ' With no earlier copy, only later rows are checked, using the same backward
                    ' range as above.
                    ranking = Array.LastIndexOf(Aredx, Aredx(i), p - 1, p - 1 - i)
                    If ranking <> -1 Then
                        If Mid(AMARK(i), 3) <> Mid(AMARK(ranking), 3) Then
                            Agrouppile(i) = "NG"
                            Agrouppile(ranking) = "NG"
                            If InStr(CAMARK(i), Mid(AMARK(ranking), 3), CompareMethod.Binary) = 0 Then
                                CAMARK(i) = CAMARK(i) & "(" & Mid(AMARK(ranking), 3) & ")"
                            End If
                            If InStr(CAMARK(ranking), Mid(AMARK(i), 3), CompareMethod.Binary) = 0 Then
                                CAMARK(ranking) = CAMARK(ranking) & "(" & Mid(AMARK(i), 3) & ")"
                            End If
                        End If
                    End If
                End If
            End If
        Next i

        ' DECONVOLUTION

        ii = 0
        ' Compacts the nonzero rows into the Ag arrays at index ii; NG rows are copied as well and
        ' keep their "NG" pile mark.
        For j = 0 To Agrouppile.GetUpperBound(0)
            If Aredx(j) <> 0 Then
                If Agrouppile(j) <> "NG" Then

                    ' Computes z times m/z minus z-1 hydrogen masses; for example, m/z 500.5 at
                    ' z=2 gives 1001 - 1.00783 = 999.99217.
                    AgDECON1x(ii) = Aredx(j) * (Mid(AMARK(j), 3)) - ((Mid(AMARK(j), 3)) - 1) * 1.00782503210000 'LC-MS/MS for pharmaceutical application p17
                    AgDECON1y(ii) = Aredy(j)
                    AgMARK(ii) = AMARK(j)
                    Aggrouppile(ii) = Agrouppile(j)
                    CAgMARK(ii) = CAMARK(j)
                    ii = ii + 1
                Else
                    AgDECON1x(ii) = Aredx(j) * (Mid(AMARK(j), 3)) - ((Mid(AMARK(j), 3)) - 1) * 1.00782503210000 'LC-MS/MS for pharmaceutical application p17
                    AgDECON1y(ii) = Aredy(j)
                    AgMARK(ii) = AMARK(j)
                    Aggrouppile(ii) = Agrouppile(j)
                    CAgMARK(ii) = CAMARK(j)
                    ii = ii + 1
                End If
            End If

        Next j

        ' Zeroes later rows whose mass and charge label both match an earlier row exactly, so each
        ' value is merged only once below.
        For jj = 0 To AgDECON1x.GetUpperBound(0) - 1
            If AgDECON1x(jj) <> 0 Then
                For kk = jj + 1 To AgDECON1x.GetUpperBound(0)
                    If AgDECON1x(kk) <> 0 Then
                        If AgDECON1x(jj) = AgDECON1x(kk) And Mid(AgMARK(jj), 3) = Mid(AgMARK(kk), 3) Then
                            AgDECON1x(kk) = 0
                            AgDECON1y(kk) = 0
                        End If
                    End If
                Next kk
            End If
        Next jj

        ' The Acg copies receive the merged results, while AgDECON1x and AgDECON1y keep the
        ' unmerged values used as weights.
        Array.Copy(AgDECON1x, AcgDECON1x, AgDECON1x.Length)
        Array.Copy(AgDECON1y, AcgDECON1y, AgDECON1y.Length)
        Array.Copy(CAgMARK, AcgMARK, CAgMARK.Length)

        For jj = 0 To AgDECON1x.GetUpperBound(0) - 1
            If AgDECON1x(jj) <> 0 Then
                ' sameposition lists the rows merged into jj; slot 0 is always jj itself.
                Array.Clear(sameposition, 0, sameposition.Length)

                mm = 0
                AcgDECON1xx = 0
                AcgDECON1yy = 0
                AcgMARKyy = ""
                sameposition(mm) = jj
                mm = mm + 1
                ' Turns the mass back into m/z, so the FWHM can be looked up on the m/z scale
                ' where its limits are defined.
                sssagdeconint = (AgDECON1x(jj) + ((Mid(AgMARK(jj), 3)) - 1) * 1.00782503210000) / (Mid(AgMARK(jj), 3))
                ' The half-window is FWHM interpolated linearly between FWHMmin at FWHMMZmin and
                ' FWHMmax at FWHMMZmax, then multiplied by z. For example, 0.01 at 200 and 0.05 at
                ' 1000 give 0.03 at m/z 600, or ±0.06 at z=2.
                Fmz1 = AgDECON1x(jj) - ((FWHMmax - FWHMmin) * (sssagdeconint - FWHMMZmin) / (FWHMMZmax - FWHMMZmin) + FWHMmin) * (Mid(AgMARK(jj), 3))
                Fmz2 = AgDECON1x(jj) + ((FWHMmax - FWHMmin) * (sssagdeconint - FWHMMZmin) / (FWHMMZmax - FWHMMZmin) + FWHMmin) * (Mid(AgMARK(jj), 3))
                For kk = jj + 1 To AgDECON1x.GetUpperBound(0)
                    If AgDECON1x(kk) <> 0 Then
                        sssagdeconint = (AgDECON1x(kk) + ((Mid(AgMARK(kk), 3)) - 1) * 1.00782503210000) / (Mid(AgMARK(kk), 3))
                        Fmz01 = AgDECON1x(kk) - ((FWHMmax - FWHMmin) * (sssagdeconint - FWHMMZmin) / (FWHMMZmax - FWHMMZmin) + FWHMmin) * (Mid(AgMARK(kk), 3))
                        Fmz02 = AgDECON1x(kk) + ((FWHMmax - FWHMmin) * (sssagdeconint - FWHMMZmin) / (FWHMMZmax - FWHMMZmin) + FWHMmin) * (Mid(AgMARK(kk), 3))
                        ' The two windows overlap if either edge of kk lies inside jj's window or
                        ' kk's window encloses it.
                        If (Fmz02 >= Fmz1 And Fmz02 <= Fmz2) Or (Fmz01 >= Fmz1 And Fmz01 <= Fmz2) Or (Fmz01 <= Fmz1 And Fmz02 >= Fmz2) Then
                            ' An overlapping peak with the same charge is dropped outright; only
                            ' peaks with different charges are merged.
                            If Mid(AgMARK(jj), 3) = Mid(AgMARK(kk), 3) Then
                                AgDECON1x(kk) = 0
                                AcgDECON1x(kk) = 0
                                AcgDECON1y(kk) = 0
                                AcgMARK(kk) = 0
                            Else
                                sameposition(mm) = kk
                                mm = mm + 1
                            End If
                        End If
                    End If
                Next kk

                ' mm above 1 means at least one peak with a different charge overlapped jj.
                If mm <> 1 Then
                    For nn1 = 0 To mm - 1
                        AcgDECON1yy = AcgDECON1yy + AcgDECON1y(sameposition(nn1))
                        AcgMARKyy = AcgMARKyy + "-" + CAgMARK(sameposition(nn1))
                    Next nn1

                    For oo = 0 To mm - 1
                        ' Intensity-weighted mean mass; for example, 1000.0 at 300 and 1000.2 at
                        ' 100 give (300000 + 100020) / 400 = 1000.05.
                        AcgDECON1xx = AcgDECON1xx + AgDECON1x(sameposition(oo)) * AgDECON1y(sameposition(oo)) / AcgDECON1yy
                    Next oo

                    ' Clears every member, including jj, and gives each the joined label; jj is
                    ' then rewritten with the merged mass and summed intensity.
                    For pp = 0 To mm - 1
                        AcgDECON1x(sameposition(pp)) = 0
                        AgDECON1x(sameposition(pp)) = 0
                        AcgDECON1y(sameposition(pp)) = 0
                        AcgMARK(sameposition(pp)) = AcgMARKyy
                    Next pp

                    AcgDECON1x(jj) = AcgDECON1xx
                    AcgDECON1y(jj) = AcgDECON1yy

                End If

            End If
        Next jj

        ' ii is the number of compacted rows, so every array is cut to exactly that length; with
        ' ii=0 they become empty.
        ReDim Preserve AgDECON1x(ii - 1)
        ReDim Preserve AgDECON1y(ii - 1)
        ReDim Preserve AcgDECON1x(ii - 1)
        ReDim Preserve AcgDECON1y(ii - 1)
        ReDim Preserve CAgDECON1x(ii - 1)
        ReDim Preserve CAgDECON1y(ii - 1)
        ReDim Preserve CCAgDECON1y(ii - 1)
        ReDim Preserve CAgMARK(ii - 1)
        ReDim Preserve AcgMARK(ii - 1)

        ReDim CAggrouppile(2000000)
        ReDim CAcgDECON1x(ii - 1)
        ReDim CAcgDECON1y(ii - 1)

        ' Unsorted snapshots, so the companion arrays can follow AcgDECON1x after it is sorted.
        Array.Copy(AcgDECON1x, CAgDECON1x, AcgDECON1x.Length)
        Array.Copy(AcgDECON1y, CAgDECON1y, AcgDECON1y.Length)
        Array.Copy(AgDECON1y, CCAgDECON1y, AgDECON1y.Length)
        Array.Copy(Aggrouppile, CAggrouppile, Aggrouppile.Length)
        Array.Copy(CAgMARK, CCAgMARK, CAgMARK.Length)
        Array.Copy(AcgMARK, CCAcgMARK, AcgMARK.Length)

        ReDim Preserve CAgDECON1x(AcgDECON1x.GetUpperBound(0))
        ReDim Preserve CAgDECON1y(AcgDECON1y.GetUpperBound(0))
        ReDim Preserve CCAgDECON1y(AcgDECON1y.GetUpperBound(0))
        ReDim Preserve CAggrouppile(AcgDECON1y.GetUpperBound(0))
        ReDim Preserve CCAgMARK(AcgDECON1y.GetUpperBound(0))
        ReDim Preserve CCAcgMARK(AcgDECON1y.GetUpperBound(0))

        Array.Sort(AcgDECON1x)
        Array.Sort(AcgDECON1x)
        For ll = 0 To AcgDECON1x.GetUpperBound(0)
            ' Each sorted mass is found in the unsorted snapshot to carry its intensity, pile and
            ' labels to the new position.
            AcgDECON1y(ll) = CAgDECON1y(Array.IndexOf(CAgDECON1x, AcgDECON1x(ll)))
            AgDECON1y(ll) = CCAgDECON1y(Array.IndexOf(CAgDECON1x, AcgDECON1x(ll)))
            Aggrouppile(ll) = CAggrouppile(Array.IndexOf(CAgDECON1x, AcgDECON1x(ll)))
            CAgMARK(ll) = CCAgMARK(Array.IndexOf(CAgDECON1x, AcgDECON1x(ll)))
            AcgMARK(ll) = CCAcgMARK(Array.IndexOf(CAgDECON1x, AcgDECON1x(ll)))
            ' Zeroing the matched snapshot entry makes a repeated mass match the next equal entry
            ' rather than the same one.
            CAgDECON1x(Array.IndexOf(CAgDECON1x, AcgDECON1x(ll))) = 0
        Next

        ' Sorted ascending, so the last element is the largest intensity, which is used as
        ' gfitYYmax.
        Array.Sort(CAgDECON1y)

        If CAgDECON1x.Length = 0 Then
            gXXmin = 0
            gXXmax = 0
            gAYYmax = 1
        Else
            gXXmin = AcgDECON1x(0)
            gXXmax = AcgDECON1x(AcgDECON1x.GetUpperBound(0))
            gfitYYmax = CAgDECON1y(CAgDECON1x.GetUpperBound(0))
        End If
        gYYmin = 0
        gYYmax = 1

        ' Rounds the axis outward, the minimum down to a multiple of 10 and the maximum up to a
        ' multiple of 100; for example, 987 and 1234.5 become 980 and 1300.
        gXXmin = (Math.Floor(gXXmin / 10)) * 10
        gXXminreset = gXXmin
        ' Both limits are pushed onto gsyukusyou at gNpos, alongside the reset values.
        gsyukusyou(gNpos) = gXXmin
        gNpos = gNpos + 1

        gXXmax = (Math.Ceiling(gXXmax / 100)) * 100
        gXXmaxreset = gXXmax
        gsyukusyou(gNpos) = gXXmax
        gNpos = gNpos + 1

        ReDim CAgDECON1x(2000000)
        ReDim CAgDECON1y(2000000)
        ReDim CCAgDECON1y(2000000)
        ReDim CAggrouppile(2000000)
        ReDim CCAgMARK(2000000)
        ReDim CCAcgMARK(2000000)

        AcgDECON1start = 0
        AcgDECON1end = AgDECON1x.GetUpperBound(0)

        sttart1 = 0
        sttart2 = 0
        sEcountdeconvoluted = 0
        sEcountdeconvoluted2 = 0
        esssMARK = ""
        rr = 0
        ' Option Strict Off lets the text boxes' strings convert implicitly into the ERR
        ' thresholds.
        ERRviolet = ToolStripTextBox6.Text
        ERRred = ToolStripTextBox10.Text
        ERRblue = ToolStripTextBox7.Text

        'Chomatogram 
        Array.Copy(AcgDECON1x, peakAcgDECON1x, AcgDECON1x.Length) 'FWHM
        Array.Copy(AcgDECON1y, peakAcgDECON1y, AcgDECON1y.Length) 'FWHM
        Array.Copy(AcgDECON1y, CpeakAcgDECON1y, AcgDECON1y.Length) 'FWHM
        ReDim Preserve peakAcgDECON1x(AcgDECON1x.GetUpperBound(0))
        ReDim Preserve peakAcgDECON1y(AcgDECON1y.GetUpperBound(0))
        ReDim Preserve CpeakAcgDECON1y(AcgDECON1y.GetUpperBound(0))

        ' Fixed oversized buffers are filled from index 0 and trimmed to their used length after
        ' the series search.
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
        ReDim drawAredx(2000000) 'FWHM
        ReDim drawAredxDECON1x(2000000) 'FWHM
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
        ' p is reset here because AselectionDECON uses it as the next output row.
        p = 0
        rankj = 0

        removekaiwai2 = 0

        pp = 0
        qq = 0

        info = ""

        ' Backs up the sorted peaks so each pass can restore them; AselectionDECON zeroes the
        ' peaks it consumes.
        Array.Copy(peakAcgDECON1x, CAcgDECON1x, peakAcgDECON1x.Length)
        Array.Copy(peakAcgDECON1y, CAcgDECON1y, peakAcgDECON1y.Length)

        ' With value1 and value2 both 1, the loop runs once with spacing 1/jj = 1.
        value2 = 1
        value1 = 1

        For jj = value2 To value1 Step -1
            pp = 0
            rr = 0

            Array.Copy(CAcgDECON1x, peakAcgDECON1x, CAcgDECON1x.Length)
            Array.Copy(CAcgDECON1y, peakAcgDECON1y, CAcgDECON1y.Length)

            For kk = 0 To peakAcgDECON1x.GetUpperBound(0) - 1 'FWHM
                ' count holds the row indices of the chain being built from kk; removekaiwai is
                ' its fill position.
                Array.Clear(count, 0, count.Length)
                removekaiwai = 0

                N = 1
                qq = kk
                If peakAcgDECON1x(kk) <> 0 Then
                    For ll = kk + 1 To peakAcgDECON1x.GetUpperBound(0) 'FWHM
                        If peakAcgDECON1x(ll) <> 0 Then
                            ' The tolerance scales with each peak's mass, so heavier peaks allow a
                            ' wider gap error.
                            Emaruend = peakAcgDECON1x(qq) * window
                            sEmaruend = peakAcgDECON1x(ll) * window
                            ' For example, window 0.00001 with peaks at 1000.000 and 1001.003
                            ' gives a tolerance of about 0.020, and the gap of 1.003 lies within
                            ' 0.980 to 1.020.
                            If (Math.Abs(peakAcgDECON1x(qq) - peakAcgDECON1x(ll)) <= (1 / jj) + (Emaruend) + (sEmaruend)) And (Math.Abs(peakAcgDECON1x(qq) - peakAcgDECON1x(ll)) >= (1 / jj) - (Emaruend) - (sEmaruend)) Then
                                ' A chain holds at most four peaks; further matches are ignored,
                                ' but the scan continues until the gap overshoots.
                                If N < 4 Then
                                    If N = 1 Then
                                        N = N + 1
                                        count(removekaiwai) = qq
                                        removekaiwai = removekaiwai + 1
                                        count(removekaiwai) = ll
                                        removekaiwai = removekaiwai + 1
                                        qq = ll
                                    Else
                                        N = N + 1
                                        count(removekaiwai) = ll
                                        removekaiwai = removekaiwai + 1
                                        qq = ll
                                    End If
                                End If
                            Else
                                ' Because the peaks are sorted ascending, a gap above the upper
                                ' bound rules out every later peak, so the chain is stored and the
                                ' scan ends.
                                If Math.Abs(peakAcgDECON1x(qq) - peakAcgDECON1x(ll)) >= (1 / jj) + (Emaruend) + (sEmaruend) Then
                                    If info = "" Then info = "S" & jj
                                    If N >= 2 Then
                                        AselectionDECON(N, jj, info, pp)
                                    End If
                                    GoTo NextPeak
                                End If
                            End If
                        End If
                    Next ll
                    If info = "" Then info = "S" & jj
                    If N >= 2 Then 'RUN1
                        AselectionDECON(N, jj, info, pp) 'RUN1
                    End If
                End If
NextPeak:
                ' pp advances for every kk, so the label cycles S, U, B, I, N; for example, pp=7
                ' gives tt=2 and "B1". The label is used by the next chain found.
                pp = pp + 1
                tt = pp Mod 5
                If tt = 0 Then
                    info = "S" & jj
                ElseIf tt = 1 Then
                    info = "U" & jj
                ElseIf tt = 2 Then
                    info = "B" & jj
                ElseIf tt = 3 Then
                    info = "I" & jj
                ElseIf tt >= 4 Then
                    info = "N" & jj
                End If
            Next kk 'FWHM
        Next jj

        ' p now counts the stored series rows, so the arrays are trimmed to exactly p entries.
        ReDim Preserve CAmonox(p - 1)
        ReDim Preserve Amonox(p - 1)
        ReDim Preserve Amonoy(p - 1)
        ReDim Preserve AmonoMARK(p - 1)
        ReDim Preserve AmonoCounter(p - 1)

        ReDim Preserve AredxDECON1x(p - 1)
        ReDim Preserve AredyDECON1y(p - 1)
        ReDim Preserve AMARKDECON1(p - 1)
        ReDim Preserve drawAredxDECON1x(p - 1)

        ReDim peakAcgDECON1x(2000000)
        ReDim peakAcgDECON1y(2000000)
        ReDim CpeakAcgDECON1y(2000000)

        hi = 0
        NNpeakcounter = 0
        NN = 1

        ' CAmonox saves the series starts, because pairing zeroes entries in Amonox; they are
        ' restored at the end.
        Array.Copy(Amonox, CAmonox, Amonox.Length)

        ' Val reads the leading number of the text and gives 0 for non-numeric input.
        amonowid = Val(ToolStripTextBox5.Text)
        larea = window

        Array.Copy(CAmonox, Amonox, CAmonox.Length)



        ' Nonzero Amonox entries are series starts in ascending mass order, because series were
        ' stored in kk order.
        For kk = 0 To Amonox.GetUpperBound(0) - 1
            qq = kk
            If Amonox(kk) <> 0 Then
                For ll = kk + 1 To Amonox.GetUpperBound(0)
                    If Amonox(ll) <> 0 Then
                        ' The allowed error is twice window times the later start mass.
                        totaldifindex = Amonox(ll) * larea * 2
                        If Math.Abs(Amonox(qq) - Amonox(ll)) <= (amonowid + totaldifindex) And Math.Abs(Amonox(qq) - Amonox(ll)) >= (amonowid - totaldifindex) Then
                            ' A single label gets a leading "-", so Split always yields an empty
                            ' first part followed by labels, as merged labels do.
                            rr = InStr(AmonoMARK(ll), "-", CompareMethod.Binary)
                            If rr = 0 Then
                                AmonoMARK(ll) = "-" & AmonoMARK(ll)
                            End If
                            rr = InStr(AmonoMARK(qq), "-", CompareMethod.Binary)
                            If rr = 0 Then
                                AmonoMARK(qq) = "-" & AmonoMARK(qq)
                            End If

                            strs = Split(AmonoMARK(ll), "-")
                            str1 = Split(AmonoMARK(qq), "-")

                            For kkk = 0 To strs.GetUpperBound(0)
                                If strs(kkk).IndexOf("(") <> -1 Then
                                    ' IndexOf is zero-based, so Mid with that length keeps the
                                    ' text before "("; for example, "2(3)" becomes "2".
                                    strs(kkk) = Mid(strs(kkk), 1, strs(kkk).IndexOf("("))
                                End If
                            Next

                            For kkk = 0 To str1.GetUpperBound(0)
                                If str1(kkk).IndexOf("(") <> -1 Then
                                    str1(kkk) = Mid(str1(kkk), 1, str1(kkk).IndexOf("("))
                                End If
                            Next

                            ' Starts at 1 to skip the empty first part; the series are paired only
                            ' if they share a charge label.
                            For rr = 1 To strs.GetUpperBound(0)
                                If Array.IndexOf(str1, strs(rr)) <> -1 Then

                                    AmonoMarustart(NN) = Amonox(qq)
                                    AmonoMaruend(NN) = Amonox(ll)
                                    AmonoMaru(NN) = -30913 + amonowid

                                    ' The pair's height is the taller of the two first peaks.
                                    If Amonoy(qq) >= Amonoy(ll) Then
                                        AmonoMaruHeight(NN) = Amonoy(qq)
                                    Else
                                        AmonoMaruHeight(NN) = Amonoy(ll)
                                    End If

                                    ' sEcountdeconvoluted takes the longer series' extra-peak
                                    ' count and sEcountdeconvoluted2 the shorter one's.
                                    If AmonoCounter(qq) >= AmonoCounter(ll) Then
                                        sEcountdeconvoluted = AmonoCounter(qq)
                                        sEcountdeconvoluted2 = AmonoCounter(ll)
                                    Else
                                        sEcountdeconvoluted = AmonoCounter(ll)
                                        sEcountdeconvoluted2 = AmonoCounter(qq)
                                    End If

                                    'Chro-Integrate
                                    If sEcountdeconvoluted * sEcountdeconvoluted2 <> 0 Then
                                        ' Series rows are contiguous from their start index, so
                                        ' qq+i and ll+i are the i-th isotopes. For example, with
                                        ' counts 2 and 1, rows i=0 and 1 hold both sides, while
                                        ' i=2 holds only the longer side.
                                        For i = 0 To sEcountdeconvoluted
                                            If i <= sEcountdeconvoluted2 Then
                                                ' Sums cover only the isotopes both series have, so
                                                ' the ratio compares equal numbers of peaks.
                                                sttart1 = sttart1 + AredyDECON1y(qq + i)
                                                sttart2 = sttart2 + AredyDECON1y(ll + i)

                                                mz1(hi) = System.Math.Round(AredxDECON1x(qq + i), 3)
                                                int1(hi) = System.Math.Round(AredyDECON1y(qq + i), 3)

                                                mz2(hi) = System.Math.Round(AredxDECON1x(ll + i), 3)
                                                int2(hi) = System.Math.Round(AredyDECON1y(ll + i), 3)

                                                diffsa(hi) = System.Math.Round(Math.Abs(AredxDECON1x(qq + i) - AredxDECON1x(ll + i)), 2)

                                                hi = hi + 1
                                            Else
                                                If i <= AmonoCounter(qq) Then
                                                    mz1(hi) = System.Math.Round(AredxDECON1x(qq + i), 3)
                                                    int1(hi) = System.Math.Round(AredyDECON1y(qq + i), 3)

                                                    hi = hi + 1
                                                ElseIf i <= AmonoCounter(ll) Then
                                                    mz2(hi) = System.Math.Round(AredxDECON1x(ll + i), 3)
                                                    int2(hi) = System.Math.Round(AredyDECON1y(ll + i), 3)

                                                    hi = hi + 1
                                                End If
                                            End If
                                        Next i

                                        ' Copies the two sums to every row of this pair; when the
                                        ' loop ends, NNpeakcounter is one below the pair's first
                                        ' row.
                                        For NNpeakcounter = hi - 1 To NNpeakcounter Step -1
                                            intSUM1(NNpeakcounter) = System.Math.Round(sttart1, 3)
                                            intSUM2(NNpeakcounter) = System.Math.Round(sttart2, 3)
                                        Next NNpeakcounter

                                        ' The ratio goes on the pair's first and last rows; for
                                        ' example, sums of 600 and 300 give 2.00.
                                        ratio(hi - 1) = System.Math.Round(sttart1 / sttart2, 2)
                                        ratio(NNpeakcounter + 1) = System.Math.Round(sttart1 / sttart2, 2)
                                        Cratio(NNpeakcounter + 1) = System.Math.Round(sttart1 / sttart2, 2)

                                        ' Skipping one row leaves a blank line between pairs in
                                        ' the output.
                                        hi = hi + 1

                                        ' The start is removed so it is not paired again. qq moves
                                        ' to ll, so the ll loop continues looking for a partner of
                                        ' ll.
                                        Amonox(qq) = 0
                                        qq = ll
                                        NN = NN + 1

                                        sttart1 = 0
                                        sttart2 = 0

                                        NNpeakcounter = hi

                                        GoTo TheEnd

                                    End If

                                End If
                            Next rr
                        ElseIf Math.Abs(Amonox(ll) - Amonox(qq)) > amonowid + totaldifindex Then
                            Exit For
                        End If
                    End If
TheEnd:
                Next ll

            End If
        Next kk

        ' NN is the next free pair slot and slot 0 is never used; hi includes the trailing blank
        ' row.
        ReDim Preserve AmonoMarustart(NN - 1)
        ReDim Preserve AmonoMaruend(NN - 1)
        ReDim Preserve AmonoMaru(NN - 1)
        ReDim Preserve mz1(hi - 1)
        ReDim Preserve mz2(hi - 1)
        ReDim Preserve int1(hi - 1)
        ReDim Preserve int2(hi - 1)

        ReDim Preserve intSUM1(hi - 1)
        ReDim Preserve intSUM2(hi - 1)

        ReDim Preserve ratio(hi - 1)
        ReDim Preserve Cratio(hi - 1)
        ReDim Preserve Copyratio(hi - 1)

        ReDim Preserve diffsa(hi - 1)

        ' Restores the starts zeroed during pairing.
        Array.Copy(CAmonox, Amonox, CAmonox.Length)

        Form2 = New Form2
        Form2.Show()

    End Sub

    ''' <summary>
    ''' Records the chain count(0 .. N - 1) of peakAcgDECON1x as one isotope series from index p
    ''' on, marked info and coloured by ERRcolor. Its first member also goes to Amonox, Amonoy,
    ''' AmonoMARK and AmonoCounter for the pair search. The peaks are taken out of
    ''' peakAcgDECON1x for the rest of the pass.
    ''' </summary>
    Private Sub AselectionDECON(ByVal N As Integer, ByVal V1 As Integer, ByVal info As String, ByVal group As Integer)
        Dim t As Integer
        ' The first row of the series is the reference for the intensity ratios passed to
        ' ERRcolor.
        Dim first As Integer = p
        For t = 0 To N - 1
            AredxDECON1x(p) = peakAcgDECON1x(count(t))
            AredyDECON1y(p) = peakAcgDECON1y(count(t))
            ' ERRcolor's text is prefixed to info; it receives the intensity relative to the first
            ' peak, the first peak's mass and the position t.
            AMARKDECON1(p) = ERRcolor(AredyDECON1y(p) / AredyDECON1y(first), AredxDECON1x(first), t) & info
            If t = 0 Then
                Amonox(p) = AredxDECON1x(p)
                Amonoy(p) = AredyDECON1y(p)
                AmonoMARK(p) = AcgMARK(count(t))
                ' N-1 is the offset of the series' last row, which the pair search adds to the
                ' start index.
                AmonoCounter(p) = N - 1
            End If
            peakAcgDECON1x(count(t)) = 0
            ' Advancing p keeps each series in consecutive rows, which the qq+i indexing in the
            ' pair search relies on.
            p = p + 1
        Next
    End Sub
End Class
