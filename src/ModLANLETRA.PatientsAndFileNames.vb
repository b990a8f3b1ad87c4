' Builds file names for saved measurement profiles, adds patient names to the form's patient list,
' fetches public keys by e-mail address with a local cache, and clears lock entries on measurement
' files. Public keys come from a primary URL, then a backup URL, and an INI file is kept as the
' offline copy. Lock state lives in the NETini "Lock Time" section, keyed by file name.
Imports System.Security.Cryptography
Imports System.DirectoryServices
Imports System.Management
Imports System.IO.Compression
Imports WindowsApplication1.clsNetwork
Imports WindowsApplication1.BasicFunc

Partial Module ModLANLETRA

    ''' <summary>
    ''' berechnet die Messpunkte 
    ''' </summary>
    Function Calculate2Amsler(ByRef frm As Form1, ByRef tv As TreeView, ByVal bRetNurTexte As Boolean) As String
        Dim ret As String = ""
        ' The two field sets run in a fixed order, the "l" set with index 1 and then the "r" set
        ' with index 2. The results of both are joined with MyDeli.
        CalculateAmsler(frm, AmslerBezierFeldHlA, AmslerBezierFeldVlA, scotomaLA, scotomaLA_Meta, tv, bRetNurTexte, False, 1)
        CalculateAmsler(frm, AmslerBezierFeldHrA, AmslerBezierFeldVrA, scotomaRA, scotomaRA_Meta, tv, bRetNurTexte, False, 2)
        ret = getCurrentPatValues(0) + BasicFunc.MyDeli + getCurrentPatValues(1)
        Calculate2Amsler = ret
    End Function

    ''' <summary>
    ''' P füllen nach Namen
    ''' am Ende init aufrufen
    ''' </summary>
    Sub cmbPatAdd(ByRef frm As Form1, ByVal strName As String)
        Try
            ' The name is formatted before the duplicate check, so the check and the stored entry
            ' use the same form of the name.
            Dim strNameMod As String = formatNameText(strName, 0)
            Dim pst As StammPatDataStrk 'akt. Pat
            pst = GetNamesFromStamm(strNameMod)
            ' A name already in the list is not added again. Empty names are never added.
            Dim idx As Integer = frm.cmbPatient.FindStringExact(strNameMod)
            ' FindStringExact returns -1 when there is no match, so only new, non-empty names are
            ' added and the data is marked as changed.
            If idx < 0 And (strNameMod.Length > 0) Then
                frm.cmbPatient.Items.Add(strNameMod)
                StammPat.DatahasChanged = True
            End If
        Catch ex As Exception
            ' Any error is logged and swallowed, so the caller never sees an exception from here.
            WriteLog("ModLANLETRA.cmbPatAdd: " + ex.Message, logmode, 0, 0, True)
        End Try
    End Sub

    Function GetPubKey(ByVal Email As String) As String
        Dim ret As String = ""
        If (Email.Length > 0) Then
            Dim res As String = ""
            Dim strUri As String = UrlPubKeys + Email
            res = clsNetwork.GetHttpFile(strUri, False, "", 5000, "")
            ' The INI cache is read only when no file is downloaded. If the primary file is empty,
            ' the backup URL is tried, and an empty result there returns an empty string without
            ' falling back to the cache.
            If FileEx(res) Then
                ret = GetTextFile(res, CodePages._Default, True, vbCrLf)
                If ret.Length = 0 Then
                    ' Backup
                    strUri = UrlPubKeysBck + Email
                    res = clsNetwork.GetHttpFile(strUri, False, "", 5000, "")
                    If FileEx(res) Then
                        ret = GetTextFile(res, CodePages._Default, True, vbCrLf)
                        If ret.Length > 0 Then WriteToIniFile(myPubKeyFile, Email, "PubKey", ret, 3L, False, "", 0)
                    End If
                Else
                    ' Each successful download overwrites the cached key for this e-mail section.
                    WriteToIniFile(myPubKeyFile, Email, "PubKey", ret, 3L, False, "", 0)
                End If
            Else
                ret = CStr(ReadFromIniFile(myPubKeyFile, Email, "PubKey", "", IniRetVal.Text, "", 0))
            End If
        End If
        GetPubKey = ret
    End Function

    ''' <summary>
    ''' speckern der AKF-files löschen
    ''' </summary>
    ''' <returns></returns>
    Function cleanMeasureFileLocks() As Boolean
        Dim allfil() As String
        Dim fil As String
        cleanMeasureFileLocks = False
        Dim locktime As String
        Dim CurUserHost As String = CurrentUserAndHost
        Dim CurSerial As String = cvtBase642Hex(SerialHash)
        allfil = GetSubFiles(MyDocFolder, "*" + stdFileExt, 1, True)
        fil = ""
        locktime = ""
        For i As Integer = 0 To UBound(allfil)
            fil = GetFileName(allfil(i), True, "\", False, 0)
            locktime = CStr(ReadFromIniFile(NETini, "Lock Time", fil, "", IniRetVal.Text, "", 0))
            ' "none" and "01.01.1900" both count as no lock. Any other non-empty value makes the
            ' file get unlocked.
            If locktime = "none" Then locktime = ""
            If locktime = "01.01.1900" Then locktime = ""
            If locktime.Length > 0 Then
                unlockMeasureFile(allfil(i))
            End If
        Next
    End Function

    ''' <summary>
    ''' ermittelt dass nach der Messung gespeicherte Profil
    ''' </summary>
    ''' <returns>Pfad und Name des zu öffnenden
    ''' Profils</returns>
    Public Function GetProfSaveFileName(ByRef frm As Form1, Optional ByVal ohnelfdNr As Boolean = False, Optional ByVal PatName As String = "", Optional ByVal datum As DateTime = Nothing) As String
        Dim today As String = MyDocFolder
        Dim datumS As String = ""
        Dim datumD As Date = Nothing

        datumS = Now.Year & "-" & Format(Now.Month, "00") & "-" & Format(Now.Day, "00")
        ' An omitted date stays at its default, which equals datumD, so today's date is used
        ' instead. Example: PatName "X" gives MyDocFolder & "X_" & the date as yyyy-MM-dd &
        ' stdFileExt.
        If Not (datum.Equals(datumD)) Then datumS = datum.ToString("yyyy-MM-dd")

        If PatName.Length = 0 Then
            today = today & frm.cmbPatient.Text & "_" & datumS + stdFileExt
        Else
            today = today & PatName & "_" & datumS + stdFileExt
        End If
        If Not (ohnelfdNr) Then
            ' A running number is added only when the file already exists and ohnelfdNr is False.
            If FileEx(today) Then today = AddLfdNr2Filename(today, 3, 1, "_", "")
        End If
        GetProfSaveFileName = today
    End Function

    ''' <summary>
    ''' ermittelt dass nach der Messung gespeicherte Profil ohne Pat
    ''' </summary>
    ''' <returns>Pfad und Name des zu öffnenden
    ''' Profils</returns>
    Public Function GetSaveFileName() As String
        Dim today As String = MyDocFolderLocal
        today = today & Format(Now(), "yyyyMMdd")
        ' The e-mail address is preferred as the name part, with the user name as the fallback.
        ' The existing file is not checked, so the same name results within one day.
        If MyMailAddress.Length > 0 Then
            today = today & "_" & MyMailAddress + stdFileExt
        Else
            today = today & "_" & GetUserInfo(USER_Infos.BenutzerName) + stdFileExt
        End If
        GetSaveFileName = today
    End Function


End Module
