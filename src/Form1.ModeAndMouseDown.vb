' Switches the toolbar between three modes, chosen by the text of ToolStripComboBox1, and turns
' mouse presses on PictureBox1 into coordinates for the active mode. The TextChanged handler
' decides which toolbar items are usable. MouseDown reads the same combo text again to choose its
' branch, so the two stay in step only through that text. In ASC and HP a press stores pixel
' offsets into posX1/posY1, or into posX11/posY11 with baseline, depending on whether
' ToolStripButton2 or ToolStripButton8 is checked. In MS a left press stores KXXmin, oldxest, oldx
' and oldy and sets downclick.
Partial Public Class Form1
    Inherits System.Windows.Forms.Form




#Region "  "
    'enable / disable   
    Private Sub ToolStripComboBox1_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ToolStripComboBox1.TextChanged

        ' Any other text, such as a partly typed value, matches no branch and leaves every control
        ' as it was.
        If ToolStripComboBox1.Text = "ASC" Then

            ToolStripComboBox2.Enabled = True
            ToolStripTextBox1.Enabled = True
            ToolStripButton2.Enabled = True
            ToolStripButton14.Enabled = True
            ToolStripButton8.Enabled = True
            ToolStripTextBox2.Enabled = False
            ToolStripTextBox3.Enabled = False
            ToolStripTextBox4.Enabled = False
            ToolStripTextBox5.Enabled = False
            ToolStripTextBox6.Enabled = False
            ToolStripTextBox7.Enabled = False
            ToolStripTextBox8.Enabled = False
            ToolStripTextBox9.Enabled = False
            ToolStripTextBox10.Enabled = False
            ToolStripTextBox11.Enabled = False
            ' ASC and HP differ only in the channel preset and in HP clearing ToolStripTextBox1;
            ' ASC keeps whatever text that box already holds.
            ToolStripComboBox2.Text = "CH1"
            ToolStripButton14.Text = "Designate the Range of area for calculation"
            ToolStripButton8.Text = "Designate the Range of area for calculation"
            ToolStripButton1.Enabled = False
            ToolStripButton6.Enabled = False
            ToolStripButton13.Enabled = False
            ToolStripButton7.Enabled = False
            ToolStripButton15.Enabled = False
            ToolStripButton16.Enabled = False
            ToolStripButton17.Enabled = False
            ToolStripButton4.Enabled = False
            ToolStripButton15.Checked = False
            ToolStripButton16.Checked = False
            ToolStripButton17.Checked = False
            ToolStripButton4.Checked = False
            ToolStripButton11.Enabled = False


        ElseIf ToolStripComboBox1.Text = "HP" Then

            ToolStripComboBox2.Enabled = True
            ToolStripTextBox1.Enabled = True
            ToolStripButton2.Enabled = True
            ToolStripButton14.Enabled = True
            ToolStripButton8.Enabled = True
            ToolStripTextBox2.Enabled = False
            ToolStripTextBox3.Enabled = False
            ToolStripTextBox4.Enabled = False
            ToolStripTextBox5.Enabled = False
            ToolStripTextBox6.Enabled = False
            ToolStripTextBox7.Enabled = False
            ToolStripTextBox8.Enabled = False
            ToolStripTextBox9.Enabled = False
            ToolStripTextBox10.Enabled = False
            ToolStripTextBox11.Enabled = False
            ToolStripComboBox2.Text = "CH2"
            ToolStripTextBox1.Text = ""
            ToolStripButton14.Text = "Designate the Range of area for calculation"
            ToolStripButton8.Text = "Designate the Range of area for calculation"
            ToolStripButton1.Enabled = False
            ToolStripButton6.Enabled = False
            ToolStripButton13.Enabled = False
            ToolStripButton7.Enabled = False
            ToolStripButton15.Enabled = False
            ToolStripButton16.Enabled = False
            ToolStripButton17.Enabled = False
            ToolStripButton4.Enabled = False
            ToolStripButton15.Checked = False
            ToolStripButton16.Checked = False
            ToolStripButton17.Checked = False
            ToolStripButton4.Checked = False
            ToolStripButton11.Enabled = False

        ElseIf ToolStripComboBox1.Text = "MS" Then

            ' MS inverts the ASC/HP layout: the channel box, ToolStripTextBox1 and
            ' ToolStripButton2 are locked, while ToolStripTextBox2 to 11 and buttons 1, 6, 13 and
            ' 7 open up.
            ToolStripComboBox2.Enabled = False
            ToolStripTextBox1.Enabled = False
            ToolStripButton2.Enabled = False
            ToolStripButton14.Enabled = True
            ToolStripButton8.Enabled = True
            ToolStripTextBox3.Enabled = True
            ToolStripTextBox4.Enabled = True
            ToolStripTextBox5.Enabled = True
            ToolStripTextBox6.Enabled = True
            ToolStripTextBox7.Enabled = True
            ToolStripTextBox8.Enabled = True
            ToolStripTextBox9.Enabled = True
            ToolStripTextBox10.Enabled = True
            ToolStripTextBox11.Enabled = True
            ' The two range buttons get a mode-specific caption, and choosing ASC or HP again
            ' restores the range caption.
            ToolStripButton14.Text = "Calculate  "
            ToolStripButton8.Text = "Calculate  "
            ToolStripTextBox2.Enabled = True

            ToolStripButton1.Enabled = True
            ToolStripButton6.Enabled = True
            ToolStripButton13.Enabled = True
            ToolStripButton7.Enabled = True
            ' Buttons 15, 16, 17 and 4 are disabled and unchecked in all three modes, so a mode
            ' change never leaves one of them active.
            ToolStripButton15.Enabled = False
            ToolStripButton16.Enabled = False
            ToolStripButton17.Enabled = False
            ToolStripButton4.Enabled = False
            ToolStripButton15.Checked = False
            ToolStripButton16.Checked = False
            ToolStripButton17.Checked = False
            ToolStripButton4.Checked = False
            ToolStripButton11.Enabled = False

        End If

    End Sub

#End Region
#Region "Mouse Click and Move "

    'click in drawing having marked x and y values 

    Private Sub PictureBox1_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles PictureBox1.MouseDown

        ' The mode is read from the combo text on each press, so a new mode changes mouse
        ' behaviour at once.
        If ToolStripComboBox1.Text = "ASC" Or ToolStripComboBox1.Text = "HP" Then


            Select Case e.Button
                Case MouseButtons.Right
                    'show x and y value at the mouse position
                    Select Case ToolStripButton2.Checked = False And ToolStripButton8.Checked = False

                        ' The readout appears only when neither capture button is checked, so a
                        ' right-click while picking points shows no label.
                        Case True

                            Label1.Width = 90
                            Label1.Height = 100
                            Label1.Visible = True
                            ' Parenting Label1 to the picture box puts its Location in picture-box
                            ' pixels, here 20 pixels above the cursor.
                            PictureBox1.Controls.Add(Label1)
                            Label1.Location = New System.Drawing.Point(e.X, e.Y - 20)
                            ' x skips a 30-pixel margin and spreads the form width less 60 over
                            ' Xmax, then adds XX; e.g. width 660, e.X 330, Xmax 100, XX 0 gives
                            ' 300*100/600 = 50. y counts upward from 80% of the box height, scaled
                            ' by Ypp/500; height 500, e.Y 300 gives 100*Ypp/500.
                            Label1.Text = "x:" & Math.Round((e.X - 30) * Xmax / (Me.Size.Width - 60) + XX, 3) _
                                                                                    & vbLf & "y:" & Math.Round(Ypp * (PictureBox1.Height * 0.8 - e.Y) / 500, 3)

                    End Select

                Case MouseButtons.Left
                    'record x and y value in mouse down 
                    Select Case ToolStripButton2.Checked
                        Case True
                            ' Button2 takes precedence: when it is checked, Button8 is ignored and
                            ' baseline is left untouched.
                            posX1 = e.X - 30
                            ' Both values stay in pixels, with the same 30-pixel margin and upward
                            ' y origin as the readout.
                            posY1 = PictureBox1.Height * 0.8 - e.Y 'from mouse down value turn into integer variable


                        Case Else

                            Select Case ToolStripButton8.Checked

                                Case True
                                    posX11 = e.X - 30
                                    posY11 = PictureBox1.Height * 0.8 - e.Y  'from mouse down value turn into integer variable

                                    ' baseline is only ever set to True in this handler, never
                                    ' cleared.
                                    baseline = True


                            End Select

                    End Select

            End Select


        ElseIf ToolStripComboBox1.Text = "MS" Then
            ' The wait cursor lasts only for this handler and is restored before it returns, even
            ' for the right button, which does nothing.
            Me.Cursor = Cursors.WaitCursor

            Select Case e.Button

                Case MouseButtons.Right
                    'nothing 

                Case MouseButtons.Left
                    ' Maps the pixel onto XXmin..XXmax after a 40-pixel margin, over the box width
                    ' less 100; e.g. width 500, e.X 240 gives 200/400 = 0.5, the midpoint of the
                    ' range.
                    KXXmin = (e.X - 40) / (PictureBox1.Size.Width - 100) * (XXmax - XXmin) + XXmin
                    oldxest = e.X
                    ' The raw pixel position of the press is kept alongside the converted value.
                    oldx = e.X
                    oldy = e.Y
                    ' downclick records that a left press happened in MS mode; this handler never
                    ' clears it.
                    downclick = True

            End Select

            Me.Cursor = Cursors.Default
        End If

    End Sub

#End Region
End Class
