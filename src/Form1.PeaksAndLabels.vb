' Handles the toolbar actions that reset, reload and group the peak list, and the ones that switch
' overlay layers on the chart. Both reset handlers clear the result arrays and blank the peaks
' inside the x range XXmin..XXmax. One of them also refills that range from ALLApeakx/ALLApeaky at
' or above Threshold. Both then snapshot the list into CApeakx and FixApeakx. In "MS" mode the
' grouping handler reads tolerances from the toolbar, calls meseki for each peak and writes a
' position/size text file. For each charge t3 it then rebuilds Apeakx from CApeakx, chains peaks
' spaced about 1/t3 apart, and passes chains of three or more to pilecharge and Aselection before
' trimming the results and redrawing.
Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Clears all result arrays and removes the peaks inside the displayed x range without
    ''' reloading any, then records the pruned list as the baseline for later grouping.
    ''' </summary>
    Private Sub ToolStripButton1_Click_1(sender As System.Object, e As System.EventArgs) Handles ToolStripButton1.Click
        ' ReDim without Preserve allocates fresh zeroed arrays with upper bound 2000000,
        ' discarding earlier grouping results; p, reset below, is the count later used to trim
        ' them.
        ReDim Aredx(2000000), Aredy(2000000), AMARK(2000000)
        ReDim daAredx(2000000), daAredy(2000000), daAMARK(2000000)
        ReDim Agroup(2000000), ABBposition(2000000), drawAredx(2000000)

        ReDim SpositionX(total), SpositionY(total), Ssize(total)
        ReDim CAMARK(2000000), AgMARK(2000000), CAgMARK(2000000), AcgMARK(2000000), CCAgMARK(2000000), CCAcgMARK(2000000)
        ReDim Aggrouppile(2000000), CAggrouppile(2000000), Agrouppile(2000000)
        ReDim AgDECON1x(2000000), AgDECON1y(2000000), AcgDECON1x(2000000), AcgDECON1y(2000000)
        ReDim CAgDECON1x(2000000), CAgDECON1y(2000000), CCAgDECON1y(2000000), CAcgDECON1x(2000000), CAcgDECON1y(2000000)
        ReDim sameposition(2000000)

        p = 0

        ' A peak is removed by setting both coordinates to 0, and the grouping loop skips slots
        ' whose x is 0. The bounds are inclusive, so a peak exactly at XXmin is removed too.
        For k = 0 To UBound(Apeakx)
            If Apeakx(k) >= XXmin And Apeakx(k) <= XXmax Then
                Apeakx(k) = 0
                Apeaky(k) = 0
            End If
        Next

        ' The grouping handler restores Apeakx from CApeakx/CApeaky at the start of every charge
        ' pass, so these copies must be taken after the pruning. FixApeakx/FixApeaky keep a second
        ' copy, and Array.Copy needs every target to be at least as long as Apeakx.
        Array.Copy(Apeakx, CApeakx, Apeakx.Length)
        Array.Copy(Apeaky, CApeaky, Apeaky.Length)
        Array.Copy(Apeakx, FixApeakx, Apeakx.Length)
        Array.Copy(Apeaky, FixApeaky, Apeaky.Length)

        ' The overlay toggles are unchecked and locked because the arrays they draw were just
        ' emptied; the grouping handler re-enables them at its end.
        ToolStripButton15.Checked = False
        ToolStripButton16.Checked = False
        ToolStripButton17.Checked = False
        ToolStripButton4.Checked = False

        ToolStripButton15.Enabled = False
        ToolStripButton16.Enabled = False
        ToolStripButton17.Enabled = False
        ToolStripButton4.Enabled = False
        ToolStripButton1.Enabled = False
        ToolStripButton13.Enabled = True
        ToolStripButton11.Enabled = True
        drawgraphic(Nspotstart0, Nspotend0, XXmin, XXmax, YYmin, YYmax)
    End Sub

    ''' <summary>
    ''' Does the same reset as button 1, but after blanking the visible range it refills that range
    ''' from the full peak list, keeping only peaks at or above Threshold.
    ''' </summary>
    Private Sub ToolStripButton13_Click_1(sender As System.Object, e As System.EventArgs) Handles ToolStripButton13.Click
        ReDim Aredx(2000000), Aredy(2000000), AMARK(2000000)
        ReDim daAredx(2000000), daAredy(2000000), daAMARK(2000000)
        ReDim Agroup(2000000), ABBposition(2000000), drawAredx(2000000)

        ReDim SpositionX(total), SpositionY(total), Ssize(total)
        ReDim CAMARK(2000000), AgMARK(2000000), CAgMARK(2000000), AcgMARK(2000000), CCAgMARK(2000000), CCAcgMARK(2000000)
        ReDim Aggrouppile(2000000), CAggrouppile(2000000), Agrouppile(2000000)
        ReDim AgDECON1x(2000000), AgDECON1y(2000000), AcgDECON1x(2000000), AcgDECON1y(2000000)
        ReDim CAgDECON1x(2000000), CAgDECON1y(2000000), CCAgDECON1y(2000000), CAcgDECON1x(2000000), CAcgDECON1y(2000000)
        ReDim sameposition(2000000)

        p = 0

        For k = 0 To UBound(Apeakx)
            If Apeakx(k) >= XXmin And Apeakx(k) <= XXmax Then
                Apeakx(k) = 0
                Apeaky(k) = 0
            End If
        Next

        ' ALLApeakx and Apeakx are indexed with the same k, so the full list and the working list
        ' are treated as parallel. In-range peaks below Threshold stay 0, so with Threshold 100 a
        ' peak at y 99.5 is not restored.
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

        ' The snapshots are taken after the refill, so the next grouping run starts from the
        ' threshold-filtered list.
        Array.Copy(Apeakx, CApeakx, Apeakx.Length)
        Array.Copy(Apeaky, CApeaky, Apeaky.Length)
        Array.Copy(Apeakx, FixApeakx, Apeakx.Length)
        Array.Copy(Apeaky, FixApeaky, Apeaky.Length)

        drawgraphic(Nspotstart0, Nspotend0, XXmin, XXmax, YYmin, YYmax)
    End Sub

    Private Sub ToolStripButton14_Click(sender As System.Object, e As System.EventArgs) Handles ToolStripButton14.Click

        Me.Cursor = Cursors.WaitCursor

        ' In "ASC" or "HP" mode the button only toggles itself, clearing button 2 when it turns
        ' on; no grouping runs, but the overlay buttons below are still enabled.
        If ToolStripComboBox1.Text = "ASC" Or ToolStripComboBox1.Text = "HP" Then
            If ToolStripButton14.Checked Then
                ToolStripButton14.Checked = False
            Else
                ToolStripButton14.Checked = True
                ToolStripButton2.Checked = False
            End If
        ElseIf ToolStripComboBox1.Text = "MS" Then
            ReDim Aredx(2000000), Aredy(2000000), AMARK(2000000)
            ReDim daAredx(2000000), daAredy(2000000), daAMARK(2000000)
            ReDim Agroup(2000000), ABBposition(2000000)

            ReDim drawAredx(2000000)
            ReDim CAMARK(2000000), AgMARK(2000000), CAgMARK(2000000), AcgMARK(2000000), CCAgMARK(2000000), CCAcgMARK(2000000)
            ReDim Aggrouppile(2000000), CAggrouppile(2000000), Agrouppile(2000000)
            ReDim AgDECON1x(2000000), AgDECON1y(2000000), AcgDECON1x(2000000), AcgDECON1y(2000000)
            ReDim CAgDECON1x(2000000), CAgDECON1y(2000000), CCAgDECON1y(2000000), CAcgDECON1x(2000000), CAcgDECON1y(2000000)
            ReDim sameposition(2000000)

            ERRviolet = ToolStripTextBox6.Text
            ERRred = ToolStripTextBox10.Text
            ERRblue = ToolStripTextBox7.Text
            ' Threshold is a percentage of AYYmax: text "5" with AYYmax 2000 gives 5/100*2000 =
            ' 100, and Val yields 0 for non-numeric text.
            Threshold = Val(ToolStripTextBox2.Text) / 100 * AYYmax

            ' meseki runs once per nonzero peak index before grouping; the file below then lists
            ' every index of Ax whose Ssize is nonzero.
            For k = 0 To UBound(Apeakx)
                If Apeakx(k) <> 0 Then
                    Call meseki(k)
                End If
            Next

            Dim outputFile As System.IO.StreamWriter
            ' The name joins folderpath, myFile and the raw threshold text with no separator added
            ' between them, and CreateText overwrites any existing file of that name.
            outputFile = System.IO.File.CreateText(folderpath & myFile & "Threshold=" & ToolStripTextBox2.Text & ".txt")

            For i = 0 To UBound(Ax)
                If Ssize(i) <> 0 Then
                    outputFile.WriteLine(SpositionX(i) & "," & Ssize(i))
                End If
            Next

            outputFile.Close()
            p = 0

            Dim BBB As Integer = 0
            Dim kk As Integer = 0
            Dim AAA As String = ""
            Dim pos As Integer = 0
            Dim sele As Integer = 0

            ' t3 counts down from value2 to value1, so if value2 is smaller than value1 the loop
            ' runs zero times and p stays 0.
            value1 = ToolStripTextBox8.Text
            value2 = ToolStripTextBox9.Text

            For t3 As Integer = value2 To value1 Step -1
                Dim j As Integer = 0
                Dim k As Integer = 0

                ' window is a relative tolerance per million: text "10" gives 1e-5, so a peak at
                ' 500 contributes 0.005 of slack.
                window = ToolStripTextBox11.Text * 0.000001

                ' Every charge pass restores the working list from the snapshot, so any change
                ' made to Apeakx during one pass does not carry into the next charge.
                Array.Copy(CApeakx, Apeakx, CApeakx.Length)
                Array.Copy(CApeaky, Apeaky, CApeaky.Length)

                ' For each starting peak, count collects the chain's indices and charge holds the
                ' chain length. Both are cleared first so a chain never inherits indices from an
                ' earlier one; the last two indices are never used as starts.
                For i = 0 To UBound(Apeakx) - 2

                    Array.Clear(count, 0, count.Length)
                    Array.Clear(bigCHARGE, 0, bigCHARGE.Length)


                    Dim high As Integer = 0
                    Dim charge As Integer = 1

                    pos = i

                    If Apeakx(i) <> 0 Then
                        For i2 = i + 1 To UBound(Apeakx)
                            If Apeakx(i2) <> 0 Then
                                Dim side As Single
                                Dim side2 As Single

                                side = Apeakx(pos) * window
                                side2 = Apeakx(i2) * window

                                ' A later peak joins when its gap to the last member pos lies
                                ' within 1/t3 plus or minus both peaks' slack. With t3 = 2 and
                                ' window 1e-5, peaks at 500.0 and 500.5 give sides of about 0.005
                                ' each, so gaps from about 0.49 to 0.51 match. Smaller gaps are
                                ' skipped and the scan goes on.
                                If (Math.Abs(Apeakx(pos) - Apeakx(i2)) <= 1 / t3 + side + side2 And Math.Abs(Apeakx(pos) - Apeakx(i2)) >= 1 / t3 - side - side2) Then
                                    ' The chain stops growing at four members, and later matches
                                    ' are ignored. The first match writes both the start and the
                                    ' new peak into count, later matches write only the new peak,
                                    ' and pos advances so the next gap is measured from the newest
                                    ' member.
                                    If charge < 4 Then
                                        If charge = 1 Then
                                            charge = charge + 1
                                            count(high) = pos
                                            high = high + 1
                                            count(high) = i2
                                            high = high + 1
                                            pos = i2
                                        Else
                                            charge = charge + 1
                                            count(high) = i2
                                            high = high + 1
                                            pos = i2
                                        End If
                                    End If

                                ElseIf Math.Abs(Apeakx(pos) - Apeakx(i2)) >= 1 / t3 + side + side2 Then
                                    ' A gap at or beyond the upper bound ends the scan for this
                                    ' start. Only chains of three or more go to pilecharge, and
                                    ' Aselection runs only if leftCHARGE is 2 or more after
                                    ' pilecharge returns.
                                    If charge >= 3 Then
                                        Call pilecharge(charge, t3)
                                        If leftCHARGE >= 2 Then
                                            Call Aselection(charge, t3, AAA, sele)
                                        End If
                                    End If
                                    GoTo NextPeak
                                End If
                            End If
                        Next i2

                        ' Reached when the scan runs off the end of the list without a large gap,
                        ' so a chain ending at the last peak is still evaluated.
                        If charge >= 3 Then
                            Call pilecharge(charge, t3)
                            If leftCHARGE >= 2 Then
                                Call Aselection(charge, t3, AAA, sele)
                            End If
                        End If

                    End If
NextPeak:
                    ' sele advances for every start index, empty or not, and is not reset between
                    ' charge passes. sele Mod 5 picks a letter followed by t3, so sele 7 with t3 3
                    ' gives "B3"; this label is the one passed at the next Aselection call.
                    sele = sele + 1
                    Dim tekitou As Integer = sele Mod 5
                    If tekitou = 0 Then
                        AAA = "S" & t3
                    ElseIf tekitou = 1 Then
                        AAA = "I" & t3
                    ElseIf tekitou = 2 Then
                        AAA = "B" & t3
                    ElseIf tekitou = 3 Then
                        AAA = "U" & t3
                    ElseIf tekitou >= 4 Then
                        AAA = "N" & t3
                    End If

                Next i
            Next t3

            ' ReDim Preserve trims each result array to its first p entries; if p is 0 the upper
            ' bound is -1 and the arrays become empty.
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

            ' The view is reset to span all of Ax before redrawing.
            Nspotstart0 = 0
            Nspotend0 = Ax.GetUpperBound(0)
            drawgraphic(Nspotstart0, Nspotend0, XXmin, XXmax, YYmin, YYmax)
        End If

        ' Reached in every mode, so the overlay toggles become usable even when no grouping ran.
        ToolStripButton15.Enabled = True
        ToolStripButton16.Enabled = True
        ToolStripButton17.Enabled = True
        ToolStripButton4.Enabled = True
        ToolStripButton11.Enabled = True
        Me.Cursor = Cursors.Default
    End Sub


    ''' <summary>
    ''' In "MS" mode this flips the overlay and redraws; in other modes the click does nothing.
    ''' </summary>
    Private Sub ToolStripButton15_Click(sender As System.Object, e As System.EventArgs) Handles ToolStripButton15.Click
        If ToolStripComboBox1.Text = "MS" Then
            If (ToolStripButton15.Checked) Then
                ToolStripButton15.Checked = False
                drawgraphic(Nspotstart0, Nspotend0, XXmin, XXmax, YYmin, YYmax)
            Else
                ToolStripButton15.Checked = True
                drawgraphic(Nspotstart0, Nspotend0, XXmin, XXmax, YYmin, YYmax)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Checking this overlay unchecks button 4, and button 4's handler does the reverse, so
    ''' checking either clears the other.
    ''' </summary>
    Private Sub ToolStripButton16_Click(sender As System.Object, e As System.EventArgs) Handles ToolStripButton16.Click
        If ToolStripComboBox1.Text = "MS" Then
            If (ToolStripButton16.Checked) Then
                ToolStripButton16.Checked = False
                drawgraphic(Nspotstart0, Nspotend0, XXmin, XXmax, YYmin, YYmax)
            Else
                ToolStripButton16.Checked = True
                ToolStripButton4.Checked = False
                drawgraphic(Nspotstart0, Nspotend0, XXmin, XXmax, YYmin, YYmax)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Works like button 15's toggle, independent of the other overlays.
    ''' </summary>
    Private Sub ToolStripButton17_Click(sender As System.Object, e As System.EventArgs) Handles ToolStripButton17.Click
        If ToolStripComboBox1.Text = "MS" Then
            If (ToolStripButton17.Checked) Then
                ToolStripButton17.Checked = False
                drawgraphic(Nspotstart0, Nspotend0, XXmin, XXmax, YYmin, YYmax)
            Else
                ToolStripButton17.Checked = True
                drawgraphic(Nspotstart0, Nspotend0, XXmin, XXmax, YYmin, YYmax)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Mirrors button 16's handler, with the roles of the two buttons swapped.
    ''' </summary>
    Private Sub ToolStripButton4_Click(sender As System.Object, e As System.EventArgs) Handles ToolStripButton4.Click
        If ToolStripComboBox1.Text = "MS" Then
            If (ToolStripButton4.Checked) Then
                ToolStripButton4.Checked = False
                drawgraphic(Nspotstart0, Nspotend0, XXmin, XXmax, YYmin, YYmax)
            Else
                ToolStripButton4.Checked = True
                ToolStripButton16.Checked = False
                drawgraphic(Nspotstart0, Nspotend0, XXmin, XXmax, YYmin, YYmax)
            End If
        End If
    End Sub

End Class
