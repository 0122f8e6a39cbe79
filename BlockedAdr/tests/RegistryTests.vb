Option Strict Off
Option Explicit On

Public Class RegistryTests
    Implements IDisposable

    Private Const TestKey As String = "BlockedAdrTests"

    Public Sub New()
        ' A new instance is made for each test, so every test starts with the shared tool on the
        ' current user's hive.
        mRegTool.hKey = Hkeys.HKEY_CURRENT_USER
    End Sub

    ''' <summary>
    ''' False lets the delete pass when a test made no key. Setting hKey to 0 leaves no root, so a
    ''' later test fails unless it sets one.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        Microsoft.Win32.Registry.CurrentUser.DeleteSubKeyTree("Software\" & TestKey, False)
        mRegTool.hKey = 0
    End Sub

    <Fact>
    Public Sub InitializeTakesTheLanguageSetting()
        Try
            VxdSaveSetting("Software\", "eWellavio", "Language", "EN")
            Initialize()
            Assert.Equal("EN", TheLanguage)
            ' CSIDL &H23 is 35, the same number as SpecialFolder.CommonApplicationData, and the
            ' NUL the shell call appends is dropped.
            Assert.Equal(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) & "\eWellavio", WELLAVIO_TEMP_PATH)

            VxdSaveSetting("Software\", "eWellavio", "Language", "XX")
            Initialize()
            Assert.Equal("HE", TheLanguage)
        Finally
            ' Finally removes the value even when an assert fails.
            VxdDeleteSetting("Software\", "eWellavio", "Language")
        End Try
    End Sub

    <Fact>
    Public Sub AStringSettingIsSavedReadAndDeleted()
        Assert.True(VxdSaveSetting("Software\", TestKey, "Proxy", "proxy.example.net"))
        Assert.Equal("proxy.example.net", VxdGetSetting("Software\", TestKey, "Proxy"))
        Assert.True(mRegTool.CreateSubKey("Port", "8080"))
        Assert.Equal("8080", mRegTool.GetValueData("Port", ""))

        VxdDeleteSetting("Software\", TestKey, "Proxy")
        ' A missing value reads back as an empty string.
        Assert.Equal("", VxdGetSetting("Software\", TestKey, "Proxy"))
    End Sub

    <Fact>
    Public Sub ASaveWithoutAKeyReportsFalse()
        ' With 0 there is no root key, so opening or creating the key fails and the save reports
        ' False.
        mRegTool.hKey = 0

        Assert.False(VxdSaveSetting("Software\", TestKey, "Proxy", "proxy.example.net"))
    End Sub

    <Fact>
    Public Sub ADwordSettingIsSavedAndRead()
        ' &H1F90 is 8080. LongToStr gives Chr(&H90), Chr(&H1F), Chr(0), Chr(0), and RegSetValueEx
        ' rebuilds them from the fourth character down to &H1F90.
        Assert.True(VxdSaveBinSetting("Software\", TestKey, "Port", &H1F90))
        Assert.Equal(&H1F90, CInt(VxdGetBinSetting("Software\", TestKey, "Port")))
    End Sub

    <Fact>
    Public Sub AKeyIsDeleted()
        VxdSaveSetting("Software\" & TestKey & "\", "Old", "Proxy", "proxy.example.net")

        VxdDeleteKey("Software\", TestKey, "Old")
        ' OpenSubKey gives Nothing once the key is gone.
        Assert.Null(Microsoft.Win32.Registry.CurrentUser.OpenSubKey("Software\" & TestKey & "\Old"))
    End Sub

    <Fact>
    Public Sub TheEnumerationsFindWhatWasWritten()
        Dim KeysList() As String = Nothing
        Dim SubKeysList(,) As String = Nothing
        Dim Values As New List(Of String)
        Dim i As Integer

        VxdSaveSetting("Software\" & TestKey & "\", "one", "DisplayName", "First")
        VxdSaveSetting("Software\" & TestKey & "\", "two", "DisplayName", "Second")
        VxdSaveSetting("Software\" & TestKey & "\", "two", "Publisher", "Someone")

        mRegTool.RegistryPath = "Software\" & TestKey
        mRegTool.GetAllKeys(KeysList)
        ' Element 0 is skipped, and the names come back with a trailing space. Subkey order is not
        ' fixed, so both sides are sorted.
        Assert.Equal({"one ", "two "}, KeysList.Skip(1).OrderBy(Function(Key) Key))
        ' Each subkey's own DisplayName is compared, whatever the case, and the first match wins.
        Assert.Equal("one ", mRegTool.GetAKey("first"))
        Assert.Equal("two ", mRegTool.GetAKey("Second"))
        ' When no DisplayName matches, the result is an empty string.
        Assert.Equal("", mRegTool.GetAKey("Third"))

        mRegTool.RegistryPath = "Software\" & TestKey & "\two"
        Assert.True(mRegTool.GetAllSubKeys(SubKeysList))
        For i = 1 To UBound(SubKeysList, 2)
            ' Row 1 holds each value's name and row 2 its data, starting at column 1.
            Values.Add(SubKeysList(1, i) & "=" & SubKeysList(2, i))
        Next
        Assert.Equal({"DisplayName=Second", "Publisher=Someone"}, Values.OrderBy(Function(Value) Value))
    End Sub

    <Fact>
    Public Sub EncryptAndDecryptRoundTrip()
        Assert.Equal("%" & Chr(34), Encrypt("A"))
        ' A fixed output pins the encoding, and the round trip checks that Decrypt undoes Encrypt
        ' for a string with dots and a colon.
        Assert.Equal("proxy.example.net:8080", Decrypt(Encrypt("proxy.example.net:8080")))
    End Sub

End Class
