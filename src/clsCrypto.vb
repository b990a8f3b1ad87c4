Imports System.Management
Imports System.Numerics
Imports System.Text
Imports System.Security.Cryptography
Imports System.IO
Imports System.Runtime.InteropServices
''' <summary>
''' Groups shared and instance helpers for RSA key pairs, RSA encryption and SHA-256 signatures of
''' strings and XML files, AES for strings, byte arrays, streams and chunked files, SHA, MD5,
''' RIPEMD-160 and CRC digests, TripleDES and RC2, along with progress-bar colouring, a WMI signal
''' query, a password score and random number helpers. Many members catch their own exceptions, log
''' them through WriteLog and hand back an empty string, False or Nothing, so callers check the
''' return value rather than catching.
''' </summary>
Public Class clsCrypto
    ''' <summary>
    ''' Platform tag taken by the fromJAVA parameter of RSADecryptMessage; none is the default.
    ''' </summary>
    Public Enum EncFromOS
        none = 0
        Java = 1
        Windows = 2
        iOS = 3
    End Enum
    ''' <summary>
    ''' The single IV read by EncryptStringToBytes_Aes, DecryptStringFromBytes_Aes, EncryptAESObj
    ''' and DecryptAESObj. It must stay 16 bytes, the AES block size, and keep its contents once
    ''' data has been encrypted, or older cipher texts no longer decrypt.
    ''' </summary>
    Public Shared aesIV(15) As Byte
    Public Shared aesIV128(7) As Byte ' wird nicht wirklich gebraucht.
    ''' <summary>
    ''' Declared with upper bound 16, so it holds 17 bytes, while the shared constructor assigns
    ''' indices 0 to 15. EncryptAESObj and DecryptAESObj pass the whole array as the key-derivation
    ''' salt, so its length and contents must be identical when encrypting and when decrypting.
    ''' </summary>
    Public Shared aesSalt(16) As Byte
    Public Shared textbytes() As Byte
    Public Shared encryptedtextbytes() As Byte
    Public Shared encoder As New System.Text.UTF8Encoding
    ''' <summary>
    ''' Plain-text chunk size in bytes for EncryptAESFile and EncryptAESFile_. Each chunk becomes
    ''' its own AES cipher text followed by CryptDeli, so a 150000-byte file is cut into 65536,
    ''' 65536 and 18928 bytes.
    ''' </summary>
    Private Shared Blocksize As Integer = 65536
    ''' <summary>
    ''' Separator written after every encrypted file chunk. DecryptAESFile compares exactly its
    ''' first three characters by Asc value, so the code assumes three single-byte characters.
    ''' </summary>
    Public Shared CryptDeli As String = "=|="
    ''' <summary>
    ''' Default RSA modulus size in bits. It is used when a caller passes no key length, and it
    ''' sizes each provider before FromXmlString replaces that provider's key with the one in the
    ''' XML.
    ''' </summary>
    Public Shared RSAKeyLength As Integer = 2048
    ''' <summary>
    ''' CryptoAPI provider type passed to CspParameters in RSADecryptMessageFromJava.
    ''' </summary>
    Private Const PROV_RSA_FULL As Integer = 1
    ''' <summary>
    ''' Picks the SHA-2 variant in HashAFile. Each value is the digest size in bits, which gives 32,
    ''' 48 or 64 hash bytes.
    ''' </summary>
    Enum HashLen
        b256 = 256
        b384 = 384
        b512 = 512
    End Enum

    ''' <summary>
    ''' Runs once, before the first use of any shared member. It fills the IV and salt that the AES
    ''' routines depend on, and both arrays are shared by every caller in the process.
    ''' </summary>
    Shared Sub New()
        ' Combination of the numbers 
        aesIV(0) = 181
        aesIV(1) = 220
        aesIV(2) = 235
        aesIV(3) = 140
        aesIV(4) = 6
        aesIV(5) = 72
        aesIV(6) = 179
        aesIV(7) = 211
        aesIV(8) = 209
        aesIV(9) = 220
        aesIV(10) = 94
        aesIV(11) = 113
        aesIV(12) = 171
        aesIV(13) = 92
        aesIV(14) = 11
        aesIV(15) = 227

        ' Salt: eigene Werte eintragen
        aesSalt(0) = 0
        aesSalt(1) = 0
        aesSalt(2) = 0
        aesSalt(3) = 0
        aesSalt(4) = 0
        aesSalt(5) = 0
        aesSalt(6) = 0
        aesSalt(7) = 0
        aesSalt(8) = 0
        aesSalt(9) = 0
        aesSalt(10) = 0
        aesSalt(11) = 0
        aesSalt(12) = 0
        aesSalt(13) = 0
        aesSalt(14) = 0
        aesSalt(15) = 0
    End Sub
    ''' <summary>
    ''' Turns hex back into text, one character per pair of digits: each pair is read with Val on
    ''' "&amp;h" and written with Chr at position i\2+1. For "4142", i=1 puts Chr(65) at position 1
    ''' and i=3 puts Chr(66) at position 2, which gives "AB". The input is expected to have an even
    ''' length.
    ''' </summary>
    Public Shared Function hex2txt(shex As String) As String
        Dim swas As String
        Dim i As Integer = 0

        swas = Space(Len(shex) / 2)
        For i = 1 To Len(shex) Step 2
            Mid(swas, Int(i / 2) + 1, 1) = Chr(Val("&h" & Mid(shex, i, 2)))
        Next i
        Return swas
    End Function

    ''' <summary>
    ''' Inverse of hex2txt. Each character's Asc value is written as upper-case hex, padded to two
    ''' digits, into a preallocated string twice the input length, so "AB" gives "4142" and a tab
    ''' gives "09". The fixed two-character slots assume every Asc value lies within 0 to 255.
    ''' </summary>
    Public Shared Function txt2hex(txt As String) As String
        Dim swas, s As String
        Dim i As Integer = 0
        swas = ""
        s = Space(Len(txt) * 2)
        For i = 1 To Len(txt)
            swas = Hex(Asc(Mid(txt, i, 1)))
            If Len(swas) = 1 Then swas = "0" & swas
            Mid(s, i * 2 - 1, 2) = swas
        Next i
        Return s
    End Function
    ''' <summary>
    ''' Builds a file fingerprint in four steps: read the whole file into memory, hash it with
    ''' SHA-512 (64 bytes), turn the digest into text with the UTF-8 code page, and pass that text
    ''' through TextString2Hex. Any exception is logged and gives an empty string. chkFileHash
    ''' recomputes through this same chain, so stored values stay comparable only while every step
    ''' keeps its encoding.
    ''' </summary>
    Public Shared Function crtFileHash(FiNa As String) As String
        Dim res As String = ""
        Try
            Dim b As Byte()
            b = GetFileBinary(FiNa)
            Dim checksum() As Byte
            checksum = CreateSHA512Hash(b)
            res = ByteArray2TextString(checksum, 1, CodePages.UTF8)
            res = TextString2Hex(res)
        Catch ex As Exception
            WriteLog("clsCrypto.crtFileHash: " & ex.Message, logmode, 0, 0, True)
            res = ""
        End Try
        Return res
    End Function
    ''' <summary>
    ''' Recomputes the fingerprint with crtFileHash and compares it with the given value by
    ''' ordinary, case-sensitive string equality. Any exception yields False.
    ''' </summary>
    Public Shared Function chkFileHash(FiNa As String, hash As String) As Boolean
        Dim res As Boolean = False
        Try
            Dim fhash As String
            fhash = crtFileHash(FiNa)
            If fhash = hash Then
                res = True
            End If
        Catch ex As Exception
            WriteLog("clsCrypto.chkFileHash: " & ex.Message, logmode, 0, 0, True)
            res = False
        End Try
        Return res
    End Function
    ''' <summary>
    ''' Generates a new key pair of keylen bits, or RSAKeyLength when keylen is zero or negative.
    ''' Both halves come back through the ByRef arguments as .NET XML key strings: the private one
    ''' with all its parameters, the public one with modulus and exponent only. The provider is
    ''' built outside the Try, so an unsupported size throws to the caller instead of returning
    ''' False.
    ''' </summary>
    Public Function RSACreateKeyPair(ByRef xmlPrivateKey As String, ByRef xmlPublicKey As String, Optional keylen As Integer = 0) As Boolean
        If keylen <= 0 Then keylen = RSAKeyLength
        Dim RSA As New RSACryptoServiceProvider(keylen)

        Try

            xmlPrivateKey = RSA.ToXmlString(True)
            xmlPublicKey = RSA.ToXmlString(False)
            Return True
        Catch ex As Exception
            WriteLog("error in clsCrypto.RSACreateKeyPair: " & ex.Message, logmode, Err.Number, 0, True)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Encrypts the UTF-8 bytes of the message with the public key from the XML, using PKCS#1 v1.5
    ''' padding, and returns Base64. The key in the XML decides the size limit: with a 2048-bit key
    ''' at most 245 input bytes fit (256 minus 11 padding bytes). With toJAVA the cipher bytes are
    ''' reversed before encoding. Errors inside Encrypt give an empty string, but malformed key XML
    ''' throws, because FromXmlString runs before the Try.
    ''' </summary>
    Public Function RSAEncryptMessage(ByVal txtMessageToEncrypt As String, ByVal xmlPublicKey As String, Optional toJAVA As Boolean = False) As String
        ' RSAEncryptMessage verschlüsselt die Message und gibt das Ergebnis als String 
        Dim dataToEncrypt() As Byte
        Dim encryptedData() As Byte
        Dim encryptedstring As String = ""
        Dim RSA As New System.Security.Cryptography.RSACryptoServiceProvider(RSAKeyLength)
        dataToEncrypt = System.Text.Encoding.UTF8.GetBytes(txtMessageToEncrypt)
        RSA.FromXmlString(xmlPublicKey)
        Try
            encryptedData = RSA.Encrypt(dataToEncrypt, False) ' PKCS#1 v1.5 heißt die Padding scheme
            If toJAVA = True Then
                Array.Reverse(encryptedData)
            End If
            encryptedstring = Convert.ToBase64String(encryptedData)
        Catch ex As Exception
            WriteLog("error in clsCrypto.RSAEncryptMessage: " & ex.Message, logmode, Err.Number, 0, True)
        End Try
        RSA = Nothing
        Return encryptedstring
    End Function
    ''' <summary>
    ''' Decrypts a Base64 PKCS#1 v1.5 cipher text with the private key from the XML and reads the
    ''' plain bytes as UTF-8. Base64 decoding and key import run before the Try, so bad input there
    ''' throws to the caller. A failure inside Decrypt, such as a wrong key, is logged and returns
    ''' an empty string.
    ''' </summary>
    Public Function RSADecryptMessage(ByVal txtMessageToDecrypt As String, ByVal xmlPrivateKey As String, Optional fromJAVA As EncFromOS = EncFromOS.none) As String
        ' RSADecryptMessage entschlüsselt den verschlüsselten Text und gibt ihn als Text zurück
        Dim RSA As New System.Security.Cryptography.RSACryptoServiceProvider(RSAKeyLength)
        Dim dataToDecrypt() As Byte
        dataToDecrypt = System.Text.Encoding.UTF8.GetBytes(txtMessageToDecrypt)
        If Right_(txtMessageToDecrypt, 1) = "=" Then
            dataToDecrypt = Convert.FromBase64String(txtMessageToDecrypt)
        Else
            dataToDecrypt = Convert.FromBase64String(txtMessageToDecrypt + "=")
        End If

        RSA.FromXmlString(xmlPrivateKey)
        Dim Decrypt As String = ""
        Try
            If fromJAVA = EncFromOS.Java Then
            End If
            Dim decryptedData() As Byte
            decryptedData = RSA.Decrypt(dataToDecrypt, False)
            Decrypt = New String(System.Text.Encoding.UTF8.GetChars(decryptedData))
        Catch ex As Exception
            WriteLog("error in clsCrypto.RSADecryptMessage: " & ex.Message, logmode, Err.Number, 0, True)
            Decrypt = ""
        End Try
        Return Decrypt
    End Function
    ''' <summary>
    ''' Decrypts the same way as RSADecryptMessage, but through a provider opened on a named key
    ''' container of type PROV_RSA_FULL, into which the private key from the XML is imported. The
    ''' input is decoded as Base64 exactly as given, with no padding added and no byte reversal.
    ''' </summary>
    Public Function RSADecryptMessageFromJava(ByVal txtMessageToDecrypt As String, ByVal xmlPrivateKey As String, Optional fromJAVA As Boolean = False) As String
        ' RSADecryptMessage entschlüsselt den verschlüsselten Text und gibt ihn als Text zurück

        Dim ccsp As CspParameters
        Dim CspProvider As Integer
        Dim encbytes As Byte() ' hier die verschlüsselten Daten als Byte-Arry
        Dim CspContainername As String
        Dim Decrypt As String = ""

        CspProvider = PROV_RSA_FULL
        CspContainername = "{myCryptoAPIkeycontainername}"
        ccsp = New CspParameters(CspProvider)
        ccsp.KeyContainerName = CspContainername
        Dim aLicense As New System.Security.Cryptography.RSACryptoServiceProvider(ccsp)
        aLicense.FromXmlString(xmlPrivateKey)
        ' verschlüsselte Datei aus Base64-String als Bytearray holen
        Dim dataToDecrypt As String = txtMessageToDecrypt ' wenn es noch kein Byte Array ist

        ' Decoding runs before the Try, so malformed Base64 throws to the caller. A decryption
        ' failure is logged and leaves the result empty.
        encbytes = Convert.FromBase64String(dataToDecrypt)
        Try
            Dim decodedBytes As Byte() = aLicense.Decrypt(encbytes, False)
            Decrypt = System.Text.Encoding.UTF8.GetString(decodedBytes)
        Catch ex As Exception
            WriteLog("error in clsCrypto.RSADecryptMessageFromJava: " & ex.Message, logmode, Err.Number, 0, True)
        End Try
        Return Decrypt
    End Function

    ''' <summary>
    ''' Signs the UTF-8 bytes of the text with the private key from the XML. SignData hashes them
    ''' with SHA-256 and applies PKCS#1 v1.5 signature padding, and the signature is returned as
    ''' Base64. KeyLen only sizes the provider before FromXmlString replaces its key. Any error is
    ''' logged and gives an empty string.
    ''' </summary>
    Public Shared Function RSASign(ByVal txtSignatur As String, ByRef xmlPrivateKey As String, Optional KeyLen As Integer = 0) As String
        'RSASign unterschreibt den Text
        If KeyLen = 0 Then KeyLen = RSAKeyLength
        Dim RSACrypto As New System.Security.Cryptography.RSACryptoServiceProvider(KeyLen)
        Dim dataToSign As Byte()

        dataToSign = System.Text.Encoding.UTF8.GetBytes(txtSignatur)
        Dim signedString As String = ""
        Try
            RSACrypto.FromXmlString(xmlPrivateKey)
            Dim signedData As Byte() = RSACrypto.SignData(dataToSign, "SHA256")
            signedString = Convert.ToBase64String(signedData)
        Catch ex As Exception
            WriteLog("Error in clsCrypto.RSASign: " & ex.Message, logmode, Err.Number, 0, True)
        End Try
        Return signedString
    End Function

    ''' <summary>
    ''' Verifies a Base64 signature from RSASign against the text using SHA-256.
    ''' TextString2ByteArray with the UTF-8 code page must produce the same bytes RSASign took from
    ''' Encoding.UTF8, or valid signatures fail. Malformed Base64, bad key XML and a mismatching
    ''' signature all end in False.
    ''' </summary>
    Public Shared Function RSASignChk(ByVal txttoCheck As String, ByVal txtSignatur As String, ByRef xmlPublicKey As String) As Boolean

        ' RSASignChk prüft die Signatur - Ergebnis true oder false
        Dim dataToVerify As Byte()
        Dim RSA As New System.Security.Cryptography.RSACryptoServiceProvider(RSAKeyLength)
        dataToVerify = TextString2ByteArray(txttoCheck, CodePages.UTF8)

        Try
            Dim signature As Byte()
            signature = Convert.FromBase64String(txtSignatur)
            RSA.FromXmlString(xmlPublicKey)
            Dim res As Boolean = RSA.VerifyData(dataToVerify, "SHA256", signature)

            Return res
        Catch ex As Exception
            WriteLog("error in clsCrypto.RSASignChk: " & ex.Message, logmode, Err.Number, 0, True)
            Return False
        End Try

    End Function
    ''' <summary>
    ''' Signs an XML file in place, inside a comment line of the form &lt;!--signature:...--&gt;.
    ''' The first pass blanks any old signature, joins the non-empty lines with CR LF, hashes that
    ''' text with SHA-256 and signs the digest text with RSASign, which hashes again. The second
    ''' pass writes the signature into the tag line, saves to a .sig file and moves it over the
    ''' original. IsXMLSigned rebuilds the signed text the same way, so any change to joining,
    ''' trimming or encoding here has to be made there too.
    ''' </summary>
    Public Shared Function RSASignXMLFile(XMLFiNa As String, PrivateKey As String) As Boolean
        Dim XMLstr, datastring, signstring As String
        Dim XMLLines() As String
        Dim f, l As Integer
        Dim GefundeneTags As Boolean = False

        datastring = ""
        signstring = ""
        f = 0
        GefundeneTags = False
        l = 0
        ' An empty key string returns False before the file is read.
        If PrivateKey.Length = 0 Then
            ' kein KeyFile
            Return False
        End If
        Try
            XMLLines = GetTextFile2Array(XMLFiNa, CodePages._Default)
            XMLstr = ""
            For f = 0 To UBound(XMLLines)
                ' Every line holding the tag, whatever signature it carried, is reset to the empty
                ' placeholder. Re-signing an already signed file therefore hashes the same text as
                ' the first signing. The tag search ignores case.
                If InStr(XMLLines(f), "<!--signature:", CompareMethod.Text) > 0 Then
                    XMLLines(f) = "<!--signature:-->"
                    GefundeneTags = True
                End If
                ' Empty lines are left out of the signed text but written back to the file.
                ' IsXMLSigned skips them as well, so blank lines never affect verification.
                If XMLLines(f).Length > 0 Then XMLstr = XMLstr & XMLLines(f) & vbCrLf
            Next
            ' When the file has no tag, one is added to the file and the placeholder is appended
            ' to the text being signed. The lines are then reloaded so the second pass finds the
            ' new tag and fills it.
            If GefundeneTags = False Then
                addXMLComment(XMLFiNa, "signature:")
                XMLstr = XMLstr & "<!--signature:-->" & vbCrLf
                XMLLines = GetTextFile2Array(XMLFiNa, CodePages._Default)
            End If
            ' Trim(vbCr) strips carriage-return characters at either end only. IsXMLSigned applies
            ' the same trim before hashing, so both sides hash identical text.
            XMLstr = XMLstr.Trim(vbCr)
            Dim hash As Byte()
            ' The value signed is the SHA-256 digest rendered as UTF-8 text, not the file text
            ' itself. IsXMLSigned produces the same digest text before calling RSASignChk.
            hash = CreateSHA256Hash(TextString2ByteArray(XMLstr, CodePages.UTF8))
            XMLstr = ByteArray2TextString(hash, 1, CodePages.UTF8)
            signstring = RSASign(XMLstr, PrivateKey)

            XMLstr = ""
            l = UBound(XMLLines)
            For f = 0 To UBound(XMLLines)
                If InStr(XMLLines(f), "<!--signature:", CompareMethod.Text) > 0 Then
                    XMLLines(f) = "<!--signature:" & signstring & "-->"
                    GefundeneTags = True
                End If
                XMLstr = XMLstr & XMLLines(f) & vbCrLf
            Next
            XMLstr = XMLstr.Trim(vbCr)
            ' Output goes to a .sig file first and replaces the original only when PutTextFile
            ' returns 0. Otherwise the temporary file is deleted and the original is left
            ' untouched. Exceptions anywhere return False without logging.
            If PutTextFile(XMLFiNa & ".sig", XMLstr, False, 0, False) = 0 Then
                MoveFile(XMLFiNa & ".sig", XMLFiNa, True, False, 1)
                Return True
            Else
                Kill(XMLFiNa & ".sig")
                Return False
            End If
        Catch ex As Exception
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Checks a file signed by RSASignXMLFile. It cuts the signature out of the tag line, rebuilds
    ''' the text exactly as the signer did, and verifies the SHA-256 digest text with RSASignChk
    ''' against the public key held outside this method. When no lines could be read the answer is
    ''' False.
    ''' </summary>
    Public Shared Function IsXMLSigned(XMLFina As String) As Boolean
        Dim AlleZeile() As String
        Dim result As Boolean = False
        Dim zeile As String
        Dim sign As String = ""
        Dim org As String
        Dim i, ed, stt As Long

        org = ""
        zeile = ""
        i = 0
        AlleZeile = GetTextFile2Array(XMLFina, CodePages._Default)
        stt = Now.Ticks
        If Not AlleZeile Is Nothing Then
            sign = ""
            For i = 0 To UBound(AlleZeile)
                zeile = AlleZeile(i)
                ' If several lines carry the tag, the signature from the last one is used. Every
                ' such line is reset to the placeholder, matching the first pass of
                ' RSASignXMLFile.
                If InStr(zeile, "<!--signature:", CompareMethod.Text) > 0 Then
                    ' The prefix and the closing --> are removed without regard to case, and
                    ' surrounding spaces are trimmed, leaving only the Base64 signature.
                    sign = Replace(zeile, "<!--signature:", "", 1, , CompareMethod.Text)
                    sign = Replace(sign, "-->", "", 1, , CompareMethod.Text)
                    sign = Trim(sign)
                    zeile = "<!--signature:-->"
                    AlleZeile(i) = zeile
                End If
                If zeile.Length > 0 Then
                    org = org & zeile & vbCrLf
                End If
            Next
            ed = Now.Ticks
            ' Applies the same trim, UTF-8 encoding, SHA-256 hash and digest-to-text step as
            ' RSASignXMLFile, so an unchanged file yields exactly the string that was signed.
            org = ByteArray2TextString(CreateSHA256Hash(TextString2ByteArray(org.Trim(vbCr), CodePages.UTF8)), 1, CodePages.UTF8)
            result = RSASignChk(org, sign, mellanoPubRSAKey)
        Else
            result = False
        End If
        Return result
    End Function

    ''' <summary>
    ''' Encrypts text into a string. The UTF-8 bytes go through EncryptAES with a 256-bit key, and
    ''' the cipher bytes are mapped one to one onto characters with the ANSI code page.
    ''' DecryptAESString2String must use that same code page to get the bytes back. Nothing or an
    ''' empty string returns an empty string without encrypting.
    ''' </summary>
    Public Shared Function EncryptAESString2String(was As String, aesKey() As Byte) As String
        ' ein String verschlüsseln und als String zurückgeben
        ' hier sind keine Base64-Transformationen. Das Ergebnis
        ' ist also ein ASCII-String, der alle Zeichen von 0-255 enthalten kann
        If IsNothing(was) Then Return ""
        If was.Length = 0 Then Return ""

        Dim Text As Byte() = TextString2ByteArray(was, CodePages.UTF8)
        Text = EncryptAES(Text, aesKey, 256)
        Return ByteArray2TextString(Text, 1, CodePages.ANSI)
    End Function
    ''' <summary>
    ''' Encrypts a byte array with a key derived from a password. aesKey is read as UTF-8 text and
    ''' stretched with Rfc2898DeriveBytes and aesSalt to 32 bytes, then AES with a 128-bit block and
    ''' the shared IV encrypts through a CryptoStream. The result is the MemoryStream holding the
    ''' cipher bytes rather than an array, so callers read it with ToArray. Original is typed Object
    ''' and must be a Byte array at run time.
    ''' </summary>
    Public Function EncryptAESObj(Original As Object, aesKey() As Byte, Optional AESKeySize As Integer = 256) As Object
        Dim pdb As New Rfc2898DeriveBytes(ByteArray2TextString(aesKey, 1, CodePages.UTF8), aesSalt)
        Dim encAlg As AesManaged

        ' Create a new AES object.  
        encAlg = New AesManaged()
        encAlg.KeySize = 256
        encAlg.Key = pdb.GetBytes(encAlg.KeySize \ 8)
        encAlg.BlockSize = 128
        encAlg.IV = aesIV

        ' Create an encrytor to perform the stream transform.
        Dim ms As MemoryStream = New MemoryStream()
        Try
            Dim encStream As New CryptoStream(ms, encAlg.CreateEncryptor(), CryptoStreamMode.Write)
            encStream.Write(Original, 0, Original.Length)
            encStream.FlushFinalBlock()
            Return ms
        Catch ex As Exception
            Return Nothing
        End Try

    End Function

    ''' <summary>
    ''' Encrypts a byte array by first turning it into text with Byte2Txt (default code page).
    ''' EncryptStringToBytes_Aes then encrypts that text, encoding it again with the encoding
    ''' selected by codepg. On any error the failure is logged and the one-element array from the
    ''' initial ReDim is returned, not an empty array.
    ''' </summary>
    Public Shared Function EncryptAES(Original() As Byte, aesKey() As Byte, Optional AESKeySize As Integer = 256) As Byte()
        Dim A, B, t As String

        B = ""
        A = ""
        t = ""
        Dim b2b() As Byte
        ReDim b2b(0)

        Try
            B = Byte2Txt(Original)
            b2b = EncryptStringToBytes_Aes(B, aesKey, AESKeySize)
        Catch ex As Exception
            WriteLog("error in clsCrypto.EncryptAES: " & ex.Message, logmode, Err.Number, 0, True)
        End Try
        Return b2b
    End Function
    ''' <summary>
    ''' Encrypts in place every file GetSubFiles returns for the folder. Each file is encrypted to
    ''' name.aes, and the .aes file is moved over the original only when that step succeeded. The
    ''' Boolean result keeps its initial False, so per-file success shows only in the files
    ''' themselves.
    ''' </summary>
    Public Shared Function EncryptAESFolder(FolNa As String, aesKey() As Byte) As Boolean
        Dim erg As Boolean = False
        Dim subF() As String
        Dim sf As Integer
        subF = GetSubFiles(AddSlash(FolNa, False, "\", True), "*.*", FilesOrDirs.Files, True)

        For sf = 0 To UBound(subF)
            If EncryptAESFile(subF(sf), subF(sf) & ".aes", aesKey) Then
                MoveFile(subF(sf) & ".aes", subF(sf), True, False, 1)
            End If
        Next
        Return erg
    End Function
    ''' <summary>
    ''' Encrypts a whole file in Blocksize chunks. Each chunk is turned into text with
    ''' Encoding.Default, encrypted by EncryptStringToBytes_Aes and appended to the output followed
    ''' by the CryptDeli bytes, and the complete result is written at the end. AES padding makes
    ''' every cipher chunk a multiple of 16 bytes, which DecryptAESFile relies on to find the
    ''' separators. Both the whole file and the whole output are held in memory, and a missing
    ''' source returns False.
    ''' </summary>
    Public Shared Function EncryptAESFile(FiNa As String, toFileName As String, aesKey() As Byte, Optional HexOut As Boolean = False) As Boolean
        Dim retval As Integer
        Dim BSize As Integer = Blocksize
        Dim Puffer(BSize - 1) As Byte
        Dim temp As String
        temp = ""
        Dim PufferLen As Integer = 0
        Dim zeile As Integer = 0
        Dim Original() As Byte
        Dim B2BNew() As Byte

        Try
            If FileEx(FiNa) Then
                Original = GetFileBinary(FiNa)
                PufferLen = UBound(Original) + 1
                ' BSize shrinks for the final chunk. With 150000 bytes the loop copies 65536 bytes
                ' at 0 and 65536 at 65536; then BSize becomes 150000-131072 = 18928 for the last
                ' copy, after which zeile equals PufferLen and the loop ends.
                If zeile + BSize > PufferLen Then
                    BSize = PufferLen - zeile
                End If
                Do While zeile < PufferLen
                    ReDim Puffer(BSize - 1)
                    temp = Space(BSize)
                    Array.Copy(Original, zeile, Puffer, 0, BSize)
                    temp = System.Text.Encoding.Default.GetString(Puffer)
                    If zeile = PufferLen Then ' letzter Block
                        temp = Left_(temp, PufferLen Mod BSize)
                        BSize = temp.Length
                    End If
                    B2BNew = ByteArrayAppend(B2BNew, EncryptStringToBytes_Aes(temp, aesKey, 256))
                    B2BNew = ByteArrayAppend(B2BNew, Txt2Byte(CryptDeli))
                    zeile = zeile + BSize
                    If zeile + BSize > PufferLen Then
                        BSize = PufferLen - zeile
                    End If
                Loop
                retval = PutFileBinary(toFileName, B2BNew, True)
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            WriteLog("error in clsCrypto.EncryptAESFile: " & ex.Message, logmode, Err.Number, 0, True)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Variant of EncryptAESFile that builds each chunk character by character with Chr and writes
    ''' the same chunk-plus-separator layout. Its Boolean result is the Integer from PutFileBinary
    ''' converted, so any nonzero status reads as True.
    ''' </summary>
    Public Shared Function EncryptAESFile_(FiNa As String, toFileName As String, aesKey() As Byte, Optional HexOut As Boolean = False) As Boolean
        Dim retval As Integer
        Dim i As Integer = 0
        Dim temp As String
        temp = ""
        Dim PufferLen As Integer = 0
        Dim zeile As Integer = 0
        Dim Original() As Byte
        Dim B2BNew() As Byte

        Try
            Original = GetFileBinary(FiNa)
            PufferLen = UBound(Original) + 1
            Do While zeile < PufferLen
                temp = Space(Blocksize)
                i = 0
                Do While i < Blocksize And zeile < PufferLen
                    Mid(temp, i + 1, 1) = Chr(Original(zeile))
                    zeile = zeile + 1
                    i = i + 1
                Loop
                ' The last chunk is cut to the bytes actually filled: with 150000 bytes, the third
                ' chunk keeps 150000 Mod 65536 = 18928 characters of the space-filled buffer.
                If zeile = PufferLen Then ' letzter Block
                    temp = Left_(temp, PufferLen Mod Blocksize)
                End If
                B2BNew = ByteArrayAppend(B2BNew, EncryptStringToBytes_Aes(temp, aesKey, 256))
                B2BNew = ByteArrayAppend(B2BNew, Txt2Byte(CryptDeli))
            Loop
            retval = PutFileBinary(toFileName, B2BNew, True)
            Return retval
        Catch ex As Exception
            WriteLog("error in clsCrypto.EncryptAESFile: " & ex.Message, logmode, Err.Number, 0, True)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Reverses EncryptAESString2String. The string is mapped back to bytes with the ANSI code
    ''' page, one byte per character, decrypted by DecryptAES with a 256-bit key, and the text is
    ''' passed through cvtUTF82ASCII. A wrong key or damaged input comes back from DecryptAES as an
    ''' empty string.
    ''' </summary>
    Public Shared Function DecryptAESString2String(was As String, aesKey() As Byte) As String
        ' ein String entschlüsseln und als String zurückgeben
        ' hier sind keine Base64-Transformationen. Das Ergebnis
        ' ist also ein ASCII-String, der alle Zeichen von 0-255 enthalten kann
        Dim Text As Byte() = TextString2ByteArray(was, CodePages.ANSI)

        Return cvtUTF82ASCII(DecryptAES(Text, aesKey, 256))
    End Function
    ''' <summary>
    ''' Reverses EncryptAESObj with the same password-based key derivation and aesSalt.
    ''' RijndaelManaged with a 128-bit block behaves as AES, so it decrypts what AesManaged
    ''' produced. The plaintext comes back in a MemoryStream. A wrong key or damaged data normally
    ''' fails the padding check in FlushFinalBlock, which is logged and returns Nothing.
    ''' </summary>
    Public Shared Function DecryptAESObj(Encrypted As Object, aesKey() As Byte, Optional AESKeySize As Integer = 256) As Object
        ' achtung: Original und Encrypted müssen hier Bytearrys sein

        Try
            Dim decStream As CryptoStream
            ' The bytes we are decrypting are written through
            ' a decrypting CryptoStream into a memory stream,
            ' with the key and IV EncryptAESObj uses.
            Dim encAlg As New RijndaelManaged With {.KeySize = 256, .BlockSize = 128, .IV = aesIV}
            encAlg.Key = New Rfc2898DeriveBytes(ByteArray2TextString(aesKey, 1, CodePages.UTF8), aesSalt).GetBytes(encAlg.KeySize \ 8)

            Dim ms As New MemoryStream()
            decStream = New CryptoStream(ms, encAlg.CreateDecryptor(), CryptoStreamMode.Write)

            decStream.Write(Encrypted, 0, Encrypted.Length)
            decStream.FlushFinalBlock()
            Return ms
        Catch ex As Exception
            WriteLog("clsCrypto.DecryptAESObj: " & ex.Message, logmode, 0, 0, True)
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' An empty array gives an empty string without touching AES. Otherwise
    ''' DecryptStringFromBytes_Aes does the work, and it already returns an empty string on a wrong
    ''' key. An empty result therefore means empty input or failed decryption, which is why
    ''' DecryptAESFile tests Length &gt; 0 on it.
    ''' </summary>
    Public Shared Function DecryptAES(EncryptedText() As Byte, aesKey() As Byte, Optional AESKeySize As Integer = 256) As String
        Dim dec As String = ""

        Try
            If EncryptedText.Length > 0 Then
                dec = DecryptStringFromBytes_Aes(EncryptedText, aesKey, AESKeySize)
            Else
                dec = ""
            End If
        Catch ex As Exception
            WriteLog("error in clsCrypto.DecryptAES: " & ex.Message, logmode, Err.Number, 0, True)
        End Try
        Return dec

    End Function
    ''' <summary>
    ''' Reverses EncryptAESFile. The encrypted file is read whole and split into cipher chunks at
    ''' the CryptDeli separators. Each chunk is decrypted to text and turned back into bytes with
    ''' the default code page, and the joined bytes are written to toFileName. An existing target
    ''' without OverwriteIfExist, or a missing source, returns False before anything is written.
    ''' </summary>
    Public Shared Function DecryptAESFile(FiNa As String, toFileName As String, aesKey() As Byte, Optional HexOut As Boolean = False, Optional OverwriteIfExist As Boolean = False) As Boolean
        ' aus FiNa lesen, entschlüsseln und nach toFileName schreiben.
        ' wenn HexOut = True, dann aber als Hex. =False (default) als Text
        ' wenn OverwriteIfExist = True, dann vorhandene Dateien überschreiben.
        Dim i, st, fileLen, pos As Integer
        Dim chunk() As Byte ' ein Byte-Array, dass jeweils nur einen Chunk enthält, der entschlüsselt wird.
        Dim B2BNew() As Byte
        Dim B2BOld() As Byte

        st = 0
        i = 0
        pos = 0
        fileLen = 0
        B2BNew = Nothing
        Try
            If OverwriteIfExist = False And FileEx(toFileName) Then Return False
            If FileEx(FiNa) Then
                B2BOld = GetFileBinary(FiNa)
                fileLen = UBound(B2BOld) + 1
                pos = 0
                Do While (pos < fileLen)
                    st = 0

                    ' suchen, ob es einen Marker gibt. Das ist der Fall, wenn Bytes aus CryptDeli aufeinander folgen
                    ' es könnte ein '=' sein, das das Ende des Base64-Codes markiert.
                    ' A marker counts only where the bytes before it are a whole chunk: a whole number of 16-byte
                    ' AES blocks that decrypts; the cipher bytes themselves can hold the marker's bytes.

                    Do While st + pos < fileLen - Len(CryptDeli) + 1
                        ' A separator is accepted only when three conditions hold: st is a
                        ' multiple of 16 from the chunk start, the next three bytes equal
                        ' CryptDeli, and a trial decryption of the st bytes gives non-empty text.
                        ' AndAlso saves the costly trial for positions that pass the byte tests.
                        ' For a 20-byte chunk padded to 32 cipher bytes, st=0 fails because an
                        ' empty trial yields an empty string, and st=16 normally fails the padding
                        ' check even if separator bytes sit there. st=32 is accepted.
                        If st Mod 16 = 0 And B2BOld(pos + st) = Asc(Mid(CryptDeli, 1, 1)) And
                            B2BOld(pos + st + 1) = Asc(Mid(CryptDeli, 2, 1)) And
                            B2BOld(pos + st + 2) = Asc(Mid(CryptDeli, 3, 1)) AndAlso
                            DecryptAES(B2BOld.Skip(pos).Take(st).ToArray(), aesKey, 256).Length > 0 Then
                            Exit Do
                        End If
                        st = st + 1
                    Loop
                    ' chunk receives exactly the st accepted cipher bytes. They are decrypted
                    ' again below for the output, so each chunk costs two decryptions.
                    ReDim chunk(st - 1)

                    ' Block aufbereiten
                    For i = 0 To st - 1
                        chunk(i) = B2BOld(i + pos)
                    Next
                    pos = pos + st

                    ' Normally pos already points at the separator and this loop does not move.
                    ' Afterwards pos skips the three separator bytes to the start of the next
                    ' chunk.
                    Do While CryptDeli <> Chr(B2BOld(pos)) & Chr(B2BOld(pos + 1)) & Chr(B2BOld(pos + 2))
                        pos = pos + 1
                    Loop
                    pos = pos + Len(CryptDeli)
                    ' chunk enthält jetzt einen verschlüsselten chunk
                    ' und pos zeigt ins Original auf die Position hinter der Deli
                    B2BNew = ByteArrayAppend(B2BNew, TextString2ByteArray(DecryptAES(chunk, aesKey, 256), CodePages._Default))
                Loop
                ' alles aus dem File in B2BNew jetzt entschlüsselt. B2BNew jetzt nach toFilename schreiben
                PutFileBinary(toFileName, B2BNew, OverwriteIfExist)
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            WriteLog("error in clsCrypto.DecryptAESFile: " & ex.Message, logmode, Err.Number, 0, True)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Encrypts text with AES using the library defaults of CBC mode and PKCS7 padding, the shared
    ''' aesIV, and a key forced to the required size. Any AESKeySize other than 256 means AES-128
    ''' with a 16-byte key. A longer key is cut; a shorter one is padded with B Mod 255 + 1, so a
    ''' 20-byte key for AES-256 gets the values 21 to 32 at positions 20 to 31. The padding builds a
    ''' new local array, leaving the caller's array unchanged, and DecryptStringFromBytes_Aes pads
    ''' identically.
    ''' </summary>
    Public Shared Function EncryptStringToBytes_Aes(plainText As String, Key() As Byte, Optional AESKeySize As Integer = 256) As Byte()
        ' Check arguments.
        Dim B As Integer = 0
        Dim Blen As Integer = 32
        Dim org() As Byte
        Dim num_read As Integer = 0
        Dim enc As Encoding = Encoding.UTF8
        Dim res() As Byte = Nothing

        If AESKeySize <> 256 Then
            Blen = 16
            AESKeySize = 128
        End If
        ' Only the character count is logged, at level 1100, not the text.
        WriteLog("do clsCrypto.EncryptStringToBytes_AES: " & Len(plainText) & " Zeichen", 1100, 0, 0, True)
        If Key.Length <> Blen Then
            org = Key
            num_read = org.Length
            If num_read > Blen Then num_read = Blen

            ReDim Key(Blen - 1)       ' sam die Einstellung im IDE: Option Base 0
            For B = 0 To num_read - 1
                Key(B) = org(B)
            Next
            For B = num_read To Blen - 1
                Key(B) = B Mod 255 + 1
            Next
        End If

        ' A non-null but empty text is also rejected here with ArgumentNullException. EncryptAES
        ' and the file routines catch that and log it.
        If (plainText Is Nothing OrElse plainText.Length <= 0) Then Throw New ArgumentNullException("plainText")
        If (Key Is Nothing OrElse Key.Length <= 0) Then Throw New ArgumentNullException("Key")
        If (aesIV Is Nothing OrElse aesIV.Length <= 0) Then Throw New ArgumentNullException("Key")

        ' The text encoding comes from the shared codepg setting, and DecryptStringFromBytes_Aes
        ' picks its reader encoding from the same setting. Changing codepg between encrypting and
        ' decrypting therefore changes the recovered text. Unlisted values keep UTF-8.
        Select Case codepg
            Case CodePages.UTF7 : enc = Encoding.UTF7
            Case CodePages.UTF8 : enc = Encoding.UTF8
            Case CodePages.Unicode : enc = Encoding.Unicode
            Case CodePages.iso_8859_1 : enc = Encoding.GetEncoding(28591)
            Case CodePages.ANSI : enc = Encoding.GetEncoding(1252)
            Case CodePages.ASCII : enc = Encoding.ASCII
            Case CodePages.CP437 : enc = Encoding.GetEncoding(437)
            Case CodePages.UTF32 : enc = Encoding.UTF32
            Case CodePages._Default : enc = Encoding.Default
        End Select


        ' Create an Aes object with the specified key and IV.
        Using aesAlg As Aes = Aes.Create()
            aesAlg.KeySize = AESKeySize
            aesAlg.Key = Key
            aesAlg.IV = aesIV
            ' Create an encryptor to perform the stream transform.
            Dim encryptor As ICryptoTransform = aesAlg.CreateEncryptor(aesAlg.Key, aesAlg.IV)
            Using ms As New System.IO.MemoryStream()
                Using encStream As New CryptoStream(ms, encryptor, CryptoStreamMode.Write)
                    ' Disposing the StreamWriter closes the CryptoStream, which writes the final
                    ' padded block. That is why ms.ToArray is read only after this block, and
                    ' ToArray still works on the closed MemoryStream. With UTF-8 the writer first
                    ' emits the 3-byte byte-order mark, which the StreamReader on the decrypting
                    ' side recognises and drops.
                    Using zlSW As New StreamWriter(encStream, enc)
                        zlSW.Write(plainText)
                    End Using
                    Try
                        res = ms.ToArray()
                    Catch ex As Exception
                        WriteLog("error in clyCrypto.EncryptStringToBytes_AES:" & ex.Message, logmode, 0, 0, True)
                    End Try
                End Using
            End Using
        End Using

        Return res
    End Function
    ''' <summary>
    ''' Reverses EncryptStringToBytes_Aes with the same key padding, IV and codepg-selected
    ''' encoding. AesCryptoServiceProvider and Aes.Create are both AES with the same defaults, so
    ''' their outputs interoperate. Wrong keys and damaged data are caught and logged, one specific
    ''' HResult at level 100 as a probable wrong key, and the method returns an empty string. Empty
    ''' cipher text still throws ArgumentNullException.
    ''' </summary>
    Public Shared Function DecryptStringFromBytes_Aes(cipherText() As Byte, Key() As Byte, Optional AESKeySize As Integer = 256) As String
        ' ToString on a Byte array gives only its type name, so this log line does not include the
        ' cipher bytes. The hash helpers below log their input the same way.
        WriteLog("do clsCrypto.DecryptStringFromBytes_Aes: " & cipherText.ToString, 999, 0, 0, True)
        ' Check arguments.
        Dim B As Integer = 0
        Dim Blen As Integer = 32
        Dim org() As Byte
        Dim num_read As Integer = 0
        Dim enc As Encoding = Encoding.UTF8
        Dim ret As String

        If AESKeySize <> 256 Then
            Blen = 16
            AESKeySize = 128
        End If
        If Key.Length <> Blen Then
            org = Key
            num_read = org.Length
            If num_read > Blen Then num_read = Blen

            ReDim Key(Blen - 1)       ' sam die Einstellung im IDE: Option Base 0
            For B = 0 To num_read - 1
                Key(B) = org(B)
            Next
            For B = num_read To Blen - 1
                Key(B) = B Mod 255 + 1
            Next
        End If

        If (cipherText Is Nothing OrElse cipherText.Length <= 0) Then Throw New ArgumentNullException("cipherText")
        If (Key Is Nothing OrElse Key.Length <= 0) Then Throw New ArgumentNullException("Key")

        ' Declare the string used to hold
        ' the decrypted text.
        Dim plaintext As String = Nothing

        ' Create a new Aes object
        ' with the specified key and IV.
        Using aesAlg As New System.Security.Cryptography.AesCryptoServiceProvider

            aesAlg.KeySize = AESKeySize
            aesAlg.Key = Key
            aesAlg.IV = aesIV

            Select Case codepg
                Case CodePages.UTF7 : enc = Encoding.UTF7
                Case CodePages.UTF8 : enc = Encoding.UTF8
                Case CodePages.Unicode : enc = Encoding.Unicode
                Case CodePages.iso_8859_1 : enc = Encoding.GetEncoding(28591)
                Case CodePages.ANSI : enc = Encoding.GetEncoding(1252)
                Case CodePages.ASCII : enc = Encoding.ASCII
                Case CodePages.CP437 : enc = Encoding.GetEncoding(437)
                Case CodePages.UTF32 : enc = Encoding.UTF32
                Case CodePages._Default : enc = Encoding.Default
            End Select


            Try
                ' Create a decrytor to perform the stream transform.
                Dim decryptor As ICryptoTransform = aesAlg.CreateDecryptor(aesAlg.Key, aesAlg.IV)
                Using msDecrypt As New MemoryStream(cipherText)
                    Using csDecrypt As New CryptoStream(msDecrypt, decryptor, CryptoStreamMode.Read)
                        Using srDecrypt As New StreamReader(csDecrypt, enc)

                            ' Read the decrypted bytes from the decrypting stream
                            ' and place them in a string.
                            plaintext = srDecrypt.ReadToEnd
                        End Using
                    End Using
                End Using
            Catch ex As Exception
                If ex.HResult = -2146233296 Then
                    WriteLog("error in clsCrypto.DecryptStringFromBytes_AES (wrong key ?): " & ex.Message, 100, 0, 0, True)
                Else
                    WriteLog("error in clsCrypto.DecryptStringFromBytes_AES: " & ex.Message, logmode, 0, 0, True)
                End If
            End Try
        End Using
        ' plaintext is still Nothing when reading failed, and that case is reported as an empty
        ' string.
        If IsNothing(plaintext) Then
            ret = ""
        Else
            ret = plaintext
        End If
        Return ret
    End Function
    ''' <summary>
    ''' Bridge from text to bytes using the default code page. EncryptAESFile uses it for the
    ''' CryptDeli separator, and TripleDES uses it for keys, IV and cipher text, so all of these
    ''' depend on the same code page staying in effect.
    ''' </summary>
    Public Shared Function Txt2Byte(txt As String) As Byte()
        WriteLog("do clsCrypto.Txt2Byte: " & Len(txt) & " Zeichen", 999, 0, 0, True)
        Dim B() As Byte = TextString2ByteArray(txt, CodePages._Default)
        Return B
    End Function
    ''' <summary>
    ''' Counterpart of Txt2Byte with the same default code page. EncryptAES and TripleDESEncrypt use
    ''' it to carry raw bytes inside a string.
    ''' </summary>
    Public Shared Function Byte2Txt(B() As Byte) As String
        WriteLog("do clsCrypto.Byte2Txt: " & B.ToString, 999, 0, 0, True)
        Dim txt As String = ByteArray2TextString(B, 1, CodePages._Default)
        Return txt
    End Function
    ''' <summary>
    ''' One byte step of the reflected CCITT CRC-16. The bits of d are taken from least to most
    ''' significant. For each bit, the low bit of crc is XORed with the data bit and crc is shifted
    ''' right by one; when that XOR was 1, the reversed polynomial &amp;H8408 is XORed in. And binds
    ''' tighter than Xor, so j is (crc And 1) Xor the data bit.
    ''' </summary>
    Private Function CRC16(crc As Integer, d As Byte) As Integer
        Dim i, j As Integer
        i = 0
        Do
            j = crc And 1 Xor IIf(d And 2 ^ i, 1, 0)
            crc = (crc And 65535L) \ 2
            If (j = 1) Then crc = crc Xor &H8408
            i = i + 1
        Loop While i <= 7

        CRC16 = crc
    End Function

    ''' <summary>
    ''' Runs CRC16 over every character's Asc value, starting from &amp;H8408, and returns the
    ''' 16-bit result as two characters, high byte first. A final value of &amp;H1234 gives Chr(18)
    ''' &amp; Chr(52), since &amp;H1234 \ 256 = 18 and &amp;H1234 And 255 = 52.
    ''' </summary>
    Public Function createCRC16(buf As String) As String
        ' Diese Funktion berechnet aus dem String buf einen CCITT-Prüfcode 
        Dim A As Integer, i As Integer
        A = &H8408
        For i = 1 To Len(buf)
            A = CRC16(A, Asc((Mid(buf, i, 1))))
        Next
        createCRC16 = Chr(A \ 256 And 255) & Chr(A And 255)
    End Function
    ''' <summary>
    ''' Returns the 20-byte RIPEMD-160 digest of the given bytes.
    ''' </summary>
    Public Function createRIPEMD160(key() As Byte) As Byte()
        WriteLog("do clsCrypto.CreateRIPEMD160hash: " & key.ToString, 999, 0, 0, True)
        Dim RIPEMD160 As RIPEMD160 = RIPEMD160.Create()
        Dim hash() As Byte

        hash = RIPEMD160.ComputeHash(key)
        Return hash
    End Function
    ''' <summary>
    ''' Returns the 32-byte SHA-256 digest of the given bytes.
    ''' </summary>
    Public Shared Function CreateSHA256Hash(Key() As Byte) As Byte()
        WriteLog("do clsCrypto.CreateSHA256hash: " & Key.ToString, 999, 0, 0, True)
        Dim SHA256 As SHA256 = SHA256.Create()
        Dim hash() As Byte
        hash = SHA256.ComputeHash(Key)

        Return hash
    End Function

    ''' <summary>
    ''' Returns the 20-byte SHA-1 digest. ComputeHash fills the provider's Hash property, and that
    ''' property is returned; it holds the same bytes ComputeHash returns.
    ''' </summary>
    Public Function CreateSHA1Hash(Key() As Byte) As Byte()
        'create the Engine
        ' nachgebaut aus website: https://stackoverflow.com/questions/17888037/creating-sha-1-hash-in-vb-net

        WriteLog("do clsCrypto.CreateSHA1Hash: " & Key.ToString, 999, 0, 0, True)
        Dim hash As New System.Security.Cryptography.SHA1CryptoServiceProvider
        hash.Initialize()
        hash.ComputeHash(Key)
        Return hash.Hash
    End Function

    ''' <summary>
    ''' Returns the 64-byte SHA-512 digest through the provider's Hash property.
    ''' </summary>
    Public Shared Function CreateSHA512Hash(Key() As Byte) As Byte()
        ' nachgebaut aus website: https://stackoverflow.com/questions/17888037/creating-sha-1-hash-in-vb-net
        WriteLog("do clsCrypto.CreateSHA512Hash: " & Key.ToString, 999, 0, 0, True)
        Dim hash As New System.Security.Cryptography.SHA512CryptoServiceProvider
        hash.Initialize()
        hash.ComputeHash(Key)
        Return hash.Hash
    End Function
    ''' <summary>
    ''' Returns the 48-byte SHA-384 digest through the provider's Hash property.
    ''' </summary>
    Public Shared Function CreateSHA384Hash(Key() As Byte) As Byte()
        ' nachgebaut aus website: https://stackoverflow.com/questions/17888037/creating-sha-1-hash-in-vb-net
        WriteLog("do clsCrypto.CreateSHA384Hash: " & Key.ToString, 999, 0, 0, True)
        Dim hash As New System.Security.Cryptography.SHA384CryptoServiceProvider
        hash.Initialize()
        hash.ComputeHash(Key)
        Return hash.Hash
    End Function
    ''' <summary>
    ''' Reads the whole file and hashes it with the SHA-2 size picked by hashlength. The digest is
    ''' returned as text from ByteArray2TextString with the UTF-8 code page, not as hex as in
    ''' crtFileHash. A value outside the three enum members hashes nothing and returns an empty
    ''' string.
    ''' </summary>
    Public Shared Function HashAFile(Fina As String, hashlength As HashLen) As String
        Dim File() As Byte = GetFileBinary(Fina)
        Dim res As String = ""

        Select Case hashlength
            Case HashLen.b256
                Dim shares() As Byte = CreateSHA256Hash(File)
                res = ByteArray2TextString(shares, 1, CodePages.UTF8)
            Case HashLen.b384
                Dim shares() As Byte = CreateSHA384Hash(File)
                res = ByteArray2TextString(shares, 1, CodePages.UTF8)
            Case HashLen.b512
                Dim shares() As Byte = CreateSHA512Hash(File)
                res = ByteArray2TextString(shares, 1, CodePages.UTF8)
        End Select
        File = Nothing
        Return res
    End Function
    ''' <summary>
    ''' Encrypts the text's ASCII bytes with RC2 under the given key and the random IV the new
    ''' provider generates, and returns only the cipher bytes. Characters outside ASCII become "?"
    ''' before encryption. Nothing here catches exceptions, so a key length RC2 does not accept
    ''' throws to the caller from CreateEncryptor.
    ''' </summary>
    Public Function EncryptRC2(Key() As Byte, original As String) As Byte()
        WriteLog("do clsCrypto.EncryptRC2: " & Len(original) & " Zeichen", 999, 0, 0, True)
        ' Benötigt: Imports System.IO    'Imports System.Text
        Dim encrypted As Byte() ' Das Byte-Array, um die verschlüsselten Daten zu speichern
        Dim decrypted As Byte()     ' Das Byte-Array, um die entschlüsselten Daten zu speichern.
        Dim roundtrip As String     '  Das entschlüsselte Byte-Array, wieder umgewandelt in seine ursprüngliche Form 
        Dim RC2Alg As RC2CryptoServiceProvider = New RC2CryptoServiceProvider()
        Dim trans1 As ICryptoTransform
        Dim trans2 As ICryptoTransform          ' ICryptoTransform objects
        Dim orgbytes As Byte()
        Dim sencrypt As CryptoStream
        Dim msencrypt As MemoryStream
        Dim msdecrypt As MemoryStream           'MemoryStream Objects
        Dim sdecrypt As CryptoStream
        Dim ivOrg() As Byte
        ' sencrypt ist ein CrytoStream Object
        ivOrg = RC2Alg.IV
        ' einen Transfor erzeugen
        trans1 = RC2Alg.CreateEncryptor(Key, ivOrg) ' IV muss unverändert bleiben
        msencrypt = New System.IO.MemoryStream()
        sencrypt = New CryptoStream(msencrypt, trans1, CryptoStreamMode.Write)

        orgbytes = Encoding.ASCII.GetBytes(original)
        sencrypt.Write(orgbytes, 0, orgbytes.Length)

        sencrypt.FlushFinalBlock()
        encrypted = msencrypt.ToArray()

        ' Create a decrytor to perform the stream transform.
        trans2 = RC2Alg.CreateDecryptor(Key, ivOrg)  ' Das muss ein IVvektor sein, sonst klappt es nicht.

        msdecrypt = New MemoryStream(encrypted)
        sdecrypt = New CryptoStream(msdecrypt, trans2, CryptoStreamMode.Read)
        decrypted = New Byte(orgbytes.Length + 1 - 1) {}
        ' The function that receives the encrypted
        ' data (toDecrypt) and returns the decrypted
        ' data into the the array decrypted.
        sdecrypt.Read(decrypted, 0, orgbytes.Length)
        ' machen wir einen string draus
        roundtrip = Encoding.ASCII.GetString(decrypted)
        Return encrypted
    End Function
    ''' <summary>
    ''' Returns the 16-byte MD5 digest through the provider's Hash property.
    ''' </summary>
    Public Shared Function CreateMD5Hash(Key() As Byte) As Byte()
        WriteLog("do clsCrypto.CreateMD5Hash: " & Key.ToString, 999, 0, 0, True)
        Dim hash As New MD5CryptoServiceProvider
        hash.Initialize()
        hash.ComputeHash(Key)
        Return hash.Hash
    End Function
    ''' <summary>
    ''' Encrypts text with TripleDES. The key string is cut or padded to 24 characters and turned
    ''' into bytes with the default code page, the IV is the bytes of a fixed eight-character
    ''' literal, and the UTF-8 bytes of the text run through Transform. The output is Base64 on
    ''' request, otherwise the raw cipher bytes as a default-code-page string. TripleDESDecrypt must
    ''' be called with the matching Base64 choice.
    ''' </summary>
    Public Function TripleDESEncrypt(Text As String, Key As String, Optional ToBase64String As Boolean = False) As String
        WriteLog("do clsCrypto.TripeDESEncrypt: " & Len(Text) & " Zeichen", 999, 0, 0, True)
        Dim TripleDES As New Security.Cryptography.TripleDESCryptoServiceProvider
        Dim Data() As Byte
        Dim UTF8 As New Text.UTF8Encoding

        Dim i As Integer
        Dim IV() As Byte
        Dim HashKey() As Byte

        If Len(Key) > 24 Then
            Key = Left_(Key, 24)
        End If

        ' Short keys are filled with Chr(i + 32) for each missing position i, so key "abc"
        ' receives Chr(36) to Chr(56), "$" through "8", to reach 24 characters. TripleDESDecrypt
        ' pads identically, so a short key gives the same 24 bytes on both sides.
        If Len(Key) < 24 Then
            For i = Len(Key) + 1 To 24
                Key = Key & Chr(i + 32)
            Next
        End If

        HashKey = Txt2Byte(Key)
        ' Eight bytes, the DES block size. TripleDESDecrypt builds the same IV.
        IV = Txt2Byte("12345678")
        TripleDES.IV = IV

        Data = UTF8.GetBytes(Text)

        Dim returnBytes() As Byte = Transform(Data, TripleDES.CreateEncryptor(HashKey, IV))

        If ToBase64String Then
            Return Convert.ToBase64String(returnBytes)
        Else
            Return Byte2Txt(returnBytes)
        End If
    End Function
    ''' <summary>
    ''' Reverses TripleDESEncrypt with the same key cut-and-pad and IV, decrypts through Transform
    ''' and reads the bytes as UTF-8. When Transform fails it returns Nothing, so GetString throws
    ''' here and the error ends as an empty string.
    ''' </summary>
    Public Function TripleDESDecrypt(Text As String, Key As String, Optional FromBase64String As Boolean = False) As String
        WriteLog("do clsCrypto.TripleDESDecrypt: " & Text, 999, 0, 0, True)
        Dim TripleDES As New Security.Cryptography.TripleDESCryptoServiceProvider
        Dim Data() As Byte
        Dim UTF8 As New Text.UTF8Encoding
        Dim IV() As Byte
        Dim HashKey() As Byte
        Dim i As Integer
        Dim retstr As String = ""

        Try
            If Len(Key) > 24 Then
                Key = Left_(Key, 24)
            End If

            If Len(Key) < 24 Then
                For i = Len(Key) + 1 To 24
                    Key = Key & Chr(i + 32)
                Next
            End If

            HashKey = Txt2Byte(Key)
            IV = Txt2Byte("12345678")

            If FromBase64String Then
                Data = Convert.FromBase64String(Text)
            Else
                Data = Txt2Byte(Text)
            End If

            Dim returnBytes() As Byte = Transform(Data, TripleDES.CreateDecryptor(HashKey, IV))
            retstr = UTF8.GetString(returnBytes)
        Catch ex As Exception
            WriteLog("error in clsCrypto.TripleDESDecrypt:" & ex.Message, logmode, 0, 0, True)
        End Try
        Return retstr
    End Function

    ''' <summary>
    ''' Runs a whole buffer through a cipher transform. The CryptoStream writes into memory,
    ''' FlushFinalBlock adds or checks the padding, and the memory stream is rewound and copied into
    ''' an array of its length. On failure the error is logged and Nothing is returned, and the
    ''' Finally block closes both streams either way.
    ''' </summary>
    Private Function Transform(input() As Byte, CryptoTransform As ICryptoTransform) As Byte()
        WriteLog("do clsCrypto.Transform: " & input.ToString, 999, 0, 0, True)
        Dim returnByte() As Byte = Nothing
        Dim _MemoryStream As New IO.MemoryStream
        Dim _CryptoStream As New System.Security.Cryptography.CryptoStream(_MemoryStream, CryptoTransform, Security.Cryptography.CryptoStreamMode.Write)
        Try
            _CryptoStream.Write(input, 0, input.Length)
            _CryptoStream.FlushFinalBlock()
            _MemoryStream.Position = 0
            Dim _StreamRead(_MemoryStream.Length - 1) As Byte
            _MemoryStream.Read(_StreamRead, 0, _StreamRead.Length)
            returnByte = _StreamRead
        Catch ex As Exception
            WriteLog("error in clsCrypto.Transform: " & ex.Message, logmode, Err.Number, 0, True)

        Finally
            _MemoryStream.Close()
            _CryptoStream.Close()
        End Try
        Return returnByte
    End Function

    ''' <summary>
    ''' Reads the received signal strength of active wireless adapters through WMI in root\WMI. The
    ''' first block walks the active BSSID list and converts each SSID to characters; the second
    ''' queries the received-signal-strength class and keeps the value of the last row. Each block
    ''' logs its own errors, so a failure in the first does not stop the second. With no rows or an
    ''' error, the result is 0.
    ''' </summary>
    Public Function GetSignalStrength() As Double
        WriteLog("do clsCrypto.GetSignalStrength: ", 999, 0, 0, True)

        Dim SigStrength As Double
        Dim moBSSIList As ManagementObject
        Dim srch As String

        Try
            srch = "SELECT * FROM MSNDis_80211_BSSIList WHERE Active= 'True'"
            Dim searcher As New System.Management.ManagementObjectSearcher("root/WMI", srch)
            Dim Umgebungen As ManagementObjectCollection = searcher.Get()

            Dim _EnumBSSIs As Management.ManagementObjectCollection.ManagementObjectEnumerator = Umgebungen.GetEnumerator

            _EnumBSSIs.MoveNext()

            Dim _BSSIs As System.Management.ManagementBaseObject() = _EnumBSSIs.Current.Properties("Ndis80211BSSIList").Value
            For Each _BSSI In _BSSIs
                ' Bytes in eine CharArray umwandeln
                Dim bytesAsChars() As Char = System.Text.Encoding.ASCII.GetChars(_BSSI("Ndis80211Ssid"))
            Next
        Catch ex As Exception
            WriteLog("error in clsCrypto.GetSignalStrength: " & ex.Message, logmode, Err.Number, 0, True)
        End Try

        Try
            Dim options As New ConnectionOptions()
            Dim oscope As New ManagementScope("root\wmi")
            Dim oquery As New ObjectQuery("SELECT * FROM MSNdis_80211_ReceivedSignalStrength Where active=true")
            Dim osearcher As New ManagementObjectSearcher(oscope, oquery)
            Dim oReturn As ManagementObjectCollection = osearcher.Get()
            SigStrength = 0.0

            For Each moBSSIList In osearcher.Get()
                SigStrength = Convert.ToDouble(moBSSIList("Ndis80211ReceivedSignalStrength"))
            Next
        Catch ex As Exception
            WriteLog("error in clsCrypto.GetSignalStrength: " & ex.Message, logmode, Err.Number, 0, True)
        End Try


        Return SigStrength

    End Function
    ''' <summary>
    ''' Copies pwd into a new array of pwdLaenge bytes and fills positions from pwd.Length up to 31
    ''' with their own index, so a 20-byte password at length 32 ends with the values 20 to 31. The
    ''' fill stops at index 31 whatever pwdLaenge is. pwdLaenge must be at least 32 and at least
    ''' pwd.Length, or the loops index past the array.
    ''' </summary>
    Public Shared Function SaltPwd(pwd() As Byte, pwdLaenge As Integer) As Byte()
        ' Der Mindestwert für pwdLaenge sollte 32 sein, damit es mit oldSaltPwd kompatiblel ist
        ' Ergänzt den pwd-Array auf pwdLaenge 
        Dim i As Integer = 0
        Dim retval(pwdLaenge - 1) As Byte

        i = 0

        For i = 0 To pwd.Length() - 1
            retval(i) = pwd(i)
        Next
        For i = pwd.Length To 32 - 1
            retval(i) = i
        Next
        Return retval
    End Function
    ''' <summary>
    ''' Values sent as wParam by ColorProgressbar to select the bar's colour.
    ''' </summary>
    Public Enum ProgressBarColor
        Green = 1
        Red = 2
        Yellow = 3
    End Enum
    ''' <summary>
    ''' Win32 SendMessage, which ColorProgressbar uses to set the bar's colour.
    ''' </summary>
    <DllImport("user32.dll", CharSet:=CharSet.Auto, SetLastError:=True)>
    Private Shared Function SendMessage(ByVal hWnd As IntPtr,
        ByVal msg As Integer, ByVal wParam As Integer,
        ByVal lParam As Integer) As Integer
    End Function
    Private Declare Function CryptAcquireContext Lib "advapi32.dll" Alias "CryptAcquireContextA" (ByVal phProv As Long, ByVal pszContainer As String, ByVal pszProvider As String, ByVal dwProvType As Long, ByVal dwFlags As Long) As Long
    ''' <summary>
    ''' Sets the range, colour and value of a progress bar, sending the colour message once before
    ''' and once after the value handling. When the new value is lower than the current one, the bar
    ''' is moved to 1, to one below its current value, repainted and set back. Every final change
    ''' then goes through Value-1 (or Minimum) to Value. Going from 50 to 30, the bar passes 1, 49,
    ''' 50, 29 and 30.
    ''' </summary>
    Public Sub ColorProgressbar(pb As ProgressBar, col As ProgressBarColor, Value As Integer, Min As Integer, Max As Integer)
        Dim temp As Object = pb.Value
        If Min <> pb.Minimum Then
            pb.Minimum = Min
        End If
        If Max <> pb.Maximum Then
            pb.Maximum = Max
        End If
        SendMessage(pb.Handle, &H410, col, 0)
        If Value < pb.Value Then
            pb.Value = 1
            pb.Value = temp - 1
            pb.Refresh()
            pb.Value = temp
        End If
        SendMessage(pb.Handle, &H410, col, 0)
        If Value <> pb.Value Then
            pb.Value = Math.Max(Value - 1, pb.Minimum)
            pb.Value = Value
        End If
    End Sub

#Region "Passwort-Qualität"

    ''' <summary>
    ''' Scores a password from 0 to 100. Unless the repetition test below returns early, the score
    ''' starts at four points per character and is multiplied by 1.5 for each of three findings:
    ''' both upper- and lower-case ASCII letters, a digit together with any letter, and a special
    ''' character as tested below. The result is capped at 100.
    ''' </summary>
    Public Function PassQuality(Pwd As String) As Integer
        ' Prüfen, ob der Pwd eine Folge enthält, die hintereinander liegt, z.B. "87654321" oder "87654321v"
        Dim strassAlready As Boolean
        Dim ss As Integer
        Dim vss As Integer
        Dim upo As Integer
        Dim Uppercase As Boolean
        Dim Lowercase As Boolean
        Dim strass As Integer

        Dim maxschritt As Integer = Len(Pwd)
        Dim aktschritt As Integer = maxschritt * 4
        strass = 0
        If Len(Pwd) < 3 Then Return 0
        ss = 0
        ' Passwords shorter than 3 characters score 0. A password that consists only of repeats of
        ' its first ss characters, for some ss up to half its length, scores 10: "abab" repeats
        ' "ab" and "aaa" repeats "a". "abcabcab" does not count, because its last piece "ab" is
        ' shorter than "abc" and so differs.
        For ss = 1 To Int(Len(Pwd) / 2)
            strassAlready = False
            For vss = ss + 1 To Len(Pwd) Step ss
                If Mid(Pwd, 1, ss) <> Mid(Pwd, vss, ss) Then
                    strassAlready = True
                    Exit For
                End If
            Next vss
            If strassAlready = False Then Exit For
        Next
        If strassAlready = False Then Return 10
        For upo = 1 To Len(Pwd)
            If Asc(Mid(Pwd, upo, 1)) > Asc("@") And Asc(Mid(Pwd, upo, 1)) < Asc("[") Then Uppercase = True
            If Asc(Mid(Pwd, upo, 1)) > Asc("`") And Asc(Mid(Pwd, upo, 1)) < Asc("{") Then Lowercase = True
        Next
        ' Worked example: "Passw0rd!" has 9 characters, giving 36. Mixed case makes 54, the digit
        ' with letters makes 81, and "!" makes 121.5, capped to 100. "password" stays at 32.
        If Uppercase = True And Lowercase = True Then aktschritt = aktschritt * 1.5

        For upo = 1 To Len(Pwd)
            ' Only the first digit (ASCII 48 to 57) is looked at. The loop stops there and
            ' multiplies only when a letter was already seen.
            If Asc(Mid(Pwd, upo, 1)) > Asc("/") And Asc(Mid(Pwd, upo, 1)) < Asc(":") Then
                If Uppercase = True Or Lowercase = True Then
                    aktschritt = aktschritt * 1.5
                    Exit For
                Else : Exit For
                End If
            End If
        Next
        For upo = 1 To Len(Pwd)
            ' Counts as special anything below "0", above "z", or between "9" and "A". The
            ' characters between "Z" and "a", such as "_" and "[", fall outside all three tests
            ' and add nothing.
            If Asc(Mid(Pwd, upo, 1)) < Asc("0") Or Asc(Mid(Pwd, upo, 1)) > Asc("z") Or
                ((Asc(Mid(Pwd, upo, 1)) > Asc("9")) And (Asc(Mid(Pwd, upo, 1)) < Asc("A"))) Then
                aktschritt = aktschritt * 1.5
                Exit For
            End If
        Next
        If aktschritt > 100 Then aktschritt = 100
        strass = Int(aktschritt)
        Return strass
    End Function

#End Region
    ''' <summary>
    ''' Returns a random whole number from inMin to inMax inclusive, swapping the bounds when they
    ''' arrive reversed; for (1, 6) it calls Next(1, 7) and yields 1 to 6. The bounds are narrowed
    ''' with CInt, so values outside the Integer range raise OverflowException.
    ''' </summary>
    Public Shared Function GenRandomInt(ByVal inMin As Long, ByVal inMax As Long) As Long
        Static CryptRandomNum As New Random

        ' NOTE: System.Random creates same numbers if instantiated at same time
        ' by some means, so it is important to create it as above so
        ' that it is only ever created a single time, first time to execute
        ' this function. This ensures different numbers are returned
        ' on repetitive iterations over short intervals:
        ' For count As Integer = 0 To 10
        '     Console.WriteLine(GenRandomInt(0, 1000))
        ' Next
        ' If it creates it each time function executes, for short intervals,
        ' it will return same numbers at times and worse it will return
        ' lesser numbers.

        ' Takes max - min, sets minimum to 0, and adjusts max accordingly,
        ' then adds back minimum to the result.
        ' If result is less than max, then returns that, and is done.
        ' If result is same as max, than generates a new random number and try again.
        If inMin > inMax Then
            Dim tmp As Object = inMin
            inMin = inMax
            inMax = CLng(tmp)
        End If

        If inMax < Long.MaxValue Then
            Return CryptRandomNum.Next(CInt(inMin), CInt(inMax + 1))
        Else
            If inMin > Long.MinValue Then
                Return CryptRandomNum.Next(CInt(inMin - 1), CInt(inMax)) + 1
            Else
                Dim bytes(3) As Byte ' 4 bytes for 32 bit integer
                CryptRandomNum.NextBytes(bytes)
                Return BitConverter.ToInt32(bytes, 0)
            End If
        End If
    End Function

    ''' <summary>
    ''' Builds a decimal string of random digits. lCryptLength+1 non-zero bytes come from the
    ''' cryptographic generator; each is written as unpadded hex and prepended, the hex text is
    ''' parsed as a BigInteger and made positive, and its decimal form is cut to a window of
    ''' lCryptLength digits whose start Rnd picks. A decimal form no longer than lCryptLength is
    ''' returned whole.
    ''' </summary>
    Public Shared Function GenRandomBig(lCryptLength As Long) As String
        ' lCryptLength = 15 -> Ergebnis 15-stellig, führende Ziffer kann 0 sein.
        Dim randombytes() As Byte
        ' ReDim takes the upper bound, so lCryptLength 15 gives 16 bytes.
        ReDim randombytes(lCryptLength)
        Dim n As Integer = 0
        Dim retval As String = ""
        Dim zahl As String = ""
        Dim so As Integer
        System.Security.Cryptography.RandomNumberGenerator.Create.GetNonZeroBytes(randombytes)
        ' hier entsteht ein random-Byte-Array, jedes Byte als Zahl =>0
        For n = 0 To UBound(randombytes)
            zahl = Hex(randombytes(n)) & zahl
        Next
        Dim bi As BigInteger
        ' HexNumber parsing treats a leading hex digit of 8 or higher as a sign bit, so the value
        ' can come out negative; the next line flips it.
        bi = BigInteger.Parse(zahl, Globalization.NumberStyles.HexNumber)
        If bi < 0 Then bi = bi * -1
        retval = bi.ToString
        If retval.Length > lCryptLength Then
            Do
                ' Ergebnis muss länger als lCryptLength sein. Hier wird eine Zahl von 1 bis Restlänge + 1 erzeugt um vom
                ' Start der Zahl bis hierher Ziffer abzuschneiden, so daß der Rest lCryptLength lang ist
                ' Wir suchen einen Startwert und durch int() wird nach unten gerundet.

                so = Int(Rnd() * (Len(retval) - lCryptLength))
                ' Int(Rnd * (Len - lCryptLength)) lies between 0 and Len - lCryptLength - 1, and 0
                ' is raised to 1 because Mid counts from 1. For a 39-digit number and length 15
                ' the start falls between 1 and 23, and Mid returns 15 digits from there.
                If so = 0 Then so = 1
            Loop While so + lCryptLength > Len(retval)

            retval = Mid(retval, so, lCryptLength)
        End If
        Return retval
    End Function
End Class
