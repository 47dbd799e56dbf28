''' <summary>
''' Holds program-wide state as Public module fields that any code in the project can read and
''' write, with no synchronization or reset logic here. Most fields are fixed-size Double, String,
''' Integer and Single arrays; the rest are scalar bounds, counters, a folder path, a file name and
''' a Boolean flag that starts False.
''' </summary>
Module module1
    Public F2 As New Form2
    Public F1 As Form1
    Public folderpath As String
    Public myFile As String
    ''' <summary>
    ''' Each array declared with bound 2000000 holds 2000001 elements, indexes 0 through 2000000.
    ''' One Double array of that length takes about 16 MB, so these allocations together use a large
    ''' amount of memory once the module is first used.
    ''' </summary>
    Public AAx(2000000), AAy(2000000), Ax(2000000), Ay(2000000) As Double
    Public ALLApeakx(2000000), ALLApeaky(2000000), Apeakx(2000000), Apeaky(2000000), CApeakx(2000000), CApeaky(2000000) As Double
    Public FixApeakx(2000000), FixApeaky(2000000), Aredx(2000000), Aredy(2000000), daAredx(2000000), daAredy(2000000) As Double
    Public daAMARK(2000000) As String
    Public Agroup(2000000) As Integer
    Public AMARK(2000000) As String
    Public drawAredx(2000000) As Double
    Public ABBposition(2000000) As String
    Public SpositionX(2000000), SpositionY(2000000), Ssize(2000000) As Double
    Public CAMARK(2000000) As String
    Public CAgMARK(2000000) As String
    Public AgMARK(2000000) As String
    Public AcgMARK(2000000) As String
    Public CCAgMARK(2000000) As String
    Public CCAcgMARK(2000000) As String
    Public Agrouppile(2000000), Aggrouppile(2000000), CAggrouppile(2000000) As String

    Public AgDECON1x(2000000), AgDECON1y(2000000), AcgDECON1x(2000000), AcgDECON1y(2000000), CAgDECON1x(2000000), CAgDECON1y(2000000), CCAgDECON1y(2000000), CAcgDECON1x(2000000), CAcgDECON1y(2000000) As Double
    Public AredxDECON1x(2000000), AredyDECON1y(2000000) As Double
    Public AMARKDECON1(2000000) As String
    Public drawAredxDECON1x(2000000) As Double, sameposition(2000000) As Integer
    ''' <summary>
    ''' Bound 400 gives 401 Single elements, far fewer than the other arrays, so any index above 400
    ''' raises IndexOutOfRangeException.
    ''' </summary>
    Public gsyukusyou(400) As Single
    Public gXXmin, gXXmax, gYYmax, gYYmin, gXXminreset, gXXmaxreset, gYYminreset, gYYmaxreset As Single, gAYYmax, gfitYYmax As Single
    Public Nspotstart0, Nspotend0, p, total, gNpos As Integer
    Public AcgDECON1start, AcgDECON1end, leftCHARGE As Integer, peakAcgDECON1x(2000000), peakAcgDECON1y(2000000), CpeakAcgDECON1y(2000000) As Double
    Public CAmonox(2000000), Amonox(2000000), Amonoy(2000000) As Double
    Public AmonoMARK(2000000) As String
    Public AmonoMarustart(2000000), AmonoMaruend(2000000) As Double
    Public AmonoMaru(2000000), AmonoMaruHeight(2000000) As Single
    Public AmonoCounter(2000000) As Integer
    ''' <summary>
    ''' The As clause types every untyped name before it, so XXmin, XXmax and Smax are Single, hi is
    ''' Integer, and the names after hi are Single.
    ''' </summary>
    Public XXmin, XXmax, Smax As Single, hi As Integer, YYmax, YYmin, XXminreset, XXmaxreset As Single
    Public monoisotopicfileopen As Boolean
    Public mz1(2000000) As Double, mz2(2000000) As Double, int1(2000000) As Double, int2(2000000) As Double, intSUM1(2000000) As Double, intSUM2(2000000) As Double, ratio(2000000) As Double, Cratio(2000000) As Double, Copyratio(2000000) As Double, diffsa(2000000) As Double

End Module
