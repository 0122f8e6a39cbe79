' Reads, writes and deletes registry values through the shared mRegTool object, and turns strings
' into a printable form of two characters per character and back. Each registry routine sets
' mRegTool's path to PATH joined with RegistryKey, then calls one mRegTool method. hKey is
' switched to HKEY_LOCAL_MACHINE only for the "Software\" and "cydeTo" pair, and nothing here
' switches it back, so later calls on other paths keep whatever hKey an earlier call left. Errors
' are reported through ErrHnd with the module prefix. Decrypt reverses Encrypt, including
' Encrypt's fallback form that starts with a space.
Option Strict Off
Option Explicit On 

Imports Microsoft.Win32

Module RegistryHdl
	
	'==============================================================================
	Const MODULE_ As String = "RegistryHdl-"

	Public Function VxdGetSetting(ByRef PATH As String, ByRef RegistryKey As String, ByRef RegistryString As String) As String
		On Error GoTo Err_

        If (PATH = "Software\" And RegistryKey = "cydeTo") Then
            mRegTool.hKey = Hkeys.HKEY_LOCAL_MACHINE
        End If
        mRegTool.RegistryPath = PATH & RegistryKey
        ' If an error occurs, the handler runs and the function returns Nothing because the result
        ' is never assigned.
        VxdGetSetting = mRegTool.GetValueData(RegistryString, "")

Exit_:
        Exit Function

Err_:
        ErrHnd(MODULE_ & "VxdGetSetting - " & ERR.Description)
        Resume Exit_
    End Function

	'=================================================================================
    Public Function VxdGetBinSetting(ByRef PATH As String, ByRef RegistryKey As String, ByRef RegistryString As String) As Object
        On Error GoTo Err_

        If (PATH = "Software\" And RegistryKey = "cydeTo") Then
            mRegTool.hKey = Hkeys.HKEY_LOCAL_MACHINE
        End If
        mRegTool.RegistryPath = PATH & RegistryKey
        VxdGetBinSetting = mRegTool.GetBinValueData(RegistryString, "")

Exit_:
        Exit Function

Err_:
        ErrHnd(MODULE_ & "VxdGetBinSetting " & ERR.Description)
        Resume Exit_
    End Function

	'=================================================================================
    Public Function VxdSaveBinSetting(ByRef PATH As String, ByRef RegistryKey As String, ByRef RegistrySubKey As String, ByRef RegistryValue As Long, Optional ByVal MainKey As String = "") As Object
        On Error GoTo Err_

        ' Any other path and key pair leaves the hKey already held by mRegTool in place.
        If (PATH = "Software\" And RegistryKey = "cydeTo") Then mRegTool.hKey = Hkeys.HKEY_LOCAL_MACHINE
        ' A non-empty MainKey is applied after the cydeTo check, so it overrides
        ' HKEY_LOCAL_MACHINE even for that pair, and it stays in mRegTool for later calls.
        If Not (MainKey = "") Then
            mRegTool.hKey = MainKey
        End If
        mRegTool.RegistryPath = PATH & RegistryKey
        VxdSaveBinSetting = mRegTool.SetBinValueData(RegistrySubKey, RegistryValue)

Exit_:
        Exit Function

Err_:
        ErrHnd(MODULE_ & "VxdSaveBinSetting " & ERR.Description)
        Resume Exit_
    End Function

	'=================================================================================
    Public Function VxdSaveSetting(ByRef PATH As String, ByRef RegistryKey As String, ByRef RegistrySubKey As String, ByRef RegistryValue As String) As Boolean
        Try
            If (PATH = "Software\" And RegistryKey = "cydeTo") Then mRegTool.hKey = Hkeys.HKEY_LOCAL_MACHINE
            mRegTool.RegistryPath = PATH & RegistryKey
            VxdSaveSetting = mRegTool.SetValueData(RegistrySubKey, RegistryValue)
        Catch ex As Exception
            ErrHnd(MODULE_ & "VxdSaveSetting " & ERR.Description)
            VxdSaveSetting = False
        End Try
    End Function
	
	'==================================================================================
    Public Sub VxdDeleteSetting(ByRef PATH As String, ByRef RegistryKey As String, ByRef RegistrySubKey As String)
        On Error GoTo Err_

        ' hKey is not set here, so the delete works under whichever root key the previous call
        ' left in mRegTool.
        mRegTool.RegistryPath = PATH & RegistryKey
        mRegTool.DeleteSubKey(RegistrySubKey)

Exit_:
        Exit Sub

Err_:
        ErrHnd(MODULE_ & "VxdDeleteSetting " & ERR.Description)
        Resume Exit_
    End Sub

	'-------------------------------------------------------------------------------
    Public Sub VxdDeleteKey(ByRef PATH As String, ByRef RegistryKey As String, ByVal TheKey As String)
        On Error GoTo Err_

        mRegTool.RegistryPath = PATH & RegistryKey
        mRegTool.DeleteKey(TheKey)

Exit_:
        Exit Sub

Err_:
        ErrHnd(MODULE_ & "VxdDeleteSetting " & ERR.Description)
        Resume Exit_
    End Sub
	
	'-------------------------------------------------------------------------------
	Public Function Encrypt(ByRef TheString As String) As String
		Dim i As Short
		Dim iString As Short
		Dim hiValue As String
		Dim loValue As String
		
		
		On Error GoTo errvb
		' Each input character becomes two output characters, one for each hexadecimal digit of
		' its code, so the buffer is twice the input length.
		Encrypt = Space(Len(TheString) * 2)
		iString = 1
		For i = 1 To Len(TheString)
            System.Diagnostics.Debug.Print(CStr(Asc(Mid(TheString, CInt(i), 1))))
            hiValue = UCase(Left(Hex(Asc(Mid(TheString, CInt(i), 1))), 1))
            ' Digits A to F are replaced by their values 10 to 15 as text, so 33 plus the digit
            ' maps 0 to 15 onto character codes 33 to 48. For "Z" (code 90, hex 5A), the high
            ' digit gives Chr(38) "&" and the low digit gives Chr(43) "+".
            If Asc(hiValue) > 57 Then hiValue = CStr(Asc(hiValue) - 55)
            Mid(Encrypt, CInt(iString), 1) = Chr(CInt(33 + hiValue))
            iString = iString + 1
            loValue = UCase(Right(Hex(Asc(Mid(TheString, CInt(i), 1))), 1))
            If Asc(loValue) > 57 Then loValue = CStr(Asc(loValue) - 55)
            Mid(Encrypt, CInt(iString), 1) = Chr(CInt(33 + loValue))
            iString = iString + 1
        Next

Exit_:
        Exit Function

errvb:
        ' On failure the plain text is returned after a leading space, which Decrypt recognises
        ' and strips.
        Encrypt = " " & TheString
        ErrHnd(MODULE_ & "Encrypt - " & ERR.Description)
        Resume Exit_
    End Function

	'-------------------------------------------------------------------------------
	Public Function Decrypt(ByRef TheString As String) As String
		Dim i1 As Short
		Dim iVal As Short
		Dim iString As Short
		Dim i2 As Short
		
		On Error GoTo errvb
		Decrypt = Space(Len(TheString))
		
		' A leading space marks Encrypt's fallback output, so the rest of the string is returned
		' as it is.
		If Left(TheString, 1) = " " Then
            Decrypt = Right(TheString, Len(TheString) - 1)
            Exit Function
        End If

        iString = 1
        For i1 = 1 To Len(TheString) Step 2
            ' Each pair rebuilds one character as 16 times (first code minus 33) plus (second code
            ' minus 33), so "&+" gives 16*5 + 10 = 90, which is "Z". With an odd-length input, the
            ' last Mid returns an empty string, Asc fails, and control goes to the handler.
            iVal = 16 * (Asc(Mid(TheString, CInt(i1), 1)) - 33)
            i2 = Asc(Mid(TheString, CInt(i1 + 1), 1)) - 33
            Mid(Decrypt, CInt(iString), 1) = Chr(iVal + i2)
            iString = iString + 1
        Next
		' Trim removes the unused half of the buffer, which was sized to the input length, and
		' also any leading or trailing spaces in the original text.
		Decrypt = Trim(Decrypt)

Exit_:
		Exit Function
		
errvb: 
		LastError = ERR.Description
		ErrHnd(MODULE_ & "Decrypt - " & LastError)
		Resume Exit_
	End Function
End Module
