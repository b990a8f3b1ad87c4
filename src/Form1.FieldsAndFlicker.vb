' Handles this form's input fields, menu items and timers. EMail1, EMail2, cmbPatientText and RTB1
' show a hint string from St while empty and recolour or persist their text on focus and
' validation events. Timer5min periodically rebuilds today's file name, autosaves changed data and
' refreshes status. The flicker commands list the newest .akf files of this domain into
' flickerFina, and TimerFlicker loads them one after another. Flickern must run first, because it
' fills that list before the timer starts.
Imports System.IO
Imports Microsoft.Win32
Imports System.Drawing.Imaging
Imports System.Threading

Partial Public Class Form1

    Friend WithEvents AutoLoginToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' Fires the periodic housekeeping in Timer5min_Tick, which turns it off while it works and
    ''' back on only while the form is enabled.
    ''' </summary>
    Friend WithEvents Timer5min As System.Windows.Forms.Timer
    ''' <summary>
    ''' Drives automatic cycling through flickerFina; Flickern sets its interval and turns it on or
    ''' off.
    ''' </summary>
    Friend WithEvents TimerFlicker As System.Windows.Forms.Timer

    ''' <summary>
    ''' Scans for a fixed marker: the same three bytes repeated five times. Returns the index of the
    ''' first byte after the marker, or -1 if the marker is absent. The test n &lt; intVgl - 15
    ''' keeps n + 14 inside the array; for 20 bytes, intVgl is 19, so n runs only to 3 and the
    ''' highest index read is 17. On an error the handler logs it and resumes at the next statement.
    ''' </summary>
    Private Function RSAAttached(ByVal binFina() As Byte) As Integer
        On Error GoTo ErrorHandler : BasicFunc.WriteLog("Do Form1_RSAAttached", 999, 0, 0, True)

        Dim intVgl As Integer
        RSAAttached = -1
        intVgl = binFina.Length - 1

        For n As Integer = 0 To intVgl
            If binFina(n) = &HEF And n < intVgl - 15 Then
                If binFina(n + 1) = &HBF And binFina(n + 2) = &HBA And
                        binFina(n + 3) = &HEF And binFina(n + 4) = &HBF And binFina(n + 5) = &HBA Then
                    If binFina(n + 6) = &HEF And binFina(n + 7) = &HBF And binFina(n + 8) = &HBA Then
                        If binFina(n + 9) = &HEF And binFina(n + 10) = &HBF And binFina(n + 11) = &HBA Then
                            If binFina(n + 12) = &HEF And binFina(n + 13) = &HBF And binFina(n + 14) = &HBA Then
                                ' The match starts at n and is 15 bytes long, so n + 15 is the
                                ' first byte after it. Only the first occurrence counts.
                                RSAAttached = n + 15
                                Exit For
                            End If
                        End If
                    End If
                End If
            End If
        Next

        Exit Function
ErrorHandler:
        BasicFunc.WriteLog("Form1.RSAAttached", 5, Err.Number, 0, True)
        Resume Next
    End Function

    Sub redrawControls()
        On Error GoTo ErrorHandler : BasicFunc.WriteLog("Do Form1_redrawControls", 1001, 0, 0, True)

        ' Waits through Pause2(100) before taking focus back.
        Pause2(100) : Me.Focus() : Exit Sub

ErrorHandler:
        BasicFunc.WriteLog("Form1." & "redrawControls", logmode, Err.Number, 0, True)
        Resume Next
    End Sub

    Sub ZoomAmsler()
        On Error GoTo ErrorHandler : BasicFunc.WriteLog("Do Form1_ZoomAmsler", 999, 0, 0, True)

        Dim tmp As Double
        Dim rect As Rectangle = System.Windows.Forms.Screen.AllScreens(BiggestScreen).Bounds
        tmp = Int(rect.Height * 0.9 / 100) * 100 / AFeldDim
        ' Cell width is the field size split evenly among the cells; for example, AFeldDim 500
        ' with AnzFelder 10 gives 50.
        AFeldBreite = AFeldDim / AnzFelder : Exit Sub

ErrorHandler:
        BasicFunc.WriteLog("Form1.ZoomAmsler", 5, Err.Number, 0, True)
        Resume Next
    End Sub

    Private Sub EMail1_Click(sender As Object, e As EventArgs) Handles EMail1.Click
        EMail1_GotFocus(sender, e)
    End Sub

    Private Sub EMail1_GotFocus(sender As Object, e As EventArgs) Handles EMail1.GotFocus
        ' St(99) is the hint text. Selecting all of it lets the first keystroke replace the hint.
        If EMail1.Text = St(99) Then
            EMail1.SelectionStart = 0
            EMail1.SelectionLength = Len(EMail1.Text)
        End If
    End Sub

    ''' <summary>
    ''' An empty box gets its hint back. Text that fails IsEmail but is not the hint is copied into
    ''' MyMailAddress here. Valid addresses are stored by EMail1_Validated instead.
    ''' </summary>
    Private Sub EMail1_LostFocus(sender As Object, e As EventArgs) Handles EMail1.LostFocus
        If EMail1.Text.Length = 0 Then EMail1.Text = St(99)
        If clsNetwork.IsEmail(EMail1.Text) And EMail1.Text <> St(99) Then
            EMail1.ForeColor = Color.Black
        ElseIf EMail1.Text = St(99) Then
            EMail1.ForeColor = licol
        Else
            MyMailAddress = EMail1.Text
            EMail1.ForeColor = Color.Black
        End If
    End Sub

    Private Sub EMail1_TextChanged(sender As Object, e As EventArgs) Handles EMail1.TextChanged
        If EMail1.Text <> St(99) Then EMail1.ForeColor = Color.Black Else EMail1.ForeColor = licol
    End Sub

    Private Sub EMail1_Validated(sender As Object, e As EventArgs) Handles EMail1.Validated
        If clsNetwork.IsEmail(EMail1.Text) Then
            ' Only text that passes IsEmail is written to the ini file and kept in MyMailAddress.
            ' Calling TextChanged afterwards recolours the box.
            WriteToIniFile(iniFile, "System", "MyMail", EMail1.Text, 3L, False, "", 0)
            MyMailAddress = EMail1.Text : EMail1_TextChanged(sender, e)
        ElseIf EMail1.Text <> St(99) And EMail1.Text.Length <> 0 Then
            MsgBox_(mellanoFont, St(175), Me, MessageBoxButtons.OK, St(39), MessageBoxIcon.Exclamation)
        End If
    End Sub

    Private Sub EMail2_Click(sender As Object, e As EventArgs) Handles EMail2.Click
        EMail2_GotFocus(sender, e)
    End Sub

    Private Sub EMail2_GotFocus(sender As Object, e As EventArgs) Handles EMail2.GotFocus
        ' Same hint scheme as EMail1, using St(131) for the second address.
        If EMail2.Text = St(131) Then
            EMail2.SelectionStart = 0
            EMail2.SelectionLength = Len(EMail2.Text)
        End If
    End Sub

    Private Sub EMail2_LostFocus(sender As Object, e As EventArgs) Handles EMail2.LostFocus
        ' A non-email, non-hint entry is kept in DrMailAddress. Valid entries are saved by
        ' EMail2_Validated under the DrMail key.
        If EMail2.Text.Length = 0 Then EMail2.Text = St(131)
        If clsNetwork.IsEmail(EMail2.Text) And EMail2.Text <> St(131) Then
            EMail2.ForeColor = Color.Black
        ElseIf EMail2.Text = St(131) Then
            EMail2.ForeColor = licol
        Else
            DrMailAddress = EMail2.Text
            EMail2.ForeColor = Color.Black
        End If
    End Sub

    Private Sub EMail2_TextChanged(sender As Object, e As EventArgs) Handles EMail2.TextChanged
        If EMail2.Text <> St(131) Then EMail2.ForeColor = Color.Black Else EMail2.ForeColor = licol
    End Sub

    Private Sub EMail2_Validated(sender As Object, e As EventArgs) Handles EMail2.Validated
        If clsNetwork.IsEmail(EMail2.Text) Then
            WriteToIniFile(iniFile, "System", "DrMail", EMail2.Text, 3L, False, "", 0)
            DrMailAddress = EMail2.Text : EMail2_TextChanged(sender, e)
        ElseIf EMail2.Text <> St(131) And EMail2.Text.Length <> 0 Then
            MsgBox_(mellanoFont, St(175), Me, MessageBoxButtons.OK, St(39), MessageBoxIcon.Exclamation)
        End If
    End Sub

    Private Sub Text1_Click(sender As Object, e As EventArgs) Handles cmbPatientText.Click
        Text1_GotFocus(sender, e)
    End Sub

    Private Sub Text1_GotFocus(sender As Object, e As EventArgs) Handles cmbPatientText.GotFocus
        ' The hint comparison ignores case, unlike the exact comparisons in the other handlers.
        If LCase(cmbPatientText.Text) = LCase(St(74)) Then
            cmbPatientText.SelectionStart = 0
            cmbPatientText.SelectionLength = Len(cmbPatientText.Text)
        End If
    End Sub

    Private Sub Text1_LostFocus(sender As Object, e As EventArgs) Handles cmbPatientText.LostFocus
        If cmbPatientText.Text.Length = 0 Then cmbPatientText.Text = St(74)
        ' Real names are reformatted by formatNameText before being saved as MyName, so the saved
        ' value is the formatted one.
        If cmbPatientText.Text.Length > 0 And cmbPatientText.Text <> St(74) Then
            cmbPatientText.Text = formatNameText(cmbPatientText.Text, 0)
            WriteToIniFile(iniFile, "System", "MyName", cmbPatientText.Text, 3L, False, "", 0)
        End If
    End Sub

    Private Sub Text1_TextChanged(sender As Object, e As EventArgs) Handles cmbPatientText.TextChanged
        ' cmbPatient falls back to the domain user name and is overwritten only when real text is
        ' present. If the hint is shown, cmbPatient keeps the domain name.
        cmbPatient.Text = Environment.UserDomainName.ToString()
        If cmbPatientText.Text <> St(74) Then
            cmbPatientText.ForeColor = Color.Black
            cmbPatient.Text = cmbPatientText.Text
        Else
            cmbPatientText.ForeColor = licol
        End If
    End Sub

    Private Sub RTB1_GotFocus(sender As Object, e As EventArgs) Handles RTB1.GotFocus
        Try
            RTB1.ForeColor = colText
            If RTB1.Text = St(25) Then
                RTBTxtChanged = False
                RTB1.Text = ""
                RTB1.ForeColor = colHintText
            End If

        Catch ex As Exception
            BasicFunc.WriteLog("Form1.RTB1_GotFocus: " & ex.Message, logmode, 0, 0, True)
        End Try
    End Sub

    Private Sub RTB1_LostFocus(sender As Object, e As EventArgs) Handles RTB1.LostFocus
        Try
            RTB1.ForeColor = colText
            If RTB1.Text = "" Then
                ' RTBTxtChanged is false while the hint is written back and true afterwards. Code
                ' that reads the flag can therefore tell a hint restore apart from a user edit.
                RTBTxtChanged = False
                RTB1.ForeColor = colHintText
                RTB1.Text = St(25)
                RTBTxtChanged = True
            End If
        Catch ex As Exception
            BasicFunc.WriteLog("Form1.RTB1_LostFocus: " & ex.Message, logmode, 0, 0, True)
        End Try
    End Sub

    Private Sub RTB1_TextChanged(sender As Object, e As EventArgs) Handles RTB1.TextChanged
        ' Only real, non-empty text marks the document as changed. Putting the hint back never
        ' sets HasChanged.
        If RTB1.Text <> St(25) And RTB1.Text.Length > 0 Then HasChanged = True
        If RTB1.Text = St(25) Then RTB1.ForeColor = colHintText Else RTB1.ForeColor = colText
    End Sub

    Private Sub Label1_Click(sender As Object, e As EventArgs) Handles lblValues.Click
        ' Toggling ShowIndex takes effect only through the full CalculateAmsler recalculation that
        ' follows.
        ShowIndex = Not ShowIndex : CalculateAmsler(Me, AmslerBezierFeldH, AmslerBezierFeldV, scotoma, scotoma_Meta, TreeView1, False, False, 0)
    End Sub

    Private Sub btnMenu_Click(sender As Object, e As EventArgs) Handles btnMenu.Click
        Dim tmp As Point
        ' The menu position is built from the form's screen position plus the button's offset. A
        ' form at (100,50) with a button at (10,20) and height 25 opens the menu at (115,120).
        tmp.X = Me.Left + btnMenu.Left + 5 : tmp.Y = Me.Top + btnMenu.Top + 2 * btnMenu.Height
        ContextMenuStrip1.Show(tmp)
    End Sub

    Private Sub btnMenu_KeyUp(sender As Object, e As KeyEventArgs) Handles btnMenu.KeyUp
        Form1_KeyUp(sender, e)
    End Sub

    Private Sub SpeichernToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles SpeichernToolStripMenuItem.Click
        SaveFile(Me, "", "", True, False, Environment.UserDomainName.ToString(), True, "", False)
    End Sub

    Private Sub AnzeigenToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles AnzeigenToolStripMenuItem.Click
        cmdOpen_Click(sender, e)
    End Sub

    Private Sub VersendenToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles VersendenToolStripMenuItem.Click
        Dim tmp As String
        ' The form title is saved so it can be restored after sendMail2Professional.
        tmp = Text

        BasicFunc.ScreenMousePointer(Me, MousePointer.hourglass)
        If clsNetwork.IsEmail(MyMailAddress) Then
            BasicFunc.ScreenMousePointer(Me, MousePointer.hourglass)
            ' HasChanged is forced to true and the patient name copied in before sending, so the
            ' send routine sees current data.
            HasChanged = True : cmbPatient.Text = cmbPatientText.Text
            sendMail2Professional(Me, MsgBoxO, True, Nothing) : Text = tmp
            BasicFunc.ScreenMousePointer(Me, MousePointer.normal)
        Else
            BasicFunc.ScreenMousePointer(Me, MousePointer.normal)
            MsgBox_(mellanoFont, St(175), MsgBoxO, MessageBoxButtons.OK, St(39), MessageBoxIcon.Exclamation)
        End If
    End Sub

    Private Sub ChgPasswordToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ChgPasswordToolStripMenuItem.Click
        ChangePwd()
        ' ChangePwd may change the AutoLogin setting, so the check mark is re-read from the ini
        ' file.
        AutoLoginToolStripMenuItem.Checked = ReadFromIniFile(iniFile, "System", "AutoLogin", "false", IniRetVal.Logisch, "", 0)
    End Sub

    Private Sub AutoLoginToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles AutoLoginToolStripMenuItem.Click
        AutoLoginToolStripMenuItem.Checked = Not AutoLoginToolStripMenuItem.Checked
        If AutoLoginToolStripMenuItem.Checked Then
            WriteToIniFile(iniFile, "System", "AutoLogin", "True", 3L, False, "", 0)
            ' Enabling stores login data with strAesKey; disabling deletes AutoLoginFile.
            SaveAutoLogin(strAesKey)
        Else
            WriteToIniFile(iniFile, "System", "AutoLogin", "False", 3L, False, "", 0) : Kill_(AutoLoginFile, 3)
        End If
        ' bAutoLogin is re-read from the ini file, so it mirrors what was stored rather than the
        ' menu state.
        bAutoLogin = ReadFromIniFile(iniFile, "System", "AutoLogin", "false", IniRetVal.Logisch, "", 0)
    End Sub

    Private Sub Timer5min_Tick(sender As Object, e As EventArgs) Handles Timer5min.Tick
        Dim tmp As Exception

        ' The timer is off during the work so ticks cannot overlap. Left_ takes the first two
        ' characters of EigeneDateienPfad, the drive part of a path such as "C:\…".
        Timer5min.Enabled = False : freeOnLogDisc = GetDriveFreeSpace(Left_(EigeneDateienPfad, 2), "MB")
        UserDateiname = Environment.UserDomainName.ToString()
        If UserDateiname.Length > 0 Then
            ' The daily file is named domain name + "_" + year-month-day + ".akf". If the domain
            ' name is empty, the "LANLETRA_" prefix is used instead.
            UserDateiname = MyDocFolder + UserDateiname & "_" & CStr(Now.Year) & "-" & Format(Now.Month, "00") & "-" & Format(Now.Day, "00") & ".akf"
        Else
            UserDateiname = MyDocFolder & "LANLETRA_" & CStr(Now.Year) & "-" & Format(Now.Month, "00") & "-" & Format(Now.Day, "00") & ".akf"
        End If

        ' Saves only when autosave is on and something changed since the last save.
        If AutoSave And HasChanged Then SaveFile(Me, "", "", True, False, Environment.UserDomainName.ToString(), True, "", False)

        cmdSave.Enabled = HasChanged : If HasChanged Then cmdSave.Text = St(58) Else cmdSave.Text = ""

        If Lizenz.Length > 0 Then
            ' Navigation errors are caught and held in tmp only, so a failing page does not stop
            ' the tick.
            Try
                WebBrowser1.Navigate(getcorURL(WerbungStr, Me)) : Werbung.WebBrowser1.Refresh()
            Catch ex As Exception
                tmp = ex
            End Try
        Else
            WebBrowser1.Visible = False
        End If
        ' Re-enabling follows Me.Enabled, so housekeeping stops while the form is disabled.
        UpdateHandling(Me) : Timer5min.Enabled = Me.Enabled
    End Sub

    Private Sub FlickerToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles FlickerToolStripMenuItem.Click
        Flickern()
    End Sub

    Private Sub Flickern()
        Dim i As Integer = 0, fFlicker As Boolean

        fFlicker = False
        ' Any non-empty entry means the list is already filled; otherwise it is built first.
        For i = 0 To UBound(flickerFina)
            If Not flickerFina(i) Is Nothing Then fFlicker = True
        Next
        If Not fFlicker Then GetLastFlickerFiles()

        ' Flickering needs at least two files; otherwise message St(338) is shown.
        If checkFlickerCount() > 1 Then ' mehr als 1 File
            HasChanged = False
            If flickerAuto Then flickerAuto = False Else flickerAuto = True
            FlickerToolStripMenuItem.Checked = flickerAuto
            ' Seconds become milliseconds; a FlickerTimeinSec of 1.5 gives an interval of 1500.
            TimerFlicker.Interval = CInt(1000 * FlickerTimeinSec)
            If flickerAuto Then
                ' Turning on saves the current state first and then rebuilds the list, so the list
                ' holds the newest files. The first file is loaded right away, before the timer's
                ' first tick.
                SaveFile(Me, "", "", True, False, Environment.UserDomainName.ToString(), True, "", False)
                GetLastFlickerFiles() : nextFlickerFile(1) : TimerFlicker.Enabled = True
            Else
                ' Turning off stops the timer and reloads today's file, UserDateiname.
                TimerFlicker.Enabled = False : Pause2(100) : loadFile(Me, UserDateiname, 0, "", "", False)
            End If
        Else
            MsgBox_(mellanoFont, St(338), Me, MessageBoxButtons.OK, " ", MessageBoxIcon.Information)
        End If
    End Sub

    Private Sub TimerFlicker_Tick(sender As Object, e As EventArgs) Handles TimerFlicker.Tick
        If Not flickerAuto Then TimerFlicker.Enabled = False : Exit Sub

        ' The timer is off during loading so a slow load cannot queue further ticks.
        TimerFlicker.Enabled = False : nextFlickerFile(1) : TimerFlicker.Enabled = True
    End Sub

    Private Sub nextFlickerFile(Richtung As Integer)
        flickerPointer = flickerPointer + Richtung
        ' The pointer wraps in both directions. With flickerMax 3, stepping +1 from 2 gives 0, and
        ' stepping -1 from 0 gives 2.
        If flickerPointer > flickerMax - 1 Then flickerPointer = 0 Else If flickerPointer < 0 Then flickerPointer = flickerMax - 1

        ' Missing files are skipped without loading, and the pointer still advances.
        If FileEx(flickerFina(flickerPointer)) Then loadFile(Me, flickerFina(flickerPointer), 0, "", "", False)
    End Sub

    Private Sub GetLastFlickerFiles()
        Dim i As Integer
        Dim dT As DateTime
        Dim cDT As String, dateien() As String
        Dim mFiles() As String

        cDT = Environment.UserDomainName

        ' Only .akf files whose names contain the domain name are listed.
        dateien = GetSubFiles(MyDocFolder, "*" + cDT + "*.akf", FilesOrDirs.Files, True)

        ReDim mFiles(dateien.Length - 1)
        For i = 0 To dateien.Length - 1
            dT = File.GetLastWriteTime(dateien(i))
            ' The key "yyyyMMddHHmmss" sorts as plain text in any culture.
            cDT = dT.ToString("yyyyMMddHHmmss")
            ' Each entry is a time key, then dDelim, then the path. A file written at 14:05:09
            ' gets a key ending in 140509, and sorting on the key orders files by write time.
            mFiles(i) = cDT & dDelim & dateien(i)
        Next

        ' The sort is ascending and the array is then reversed, which puts the newest file first.
        QuickSort(mFiles, 0, mFiles.Length - 1, False) : mFiles = reversStringArray(mFiles)

        ' flickerMax shrinks permanently to the number of files found. With no files it becomes 0
        ' and flickerFina becomes empty.
        If mFiles.Length < flickerMax Then flickerMax = mFiles.Length
        ReDim flickerFina(flickerMax - 1)
        For i = 1 To flickerMax
            ' Entries are filled only when the array has more than one slot; a single slot stays
            ' unfilled.
            If flickerFina.Length > 1 Then
                If cvtNothingStr(flickerFina(i - 1)).Length = 0 Then flickerFina(i - 1) = ""
                If i - 1 < mFiles.Length Then
                    ' The text from just after the first dDelim is kept, which removes the time
                    ' key and leaves the path.
                    cDT = mFiles(i - 1) : cDT = Mid_(cDT, InStr(cDT, dDelim) + dDelim.Length, 0)
                    flickerFina(i - 1) = cDT
                End If
            End If
        Next
    End Sub

End Class
