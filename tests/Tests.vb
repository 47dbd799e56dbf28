Imports System.Globalization

''' <summary>One test a job, then the rules and warnings the jobs rest on. Each runs on its own data.</summary>
Module Tests

    ''' <summary>
    ''' Writes numbers with a point and at most four decimals, whatever the machine's culture, so
    ''' F(1.23456) gives "1.2346" and F(0.5) gives "0.5"; checks compare fields with CSng(F(...))
    ''' because the program only sees these rounded texts.
    ''' </summary>
    Private Function F(value As Double) As String
        Return value.ToString("0.####", CultureInfo.InvariantCulture)
    End Function

    ' Channel 1 has peaks at 2 and 5 min, channel 2 one at 3.33 min; 1200 samples 0.5 s apart.
    Private Function Channel1(t As Double) As Double
        ' t is in seconds, so sample i lies at i * 0.5; at t = 120 the second term is about
        ' exp(-324), and Channel1(120) is 100 to the four decimals F keeps.
        Return 100 * Math.Exp(-((t - 120) / 8) ^ 2) + 60 * Math.Exp(-((t - 300) / 10) ^ 2)
    End Function

    Private Function Channel2(t As Double) As Double
        ' The apex at t = 200 s falls on sample 400, which is why the checks on channel 2 read
        ' index 400 of YR and YH.
        Return 50 * Math.Exp(-((t - 200) / 8) ^ 2)
    End Function

    ''' <summary>
    ''' A one-channel file lacks the CH2 line and the third column; the name chrom1.txt or
    ''' chrom2.txt is reused, so a later call overwrites the earlier file in the test folder.
    ''' </summary>
    Private Function AscFile(channels As Integer) As String
        Dim lines As New List(Of String) From {"[ASC]", "SAMPLEPITCH: 0.5 SEC", "CH1 detector A"}
        If channels = 2 Then lines.Add("CH2 detector B")
        lines.Add("time,signal")
        ' 1200 rows from 0 to 599.5 s, i.e. 10 minutes, which AscOpen expects as Xmax.
        For i = 0 To 1199
            lines.Add(F(i * 0.5) & "," & F(Channel1(i * 0.5)) & If(channels = 2, "," & F(Channel2(i * 0.5)), ""))
        Next
        lines.Add("END")
        Return Write("chrom" & channels & ".txt", lines)
    End Function

    ' Chart pixels of a time (min) and a value, as the chromatogram view lays them out.
    Private Function X(minutes As Double) As Double
        ' Mirrors the chart: a 30 px margin, the span Xmax over the window width less 60, and XX
        ' at the left edge; with XX = 0, Xmax = 10 and a width of 1000, X(2) = 30 + 2 * 940 / 10 =
        ' 218.
        Return 30 + (minutes - Field("XX")) * (window.Size.Width - 60) / Field("Xmax")
    End Function

    Private Function Y(value As Double) As Double
        ' The zero line sits at 80 % of the box height and MYpp maps to 500 px; with a height of
        ' 600 and MYpp = 100, Y(50) = 480 - 250 = 230, and negative values land below the zero
        ' line.
        Return window.PictureBox1.Height * 0.8 - value / Field("MYpp") * 500
    End Function

    ''' <summary>Gaussian peaks {m/z, height} as wide as the FWHM boxes say, every 0.005 m/z.</summary>
    Private Function SpectrumFile(name As String, peaks As IEnumerable(Of Double())) As String
        Dim lines As New List(Of String) From {"##TITLE=" & name, "##DATA="}
        ' One m/z below the lowest whole peak, e.g. 599 for a lowest peak at 600.3.
        Dim low As Double = Math.Floor(peaks.Min(Function(pk) pk(0))) - 1
        ' Steps of 0.005 up to one past the highest peak; for peaks from 600 to 800.667 that is
        ' CInt(202.667 / 0.005) = 40533, so 40534 rows.
        For i = 0 To CInt((peaks.Max(Function(pk) pk(0)) + 1 - low) / 0.005)
            Dim mz As Double = low + i * 0.005
            ' Each peak is a Gaussian whose FWHM grows by 0.0001 per m/z above 500 from 0.05; a
            ' peak at 600 has FWHM 0.06, so at 600.03 it is at half height, and neighbouring tails
            ' add up.
            lines.Add(F(mz) & "," & F(peaks.Sum(Function(pk) pk(1) * Math.Exp(-0.5 * ((mz - pk(0)) * 2.3548 / (0.05 + (pk(0) - 500) * 0.0001)) ^ 2))))
        Next
        Return Write(name, lines)
    End Function

    ''' <summary>n isotope peaks of charge z from m/z mz, 1/z apart, heights following CHNOS.</summary>
    Private Function Series(mz As Double, z As Integer, n As Integer, height As Double) As List(Of Double())
        ' CHNOS receives mz times z and the index k; Series(600, 2, 3, 1000) gives 600, 600.5 and
        ' 601 with heights 1000 * CHNOS(1200, k).
        Return Enumerable.Range(0, n).Select(Function(k) New Double() {mz + k / z, height * CHNOS(mz * z, k)}).ToList()
    End Function

    Private Function MX(mz As Double) As Double
        ' The spectrum axis starts 40 px in and spans the box width less 100, as in Form2; with
        ' XXmin 590, XXmax 900 and a width of 1000, MX(595) is about 54.5.
        Return 40 + (mz - XXmin) / (XXmax - XXmin) * (window.PictureBox1.Width - 100)
    End Function

    Private Function Peaks() As List(Of Double)
        ' Zero entries are treated as empty slots, so the count is only of peaks still held.
        Return CType(Field("Apeakx"), Double()).Where(Function(v) v <> 0).ToList()
    End Function

    ''' <summary>Opens a spectrum and brings back its peaks over the threshold, ready to calculate.</summary>
    Private Sub Spectrum(name As String, peaks As IEnumerable(Of Double()))
        ' The mode is chosen first so that the open dialog reads the file as a spectrum.
        Mode("MS")
        Open(SpectrumFile(name, peaks))
        Press(window.ToolStripButton13)
    End Sub

    ''' <summary>
    ''' Counts every pixel that matches, so tests compare counts before and after a toggle rather
    ''' than testing a fixed number.
    ''' </summary>
    Private Function CountPixels(match As Func(Of Color, Boolean)) As Integer
        Dim image As Bitmap = window.PictureBox1.Image
        Dim n As Integer = 0
        For i = 0 To image.Width - 1
            For j = 0 To image.Height - 1
                If match(image.GetPixel(i, j)) Then n += 1
            Next
        Next
        Return n
    End Function

    ''' <summary>
    ''' Each mode enables its own toolbar items, and the Calculate caption must match with both
    ''' trailing spaces.
    ''' </summary>
    Public Sub ModeSwitch()
        Mode("MS")
        Check(window.ToolStripTextBox3.Enabled And Not window.ToolStripComboBox2.Enabled And Not window.ToolStripButton2.Enabled, "MS toolbar")
        Check(window.ToolStripButton14.Text = "Calculate  ", "MS caption")
        Mode("ASC")
        ' In ASC the channel box and ToolStripButton2 come on while the threshold box and
        ' ToolStripButton13 go off.
        Check(Not window.ToolStripTextBox3.Enabled And window.ToolStripComboBox2.Enabled And window.ToolStripButton2.Enabled And Not window.ToolStripButton13.Enabled, "ASC toolbar")
    End Sub

    ''' <summary>
    ''' With 1200 rows at 0.5 s the run is 600 s, so Xmax is 10 minutes, and the scale is the
    ''' largest value read, 100.
    ''' </summary>
    Public Sub AscOpen()
        Mode("ASC")
        Open(AscFile(2))
        Check(Field("time") = 0.5 And window.ToolStripTextBox1.Text = "0.5", "pitch from the header")
        Check(Field("Hrow") = 1200 And Field("Xmax") = 10, "1200 rows over 10 min")
        Check(Field("Ypp") = CSng(F(Channel1(120))), "scaled to channel 1")
    End Sub

    Public Sub HpOpen()
        ' An HP file has no header, so the pitch must be typed into ToolStripTextBox1 before
        ' opening.
        Mode("HP")
        window.ToolStripTextBox1.Text = "0.5"
        Open(Write("hp.csv", Enumerable.Range(0, 1000).Select(Function(i) F(Channel1(i * 0.5)) & "," & F(Channel2(i * 0.5)))))
        Check(Field("Hrow") = 1000 And Field("time") = 0.5, "rows at the typed pitch")
        ' HP starts on channel 2, and so does the trace the area and zoom views redraw.
        Check(Field("Ypp") = CSng(F(Channel2(200))) And Field("YR")(400) = CSng(F(Channel2(200))), "channel 2")
    End Sub

    ''' <summary>
    ''' Column 2 holds only a negative dip of depth 100 and column 1 only zeros.
    ''' </summary>
    Public Sub DipAndFlatSignals()
        Mode("HP")
        window.ToolStripTextBox1.Text = "0.5"
        Open(Write("dip.csv", Enumerable.Range(0, 1000).Select(Function(i) "0," & F(-Channel1(i * 0.5)))))
        Check(Field("Ypp") = CSng(F(Channel1(120))), "the dip sets the scale: " & Field("Ypp"))
        Press(window.ToolStripButton2)
        ' Zooms on the dip between 1 and 3 min, dragging between values -10 and -90 below the zero
        ' line.
        Drag(MouseButtons.Left, X(1), Y(-10), X(3), Y(-90))
        Check(Field("Ypp") = CSng(F(Channel1(120))), "zoomed on the dip: " & Field("Ypp"))
        ' A second press leaves zoom mode before the channel is switched.
        Press(window.ToolStripButton2)
        Pick(window.ToolStripComboBox2, "CH1")
        ' A channel of all zeros gets a scale of 1, not 0.
        Check(Field("Ypp") = 1, "flat channel 1 on a unit scale")
        Pick(window.ToolStripComboBox2, "CH2")
        Open(Write("flat.csv", Enumerable.Range(0, 1000).Select(Function(i) "0,0")))
        Check(Field("Ypp") = 1, "flat channel 2 on a unit scale")
    End Sub

    ''' <summary>
    ''' An empty pitch must stop the open with a message box and leave the window title unchanged.
    ''' </summary>
    Public Sub HpWithoutPitch()
        Mode("HP")
        window.ToolStripTextBox1.Text = ""
        Dim title As String = window.Text
        ' Started before the press because the message box holds the press until it is answered.
        Dim warning As Process = Answer("^OK$")
        Press(window.ToolStripButton9)
        Done(warning)
        Check(window.Text = title, "nothing opened")
    End Sub

    ''' <summary>
    ''' Leaves channel 1 picked at the end, since every test shares the one window.
    ''' </summary>
    Public Sub ChannelSwitch()
        Mode("ASC")
        Open(AscFile(2))
        Pick(window.ToolStripComboBox2, "CH2")
        Check(Field("Ypp") = CSng(F(Channel2(200))) And Field("YH")(400) = CSng(F(Channel2(200))), "channel 2 drawn")
        Pick(window.ToolStripComboBox2, "CH1")
        Open(AscFile(1))
        ' Picking CH2 on a one-channel file raises a message box, which would block Pick without a
        ' waiting answer.
        Dim warning As Process = Answer("^OK$")
        Pick(window.ToolStripComboBox2, "CH2")
        Done(warning)
        Check(Field("Ypp") = CSng(F(Channel1(120))), "one channel: channel 1 stays")
        Pick(window.ToolStripComboBox2, "CH1")
    End Sub

    Public Sub ReadValue()
        Mode("ASC")
        Open(AscFile(2))
        Mouse("Down", MouseButtons.Right, X(2), Y(50))
        ' Label1 reads "x:" then the time, a line feed, "y:" and the value; Substring(2) drops the
        ' "x:" and Split leaves the two numbers.
        Dim shown As String() = Split(window.Label1.Text.Substring(2), vbLf & "y:")
        ' The tolerances are 0.02 min and 0.3 in value.
        Check(window.Label1.Visible And Math.Abs(shown(0) - 2) < 0.02 And Math.Abs(shown(1) - 50) < 0.3, window.Label1.Text)
        Mouse("Up", MouseButtons.Right, X(2), Y(50))
    End Sub

    ''' <summary>
    ''' ToolStripButton2 toggles zoom mode, and a right-button release steps back one zoom.
    ''' </summary>
    Public Sub ZoomAndStepBack()
        Mode("ASC")
        Open(AscFile(2))
        Press(window.ToolStripButton2)
        Drag(MouseButtons.Left, X(1), Y(90), X(3), Y(10))
        ' The whole first peak lies in 1 to 3 min, so the scale stays at its height, 100.
        Check(Math.Abs(Field("XX") - 1) < 0.02 And Field("Ypp") = CSng(F(Channel1(120))), "zoomed on the first peak " & Field("XX") & " " & Field("Ypp"))
        Mouse("Up", MouseButtons.Right, 0, 0)
        Check(Field("XX") = 0 And Field("Xmax") = 10, "back to the whole run")
        ' Two zooms after a step back: stepping back again returns to the first of them.
        Drag(MouseButtons.Left, X(4), Y(90), X(6), Y(10))
        ' A second zoom nested in the first, from 4.5 to 5.5 min.
        Drag(MouseButtons.Left, X(4.5), Y(90), X(5.5), Y(10))
        Mouse("Up", MouseButtons.Right, 0, 0)
        ' The second peak's height, Channel1(300), is 60, which the first zoom's MYpp must show
        ' again.
        Check(Math.Abs(Field("XX") - 4) < 0.02 And Field("MYpp") = CSng(F(Channel1(300))), "back to the zoom on the second peak")
        ' A drag from right to left zooms on the same range.
        Mouse("Up", MouseButtons.Right, 0, 0)
        Drag(MouseButtons.Left, X(3), Y(10), X(1), Y(90))
        ' Xmax is the shown span in minutes, about 2 for 1 to 3 min.
        Check(Math.Abs(Field("XX") - 1) < 0.02 And Field("Xmax") >= 2 And Field("Ypp") = CSng(F(Channel1(120))), "right to left " & Field("XX") & " " & Field("Xmax"))
        ' Leaves zoom mode so later drags draw rather than zoom.
        Press(window.ToolStripButton2)
    End Sub

    ' Area of a peak over a flat baseline as the program sums it: heights above it times the pitch.
    Private Function ExpectedArea(fromSample As Integer, toSample As Integer, base As Double) As Double
        ' Sample i lies at i * 0.5 s, so minute m is sample 120 * m; only heights above base
        ' count, each rounded through F and CSng as the file carries them.
        Return Enumerable.Range(fromSample, toSample - fromSample + 1).Sum(Function(i) Math.Max(0, CSng(F(Channel1(i * 0.5))) - base)) * 0.5
    End Function

    Public Sub BaselineAreas()
        Mode("ASC")
        Open(AscFile(2))
        Press(window.ToolStripButton8)
        ' A baseline at value 1 across 0.5 to 9.5 min gives one area per peak, split at sample 420
        ' (3.5 min) between them.
        Drag(MouseButtons.Left, X(0.5), Y(1), X(9.5), Y(1))
        Dim area As String() = Field("Area")
        Check(Field("Nbaseline") = 1 And Field("Narea") = 2, "one baseline, two areas")
        Check(Math.Abs(area(0) / ExpectedArea(0, 420, 1) - 1) < 0.02 And Math.Abs(area(1) / ExpectedArea(421, 1199, 1) - 1) < 0.02, area(0) & " " & area(1))
        ' A right click removes the baseline along with its areas.
        Mouse("Down", MouseButtons.Right, 0, 0)
        Mouse("Up", MouseButtons.Right, 0, 0)
        Check(Field("Nbaseline") = 0 And Field("Nbl") = 0 And Field("Narea") = 0, "right click removed it")
        ' A baseline that starts under the first peak: the rest of that peak is its area.
        Mouse("Down", MouseButtons.Left, X(1.9), Y(1))
        Dim shown As Image = window.PictureBox1.Image
        Mouse("Move", MouseButtons.Left, X(2.5), Y(1))
        ' Each move must replace the image and release the old one, which IsDisposed sees as Width
        ' throwing ArgumentException.
        Check(Not window.PictureBox1.Image Is shown AndAlso IsDisposed(shown), "the image a move replaces is released")
        Mouse("Up", MouseButtons.Left, X(2.5), Y(1))
        ' BL(0) is read as minutes; times 120 and rounded up, it is the first sample inside the
        ' baseline.
        Dim first As Integer = Math.Ceiling(Field("BL")(0) * 120)
        ' The peak falls below 1 after sample 274 (137 s, about 1.1), while sample 275 is about
        ' 0.84, so the area ends there.
        Check(Field("Narea") = 1 AndAlso Math.Abs(Field("Area")(0) / ExpectedArea(first, 274, 1) - 1) < 0.02, "started above the baseline: " & Field("Narea"))
        Press(window.ToolStripButton8)
    End Sub

    Public Sub DropLines()
        Mode("ASC")
        Open(AscFile(2))
        Press(window.ToolStripButton8)
        Drag(MouseButtons.Left, X(0.5), Y(1), X(9.5), Y(1))
        ' Two vertical drags at 1.5 and 2 min add drop lines across the first peak.
        Drag(MouseButtons.Left, X(1.5), Y(110), X(1.5), Y(0))
        Drag(MouseButtons.Left, X(2), Y(110), X(2), Y(0))
        ' The third area is the left half of the first peak, samples 180 to 240 above the baseline
        ' at 1.
        Check(Field("Narea") = 3 And Math.Abs(Field("Area")(2) / ExpectedArea(180, 240, 1) - 1) < 0.05, "left half of the first peak " & Field("Narea") & " " & Field("Area")(2) & " " & ExpectedArea(180, 240, 1))
        Dim warning As Process = Answer("^OK$")
        ' A drop line at 1.8 min is refused with a message box.
        Drag(MouseButtons.Left, X(1.8), Y(110), X(1.8), Y(0))
        Done(warning)
        warning = Answer("^OK$")
        ' A drop line at 2.05 min drawn from 50 down is refused too.
        Drag(MouseButtons.Left, X(2.05), Y(50), X(2.05), Y(0))
        Done(warning)
        ' Npl and Narea keep the values the two accepted lines gave.
        Check(Field("Npl") = 12 And Field("Narea") = 3, "neither refused line was added")
        ' Without a baseline the signal itself is summed, times the pitch.
        Open(AscFile(2))
        ' Reopening starts over with no baseline, as the Narea of 1 shows.
        Press(window.ToolStripButton8)
        Drag(MouseButtons.Left, X(1.5), Y(110), X(1.5), Y(0))
        Drag(MouseButtons.Left, X(2), Y(110), X(2), Y(0))
        Dim PL As Single() = Field("PL")
        ' PL(0) and PL(4) are read as the two lines' minutes: rounded inward to samples, they
        ' bound the summed signal with base 0.
        Check(Field("Narea") = 1 AndAlso Math.Abs(Field("Area")(0) / ExpectedArea(Math.Ceiling(PL(0) * 120), Math.Floor(PL(4) * 120), 0) - 1) < 0.01, "no baseline: " & Field("Area")(0))
        ' Over two baselines each label holds only its own area.
        Open(AscFile(2))
        Press(window.ToolStripButton8)
        Drag(MouseButtons.Left, X(0.5), Y(1), X(9.5), Y(1))
        ' A second baseline at value 2 doubles the areas to six.
        Drag(MouseButtons.Left, X(0.5), Y(2), X(9.5), Y(2))
        Drag(MouseButtons.Left, X(1.5), Y(110), X(1.5), Y(0))
        Drag(MouseButtons.Left, X(2), Y(110), X(2), Y(0))
        ' The last area is the same slice summed above 2, not above both baselines.
        Check(Field("Narea") = 6 AndAlso Math.Abs(Field("Area")(5) / ExpectedArea(180, 240, 2) - 1) < 0.05, "second baseline: " & Field("Area")(5) & " " & ExpectedArea(180, 240, 2))
        Press(window.ToolStripButton8)
    End Sub

    Public Sub ChromatogramReset()
        Mode("ASC")
        Open(AscFile(2))
        Press(window.ToolStripButton8)
        Drag(MouseButtons.Left, X(0.5), Y(1), X(9.5), Y(1))
        Press(window.ToolStripButton2)
        Drag(MouseButtons.Left, X(1), Y(90), X(3), Y(10))
        Press(window.ToolStripButton2)
        ' ToolStripButton18 returns to the whole run and clears baselines and areas, leaving
        ' Area(0) as the text "0".
        Press(window.ToolStripButton18)
        Check(Field("XX") = 0 And Field("Xmax") = 10 And Field("Nbl") = 0 And Field("Narea") = 0 And Field("Area")(0) = "0", "whole run, no baselines or areas")
    End Sub

    Public Sub SpectrumOpenAndZoom()
        Mode("MS")
        ' Two series: 600 at charge 2 and 800 at charge 3, three peaks each.
        Dim synthetic = Series(600, 2, 3, 1000).Concat(Series(800, 3, 3, 1000)).ToList()
        Open(SpectrumFile("zoom.txt", synthetic))
        Dim apexes = CType(Field("ALLApeakx"), Double()).Where(Function(v) v <> 0).ToList()
        For Each pk In synthetic
            ' Each apex must lie within 0.003 m/z, under one 0.005 step of the file.
            Check(apexes.Exists(Function(v) Math.Abs(v - pk(0)) < 0.003), "apex at " & pk(0))
        Next
        Check(XXmin = 590 And XXmax = 900, "whole range")
        Drag(MouseButtons.Left, MX(595), 300, MX(610), 300)
        Check(Math.Abs(XXmin - 595) < 1 And Math.Abs(XXmax - 610) < 1, "zoomed in to " & XXmin & "-" & XXmax)
        ' A right-button release undoes the zoom.
        Mouse("Up", MouseButtons.Right, 0, 0)
        Check(XXmin = 590 And XXmax = 900, "zoomed back out")
        ' An empty threshold box counts as 0 %.
        window.ToolStripTextBox2.Text = ""
        Drag(MouseButtons.Left, MX(595), 300, MX(610), 300)
        Mouse("Up", MouseButtons.Right, 0, 0)
        ' Zooming must still work and Threshold must be 0 when the box is empty.
        Check(XXmin = 590 And XXmax = 900 And Field("Threshold") = 0, "zoomed in and out without a threshold")
        ' Restored because later tests expect a 1 % threshold, as in the list file names.
        window.ToolStripTextBox2.Text = "1"
        ' The last long tick of the m/z axis sits where the data end, whatever the width.
        Dim widen As Integer = 75 - (window.PictureBox1.Width - 100) Mod 50
        ' widen is between 26 and 75 so the plot width less 100 ends 25 past a multiple of 50;
        ' from 900, widen is 75 and ticks are 19.5 px apart.
        window.Width += widen
        Application.DoEvents()
        Dim image As Bitmap = window.PictureBox1.Image
        Check(image.Width = window.PictureBox1.Width, "redrawn at the new size")
        ' The axis lies 40 px above the bottom, so height - 37 is 3 px below it: long ticks (6 px)
        ' reach it, short ones (2 px) do not.
        Check(image.GetPixel(window.PictureBox1.Width - 60, window.PictureBox1.Height - 37).A <> 0, "tick at the right end")
        ' Puts the window back to its width for later tests.
        window.Width -= widen
        ' Points outside the zoomed range leave no bar on the Y axis.
        Open(SpectrumFile("tall.txt", {New Double() {600, 1000}, New Double() {605, 100}}))
        Drag(MouseButtons.Left, MX(603), 300, MX(607), 300)
        ' Pixel (39, 5) is left of the Y axis near the top, where the 600 peak, outside 603 to
        ' 607, would otherwise leave a bar.
        Check(CType(window.PictureBox1.Image, Bitmap).GetPixel(39, 5).A = 0, "nothing above the Y axis")
        ' A spectrum without signal is drawn and calculated on a unit scale.
        Spectrum("flat.txt", {New Double() {600, 0}})
        ' A spectrum whose only height is 0 must calculate without failing.
        Press(window.ToolStripButton8)
    End Sub

    Public Sub ThresholdDeleteRestore()
        Mode("MS")
        Spectrum("list.txt", Series(600, 2, 3, 1000).Concat(Series(800, 3, 3, 1000)))
        ' All six peaks lie over 1 %.
        Check(Peaks().Count = 6, "six peaks over 1 %")
        window.ToolStripTextBox2.Text = "50"
        Drag(MouseButtons.Left, MX(595), 300, MX(605), 300)
        Press(window.ToolStripButton1)
        Check(Peaks().Count = 3, "the three in view deleted")
        Press(window.ToolStripButton13)
        ' Only the two in view over 50 % of the tallest return; the third falls short.
        Check(Peaks().Count = 5, "the two in view over 50 % back")
        ' ToolStripButton6 deletes the peaks in view, and ToolStripButton7 brings them back.
        Press(window.ToolStripButton6)
        Check(Peaks().Count = 3, "deleted again")
        Press(window.ToolStripButton7)
        Check(Peaks().Count = 5, "restored")
        window.ToolStripTextBox2.Text = "1"
    End Sub

    Public Sub CalculateWithList()
        Spectrum("calc.txt", Series(600, 2, 3, 1000).Concat(Series(800, 3, 3, 1000)))
        ' Opening a spectrum leaves ToolStripButton14 disabled; choosing the mode again enables it.
        Mode("ASC")
        Mode("MS")
        Press(window.ToolStripButton14)
        ' p is the number of peaks recorded.
        Check(p = 6, p & " peaks recorded")
        For i = 0 To 5
            ' The 800 series at charge 3 comes first (indices 0 to 2), then the 600 series at
            ' charge 2.
            Dim charge As Integer = If(i < 3, 3, 2)
            ' AMARK starts with R and holds the charge from its third character; for i = 1, Aredx
            ' must be 800.333.
            Check(Math.Abs(Aredx(i) - (If(i < 3, 800, 600) + (i Mod 3) / charge)) < 0.003 And AMARK(i).StartsWith("R") And Mid(AMARK(i), 3) = charge.ToString() And daAMARK(i) = AMARK(i), i & ": " & AMARK(i))
            Check(Agroup(i) = Agroup(If(i < 3, 0, 3)) And Agroup(i) <> Agroup(If(i < 3, 3, 0)), "groups")
        Next
        ' Calculate writes its list in the test folder with the spectrum's name and the threshold
        ' in it.
        Dim list As String() = File.ReadAllLines(Directory.GetFiles(folder, "*calc.txtThreshold=1.txt").Single())
        Check(list.Length = 6 And list.All(Function(line) Aredx.Contains(CDbl(line.Split(","c)(0))) And CDbl(line.Split(","c)(1)) > 0), "list file")
    End Sub

    Public Sub CalculateButton8()
        Spectrum("calc8.txt", Series(600, 2, 3, 1000).Concat(Series(800, 3, 3, 1000)))
        Press(window.ToolStripButton8)
        ' ToolStripButton8 in MS calculates as well, marking the 800 series at charge 3 and the
        ' 600 series at charge 2.
        Check(p = 6 And Mid(AMARK(0), 3) = "3" And Mid(AMARK(5), 3) = "2" And Agroup(0) <> Agroup(5), "two series")
        Check(AMARK.All(Function(m) m.StartsWith("R")) And window.ToolStripButton15.Checked, "marked and labelled")
    End Sub

    Public Sub CalculateColours()
        ' A charge 2 chain from the last peak of a charge 3 series: that peak is marked B, a second
        ' peak three times its CHNOS height O, a third at its CHNOS height R.
        Dim three = Series(700, 3, 3, 1000)
        Dim last As Double() = three(2)
        ' For 700, 700.333 and 700.667 the chain sits at 701.167 and 701.667, with CHNOS taken at
        ' twice the last m/z.
        Dim chain = {New Double() {last(0) + 0.5, 3 * last(1) * CHNOS(last(0) * 2, 1)}, New Double() {last(0) + 1, last(1) * CHNOS(last(0) * 2, 2)}}
        Spectrum("colours.txt", three.Concat(chain))
        Press(window.ToolStripButton8)
        ' The first letters of the marks with charge 2, in order.
        Dim marks = AMARK.Where(Function(m) Mid(m, 3) = "2").Select(Function(m) Left(m, 1))
        Check(String.Concat(marks) = "BOR", String.Join(" ", AMARK))
    End Sub

    Public Sub LabelToggles()
        Spectrum("labels.txt", Series(600, 2, 3, 1000))
        Press(window.ToolStripButton8)
        ' Red is counted rather than found, since the bars are red before any marks are coloured.
        Dim red As Func(Of Color, Boolean) = Function(c) c.R > 200 And c.G < 60 And c.B < 60
        Dim bars As Integer = CountPixels(red)
        Press(window.ToolStripButton16)
        Check(CountPixels(red) > bars, "coloured marks")
        Press(window.ToolStripButton17)
        ' Aqua pixels appear only once areas are shown.
        Check(CountPixels(Function(c) c.R < 60 And c.G > 200 And c.B > 200) > 0, "areas in aqua")
        Dim coloured As Integer = CountPixels(red)
        Press(window.ToolStripButton4)
        ' Black marks must leave fewer red pixels than coloured ones.
        Check(CountPixels(red) < coloured, "marks in black")
    End Sub

    Public Sub SaveList()
        Spectrum("save.txt", Series(600, 2, 3, 1000))
        Press(window.ToolStripButton8)
        ' ToolStripButton5 writes the list file, one line per peak.
        Press(window.ToolStripButton5)
        Dim list As String() = File.ReadAllLines(Directory.GetFiles(folder, "*save.txtThreshold=1.txt").Single())
        Check(list.Length = 3 And list.All(Function(line) line.Split(","c).Length = 2 And Aredx.Contains(CDbl(line.Split(","c)(0)))), "m/z,area lines")
    End Sub

    Public Sub SpectrumReset()
        Spectrum("reset.txt", Series(600, 2, 3, 1000))
        Drag(MouseButtons.Left, MX(595), 300, MX(605), 300)
        Press(window.ToolStripButton18)
        ' The reset returns to the range 590 to 700 with no peaks.
        Check(XXmin = 590 And XXmax = 700 And Peaks().Count = 0, "whole range, no peaks")
    End Sub

    ''' <summary>Calculates and deconvolutes; returns the rows of the Form2 that opens.</summary>
    Private Function Deconvolute() As Integer
        ' Calculates first so the deconvolution has series to pair.
        Press(window.ToolStripButton8)
        Press(window.ToolStripButton11)
        ' ToolStripButton11 leaves Form2 open after the press returns, so exactly one must be
        ' found.
        Dim shown As Form2 = Application.OpenForms.OfType(Of Form2)().Single()
        ' Form2 adds a row for each index of mz1 and allows no new-row line, so the count equals
        ' the array length.
        Deconvolute = shown.DataGridView1.Rows.Count
        ' Closed so the next call finds a single Form2.
        shown.Close()
    End Function

    Public Sub DeconvolutionPair()
        ' A copy of the series 2 m/z higher at half height.
        Dim heavy = Series(600, 2, 3, 500).Select(Function(pk) New Double() {pk(0) + 2, pk(1)})
        Spectrum("pair.txt", Series(600, 2, 3, 1000).Concat(heavy))
        Check(Deconvolute() = 4, "three rows and a blank one in Form2")
        ' The light series is twice as tall, so the ratio is near 2; the series lie 2 m/z apart at
        ' charge 2 and diffsa(0) is expected to be 4.
        Check(ratio.Length = 4 And ratio(0) >= 1.9 And ratio(0) <= 2.1 And diffsa(0) = 4, "ratio " & ratio(0) & ", difference " & diffsa(0))
    End Sub

    Public Sub DeconvolutionWithoutPair()
        Spectrum("single.txt", Series(600, 2, 3, 1000))
        Check(Deconvolute() = 0, "one series, no pair")
        Spectrum("lone.txt", {New Double() {600, 1000}})
        ' With no series, Form2 gets an empty mass range and draws only axes.
        Check(Deconvolute() = 0 And gXXmin = gXXmax, "no series")
    End Sub

    Public Sub Print()
        Dim pdfs As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.UserProfile), "PDF")
        Dim before As Integer = If(Directory.Exists(pdfs), Directory.GetFiles(pdfs).Length, 0)
        Press(window.ToolStripButton21)
        Dim waited As Integer = 0
        ' Polls every 100 ms until the PDF folder gains a file or 300 polls have passed, about 30
        ' s.
        Do Until (Directory.Exists(pdfs) AndAlso Directory.GetFiles(pdfs).Length > before) Or waited > 300
            Threading.Thread.Sleep(100)
            waited += 1
        Loop
        Check(waited <= 300, "no new PDF in " & pdfs)
    End Sub

    Public Sub PrintPreview()
        Press(window.ToolStripButton10)
        ' The preview is shown without blocking, so the press returns and it must be closed here.
        Check(window.PrintPreviewDialog1.Visible, "preview shown")
        window.PrintPreviewDialog1.Close()
    End Sub

End Module
