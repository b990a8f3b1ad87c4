Imports System.IO
Imports WindowsApplication1.BasicFunc

Partial Module ModLANLETRA

    Sub sendMail2Professional(ByRef frm As Form1, MsgBoxO As Form, Optional sendviaMellano As Boolean = False, Optional displayedLabel As Label = Nothing)

        ' Nachrichten/eMail generieren:
        Dim asc As Boolean
        Dim d4e As Boolean = False
        ' The user's own AES key is kept here. aesKey is swapped for a one-time key during the
        ' save and set back both after SaveFile and in Finally, so an exception cannot leave the
        ' one-time key active.
        Dim orgKey() As Byte = aesKey
        Dim puk1 As String
        Dim tmp1 As String
        Dim babyfile As String
        Dim newfile As String
        Dim apmsg As String
        Dim Empfänger As String


        ' The user's unsaved-changes flag is kept and restored after the Try block. Forcing
        ' HasChanged to True is only so SaveFile writes the file.
        asc = HasChanged
        apmsg = ""

        If IsNothing(displayedLabel) Then
            d4e = True
        End If

        Try

            ' Empfänger in Startfenster eintippen, dann hier direkt gültige Adresse abholen
            ' und Datei an ihn senden...
            Empfänger = ReadFromIniFile(localinifile, "System", "LastReceiver", "", IniRetVal.Text)

            ' A configured doctor address always wins. Otherwise the dialog is prefilled with the
            ' last receiver, and Cancel empties the address, which skips sending entirely.
            If clsNetwork.IsEmail(DrMailAddress) Then
                Empfänger = DrMailAddress
            Else


                Dim addressDia As New frmMailAddr
                frmMailAddr.MailAddRet = Empfänger

                If addressDia.ShowDialog() = DialogResult.OK Then
                    Empfänger = frmMailAddr.MailAddRet
                Else
                    Empfänger = ""
                End If
            End If

            ' Now send Measurements as mellano file via email
            If Empfänger.Length > 0 Then
                If clsNetwork.IsEmail(Empfänger) Then

                    ScreenMousePointer(frm, MousePointer.hourglass)
                    ' Now save Data to local file
                    WriteToIniFile(localinifile, "System", "LastReceiver", Empfänger, IniType.Text)

                    ' The recipient's public key must already exist. An empty result skips the
                    ' send and shows St(197).
                    puk1 = GetPubKey(Empfänger) ' einfach RSA Public Key holen. muss vorhanden sein. existenz wurde vorher schon abgechecked
                    If puk1.Length > 0 Then

                        ' first save measurement file
                        tmp1 = clsCrypto.GenRandomBig(15) ' genrate temporary random password
                        babyfile = GetSaveFileName()
                        Kill_(babyfile)

                        aesKey = TextString2ByteArray(tmp1, CodePages.ASCII)

                        If True Then ' set HasChanged to true
                            HasChanged = True
                        End If

                        If SaveFile(frm, frm.cmbPatient.Text, babyfile, otherkeyword:=True) = False Then Exit Try

                        aesKey = orgKey ' reset org - same as: aesKey = origKey

                        ' now encrypt file
                        Dim apfile As String
                        apfile = babyfile & ".pwd"
                        SavePwd(apfile, puk1, tmp1)

                        ' now assemble files
                        Dim assembled As Boolean

                        ' The encrypted measurement and the wrapped password are merged into one
                        ' .RSA file. Only on success are both parts deleted, so the bundle is the
                        ' only file left to send.
                        assembled = AssembleFiles(babyfile, apfile, babyfile & ".RSA")

                        If assembled Then
                            ScreenMousePointer(frm, MousePointer.hourglass)
                            If FileEx(babyfile) Then
                                Kill_(babyfile)
                            End If

                            babyfile = babyfile & ".RSA"
                            Kill_(apfile)

                            ' When DrMailAddress holds the St(131) text, it is replaced by this
                            ' receiver, so later sends skip the address dialog.
                            If DrMailAddress = St(131) Then DrMailAddress = Empfänger

                            ScreenMousePointer(frm, MousePointer.hourglass)

                            If sendviaMellano = True Then

                                newfile = MyDocFolder & Format(Date.Now, "yyyyMMddHHmm") & "_" & Replace(Empfänger, "@", "_at_") & ".akf.RSA"
                                MoveFile(babyfile, newfile, False, False, 1)
                                Dim responsexml As String = clsNetwork.PostHttpFile(smtpURL & "?email=" & MyMailAddress, newfile, "POST")

                                ' Any reply containing "false" in any case counts as failure.
                                ' Every other reply, including an empty one, is reported as sent.
                                ' The local copy is deleted either way.
                                If InStr(responsexml, "false", CompareMethod.Text) > 0 Then
                                    MsgBox_(mellanoFont, St(76) & vbNewLine & """" & Empfänger & """", MsgBoxO, MessageBoxButtons.OK, St(39), MessageBoxIcon.Exclamation)
                                Else
                                    MsgBox_(mellanoFont, St(176) & vbNewLine & """" & Empfänger & """", MsgBoxO, MessageBoxButtons.OK, St(65), MessageBoxIcon.Information)
                                End If

                                Kill_(newfile)

                            ElseIf CBool(ReadFromIniFile(iniFile, "System", "MyMailHostChecked", "0", IniRetVal.Logisch)) Then


                                Dim att(0) As String

                                att(0) = babyfile

                                ' MyMailAddress may be stored with _at_, so it is turned back into
                                ' @ for sender and signature. An empty return means the mail went
                                ' out.
                                apmsg = clsNetwork.SendMailext(Replace(MyMailAddress, "_at_", "@"), Empfänger, "", "", "Encrypted akf", "Please find attached my measurement..." & vbCrLf & "Best Regards" & vbCrLf & Replace(MyMailAddress, "_at_", "@"), att, MyMailHost, MyMailPort, MyMailUser, MyMailPwd, MyMailSSL, 30000)

                                If apmsg.Length = 0 Then
                                    MsgBox_(mellanoFont, St(176) & vbNewLine & Empfänger, MsgBoxO, MessageBoxButtons.OK, St(65), MessageBoxIcon.Information)
                                Else
                                    MsgBox_(mellanoFont, St(76) & vbNewLine & apmsg, MsgBoxO, MessageBoxButtons.OK, St(39), MessageBoxIcon.Exclamation)
                                End If
                            Else
                                ' Without a checked SMTP host, the bundle is handed to the default
                                ' mail client and stays on disk as the attachment.
                                CreateEmail(Empfänger, "Encrypted akf", "Im Anhang finden Sie die Datei" & vbNewLine & babyfile, babyfile)

                            End If
                        End If
                    Else
                        MsgBox_(mellanoFont, St(197), MsgBoxO, MessageBoxButtons.OK, St(39), MessageBoxIcon.Exclamation)
                    End If

                Else
                    MsgBox_(mellanoFont, St(76), MsgBoxO, MessageBoxButtons.OK, St(39), MessageBoxIcon.Exclamation)
                End If


            End If

        Catch ex As Exception
            ' Errors are only logged; the user sees no message.
            WriteLog("ModLANLETRA.sendMail2Professional: " & ex.Message, logmode)
        Finally
            ' reset orgKey
            aesKey = orgKey
            ScreenMousePointer(frm, MousePointer.normal)
        End Try

        If True Then ' hasChanged wiederherstellen
            HasChanged = asc
        End If

    End Sub

    Sub PublicPrivateKeyHandling()


        Dim Key, PublicKey As String
        ' check for existing public/private keys

        Key = ""
        PublicKey = ""

        ' If either key file is missing, a new pair replaces both files. A public key handed out
        ' earlier then no longer matches.
        If Not FileEx(PublicKeyFile) Or Not FileEx(PrivateKeyFile) Then ' one of them doesn't exist

            crypt.RSACreateKeyPair(Key, PublicKey)
            PutTextFile(PublicKeyFile, PublicKey)
            ' The private key is stored as Base64 of its AES encryption under the current aesKey.
            ' It can only be read back while aesKey is unchanged.
            Dim bytes As Byte() = clsCrypto.EncryptStringToBytes_Aes(Key, aesKey)
            Dim privat As String = Convert.ToBase64String(bytes)

            PutTextFile(PrivateKeyFile, privat)


        Else

            ' read existing key-files
            PublicKey = GetTextFile(PublicKeyFile)
            Dim bytes As Byte() = Convert.FromBase64String(GetTextFile(PrivateKeyFile))
            Key = clsCrypto.DecryptStringFromBytes_Aes(bytes, aesKey)

        End If


        ' 190619 exchange public key file
        If Len(MyMailAddress) > 0 Then
            ' write public keyfile named after own mail address
            If PutTextFile(MyDocFolder & MyMailAddress, PublicKey) = 0 Then
                If FileLen(MyDocFolder & MyMailAddress) > 0 Then
                    ' upload public keyfile to register server / could accelerate process of public key interchange
                    clsNetwork.PostHttpFile(uploadURL, MyDocFolder & MyMailAddress, "POST", True)
                    clsNetwork.PostHttpFile(uploadURLbck, MyDocFolder & MyMailAddress, "POST", True)
                End If

            End If
        End If


    End Sub

    ''' <summary>
    ''' Measurement files are re-encrypted from the current aesKey to aesCommonKey, and each source
    ''' is deleted only after its copy succeeded. Returns True at once for the same folder. On error
    ''' it logs and returns False, leaving files already handled in the new folder.
    ''' </summary>
    Function MoveLANLETRADataFolder(ByRef frm As Form1, fromFolder As String, toFolder As String, aesCommonKey() As Byte, MsgBoxO As Form) As Boolean

        On Error GoTo myERR


        ' Version 1.2.0.4 131017
        ' copy measurement files in With "File.akf"
        ' move patient files in With "File.akf"
        ' get all files from old folder
        ' copy all files either to new folder or old folder
        ' all other files chopy because backward compatibility)
        Dim files() As String, ext As String
        Dim i As Integer = 0
        Dim oldDocFolder As String
        Dim accfile As String
        Dim DestFile As String
        Dim SDfile As String

        Dim savekey() As Byte
        MoveLANLETRADataFolder = True

        If fromFolder = toFolder Then
            Return True
        End If


        files = BasicFunc.GetSubFiles(fromFolder)


        i = 0
        ext = ""
        DestFile = ""
        accfile = ""

        oldDocFolder = ""

        SDfile = ""
        savekey = aesKey

        For i = 0 To UBound(files)

            ext = BasicFunc.GetExt(files(i), True)
            DestFile = BasicFunc.AddSlash(toFolder) & Replace(files(i), fromFolder, "")
            ' 190204
            ' first move files then check

            If BasicFunc.FileEx(DestFile) Then

                ' first move and override .txt File
                If ext = ".txt" Then
                    'analyze lanletra acc txt file
                    If files(i) = ModLANLETRA.AccFile Then
                        ' copy lanletra acc txt file if not present
                        If BasicFunc.FileEx(DestFile) Then
                            accfile = BasicFunc.GetTextFile(ModLANLETRA.AccFile)
                            BasicFunc.PutTextFile(DestFile, accfile, True)
                        Else
                            BasicFunc.CopyFile(files(i), DestFile, False, False, False)
                        End If
                    End If

                    If files(i) = StammDatenFile Then

                    End If
                End If

                ' move and override .ini File
                If ext = ".ini" Then

                    If files(i) = OCTini Then

                    End If

                    ' Version 1.2.0.6 131201
                    If files(i) = Treeini Then

                    End If

                    ' Version 1.2.0.6 131201
                    If files(i) = NETini Then

                    End If

                End If

                If ext = ".db" Then

                    If files(i) = TreeViewBackupFile Then
                        If Check4oldMeasurements() > 0 Then TreeviewHasChanged = True
                    End If

                End If

                If ext = ".aes" Then

                    ' tresor file: default name tresor-user.aes
                    If files(i) = MyAESTresor Then

                        ' Version 1.2.0.6 131203 no need any more year 2014
                        ' Do Not write files inside tresor dir
                        ' May be used in newer Version 1.2.?


                    End If
                End If

                ' Version 1.3.1.9 170915
                If ext = ".key" Then
                    If files(i) = PublicKeyFile Then
                        ' An existing key file in the target wins. The source copy is then
                        ' deleted, but only if it lies directly in fromFolder.
                        If Not FileEx(AddSlash(toFolder) & GetFileName(PublicKeyFile)) Then
                            'move pk file
                            MoveFile(files(i), DestFile, False, True, 1)
                        Else
                            If GetPath(files(i)) = fromFolder Then Kill_(files(i))
                        End If
                    End If

                    If files(i) = PrivateKeyFile Then
                        If Not FileEx(AddSlash(toFolder) & GetFileName(PrivateKeyFile)) Then
                            'move pk file
                            MoveFile(files(i), DestFile, False, True, 1)
                        Else
                            If GetPath(files(i)) = fromFolder Then Kill_(files(i))
                        End If
                    End If
                End If
            Else


                ' Settings, auto-login, language and tresor files stay in the old folder.
                If files(i) = BasicFunc.iniFile Or GetFileName(files(i)) = "LANLETRA-User.ini" Or files(i) = AutoLoginFile Or files(i) = tmpLangFile Or InStr(files(i), "tresor-user.aes", CompareMethod.Text) > 1 Then
                    'do nothing
                ElseIf files(i) = MyAESTresor Then
                    CopyFile(files(i), DestFile, False, True, False, False)
                Else
                    ' Measurement files are handled after this branch; .txt files are left in
                    ' place.
                    If ext = stdFileExt Then
                        ' measurement file do nothing now
                    ElseIf ext = ".txt" Then
                    Else
                        ' if other file move, override if existing
                        BasicFunc.MoveFile(files(i), DestFile, False, True, 1)
                    End If

                End If
            End If


            If ext = stdFileExt Then

                If copyfileLANLETRA(frm, files(i), DestFile, aesKey, aesCommonKey) Then
                    ' copy akf file in measurement folder, first copy file, then convert file
                    Kill_(files(i))
                End If
                ' copyfileLANLETRA leaves aesKey changed, so it is reset before the next file.
                aesKey = savekey
            End If

        Next

        ' The old folder is removed only if it is empty; files left behind keep it.
        killEmptyFolder(fromFolder)

        Exit Function

myERR:
        WriteLog("ModLANLETRA.MoveLANLETRADataFolder: " & Err.Description)
        Return False


    End Function

    ''' <summary>
    ''' The file is loaded into the form with the old key and saved with the new one, replacing
    ''' whatever patient the form showed. The original write time is passed to SaveFile so the
    ''' modification date is kept.
    ''' </summary>
    Function copyfileLANLETRA(ByRef frm As Form1, oldFiNa As String, newFina As String, oldaesKey() As Byte, newaeskey() As Byte) As Boolean
        Dim ret As Boolean

        ret = False

        Try


            Dim changed As String

            changed = ""

            If FileEx(oldFiNa) Then

                ' make sure that lastmodified is preserved.
                changed = System.IO.File.GetLastWriteTime(oldFiNa)
                ' first load file
                aesKey = oldaesKey
                LastLoadFiNa = ""

                loadFile(frm, oldFiNa)
                ' Forced so SaveFile writes even though nothing was edited.
                HasChanged = True

                ' then save file - packed to new folder
                aesKey = newaeskey
                ret = SaveFile(frm, frm.cmbPatient.Text, newFina, False, False, "", False, changed)
                ' restore old akey
                aesKey = oldaesKey


            Else


                ret = False

            End If

        Catch ex As Exception
            ' Errors are not logged; the caller only sees False and keeps the source file.
            ret = False
        Finally


        End Try
        Return ret

    End Function

End Module
