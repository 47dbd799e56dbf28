''' <summary>
''' The deconvolution window. On Load it draws the masses ToolStripButton11 left in module1 and
''' lists the pairs it found: mz1, int1, mz2, int2, intSUM1, intSUM2, ratio and diffsa.
''' </summary>
Public Class Form2
    Inherits System.Windows.Forms.Form

    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents DataGridView1 As System.Windows.Forms.DataGridView

    Public Sub New()
        PictureBox1 = New System.Windows.Forms.PictureBox()
        DataGridView1 = New System.Windows.Forms.DataGridView()
        PictureBox1.BackColor = System.Drawing.Color.White
        PictureBox1.Dock = System.Windows.Forms.DockStyle.Fill
        DataGridView1.AllowUserToAddRows = False
        DataGridView1.Dock = System.Windows.Forms.DockStyle.Bottom
        DataGridView1.Height = 200
        ClientSize = New System.Drawing.Size(1000, 700)
        Controls.Add(PictureBox1)
        Controls.Add(DataGridView1)
        Text = "Deconvolution"
    End Sub

    Private Sub Form2_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim i As Integer
        For Each column As String In New String() {"mz1", "int1", "mz2", "int2", "intSUM1", "intSUM2", "ratio", "diffsa"}
            DataGridView1.Columns.Add(column, column)
        Next
        For i = 0 To UBound(mz1)
            DataGridView1.Rows.Add(mz1(i), int1(i), mz2(i), int2(i), intSUM1(i), intSUM2(i), ratio(i), diffsa(i))
        Next

        ' Laid out as drawgraphic lays out Form1's chart: the origin 40 px in from the left and
        ' bottom, 50 ticks over gXXmin to gXXmax and 25 over heights 0 to 1 of gfitYYmax.
        Dim g As Graphics
        Dim drawpen As New Pen(Color.Black, 1)
        Dim drawbrush As New SolidBrush(Color.Black)
        Dim drawfont As New Font("times new roman", 12)
        Dim style As FontStyle
        Dim BX, BX2, BY As Single
        Dim dBX As Single = (PictureBox1.Width - 100) / 50
        Dim dBY As Single = (PictureBox1.Height - 100) / 25
        With PictureBox1
            .Image = New Bitmap(.Width, .Height)
            g = Graphics.FromImage(.Image)
        End With
        g.TranslateTransform(40, PictureBox1.Height - 40)
        g.DrawLine(drawpen, -40, 0, PictureBox1.Width - 50, 0)
        g.DrawLine(drawpen, 0, 0, 0, -(PictureBox1.Height - 50))
        For i = 0 To 50
            If i Mod 5 = 0 Then
                g.DrawLine(drawpen, i * dBX, 0, i * dBX, 6)
                g.DrawString(Math.Round(i * (gXXmax - gXXmin) / 50 + gXXmin, 3), drawfont, drawbrush, i * dBX - 7, 7)
            Else
                g.DrawLine(drawpen, i * dBX, 0, i * dBX, 2)
            End If
        Next
        For i = 0 To 25
            If i Mod 5 = 0 Then
                g.DrawLine(drawpen, 0, -i * dBY, -4, -i * dBY)
                g.DrawString(Math.Round(i / 25, 3), drawfont, drawbrush, -40, -i * dBY - 8)
            Else
                g.DrawLine(drawpen, 0, -i * dBY, -2, -i * dBY)
            End If
        Next

        ' With no series the mass range is empty and only the axes are drawn.
        If gXXmax <> gXXmin Then
            For i = 0 To UBound(AcgDECON1x)
                If AcgDECON1x(i) <> 0 Then
                    BX = (AcgDECON1x(i) - gXXmin) / (gXXmax - gXXmin) * (PictureBox1.Width - 100)
                    g.DrawLine(drawpen, BX, 0, BX, -CSng(AcgDECON1y(i) / gfitYYmax * (PictureBox1.Height - 100)))
                End If
            Next
            drawpen.Color = Color.Red
            For i = 0 To UBound(AredxDECON1x)
                BX = (AredxDECON1x(i) - gXXmin) / (gXXmax - gXXmin) * (PictureBox1.Width - 100)
                BY = AredyDECON1y(i) / gfitYYmax * (PictureBox1.Height - 100)
                g.DrawLine(drawpen, BX, 0, BX, -BY)
                If Amonox(i) <> 0 Then
                    ' The first letter of the series' mark gives the colour and the second the
                    ' style, as drawgraphic reads daAMARK.
                    Select Case Mid(AMARKDECON1(i), 1, 1)
                        Case "R" : drawbrush.Color = Color.Red
                        Case "A" : drawbrush.Color = Color.Blue
                        Case "O" : drawbrush.Color = Color.Orange
                        Case "V" : drawbrush.Color = Color.Violet
                        Case Else : drawbrush.Color = Color.Black
                    End Select
                    Select Case Mid(AMARKDECON1(i), 2, 1)
                        Case "U" : style = FontStyle.Underline
                        Case "B" : style = FontStyle.Bold
                        Case "I" : style = FontStyle.Italic
                        Case "S" : style = FontStyle.Strikeout
                        Case Else : style = FontStyle.Regular
                    End Select
                    g.DrawString(AmonoMARK(i), New Font("times new roman", 12, style), drawbrush, BX - 3, -BY - 18)
                End If
            Next
            ' Pair n joins its two first masses at the height of the taller one.
            For i = 1 To UBound(AmonoMarustart)
                BY = AmonoMaruHeight(i) / gfitYYmax * (PictureBox1.Height - 100)
                BX = (AmonoMarustart(i) - gXXmin) / (gXXmax - gXXmin) * (PictureBox1.Width - 100)
                BX2 = (AmonoMaruend(i) - gXXmin) / (gXXmax - gXXmin) * (PictureBox1.Width - 100)
                g.DrawLine(drawpen, BX, -BY, BX2, -BY)
            Next
        End If
        g.Dispose()
        drawpen.Dispose()
        drawbrush.Dispose()
        drawfont.Dispose()
    End Sub

End Class
