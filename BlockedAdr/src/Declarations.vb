Option Strict Off
Option Explicit On

Module Declarations

    ' Set by Initialize; ErrHnd and CheckMessages build their file paths from this folder.
    Public WELLAVIO_TEMP_PATH As String
    ''' <summary>
    ''' Initialize sets this only when the Language setting is not empty, and then only to HE, EN or
    ''' FR; any other stored code becomes HE.
    ''' </summary>
    Public TheLanguage As String
    Public LastError As String

    ''' <summary>
    ''' The Win32Api module maps these two root values to Registry.CurrentUser and
    ''' Registry.LocalMachine; any other handle must come from an open or create call.
    ''' </summary>
    Public Enum Hkeys As Integer
        HKEY_CURRENT_USER = &H80000001
        HKEY_LOCAL_MACHINE = &H80000002
    End Enum

    Public Const ERROR_SUCCESS As Integer = 0
    Public Const REG_OPTION_NON_VOLATILE As Integer = 0
    Public Const KEY_QUERY_VALUE As Integer = &H1
    Public Const REG_SZ As Integer = 1

    Public Structure SECURITY_ATTRIBUTES
        Dim nLength As Integer
        Dim lpSecurityDescriptor As Integer
        Dim bInheritHandle As Integer
    End Structure

    Public Structure FILETIME
        Dim dwLowDateTime As Integer
        Dim dwHighDateTime As Integer
    End Structure

End Module
