' Module-wide shared state: patient and demographic record structures, drawing colours and pens,
' grid and eye constants, file and server settings, scotoma buffers, and several helpers that work
' on this state. GetTViewData reads an AES-encrypted binary patient database into the global TView
' array and sets TViewLastrec. sortDataStructure trims a TreeViewRecord array to its filled
' entries and sorts it. The remaining helpers find the top-level index of a tree selection, apply
' text direction to a form, show a two-checkbox dialog and sort a TreeView. Several field
' initializers read fields declared above them, such as AFeldDim from WorkScreenHeight and the
' Bezier arrays from AnzFelder, so their order in the file matters.
Imports System.IO
Imports System.Security.Cryptography
Imports Microsoft.Win32
Imports System.Runtime.InteropServices
Imports System.Xml
Imports System.Xml.Serialization
Imports System.Media
Imports System.ComponentModel

Imports System.Reflection
Imports System.Security

Partial Module ModLANLETRA
#Region "Globals"
    Public AlteFehlerKorrektur As Boolean = False

    ''' <summary>
    ''' One measurement entry as GetTViewData builds it from seven encrypted strings: key, date, a
    ''' delimited value string (eye and the five measures plus spacing), file name, remark, surname
    ''' and first name; sortDataStructure treats a Nothing PatKey as the end of the filled entries.
    ''' </summary>
    Public Structure TreeViewRecord
        Dim PatKey As String
        Dim PatName As String
        Dim PatVorname As String
        Dim MessDate As Date
        Dim Eye As Short
        Dim MetaGes As Double
        Dim MetaD As Double
        Dim MetaE As Double
        Dim MetaA As Double
        Dim Scotom As Double
        Dim Spacing As Double
        Dim FileName As String
        Dim Remark As String
    End Structure

    ''' <summary>
    ''' Demographic data held entirely as strings, including the birthday; the module constructor
    ''' fills DemoSD with sample values of this shape.
    ''' </summary>
    Public Structure SDem
        Dim Strasse As String
        Dim Ort As String
        Dim Plz As String
        Dim KdNr As String
        Dim Vorname As String
        Dim NachName As String
        Dim Salutation As String
        Dim Title As String
        Dim Sex As String
        Dim BDay As String
        Dim Mobile As String
        Dim Tel As String
        Dim EMail As String

    End Structure


    Public Lizenz As String = ""    ' eingegebene Ziffernfolge von der Registrierung
    ''' <summary>
    ''' Public key in the XML RSAKeyValue form, holding a Base64 modulus and exponent.
    ''' </summary>
    Public mellanoPubRSAKey As String = "<RSAKeyValue><Modulus>pTfjEzdXRP0H6q5X8fFilNyidRxGNcSzWD+nKx7pDgV5CedXhONTMwWoQsby0m7UEOfB1/kXxO82AZM80C7Q6NPGvqI9A73PSj6PBgWGywci4OILliKPm8rNJMa+s4TMAK7045nS4WChphqd08MjvNZoFNhS6HgVO1CIjqRWQF6xAF7iaLeydbHzfOC7W31MMlB5+Vui3AJv4Sg0MUeTXWd3AtsE26z1CvOSURY5bCBUD9wCoBXybA7iNXL9jmZA8QRkqmjpj+3nGHyhcJvtrj+v2xDjRda/dq7JhxW9LPoDBS5BLfQ4vXXn2UMZIt2sQC/qehx7wbQK5Xfr1blrsQ==</Modulus><Exponent>AQAB</Exponent></RSAKeyValue>"
    Public mellanoPrvRSAKey As String = ""
    Public gemessenTimerVal As Integer = 3
    Public setupExe As String = ""
    Public MyShortTitle As String = ""
    Public strAesKey As String = ""
    Public noAbrechnung As Boolean = False
    Public PDelim As String = ""
    Public RDelim As String = ""
    Public MDelim As String = "mes:"
    ''' <summary>
    ''' A single dash is the initial text for each measured value, both here and in the per-eye RA
    ''' and LA variants below.
    ''' </summary>
    Public MetaGemessen As String = "-"
    Public ScotomGemessen As String = "-"
    Public scotomInvers As String = "-"
    Public CusDelim As String = "cus:"
    Public KommaDelim As String = ", "
    Public MinusDelim As String = " - "


    ' RA
    Public MetaGemessenRA As String = "-"
    Public ScotomGemessenRA As String = "-"
    Public MetaMarkRA As String = "-"

    ' LA
    Public MetaGemessenLA As String = "-"
    Public ScotomGemessenLA As String = "-"
    Public MetaMarkLA As String = "-"


    Public ngemDelim As String = " ---"

    Public dLogMode As Integer = 0

    Public StartMouseX As Integer = 0
    Public StartMouseY As Integer = 0
    Public MausRad As Boolean = False
    Public DontChangeAFeldDim As Boolean = False
    Public ChgIsFree As Boolean = False

    Public Printer_AktPage As Integer = 0
    Public RTBTxtChanged As Boolean = True
    Public WerbungStr As String = ""
    Public localinifile As String = ""
    Public bDrawScotom As Boolean = False
    Public bRedrawActiv As Boolean = False

    Public UpdateInProgress As Boolean = False
    Public notChangeable As Boolean = False
    Public ExcelYesComp As Boolean = True

    Public watchfolderFileChanged As String = ""
    Public watchfolderFileDeleted As String = ""
    Public watchfolderFileCreated As String = ""

    Public isTrendWarningShown As Boolean = False
    Public UserVersion As String = " "
    Public ClickSensitivity As Single = 1.0

    Public propertyTab As Integer = 0


    Public bkcol As Color = Color.Black
    Public focol As Color = Color.White
    Public licol As Color = Color.LightGray
    Public oMcol As Color = Color.LightCyan

    Public RAcolor As Color = Color.LightGreen
    Public LAColor As Color = Color.IndianRed

    Public ScotomPen As Pen = New Pen(Brushes.White, 3)
    Public ScotomPenI As Pen = New Pen(Brushes.Black, 3)
    Public ScotomPenL As Pen = New Pen(Brushes.White, 1)
    Public ScotomPenLI As Pen = New Pen(Brushes.Black, 1)

    Public OKBackCol As Color = Color.LightGreen
    Public ErrBackCol As Color = Color.LightSalmon
    Public AttBackCol As Color = Color.LightYellow

    Public RALAFontSize As Integer = 14

    Public ShowGesIndex As Boolean = False
    Public ShowAllFiles As Boolean = False
    Public ShowIndex As Boolean = True
    ''' <summary>
    ''' Read once from the current culture when the module initializes, so a later culture change is
    ''' not reflected here.
    ''' </summary>
    Public decimalSeparator As String = _
        System.Globalization.CultureInfo.CurrentCulture. _
                NumberFormat.NumberDecimalSeparator

    Public showtooltipps As Boolean = True
    Public WinOpacity As Double = 0.98

    Public MyStdTitle As String = "LANLETRA - A Metamorphopsia Detector®"
    Public OptInt As String = "OptRetina - Interface"
    Public stdFileFilter As String = ""
    Public AvailLanguages(99) As String
    Public BiggestScreen As Integer = 0


    Public Serials_Text As String = ""
    Public Serials_Label As String = ""
    Public SerialHash As String = ""
    Public SerialsNo As Integer = 0
    Public Serials_MyShortTitle As String = ""
    Public crypt As New clsCrypto

    ''' <summary>
    ''' Both arrays have VERTRES slots, indices 0 to VERTRES - 1.
    ''' </summary>
    Public AvailFunct(VERTRES - 1) As Boolean
    Public xmlPublicKey(VERTRES - 1) As String
    Public exDate As String = ""

    ''' <summary>
    ''' In VB the number is the upper bound, so St has 401 entries and Sh has 301.
    ''' </summary>
    Public St(400) As String, Sh(300) As String
    Public MyMailAddress As String = ""
    Public myPubKeyFile As String = ""

    Public MyMailHost As String = "", MyMailPort As Integer = 25, MyIMAPHost As String = "", MyIMAPPort As Integer = 993
    Public MyMailUser As String = "", MyMailPwd As String = ""
    Public MyMailSSL As Boolean = True
    Public MyIMAPSSL As Boolean = True
    Public MyIMAPTlsSSLVers As Integer = 0

    Public inclsub As Boolean = False
    Public stopProgram As Boolean = False
    Public WizardTop As Integer = 0
    Public WizardLeft As Integer = 0
    Public MyDocFolder As String = ""
    Public MyDocFolderLocal As String = ""
    Public TreeViewBackupFile As String = ""
    Public TreeViewLockFile As String = ""
    Public TreeviewselfLock As Boolean = False

    Public TreeViewStammBackupFile As String = ""
    Public TreeViewStammLockFile As String = ""

    Public MyAESTresor As String = ""
    Public iniNetFile As String = ""
    Public OCTini As String = ""
    Public NETini As String = ""
    Public Treeini As String = ""
    Public Hideini As String = ""
    Public HistoryFolder As String = ""
    Public myPartnerMailAddrFiNa As String = ""
    Public tmpCodeFile As String = ""
    Public oldFiNa As String = ""
    Public LastLoadFiNa As String = ""
    Public LastLoadFileFormat As Integer = 0
    Public voucherFile As String = ""
    Public TreeviewIsUpdating As Boolean = False
    Public TreeviewManualHide As Boolean = False
    Public ProtocolEnabled As Boolean = False
    Public typedinPwd As String = ""
    Public typedinPwd2 As String = ""
    Public typedinUsr As String = ""
    ''' <summary>
    ''' Endpoints come in pairs: a main address and a Bck or _bck counterpart on the backup host.
    ''' </summary>
    Public uploadURL As String = "https://main-server.example/cgi-bin/ul2.php"
    Public uploadURLbck As String = "https://backup-server.example/cgi-bin/ul2.php"
    Public smtpURL_bck As String = "https://backup-server.example/cgi-bin/ul3.php"
    Public smtpURL As String = "https://main-server.example/cgi-bin/ul3.php"

    Public UrlAMDDB As String = "https://main-server.example/AMDDB/"
    Public UrlAMDDBBck As String = "https://backup-server.example/AMDDB/"

    Public UrlAMDDBSerials As String = "https://main-server.example/AMDDB/Serials/"
    Public UrlAMDDBSerialsBck As String = "https://backup-server.example/AMDDB/Serials/"

    Public UrlPubKeys As String = "https://main-server.example/AMDDB/pubkeys/"
    Public UrlPubKeysBck As String = "https://backup-server.example/AMDDB/pubkeys/"

    Public putSerialURL As String = "https://main-server.example/cgi-bin/putserial.php"
    Public putSerialURLbck As String = "https://backup-server.example/cgi-bin/putserial.php"
    Public TicketsystemURL As String = "https://main-server.example/osticket/"
    Public putVoucher As String = "https://main-server.example/cgi-bin/activation.php"
    Public putVoucherBck As String = "https://backup-server.example/cgi-bin/activation.php"

    Public FAQsystemURL As String = "https://main-server.example/osticket/kb/index.php"
    Public GetExternalIPURL As String = "https://main-server.example/cgi-bin/chkIP.php"
    Public GetExternalIPURLBck As String = "https://backup-server.example/cgi-bin/chkIP.php"
    Public GetExternalIPlocationURL As String = "https://main-server.example/cgi-bin/chkIPlocation.php"
    Public GetExternalIPlocationURLBck As String = "https://backup-server.example/cgi-bin/chkIPlocation.php"

    Public setupLocation As String = "https://main-server.example/AMDDB/"
    Public setupLocationBck As String = "https://backup-server.example/AMDDB/"
    Public DiaryDBStructURL As String = "https://main-server.example/AMDDB/DiaryStruct.xml"
    Public DiaryDBStructURLBck As String = "https://backup-server.example/AMDDB/DiaryStruct.xml"
    Public orgFileURL As String = "https://backup-server.example/AMDDB/"

    Public smsurl As String = "http://service.gmx.net/de/cgi/g.fcgi/sms?"
    Public smsmngr As String = "/sms/manager/popup"

    Public smslogin As String = "sms.user@mail.example"
    Public smspasswd As String = "YOUR_SMS_PASSWORD"
    Public MailProviderURL As String = "https://autoconfig.thunderbird.net/v1.1/"
    Public MailProviderFile As String = ""


    Public mellanoURL As String = ""
    Public aboutusURL As String = "https://main-server.example/LANLETRAHelp/aboutus"
    Public ImportantMsgURL As String = "https://main-server.example/AMDDB/ImportantAMDmsg"
    Public aboutusURLBck As String = "https://backup-server.example/LANLETRAHelp/aboutus"
    Public ImportantMsgURLBck As String = "https://backup-server.example/AMDDB/ImportantAMDmsg"
    Public wizardURL As String = "https://main-server.example/LANLETRAHelp/wp1"
    Public wizardURLBck As String = "http://backup-server.example/LANLETRAHelp/wp1"
    Public wizardStdURL As String = "https://main-server.example/LANLETRAHelp/ws1"
    Public wizardStdURLBck As String = "http://backup-server.example/LANLETRAHelp/ws1"
    Public LanguagesPath As String = ""
    Public LanguageFiNa As String = ""
    Public pingURL As String = "main-server.example"
    Public CSVFilter As String = "Comma seperated values (*.csv)|*.csv|all|*.*"
    ''' <summary>
    ''' CSVFilter must be initialized above this line, because its description|pattern pairs are
    ''' appended to the Excel entries.
    ''' </summary>
    Public ExcelFilter As String = "Excel 97-2003 (*.xls)|*.xls|Excel (*.xlsx)|*.xlsx|" & CSVFilter
    Public GraphFilter As String = "|*.jpg;*.jpeg;*.png;*.tiff;*.tif;*.png|(*.jpg)|*.jpg;*.jpeg|(*.tif)|*.tif;*.tiff|(*.png)|*.png"
    Public pdfFilter As String = "(*.pdf)|*.pdf"
    Public GraphFilter_pdfFilter As String = "|*.jpg;*.jpeg;*.png;*.tiff;*.tif;*.png;*.pdf|(*.jpg)|*.jpg;*.jpeg|(*.tif)|*.tif;*.tiff|(*.png)|*.png|(*.pdf)|*.pdf"
    Public NotePadFilter As String = "Rich-Text|*.rtf|Text (*.txt)|*.txt"
    Public maxAddFields As Integer = 50
    ''' <summary>
    ''' Sized from maxAddFields when the module initializes: 51 entries, indices 0 to 50; changing
    ''' maxAddFields later does not resize these arrays.
    ''' </summary>
    Public addData1(maxAddFields) As String
    Public addData2(maxAddFields) As String
    Public maximalesGesichtsfeld As Integer = 60
    Public minimalesGesichtsfeld As Integer = 8
    Public minimalerLinienAbstand As Double = 0.8
    Public kontextHilfe As Boolean = False
    Public PwdIsOk As Boolean = False
    Public AutoSave As Boolean = False
    Public AutoBackup As Boolean = False
    Public SelLineBehave As Boolean = False
    Public SelLineThick As Single = 1
    Public autoUpdate As Boolean = True
    Public autoMailImport As Boolean = False
    Public autoMailImportTime As Integer = 15
    Public AutoMailImportActive As String = ""
    Public saveActive As Boolean = False
    Public loadActive As Boolean = False
    Public printActive As Boolean = False
    Public ResizeActive As Boolean = False
    Public curEinheit As String = "cm" ' / mm / inch
    Public CurrentInversStateRA As Boolean = False
    Public CurrentInversStateLA As Boolean = False
    Public ImMaster As Boolean = False
    Public bWatchDistance As Boolean = False
    Public bUseDistance As Boolean = False
    Public bAutoSpacing As Boolean = False
    Public MaskPatName As Boolean = False
    Public UseKdNrInTree As Boolean = True
    Public sDistComPort As String = ""

    Public testStartCount As Integer = 0
    Public UserDateiname As String = ""
    Public DrMailAddress As String = ""
    Public tmpLangFile As String = ""
    Public forcePrgEnd As Boolean = False
    Public NewVersionFirstRun As Boolean = False

    Public seperateName As Boolean = False
    Public keepMetaDraw As Boolean = False

    Public MouseCalibX As Integer = 0
    Public MouseCalibY As Integer = 0
    Public LineCalibX As Integer = 0
    Public LineCalibY As Integer = 0
    Public CalibrationMode As Boolean = False
    Public CalibPointD As Integer = 15
    Public Calibfocol As Color = Color.CornflowerBlue
    ''' <summary>
    ''' Pen and brush take Calibfocol's value at initialization, so assigning a new Calibfocol later
    ''' does not recolour them.
    ''' </summary>
    Public CalibPen As Pen = New Pen(Calibfocol, 1)
    Public CalibBrush As Brush = New SolidBrush(Calibfocol)


    Public debugMode As Boolean = False
    Public shortC3 As String = "(C3)"
    Public TreeviewSelectCol As Color = Color.Yellow
    Public TreeviewNormalCol As Color = Color.Empty

    Public SpacingTolYellow As Integer = 20
    Public SpacingTolRed As Integer = 50
    Public SpacingKorr As Integer = 0
    Public currentPatValues As String = ""

    Public ignoreNetwork As Boolean = False
    Public ignoreNetworkDefault As String = ""
    Public colHintText As Color = Color.LightGray
    Public colText As Color = Color.Black
    Public SmoothMode As System.Drawing.Drawing2D.SmoothingMode = Drawing2D.SmoothingMode.HighQuality
    Public LastInversStat As Integer = 0
    Public hFett As Boolean = False
    Public vFett As Boolean = False
    Public mouseClickYes As Boolean = False
    Public LineStep As Integer = 0
    Public MouseDelay As Integer = 500
    Public LastEditLine As Integer = 0
    Public LastEdLineHValue As Integer = 0
    Public LastEdLineVValue As Integer = 0
    Public LastX As Integer = 0
    Public LastY As Integer = 0
    Public SelHori As Integer = -1
    Public SelVert As Integer = -1
    Public HasChanged As Boolean = False
    Public FiNa As String = ""
    Public PrivateKeyFile As String = ""
    Public PublicKeyFile As String = ""
    Public SplashScreenTitle As String = ""
    Public SplashScreenMotto As String = ""
    Public MerkLastEye As Boolean = False
    Public MerkInversView As Boolean = False

    Public LastEditLineV As Integer = 0
    Public LastEditLineH As Integer = 0
    Public iDrawScotomCount As Integer = 0
    Public iscotomdrawMax As Integer = 500
    ''' <summary>
    ''' Sized from iscotomdrawMax at initialization, giving 501 points, indices 0 to 500.
    ''' </summary>
    Public scotmanuell(iscotomdrawMax) As Point
    Public scotomOverLapCount As Integer = 0
    Public watchlogwaiting As Boolean = False
    Public dontunlockTVlock As Boolean = False
    Public ZoomFaktorAmsler As Double = 1.0
    Public MyAFeldDim As Integer = 0
    Public allowDoubleMode As Boolean = False
    Public eyeOverLay As Boolean = True
    Public lastcheckTick As Long = 0
    ''' <summary>
    ''' 600000 ms is ten minutes between two automatic checks.
    ''' </summary>
    Public lastcheckDiff As Long = 600000 ' interval in ms between 2 automatic checks for update
    Public strAbstand As String = ""

    ''' <summary>
    ''' 95 percent of the primary screen height, converted to Integer; for a 1080-pixel screen this
    ''' is 1026.
    ''' </summary>
    Public WorkScreenHeight As Integer = Screen.PrimaryScreen.Bounds.Height * 0.95
    ''' <summary>
    ''' Worked through for a 1026-pixel work height: 1026 * 0.9 = 923.4, /100 = 9.234, Int gives 9,
    ''' *100 gives 900, so the value is always a whole multiple of 100.
    ''' </summary>
    Public AFeldDim As Integer = Int(WorkScreenHeight * 0.9 / 100) * 100 ' AFeldDim muss durch AnzFelder teilbar bleiben!
    ''' <summary>
    ''' Starts at maximalesGesichtsfeld, 60, and AnzFelder starts equal to it.
    ''' </summary>
    Public MaxAnzFelder As Integer = maximalesGesichtsfeld
    Public AnzFelder As Integer = MaxAnzFelder
    Public initAnzFelder As Integer = 0
    ''' <summary>
    ''' Pixel width of one grid field; with AFeldDim 900 and AnzFelder 60 this is 15.0. A field
    ''' initializer runs only once, so this value does not follow later changes to either operand.
    ''' </summary>
    Public AFeldBreite As Double = AFeldDim / AnzFelder

    Public AutoLoginFile As String = ""

    Public AmslerDegree As Double = 1.0
    Public MouseFrom As Integer = 0

    Public MinLineAbstand As Double = 0.8
    Public EyeLengthAdult As Double = 23.65
    Public EyeLengthChild As Double = 23.4
    Public VorderkammerDpt As Double = 20.0
    ''' <summary>
    ''' Optical power from eye length in mm plus a fixed anterior part: 1000 / 23.65 ≈ 42.28, + 20
    ''' gives about 62.28; the child value is 1000 / 23.4 ≈ 42.74, + 20 gives about 62.74.
    ''' </summary>
    Public EyeLengthAdultDpt As Double = (1 / EyeLengthAdult) * 1000 + VorderkammerDpt
    Public EyeLengthChildDpt As Double = (1 / EyeLengthChild) * 1000 + VorderkammerDpt

    Public FlickerTimeinSec As Double = 2
    Public flickerMax As Integer = 4
    Public flickerPointer As Integer = 0
    ''' <summary>
    ''' Four file name slots, indices 0 to 3, one for each flicker step up to flickerMax.
    ''' </summary>
    Public flickerFina(flickerMax - 1) As String
    Public flickerAuto As Boolean = False
    Public MsgRet As Integer = 0
    Public DontAskForPrgEnd As Boolean = False
    Public scotdelta As Integer = 0
    Public roundFact As Integer = 1
    Public Werbung As New frmWebHelp

    Public base64cvn As Boolean = True

    ''' <summary>
    ''' Starts with one slot, so GetTViewData can write index 0 before it grows the array.
    ''' </summary>
    Public TView(0) As TreeViewRecord
    Public P(3) As Point
    ''' <summary>
    ''' Each array holds AnzFelder x AnzFelder cells of four Bezier points; with AnzFelder 60 at
    ''' initialization that is 60 x 60 x 4 = 14400 points, and the size does not change if AnzFelder
    ''' changes later.
    ''' </summary>
    Public AmslerBezierFeldH(AnzFelder - 1, AnzFelder - 1, 3) As Point
    Public AmslerBezierFeldV(AnzFelder - 1, AnzFelder - 1, 3) As Point
    Public AmslerBezierFeldHlA(AnzFelder - 1, AnzFelder - 1, 3) As Point
    Public AmslerBezierFeldVlA(AnzFelder - 1, AnzFelder - 1, 3) As Point
    Public AmslerBezierFeldHrA(AnzFelder - 1, AnzFelder - 1, 3) As Point
    Public AmslerBezierFeldVrA(AnzFelder - 1, AnzFelder - 1, 3) As Point
    Public AmslerBezierFeldHd(AnzFelder - 1, AnzFelder - 1, 3) As Point
    Public AmslerBezierFeldVd(AnzFelder - 1, AnzFelder - 1, 3) As Point
    Public scotomaMax As Integer = 50
    ''' <summary>
    ''' Up to 50 scotoma entries of five integers each, as separate sets for the current view, the d
    ''' variant and the left and right eyes, plus matching _Meta sets.
    ''' </summary>
    Public scotoma(scotomaMax - 1, 4) As Integer
    Public scotomad(scotomaMax - 1, 4) As Integer
    Public scotomaLA(scotomaMax - 1, 4) As Integer
    Public scotomaRA(scotomaMax - 1, 4) As Integer
    Public scotoma_Meta(scotomaMax - 1, 4) As Integer
    Public scotomad_Meta(scotomaMax - 1, 4) As Integer
    Public scotomaLA_Meta(scotomaMax - 1, 4) As Integer
    Public scotomaRA_Meta(scotomaMax - 1, 4) As Integer
    Public scotomaCur As Integer = 0
    Public scotomaCur_Meta As Integer = 0
    Public scotomaOld As Integer = 0
    Public scotomaOld_Meta As Integer = 0
    Public minAFeldDim As Double = 0
    Public BruteForcePassWordFile As String = ""
    Public iCaptionHeight As Integer = 0
    Public xmlPrv As String = ""
    Public xmlPub As String = ""
    Public Timer5 As Integer = 0
    Public FlickerMode As Boolean = False
    Public searchStr As String = ""
    Public howToUseLoginFrm As loginas = loginas.login
    Public ShowTreeviewPerm As Boolean = False
    Public winPadding As Integer = 20
    Public FormBorderWidth As Integer = 0
    Public FormTitlebarHeight As Integer = 0
    ''' <summary>
    ''' Converts AmslerDegree from degrees to radians with pi/180 before taking the tangent; for 1.0
    ''' degree the result is about 0.01746. It is evaluated only once, at initialization.
    ''' </summary>
    Public tanXdeg As Double = Math.Tan(AmslerDegree * pi / 180)
    Public iXdpi As Integer = 0
    Public iYdpi As Integer = 0
    Public ppix As Single = 0
    Public ppiy As Single = 0
    Public AccFile As String = ""
    Public PatDBFile As String = ""
    Public PatNamesFile As String = ""
    Public ProtocolFile As String = ""
    Public NetTreeviewHasChanged As Boolean = False
    Public TreeviewHasChanged As Boolean = False
    Public bDistincm As Boolean = True
    Public CurrentUser As String = Environment.UserName
    Public CurrentUserAndHost As String = Environment.UserDomainName.ToString & "\" & Environment.UserName.ToString
    Public sBackupPath As String = ""
    Public EcoPrint As Boolean = False
    Public escKey As Boolean = False
    Public jpgExt1 As String = ".RA.jpg"
    Public jpgExt2 As String = ".02.jpg"
    Public jpgExt As String = ".jpg"
    Public EncFrom As Integer = 0
    Public LANLETRAPort As Integer = 13013
    Public cb3DKeySyncVal As Boolean = True
    Public lCheckDone As Boolean = False
    Public Exp3DAnzeige As Boolean = False
    Public kDown As Keys = Keys.Down
    Public kUp As Keys = Keys.Up
    Public kLeft As Keys = Keys.Left
    Public kRight As Keys = Keys.Right
    Public kPageDown As Keys = Keys.PageDown
    Public kPageUp As Keys = Keys.PageUp
    Public CalcMethod As Integer = 0
    Public DataOnWebDAV As Boolean = False
    Public WebDAVURL As String = ""
    Public WebDAVPort As Integer = 443
    Public LastPathOCT As String = ""
    Public LastPathLANLETRA As String = ""
    Public immedPatStamm As Boolean = False

    ''' <summary>
    ''' Runs once, before the module's members are first used, and fills DemoSD with fixed sample
    ''' data; it also sets aktuellesFileFormat to the character 7.
    ''' </summary>
    Sub New()
        DemoSD.KdNr = "1234567890"
        DemoSD.Vorname = "George"
        DemoSD.NachName = "Michael"
        DemoSD.Plz = "1234567890"
        DemoSD.Ort = "Heaven"
        DemoSD.Salutation = "Mr."
        DemoSD.Title = "Dr."
        DemoSD.Sex = "male"
        DemoSD.Strasse = "Main Street"
        DemoSD.BDay = "01.01.1963"
        DemoSD.EMail = "gm@heavens-gate.example"
        DemoSD.Mobile = "+1 000 000 000"
        DemoSD.Tel = "+1 000 000 001"
        aktuellesFileFormat = "7"c
    End Sub


    ''' <summary>
    ''' Walks up from the selected node to its root, for nodes at levels 0 to 2, and returns the
    ''' root's index among the top-level nodes; with no selection, or a deeper selection, it returns
    ''' 0, the same as for the first root.
    ''' </summary>
    Public Function GetTViewSelectedIndex(ByVal TV As TreeView) As Integer
        If Not IsNothing(TV.SelectedNode) Then
            Dim topNode As New TreeNode
            If TV.SelectedNode.Level = 2 Then
                topNode = TV.SelectedNode.Parent.Parent
                Return TV.Nodes.IndexOf(topNode)
            End If
            If TV.SelectedNode.Level = 1 Then
                topNode = TV.SelectedNode.Parent
                Return TV.Nodes.IndexOf(topNode)
            End If
            If TV.SelectedNode.Level = 0 Then
                topNode = TV.SelectedNode
                Return TV.Nodes.IndexOf(topNode)
            End If
            Return 0
        End If
        Return 0
    End Function


    ''' <summary>
    ''' Reads PatDBFile as a sequence of length-prefixed encrypted strings, seven per record,
    ''' decrypts each with aesKey and copies the complete records into TView. On return TViewLastrec
    ''' holds the number of records stored.
    ''' </summary>
    Public Sub GetTViewData()
        Dim tviewrec As TreeViewRecord = Nothing
        Dim itmp As Integer = 0
        Dim valstr As String = "init"
        Dim subval() As String
        Dim ErrorNo As Integer = 0
        Dim ErrorDescription As String = ""

        ' Any runtime error jumps to ERR1, which logs it or sets Abbruch and then resumes at the
        ' statement after the one that failed, so one bad field does not end the read.
        On Error GoTo ERR1

        WriteLog("ModLANLETRA.GetTViewData", dLogMode)

        ' If the database file is missing, TView is left as it is and only TViewLastrec is set.
        If FileEx(PatDBFile) Then

            ' A file that cannot be opened leaves TView as it was.
            TViewFS = Nothing
            TViewFS = New FileStream(PatDBFile, FileMode.Open, FileAccess.Read)
            If IsNothing(TViewFS) Then Exit Sub
            TViewBR = New BinaryReader(TViewFS)
            TViewBR.BaseStream.Seek(0, SeekOrigin.Begin)
            ' The loop stops at end of stream, when Abbruch is set, or once a record's value
            ' string decrypts to empty; that last record is read but not stored.
            While (TViewFS.Position < TViewFS.Length And valstr.Length > 0 And Not Abbruch)

                tviewrec = New TreeViewRecord
                tviewrec.PatKey = ""
                ' Lets pending window messages be handled during a long read.
                System.Windows.Forms.Application.DoEvents()
                ' Each ReadString consumes one length-prefixed string. A record whose key decrypts
                ' to empty uses up only this one string before the loop tries the next.
                tviewrec.PatKey = cvtUTF82ASCII(DecryptAESString2String(TViewBR.ReadString, aesKey))
                If tviewrec.PatKey.Length > 0 Then

                    valstr = DecryptAESString2String(TViewBR.ReadString, aesKey)
                    If valstr.Length > 0 Then
                        ' Implicit String-to-Date conversion; if it fails, the error handler
                        ' resumes after this line and MessDate keeps its default value.
                        tviewrec.MessDate = valstr
                    End If

                    valstr = DecryptAESString2String(TViewBR.ReadString, aesKey)
                    If valstr.Length > 0 Then
                        ' The value string holds up to seven parts, in this order: eye, MetaGes,
                        ' MetaD, MetaE, MetaA, Scotom, Spacing; a string with three parts sets
                        ' only Eye, MetaGes and MetaD and leaves the rest at 0. Scotom and Spacing
                        ' are read only when at least five parts exist.
                        subval = Split(valstr, dataDelim)
                        tviewrec.Eye = Val_(subval(0))
                        If subval.Length > 1 Then
                            tviewrec.MetaGes = Val_(subval(1))
                            If subval.Length > 2 Then
                                tviewrec.MetaD = Val_(subval(2))
                                If subval.Length > 3 Then
                                    tviewrec.MetaE = Val_(subval(3))
                                    If subval.Length > 4 Then
                                        tviewrec.MetaA = Val_(subval(4))
                                        If subval.Length > 5 Then tviewrec.Scotom = Val_(subval(5))
                                        If subval.Length > 6 Then tviewrec.Spacing = Val_(subval(6))
                                    End If
                                End If
                            End If
                        End If
                    Else
                        ' An empty value string gives eye 0, but the record is then not stored and
                        ' the loop ends.
                        tviewrec.Eye = 0
                    End If


                    tviewrec.FileName = cvtUTF82ASCII(DecryptAESString2String(TViewBR.ReadString, aesKey))


                    tviewrec.Remark = cvtUTF82ASCII(DecryptAESString2String(TViewBR.ReadString, aesKey))

                    tviewrec.PatName = cvtUTF82ASCII(DecryptAESString2String(TViewBR.ReadString, aesKey))

                    tviewrec.PatVorname = cvtUTF82ASCII(DecryptAESString2String(TViewBR.ReadString, aesKey))


                    If tviewrec.PatKey.Length > 0 Then

                        ' A record is copied only when both its key and its value string were
                        ' non-empty.
                        If valstr.Length > 0 Then

                            With TView(itmp)
                                .FileName = tviewrec.FileName
                                .Remark = tviewrec.Remark
                                .Eye = tviewrec.Eye
                                .MessDate = tviewrec.MessDate
                                .MetaGes = tviewrec.MetaGes
                                .MetaD = tviewrec.MetaD
                                .MetaE = tviewrec.MetaE
                                .MetaA = tviewrec.MetaA
                                .Scotom = tviewrec.Scotom
                                .Spacing = tviewrec.Spacing
                                .PatKey = tviewrec.PatKey
                                .PatName = tviewrec.PatName
                                .PatVorname = tviewrec.PatVorname
                            End With
                            ' Grows the array by 10 slots once the current slot is the last
                            ' one, so the next record always has room.
                            If itmp >= UBound(TView) Then ReDim Preserve TView(itmp + 10)
                            itmp = itmp + 1

                        End If
                    End If
                End If
            End While ' Not eof
            TViewBR.Close()
            TViewFS.Close()
            ' Holds the count of stored records, one more than the last used index.
            TViewLastrec = itmp
            ' Trims the spare slots from the growth step, so TView has exactly itmp entries; with
            ' no records the upper bound becomes -1, which is an empty array.
            ReDim Preserve TView(itmp - 1)

        Else

            ' The missing-file case reports 1 while leaving TView untouched.
            TViewLastrec = 1

        End If


        ' Reset so that a cancel from this read, including one raised by error 5, does not stop
        ' the next one at once.
        Abbruch = False

        Exit Sub

ERR1:
        ErrorNo = Err.Number
        ErrorDescription = Err.Description
        ' Error number 5 is not logged; it sets Abbruch instead, which ends the loop at its next
        ' check. Any other error is logged, and reading continues.
        If ErrorNo <> 5 Then
            WriteLog("ModLANLETRA.GetTViewData: " & ErrorDescription, logmode)
        Else
            Abbruch = True
        End If
        Resume Next

    End Sub

    ''' <summary>
    ''' Switches the form and its direct child controls between right-to-left and left-to-right, and
    ''' sets mellanoFont on each of those children. Controls nested inside containers are not
    ''' visited here. Returns False after logging if any assignment throws.
    ''' </summary>
    Public Function r2lControls(ByVal frm As Form) As Boolean
        Try
            If right2left Then
                frm.RightToLeft = RightToLeft.Yes
                ' StringAlignment.Near is used in both directions; only AlignText switches between
                ' Right and Left.
                AlignString = StringAlignment.Near
                AlignText = HorizontalAlignment.Right

                ' Only the form's direct children are changed; each also gets mellanoFont.
                For Each C As Windows.Forms.Control In frm.Controls
                    C.RightToLeft = RightToLeft.Yes
                    C.Font = mellanoFont
                Next
            Else
                frm.RightToLeft = RightToLeft.No
                AlignString = StringAlignment.Near
                AlignText = HorizontalAlignment.Left
                For Each C As Windows.Forms.Control In frm.Controls
                    C.RightToLeft = RightToLeft.No
                    C.Font = mellanoFont
                Next
            End If
            r2lControls = True
        Catch ex As Exception
            WriteLog("ModLANLETRA.r2lControls: " & ex.Message, logmode)
            r2lControls = False
        End Try
    End Function


    ''' <summary>
    ''' Shows frmDialog modally over frm with the given message, title and checkbox captions, and
    ''' returns the dialog result; the two checkbox states come back through retcb1 and retcb2.
    ''' </summary>
    Public Function MsgBoxMod(ByVal frm As Form, ByRef retcb1 As Boolean, ByRef retcb2 As Boolean, ByVal Message As String, Optional ByVal Title As String = "", Optional ByVal buttons As MessageBoxButtons = MessageBoxButtons.OK, Optional ByVal cb1Text As String = "", Optional ByVal cb2Text As String = "") As DialogResult

        Dim f4 As New frmDialog
        Dim r As DialogResult = DialogResult.None

        f4.CheckBox1.Text = cb1Text
        f4.CheckBox2.Text = cb2Text

        f4.lblMsg.Text = Message
        f4.Text = Title
        ' Only OK and OKCancel set button visibility; any other value leaves the buttons as the
        ' dialog's designer set them.
        Select Case buttons
            Case MessageBoxButtons.OK
                f4.OK_Button.Visible = True
                f4.Cancel_Button.Visible = False
            Case MessageBoxButtons.OKCancel
                f4.OK_Button.Visible = True
                f4.Cancel_Button.Visible = True
        End Select


        r = f4.ShowDialog(frm)
        ' The checkbox states are read before Dispose, because the form's controls are released
        ' after it.
        retcb1 = f4.CheckBox1.Checked
        retcb2 = f4.CheckBox2.Checked
        f4.Dispose()

        MsgBoxMod = r

    End Function


    ''' <summary>
    ''' Counts the leading entries whose PatKey is not Nothing, shrinks the caller's array to that
    ''' many and sorts it with OccurrencesComparer. Arrays with an upper bound of 1 or less are left
    ''' unchanged. An empty-string key counts as filled; only Nothing ends the count.
    ''' </summary>
    Public Sub sortDataStructure(ByRef Struktur() As TreeViewRecord, ByVal wonach As Integer)
        Try
            Dim idx As Integer = 0
            Dim upper As Integer = UBound(Struktur)
            If upper > 1 Then
                While idx <= upper AndAlso Not IsNothing(Struktur(idx).PatKey)
                    idx = idx + 1
                End While
                ' For example, with upper bound 5 and keys in entries 0 to 3, idx stops at 4 and
                ' the array becomes entries 0 to 3. If entry 0 has no key, idx is 0 and the array
                ' becomes empty.
                ReDim Preserve Struktur(idx - 1)
                Array.Sort(Of TreeViewRecord)(Struktur, New OccurrencesComparer)
            End If
        Catch ex As Exception
            WriteLog("modLANLETRA.sortDataStructure: " & ex.Message, logmode, 0, 0, True)
        End Try
    End Sub


    ''' <summary>
    ''' Assigning a node sorter makes the TreeView re-sort all of its nodes with NodeSorter; an
    ''' empty tree is left unchanged, and the progress bar, if one is given, is reset to 0.
    ''' </summary>
    Public Sub SortTreeviewFast(ByRef tv As TreeView, ByVal pgb As ToolStripProgressBar)
        If IsNothing(tv.Nodes) Then
            Exit Sub
        End If
        If tv.Nodes.Count = 0 Then
            Exit Sub
        End If
        tv.TreeViewNodeSorter = New NodeSorter
        tv.Refresh()
        If Not IsNothing(pgb) Then
            pgb.Value = 0
        End If
    End Sub


#End Region
End Module
