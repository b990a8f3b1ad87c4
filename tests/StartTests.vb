''' <summary>
''' Checks the program's start: the first login sets a password and its AES key, a wrong password is
''' retried and later logins restore the same key, cancelling fails the login, and a Slovak language
''' file sets the language code "sk".
''' </summary>
Public Class StartTests
    <Fact>
    Public Sub FirstRunSetsPasswordThenLoginAcceptsOnlyIt()
        StartFresh()
        Answer(Typed("secret1"))
        Assert.True(loginUser())
        Dim key() As Byte = aesKey
        Assert.True(FileEx(MyAESTresor))
        Answer(Typed("wrong"),
               Typed("secret1"))
        Assert.True(loginUser())
        Assert.Equal(key, aesKey)
        Answer(Sub(f) CType(f, frmLogin).Cancel.PerformClick())
        Assert.False(loginUser())
    End Sub

    <Fact>
    Public Sub SlovakLanguageFileGivesTheSlovakCode()
        StartFresh()
        Dim lng As String = MyDocFolder & "Slovak.lng"
        File.WriteAllText(lng, "; slovak")
        loadLanguage(lng)
        Assert.Equal("sk", CurrLanguage)
    End Sub
End Class
