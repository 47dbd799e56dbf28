' Holds the state of a Windows Forms window that works on large sampled data. It declares toolbar
' and print-preview controls, fixed-size Single and Double buffers for channel samples and peak
' coordinates, and a platform-invoke declaration of the GDI BitBlt function. The constructor
' builds the designer controls, and Dispose releases the component container before the base form
' cleans up. Every buffer is allocated when a Form1 instance is created, not when first used.
Imports System.Runtime.InteropServices
Imports System.Drawing.Printing
Imports System.Drawing.Drawing2D
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' WithEvents lets Handles clauses bind to these controls' events. Assigning a new control to
    ''' one of these fields moves those handlers to the new control.
    ''' </summary>
    Friend WithEvents ToolStripLabel15 As System.Windows.Forms.ToolStripLabel
    Friend WithEvents ToolStripTextBox11 As System.Windows.Forms.ToolStripTextBox
    Friend WithEvents ToolStripButton6 As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripButton7 As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripButton8 As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripLabel10 As System.Windows.Forms.ToolStripLabel
    Friend WithEvents ToolStripButton4 As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator6 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents PrintPreviewDialog1 As System.Windows.Forms.PrintPreviewDialog
    Friend WithEvents ToolStripButton10 As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripButton11 As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripLabel11 As System.Windows.Forms.ToolStripLabel
    Friend WithEvents ToolStripSeparator13 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripTextBox5 As System.Windows.Forms.ToolStripTextBox

    Public Nbaseline As Integer

    ''' <summary>
    ''' When several names share one As clause, every name takes that type, so ch1 and ch2 are both
    ''' Boolean.
    ''' </summary>
    Private ch1, ch2 As Boolean
    Private multDisplay, display As Boolean
    Private time, fen As Single

    ''' <summary>
    ''' VB array bounds are inclusive, so Y and YH each hold 500,001 elements and YR holds
    ''' 5,040,001. At 4 bytes per Single, YR alone takes about 20 MB.
    ''' </summary>
    Private Y(500000), YH(500000), YR(5040000) As Single
    Private posX1, posY1, posX2, posY2, posX11, posY11, posX22, posY22 As Integer

    Private XX As Single

    Private baseline As Boolean
    Private row, Rrow, Hrow As Integer

    Private Ypp, YRpp, HYpp As Single

    Private Area(100) As String    ' Area(n)
    Private PosAreaX(100), PosAreaY(100) As Single
    Private areaCal(1000) As Integer
    Private Narea As Integer   ' n of area
    Private Xlong As Single
    Private sift As Integer
    Private BL(500000), PL(500000) As Single
    Private Nbl, Npl As Integer
    Private Y11(500000), Y22(500000) As Single
    ''' <summary>
    ''' Each of these four channel buffers has 1,000,001 Single slots, about 4 MB apiece.
    ''' </summary>
    Private fileCh1(1000000), fileCh2(1000000) As Single
    Private CfileCh1(1000000), CfileCh2(1000000) As Single
    Private fileStart(100), fileOver(100) As Integer

    Private sectime(100) As Single
    Private listNo As Integer
    Private longH As Integer
    Private tempRow As Integer

    Private temptime As Single
    Private kizami As Single
    Private Xmax, HXmax As Single
    Private Krow(100) As Integer
    Private KXmax(100), KYpp(100) As Single
    Private KXX(100) As Single
    Private Kposition1(100), Kposition2(100) As Integer
    Private KK, KKcounter As Integer
    Private Mrow As Integer  ' region crossed three time
    Private MYpp As Single
    Private MXmax, MXX As Single
    ''' <summary>
    ''' Each Double array here has 2,000,001 slots, which is 16,000,008 bytes. These eight arrays
    ''' plus drawAredx come to about 144 MB per form instance.
    ''' </summary>
    Private ALLApeakx(2000000) As Double, ALLApeaky(2000000) As Double  ' ALL peak
    Private Apeakx(2000000) As Double, Apeaky(2000000) As Double  ' Area peaks clear to minimum
    Private CApeakx(2000000) As Double, CApeaky(2000000) As Double
    Private FixApeakx(2000000) As Double, FixApeaky(2000000) As Double

    Private AYYmax As Single
    Private fitYYmax As Single

    Private Threshold As Double
    Private Npos As Integer
    '----small-large
    Private syukusyou(400) As Single
    Private big As Boolean
    Private small As Boolean
    Private KXXmin, KXXmax As Single
    '------move--------------------
    Private oldx, oldy, oldxest As Single
    Private downclick As Boolean
    '---------------
    Private QTFopenfile, ASCopenfile As Boolean
    '------------
    Private FWHMmin, FWHMmax As Single
    Private FWHMMZmin, FWHMMZmax As Single
    Private count(100) As Integer

    Private bigCHARGE(100) As String

    '----add points-------------
    Private value1, value2 As Single
    'to check the program has opend or not
    Private window As Single

    Private drawAredx(2000000) As Double
    '--------------------
    Private ERRblue, ERRred, ERRviolet As Single

    Private memoryImage As Bitmap

    ''' <summary>
    ''' Declare binds through platform invoke. Device-context handles taken with Graphics.GetHdc
    ''' must be released with ReleaseHdc before that Graphics object is used again.
    ''' </summary>
    Private Declare Function BitBlt Lib "gdi32.dll" (ByVal hdcDest As IntPtr, ByVal nXDest As Integer, ByVal nYDest As Integer, ByVal nWidth As Integer, ByVal nHeight As Integer, ByVal hdcSrc As IntPtr, ByVal nXSrc As Integer, ByVal nYSrc As Integer, ByVal dwRop As Integer) As Long

    Public Sub New()
        InitializeComponent()
    End Sub

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' Finally makes the base form's Dispose run even if disposing the container throws.
        Try
            ' When disposing is False, the call comes from finalization, and managed members must
            ' not be touched. components stays Nothing if no container was created.
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

End Class
