''' <summary>
''' Wraps Win32 registry calls around two pieces of state, a root key (hKey) and a path under it
''' (RegistryPath), which callers set before any other call. Each registry method opens or creates
''' the key at that path, performs one create, delete, enumerate, read or write, and closes the
''' handle. Errors jump through On Error to an exit label, where DeleteKey, GetAllKeys, GetAKey and
''' GetAllSubKeys also log through ErrHnd; results then fall back to False, an empty string or the
''' caller's default. Numbers travel as four characters through LongToStr and StrToLong, and GetAKey
''' briefly repoints the path to read each child's DisplayName.
''' </summary>
Class RegTools


    Private mRegistryPath As String
    ''' <summary>
    ''' Root key handle; the hKey property converts it to and from Hkeys.
    ''' </summary>
    Private mhKey As Integer
    ''' <summary>
    ''' Receives the disposition reported by each RegCreateKeyEx call.
    ''' </summary>
    Private mCreate As Integer
    ''' <summary>
    ''' Set by GetValueData and GetBinValueData to the query's return code and exposed through
    ''' Result.
    ''' </summary>
    Private mlResult As Integer


    ' Return last error code
    Public Property Result() As Integer
        Get
            Result = mlResult
        End Get
        Set(ByVal Value As Integer)
            mlResult = Value
        End Set
    End Property
    ' Parent Key
    Public Property hKey() As Hkeys
        Get
            hKey = mhKey
        End Get
        Set(ByVal Value As Hkeys)
            mhKey = Value
        End Set
    End Property

    Public Property RegistryPath() As String
        Get
            Return mRegistryPath
        End Get
        Set(ByVal Value As String)
            mRegistryPath = Value
        End Set
    End Property


    ''' <summary>
    ''' Creates NewKey under root\path, creating the path too if absent, and returns whether
    ''' RegCreateKeyEx succeeded; an exception leaves the default False.
    ''' </summary>
    Function CreateKey(ByRef NewKey As String) As Boolean
        Dim hSubKey As Integer
        Dim SA As SECURITY_ATTRIBUTES
        On Error GoTo CreateKeyErr
        CreateKey = (RegCreateKeyEx(Me.hKey, mRegistryPath & "\" _
        & NewKey & "\", 0, "", REG_OPTION_NON_VOLATILE, &H3F, SA, hSubKey, mCreate) = ERROR_SUCCESS)
        RegCloseKey(hSubKey)

CreateKeyExit:
        Exit Function

CreateKeyErr:
        Resume CreateKeyExit

    End Function

    ''' <summary>
    ''' Opens root\path through RegCreateKeyEx, so a missing path is created first, then deletes the
    ''' child key named Key. Exceptions are logged through ErrHnd and give False.
    ''' </summary>
    Function DeleteKey(ByRef Key As String) As Boolean
        Dim hSubKey As Integer

        Dim SA As SECURITY_ATTRIBUTES
        On Error GoTo DeleteKeyErr

        RegCreateKeyEx(mhKey, mRegistryPath, 0, "",
               REG_OPTION_NON_VOLATILE, &H3F, SA, hSubKey, mCreate)

        If RegDeleteKey(hSubKey, Key) = ERROR_SUCCESS Then
            DeleteKey = True
        Else
            DeleteKey = False
        End If
        RegCloseKey(hSubKey)

DeleteKeyExit:
        Exit Function

DeleteKeyErr:
        LastError = Err.Description
        ErrHnd("RegTools-DeleteKey: " & LastError)
        Resume DeleteKeyExit

    End Function

    ' Returns all Keys

    Sub GetAllKeys(ByRef KeysList() As String)

        Dim i As Integer
        Dim RetVal As Integer
        Dim cName As String
        Dim dName As Integer
        Dim hSubKey As Integer
        Dim cBuffer As String
        Dim dBuffer As Integer
        Dim lReserved As Integer
        Dim SA As SECURITY_ATTRIBUTES
        Dim LastWriteTime As FILETIME

        On Error GoTo GetKeysError
        i = 0
        lReserved = 0

        ' Index 0 stays empty, so names start at 1: subkeys A and B with empty classes give
        ' {Nothing, "A ", "B "}. If the path cannot be opened, the array keeps only that first
        ' element.
        ReDim KeysList(0)

        RetVal = RegCreateKeyEx(mhKey, mRegistryPath, 0, "", REG_OPTION_NON_VOLATILE, &H3F, SA, hSubKey, mCreate)
        ' Enumeration runs by index until RegEnumKeyEx returns anything but success, which ends
        ' the list.
        Do While RetVal = ERROR_SUCCESS

            cName = Space$(255)
            dName = Len(cName)

            cBuffer = Space$(255)
            dBuffer = Len(cBuffer)
            RetVal = RegEnumKeyEx(hSubKey, i, cName, dName, lReserved, cBuffer, dBuffer, LastWriteTime)


            If RetVal = ERROR_SUCCESS Then
                ReDim Preserve KeysList(UBound(KeysList) + 1)
                ' dName and dBuffer come back as the lengths actually written, so Left$ cuts each
                ' 255-space buffer down to the name and the class.
                KeysList(UBound(KeysList)) = Left$(cName, dName) & " " & Left$(cBuffer, dBuffer)
                Debug.Print(KeysList(UBound(KeysList)))
            End If

            i = i + 1
        Loop
        RegCloseKey(hSubKey)
GetKeysExit:
        Exit Sub

GetKeysError:
        LastError = Err.Description
        ErrHnd("RegTools-GetAllKeys " & LastError)
        Resume GetKeysExit

    End Sub

    'Retrieves a key
    Function GetAKey(ByRef Subkey As String) As String

        Dim i As Integer
        Dim RetVal As Integer
        Dim cName As String
        Dim dName As Integer
        Dim cBuffer As String
        Dim dBuffer As Integer
        Dim hSubKey As Integer
        Dim LastWriteTime As FILETIME
        Dim sPath As String
        Dim sName As String

        On Error GoTo GetKeysError

        i = 0
        GetAKey = ""

        ' Uses RegOpenKeyEx, so unlike the write methods it never creates the path; a missing path
        ' returns the empty string.
        RetVal = RegOpenKeyEx(mhKey, mRegistryPath, 0, &H3F, hSubKey)
        Do While RetVal = ERROR_SUCCESS

            cName = New String(Chr(0), 2000)
            dName = Len(cName)
            cBuffer = New String(Chr(0), 2000)
            dBuffer = Len(cBuffer)
            RetVal = RegEnumKeyEx(hSubKey, i, cName, dName, 0, cBuffer, dBuffer, LastWriteTime)

            If RetVal = ERROR_SUCCESS Then

                ' Reads DisplayName from the subkey just enumerated and stops at the first match.
                sPath = mRegistryPath
                mRegistryPath = sPath & "\" & Left$(cName, dName)
                sName = GetValueData("DisplayName", "")
                ' Restoring the path before comparing keeps later calls at the parent key;
                ' GetValueData also overwrites mlResult here.
                mRegistryPath = sPath
                ' The comparison ignores case, and the result joins name and class with a space,
                ' as GetAllKeys does.
                If StrComp(sName, Subkey, CompareMethod.Text) = 0 Then

                    GetAKey = Left$(cName, dName) & " " & Left$(cBuffer, dBuffer)
                    Exit Do
                End If
                i = i + 1
            End If
        Loop

        RegCloseKey(hSubKey)

GetKeysExit:
        Exit Function

GetKeysError:
        LastError = Err.Description
        ErrHnd("RegTools-GetAllKeys: " & LastError)
        Resume GetKeysExit

    End Function

    'Returns all SubKeys
    Function GetAllSubKeys(ByRef SubKeysList(,) As String) As Boolean

        Dim i As Integer
        Dim RetVal As Integer
        Dim cValueName As String
        Dim dValueName As Integer
        Dim dValue As Integer
        Dim cValue As String
        Dim hSubKey As Integer
        Dim dReserved As Integer
        Dim lType As Integer

        On Error GoTo GetSubKeysError

        i = 0
        dReserved = 0

        ' Reads the values of root\path, not its child keys. Row 1 holds names and row 2 holds
        ' data, one column per value from column 1 on; row 0 and column 0 stay empty. Entries grow
        ' in the last dimension because ReDim Preserve can only resize that one.
        ReDim SubKeysList(2, 0)
        GetAllSubKeys = False

        ' Returns True once the key opens, even when it has no values; a missing path leaves False
        ' and an empty array.
        RetVal = RegOpenKeyEx(mhKey, mRegistryPath, 0, KEY_QUERY_VALUE, hSubKey)
        Do While RetVal = ERROR_SUCCESS
            GetAllSubKeys = True
            cValueName = New String(Chr(0), 1024)
            dValueName = Len(cValueName)
            cValue = New String(Chr(0), 1024)
            dValue = Len(cValue)
            RetVal = RegEnumValue(hSubKey, i, cValueName, dValueName, dReserved, lType, cValue, dValue)
            If RetVal = ERROR_SUCCESS Then
                ReDim Preserve SubKeysList(2, UBound(SubKeysList, 2) + 1)
                SubKeysList(1, UBound(SubKeysList, 2)) = Left$(cValueName, dValueName)
                ' The reported length counts the terminating NUL, so "abc" reports 4 and keeps 3
                ' characters; an empty value stored without it reports 0 and keeps none.
                SubKeysList(2, UBound(SubKeysList, 2)) = Left$(cValue, Math.Max(dValue - 1, 0))
            End If
            i = i + 1
        Loop

        RegCloseKey(hSubKey)

GetSubKeysExit:
        Exit Function

GetSubKeysError:
        LastError = Err.Description
        ErrHnd("RegTools-GetAllSubKeys: " & LastError)
        Resume GetSubKeysExit

    End Function

    ''' <summary>
    ''' Removes the value named Subkey from root\path, creating the path if absent. Errors give
    ''' False without logging.
    ''' </summary>
    Function DeleteSubKey(ByRef Subkey As String) As Boolean

        Dim hSubKey As Integer
        Dim SA As SECURITY_ATTRIBUTES

        On Error GoTo DeleteSubKeyErr

        RegCreateKeyEx(mhKey, mRegistryPath, 0, "", _
               REG_OPTION_NON_VOLATILE, &H3F, SA, hSubKey, mCreate)

        If RegDeleteValue(hSubKey, Subkey) = ERROR_SUCCESS Then
            DeleteSubKey = True
        Else
            DeleteSubKey = False
        End If

        RegCloseKey(hSubKey)

DeleteSubKeyExit:
        Exit Function

DeleteSubKeyErr:
        Resume DeleteSubKeyExit

    End Function

    ''' <summary>
    ''' Writes DefaultValue under the value name Subkey with the same steps as SetValueData. True
    ''' means RegSetValueEx succeeded, and an exception gives False.
    ''' </summary>
    Function CreateSubKey(ByRef Subkey As String, _
    ByRef DefaultValue As Object) As Boolean

        Dim RetVal As Integer
        Dim hSubKey As Integer
        Dim SA As SECURITY_ATTRIBUTES

        On Error GoTo LocalError

        RegCreateKeyEx(mhKey, mRegistryPath, 0, "", _
        REG_OPTION_NON_VOLATILE, &H3F, SA, hSubKey, mCreate)

        ' Stored as a string value with its terminating NUL; the path is created if absent.
        RetVal = RegSetValueEx(hSubKey, Subkey, 0, REG_SZ, CStr(DefaultValue), Len(DefaultValue) + 1)

        RegCloseKey(hSubKey)
        CreateSubKey = (RetVal = ERROR_SUCCESS)

LocalExit:
        Exit Function

LocalError:
        Resume LocalExit

    End Function

    ''' <summary>
    ''' Reads the string value Subkey at root\path into a 500-NUL buffer. nSize comes back counting
    ''' the terminating NUL, so "abc" gives nSize 4 and Left$ returns "abc". A missing key or value
    ''' fails the query and returns szDefault, and mlResult keeps the query's return code.
    ''' </summary>
    Function GetValueData(ByRef Subkey As String, _
    ByRef szDefault As Object) As Object

        Dim szData As String
        Dim nSize As Integer
        Dim RetVal As Integer
        Dim hSubKey As Integer

        On Error GoTo LocalError

        szData = New String(Chr(0), 500)
        nSize = Len(szData)

        ' RegOpenKeyEx does not create the path, so reading never adds keys.
        RegOpenKeyEx(mhKey, mRegistryPath, 0, &H3F, hSubKey)


        RetVal = RegQueryValueEx(hSubKey, Subkey, 0, _
        0, szData, nSize)

        szData = Trim(szData)

        mlResult = RetVal


        RegCloseKey(hSubKey)

        If RetVal = ERROR_SUCCESS And Len(szData) > 0 Then
            GetValueData = Left$(szData, nSize - 1)
        Else
            GetValueData = szDefault
        End If

LocalExit:
        Exit Function

LocalError:
        Resume LocalExit

    End Function

    ''' <summary>
    ''' Writes NewValue as a string value named Subkey, creating root\path if needed; True means
    ''' RegSetValueEx succeeded.
    ''' </summary>
    Function SetValueData(ByRef Subkey As String, _
    ByRef NewValue As Object) As Boolean

        Dim RetVal As Integer
        Dim hSubKey As Integer
        Dim SA As SECURITY_ATTRIBUTES

        On Error GoTo LocalError

        RegCreateKeyEx(mhKey, mRegistryPath, 0, "", _
               REG_OPTION_NON_VOLATILE, &H3F, SA, hSubKey, mCreate)

        ' The size counts the terminating NUL, which GetValueData drops.
        RetVal = RegSetValueEx(hSubKey, Subkey, 0, REG_SZ, CStr(NewValue), Len(NewValue) + 1)
        RegCloseKey(hSubKey)
        SetValueData = (RetVal = ERROR_SUCCESS)

LocalExit:
        Exit Function

LocalError:
        Resume LocalExit

    End Function

    ' Sets a binary registry value

    Function SetBinValueData(ByRef Subkey As String, _
    ByRef NewValue As Short) As Boolean


        Dim RetVal As Integer
        Dim hSubKey As Integer
        Dim SA As SECURITY_ATTRIBUTES


        On Error GoTo LocalError

        RegCreateKeyEx(mhKey, mRegistryPath, 0, "", _
                        REG_OPTION_NON_VOLATILE, &H3F, SA, hSubKey, mCreate)

        ' NewValue is widened to Integer and packed by LongToStr into four characters, low byte
        ' first, then written with type 4 and size 4: 258 becomes Chr(2) & Chr(1) & Chr(0) &
        ' Chr(0).
        RetVal = RegSetValueEx(hSubKey, Subkey, 0, 4, LongToStr(CInt(NewValue)), 4)
        RegCloseKey(hSubKey)
        SetBinValueData = (RetVal = ERROR_SUCCESS)

LocalExit:
        Exit Function

LocalError:
        Resume LocalExit

    End Function

    ' Retrieves a binary registry value
    Function GetBinValueData(ByRef Subkey As String, _
    ByRef szDefault As Object) As Object

        Dim szData As String
        Dim nSize As Integer
        Dim RetVal As Integer
        Dim hSubKey As Integer

        On Error GoTo LocalError

        ' A 255-space buffer; only its first four characters feed StrToLong.
        szData = Space(255)
        nSize = Len(szData)

        ' Opens with query-only access and never creates the path.
        RegOpenKeyEx(mhKey, mRegistryPath, 0, KEY_QUERY_VALUE, hSubKey)


        RetVal = RegQueryValueEx(hSubKey, Subkey, 0, _
        0, szData, nSize)

        mlResult = RetVal
        RegCloseKey(hSubKey)

        If RetVal = ERROR_SUCCESS And Len(szData) > 1 Then
            ' StrToLong undoes LongToStr, so a value written by SetBinValueData as 258 reads back
            ' as 258; a failed query returns szDefault instead.
            GetBinValueData = StrToLong(szData)

        Else
            GetBinValueData = szDefault
        End If

LocalExit:
        Exit Function

LocalError:
        Resume LocalExit

    End Function
    ''' <summary>
    ''' Used only by GetBinValueData. i just counts the four passes, while cPower gives each byte
    ''' its weight of 1, 256, 65536 and 16777216.
    ''' </summary>
    Private Function StrToLong(ByRef cLongStr As String) As Integer

        Dim i As Short
        Dim cPower As Short


        StrToLong = 0
        cPower = 0

        For i = 0 To 24 Step 8
            ' Reads the first four characters least significant first, the inverse of LongToStr:
            ' Chr(4) & Chr(3) & Chr(2) & Chr(1) gives &H01020304. The fourth, most significant
            ' byte carries the sign, so Chr(255) there counts as -1. cLongStr is ByRef and loses
            ' those characters.
            StrToLong = StrToLong + (Asc(cLongStr) - IIf(i = 24 And Asc(cLongStr) > 127, 256, 0)) * (2 ^ cPower)
            cLongStr = Microsoft.VisualBasic.Right(cLongStr, Len(cLongStr) - 1)
            cPower = cPower + 8 'advance 1 byte
        Next i

    End Function

End Class
