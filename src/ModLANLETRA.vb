Imports System.IO
Imports System.Drawing.Printing

Partial Module ModLANLETRA

    ''' <summary>
    ''' Being WithEvents, any Handles clause on printPicture follows whatever instance is assigned
    ''' here. Assigning Nothing detaches those handlers.
    ''' </summary>
    Public WithEvents printPicture As New System.Drawing.Printing.PrintDocument
    ''' <summary>
    ''' Dim at module level is Private, so only code inside ModLANLETRA, in any of its partial files, can
    ''' reach this field.
    ''' </summary>
    Dim PicBox2Printer As PictureBox

    Public AlignString As StringAlignment
    Public AlignText As HorizontalAlignment
    ''' <summary>
    ''' The leading dot is included, so the extension is appended straight to a base name.
    ''' </summary>
    Public Const stdFileExt As String = ".akf"


    ''' <summary>
    ''' Until assigned, this holds Date.MinValue.
    ''' </summary>
    Public NetDateTime As Date


    ' verwendet bei Version Vollbild
    Public ScreenDim As Point

    Public mygraphics As Graphics

    Public aktuellesFileFormat As Char
    Public UpdateFinas() As String

    ''' <summary>
    ''' These are GDI index values passed as nIndex to GetDeviceCaps and must keep these numbers.
    ''' PHYSICALOFFSETX and PHYSICALOFFSETY give the margin, in device pixels, between the paper
    ''' edge and the printable area.
    ''' </summary>
    Private Const PHYSICALOFFSETX = 112
    Private Const PHYSICALOFFSETY = 113
    ''' <summary>
    ''' Printer width in pixels. Divided by HORZSIZE it gives pixels per millimetre, e.g. 4800 / 203
    ''' ≈ 23.6, which is about 600 dpi.
    ''' </summary>
    Private Const HORZRES = 8

    '  Printer height in pixels

    '  Printer width in millimeters
    Private Const HORZSIZE = 4

    '  Printer height in millimeters
    Private Const VERTSIZE = 6

    Private Const logAdd As Double = 1.0001

    ''' <summary>
    ''' FileSystemWatcher raises its events on thread-pool threads unless SynchronizingObject is
    ''' set, so the three path fields below can be written while UI code is reading them.
    ''' </summary>
    Public watchfolder As System.IO.FileSystemWatcher



    Public addDataLevel As Integer

    Public Const minOSVer As String = "06.2.5000.0"
    Public Const lWinOSThres As Long = 640000

    Public aesKey() As Byte



    Public tmpPwdFile As String


    ''' <summary>
    ''' A module cannot be a WithEvents variable, so listeners must subscribe with AddHandler. Only
    ''' code inside ModLANLETRA can raise this event.
    ''' </summary>
    Public Event MeinEvent As MeinEventEventHandler


    ' via Menue einstellbar
    Public addData3() As String
    Public addData99() As String


    Public Const normThickness As Single = 0.5
    Public myBezPen As Pen
    Public myBezPenFat As Pen

    ' Patientennamen im Browser unkenntlich machen
    ' Patientennummer statt Name im Baum anzeigen
    ''' <summary>
    ''' The two suffixes differ only in their first digit, so a check on ".key" alone matches both.
    ''' </summary>
    Public Const SSuffix As String = "01.key"
    Public Const PSuffix As String = "11.key"
    Public MailPro() As String
    Public CalibP2 As Point
    Public CalibReferenzPunkt As Point

    Public randomLineType As Boolean


    Public StdBackgroundCol As Color
    Public StdBackgroundColTreeView As Color

    Public Const scotomMin As Integer = 2

    Public IComeFrom As IComeFromCtrl

    Public StammDatenFile As String

    Public bAutoLogin As Boolean

    Public Picb1Bitmap As Bitmap

    Public clsCryptsMsg As String

    Public TViewBW As BinaryWriter
    Public TViewBR As BinaryReader
    Public TViewFS As FileStream
    Public TViewLastrec As Integer

    ''' <summary>
    ''' This is a constant, while minAFeldDim below is a variable and can hold a different value.
    ''' </summary>
    Public Const minAFeldDimV As Double = 0.26

    Public Const MaxPwdCount As Integer = 1000

    Public ScSize As Point

    ''' <summary>
    ''' Rounded to seven decimals, this is about 5.4E-8 below Math.PI, so results computed with this
    ''' constant and with Math.PI differ slightly.
    ''' </summary>
    Public Const pi As Double = 3.1415926

    ''' <summary>
    ''' Centimetres per inch. At 96 dpi one centimetre is 96 / 2.54 ≈ 37.8 pixels.
    ''' </summary>
    Public Const cm1Zoll As Double = 2.54

    Public GrafikInformation() As String

    ''' <summary>
    ''' Chr(34) is the double-quote character.
    ''' </summary>
    Public Const JSONDeli As Char = Chr(34)

    Public DemoSD As StammPatDataStrk

    ''' <summary>
    ''' Short names for the two Control.RightToLeft values.
    ''' </summary>
    Public Const r2lyes As System.Windows.Forms.RightToLeft = RightToLeft.Yes
    Public Const r2lno As System.Windows.Forms.RightToLeft = RightToLeft.No
    Public oldInd As LANLETRAIndicies

End Module
