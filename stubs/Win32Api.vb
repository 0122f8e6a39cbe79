' Stand-in for the Windows functions that RegTools and Utils call: the registry functions of
' advapi32 and shell32's SHGetFolderPath. On Windows these are Declare statements; Mono has
' neither DLL and cannot marshal ByRef String buffers, so they hand on to Microsoft.Win32.Registry
' and Environment.GetFolderPath here, answering with the codes the Windows functions return.
Option Strict Off
Option Explicit On

Module Win32Api

    Private Const ERROR_FILE_NOT_FOUND As Integer = 2
    Private Const ERROR_INVALID_HANDLE As Integer = 6
    Private Const ERROR_NO_MORE_ITEMS As Integer = 259

    ' The keys opened or created and not yet closed, under their handles; the Hkeys values stand
    ' for the roots, and 0 or any other number is no key.
    Private OpenKeys As New Dictionary(Of Integer, Microsoft.Win32.RegistryKey)
    Private LastHandle As Integer

    Private Function KeyOf(ByVal hKey As Integer) As Microsoft.Win32.RegistryKey
        Dim Key As Microsoft.Win32.RegistryKey = Nothing

        If hKey = Hkeys.HKEY_CURRENT_USER Then Return Microsoft.Win32.Registry.CurrentUser
        If hKey = Hkeys.HKEY_LOCAL_MACHINE Then Return Microsoft.Win32.Registry.LocalMachine
        OpenKeys.TryGetValue(hKey, Key)
        Return Key
    End Function

    Private Function NewHandle(ByVal Key As Microsoft.Win32.RegistryKey) As Integer
        LastHandle = LastHandle + 1
        OpenKeys.Add(LastHandle, Key)
        Return LastHandle
    End Function

    ' A string comes back as stored, with its NUL only if the size it was written with counted it;
    ' a DWORD as its four bytes as characters, least significant first, with size 4.
    Private Function ValueData(ByVal Key As Microsoft.Win32.RegistryKey, ByVal Name As String, ByRef lpType As Integer, ByRef lpData As String, ByRef lpcbData As Integer) As Integer
        Dim Value As Object = Key.GetValue(Name)

        If Value Is Nothing Then Return ERROR_FILE_NOT_FOUND
        If TypeOf Value Is Integer Then
            lpType = 4
            lpData = LongToStr(CInt(Value))
        Else
            lpType = REG_SZ
            lpData = CStr(Value)
        End If
        lpcbData = Len(lpData)
        Return ERROR_SUCCESS
    End Function

    Public Function RegCreateKeyEx(ByVal hKey As Integer, ByVal lpSubKey As String, ByVal Reserved As Integer, ByVal lpClass As String, ByVal dwOptions As Integer, ByVal samDesired As Integer, ByRef lpSecurityAttributes As SECURITY_ATTRIBUTES, ByRef phkResult As Integer, ByRef lpdwDisposition As Integer) As Integer
        Dim Key As Microsoft.Win32.RegistryKey = KeyOf(hKey)

        If Key Is Nothing Then Return ERROR_INVALID_HANDLE
        phkResult = NewHandle(Key.CreateSubKey(lpSubKey))
        Return ERROR_SUCCESS
    End Function

    Public Function RegOpenKeyEx(ByVal hKey As Integer, ByVal lpSubKey As String, ByVal ulOptions As Integer, ByVal samDesired As Integer, ByRef phkResult As Integer) As Integer
        Dim Key As Microsoft.Win32.RegistryKey = KeyOf(hKey)

        If Key Is Nothing Then Return ERROR_INVALID_HANDLE
        Key = Key.OpenSubKey(lpSubKey, True)
        If Key Is Nothing Then Return ERROR_FILE_NOT_FOUND
        phkResult = NewHandle(Key)
        Return ERROR_SUCCESS
    End Function

    Public Function RegCloseKey(ByVal hKey As Integer) As Integer
        Dim Key As Microsoft.Win32.RegistryKey = Nothing

        If Not OpenKeys.TryGetValue(hKey, Key) Then Return ERROR_INVALID_HANDLE
        OpenKeys.Remove(hKey)
        Key.Close()
        Return ERROR_SUCCESS
    End Function

    Public Function RegQueryValueEx(ByVal hKey As Integer, ByVal lpValueName As String, ByVal lpReserved As Integer, ByRef lpType As Integer, ByRef lpData As String, ByRef lpcbData As Integer) As Integer
        Dim Key As Microsoft.Win32.RegistryKey = KeyOf(hKey)

        If Key Is Nothing Then Return ERROR_INVALID_HANDLE
        Return ValueData(Key, lpValueName, lpType, lpData, lpcbData)
    End Function

    ' Type 4 takes the four characters that LongToStr makes and stores the DWORD; any other type
    ' stores the first cbData characters of the NUL-ended string, as Windows does, so the NUL is
    ' kept only when cbData counts it.
    Public Function RegSetValueEx(ByVal hKey As Integer, ByVal lpValueName As String, ByVal Reserved As Integer, ByVal dwType As Integer, ByVal lpData As String, ByVal cbData As Integer) As Integer
        Dim Key As Microsoft.Win32.RegistryKey = KeyOf(hKey)
        Dim i As Integer
        Dim nValue As Integer

        If Key Is Nothing Then Return ERROR_INVALID_HANDLE
        If dwType = 4 Then
            For i = 4 To 1 Step -1
                nValue = nValue * 256 + Asc(Mid(lpData, i, 1))
            Next
            Key.SetValue(lpValueName, nValue, Microsoft.Win32.RegistryValueKind.DWord)
        Else
            Key.SetValue(lpValueName, Left(lpData & Chr(0), cbData))
        End If
        Return ERROR_SUCCESS
    End Function

    Public Function RegDeleteValue(ByVal hKey As Integer, ByVal lpValueName As String) As Integer
        Dim Key As Microsoft.Win32.RegistryKey = KeyOf(hKey)

        If Key Is Nothing Then Return ERROR_INVALID_HANDLE
        If Key.GetValue(lpValueName) Is Nothing Then Return ERROR_FILE_NOT_FOUND
        Key.DeleteValue(lpValueName)
        Return ERROR_SUCCESS
    End Function

    Public Function RegDeleteKey(ByVal hKey As Integer, ByVal lpSubKey As String) As Integer
        Dim Key As Microsoft.Win32.RegistryKey = KeyOf(hKey)

        If Key Is Nothing Then Return ERROR_INVALID_HANDLE
        If Key.OpenSubKey(lpSubKey) Is Nothing Then Return ERROR_FILE_NOT_FOUND
        Key.DeleteSubKey(lpSubKey)
        Return ERROR_SUCCESS
    End Function

    ' Gives the subkey's name and its length without the NUL, and an empty class.
    Public Function RegEnumKeyEx(ByVal hKey As Integer, ByVal dwIndex As Integer, ByRef lpName As String, ByRef lpcchName As Integer, ByVal lpReserved As Integer, ByRef lpClass As String, ByRef lpcchClass As Integer, ByRef lpftLastWriteTime As FILETIME) As Integer
        Dim Key As Microsoft.Win32.RegistryKey = KeyOf(hKey)
        Dim Names() As String

        If Key Is Nothing Then Return ERROR_INVALID_HANDLE
        Names = Key.GetSubKeyNames()
        If dwIndex >= Names.Length Then Return ERROR_NO_MORE_ITEMS
        lpName = Names(dwIndex) & Chr(0)
        lpcchName = Len(Names(dwIndex))
        lpClass = Chr(0)
        lpcchClass = 0
        Return ERROR_SUCCESS
    End Function

    Public Function RegEnumValue(ByVal hKey As Integer, ByVal dwIndex As Integer, ByRef lpValueName As String, ByRef lpcchValueName As Integer, ByVal lpReserved As Integer, ByRef lpType As Integer, ByRef lpData As String, ByRef lpcbData As Integer) As Integer
        Dim Key As Microsoft.Win32.RegistryKey = KeyOf(hKey)
        Dim Names() As String

        If Key Is Nothing Then Return ERROR_INVALID_HANDLE
        Names = Key.GetValueNames()
        If dwIndex >= Names.Length Then Return ERROR_NO_MORE_ITEMS
        lpValueName = Names(dwIndex) & Chr(0)
        lpcchValueName = Len(Names(dwIndex))
        Return ValueData(Key, Names(dwIndex), lpType, lpData, lpcbData)
    End Function

    ' shell32's SHGetFolderPath: a CSIDL number is the same number as Environment.SpecialFolder.
    Public Function SHELL32_GetFolderPath(ByVal hwndOwner As Integer, ByVal nFolder As Integer, ByVal hToken As Integer, ByVal dwFlags As Integer, ByRef pszPath As String) As Integer
        pszPath = Environment.GetFolderPath(CType(nFolder, Environment.SpecialFolder)) & Chr(0)
        Return 0
    End Function

End Module
