' Loads a language setting and builds the shared temp folder path, then scans Blocked.txt in that
' folder line by line and lists recently stamped addresses on the form. Initialize must run first,
' because the WELLAVIO_TEMP_PATH it sets locates both Blocked.txt and the ErrHnd log.
' CheckMessages opens the module stream that ReadOneLine drains one byte at a time, and it closes
' that stream in Finally.
Option Strict Off
Option Explicit On
Imports Microsoft.VisualBasic

Module Utils

    Public mRegTool As New RegTools
    ''' <summary>
    ''' Opened and closed by CheckMessages, and read by ReadOneLine.
    ''' </summary>
    Private mystreamReader As IO.Stream

    Const MODULE_ As String = "Utils-"
    Private TheRegLanguage As String = String.empty


    Public Function Initialize() As Boolean

        Try

            WELLAVIO_TEMP_PATH = GetSpecialFolderByCSIDL(&H23&) & "\eWellavio"
            TheRegLanguage = VxdGetSetting("Software\", "eWellavio", "Language")
            ' An empty setting leaves TheLanguage as it was; any value other than HE, EN or FR
            ' becomes HE.
            If (TheRegLanguage <> "") Then
                If (TheRegLanguage = "HE") Or (TheRegLanguage = "EN") Or (TheRegLanguage = "FR") Then

                Else
                    TheRegLanguage = "HE"
                End If
                TheLanguage = TheRegLanguage

            End If

        Catch ex As Exception

        End Try


    End Function


    Public Function GetSpecialFolderByCSIDL(ByVal lngCSIDL As Long) As String

        Dim offset As Integer
        Dim i As Integer
        Dim strTempPath As String
        Dim strRetVal As String = String.empty
        Dim strTextVal As String = String.empty

        strTempPath = Space(260)

        Try
            i = SHELL32_GetFolderPath(0, lngCSIDL, 0, 0, strTempPath)
            ' Keeps characters with codes 32 to 249, which drops the NUL terminator and control
            ' characters. The next loop then cuts trailing buffer spaces, so a path followed by
            ' NUL and spaces comes back as just the path, and an all-space result stays empty.
            For offset = 1 To strTempPath.Length
                If Asc(Mid(strTempPath, offset, 1)) >= 32 And Asc(Mid(strTempPath, offset, 1)) < 250 Then
                    strTextVal = strTextVal & Mid(strTempPath, offset, 1)
                End If
            Next offset
            For offset = strTextVal.Length To 1 Step -1
                If Mid(strTextVal, offset, 1) <> " " Then
                    strRetVal = Left$(strTextVal, offset)
                    Exit For
                End If
            Next offset

        Catch ex As Exception
            strRetVal = ""
            ErrHnd("Utils-GetSpecialFolderByCSIDL - " & Err.Description)
        End Try


        GetSpecialFolderByCSIDL = strRetVal

    End Function

    ''' <summary>
    ''' Appends a timestamped line to Wellavio.log and creates the file when absent
    ''' (FileSystemObject mode 8 appends, and mode 2 with True creates). Any logging error is
    ''' discarded at HdlErr, so callers never see one.
    ''' </summary>
    Public Sub ErrHnd(ByRef strErr As String)

        On Error GoTo HdlErr

        Dim myObj, myFile, logFileName

        myObj = CreateObject("Scripting.FileSystemObject")

        ' Doubled backslashes are collapsed, so the result is folder\Wellavio.log.
        logFileName = Replace(WELLAVIO_TEMP_PATH & "\\" & "Wellavio.log", "\\", "\")

        If myObj.FileExists(logFileName) Then
            myFile = myObj.OpenTextFile(logFileName, 8)
        Else
            myFile = myObj.OpenTextFile(logFileName, 2, True)
        End If

        myFile.WriteLine(Now & "(" & "BlockedAdr" & ")" & " : " & strErr)

        myFile.Close()

HdlErrExit:

        myObj = Nothing
        Exit Sub

HdlErr:
        Resume HdlErrExit

    End Sub

    ''' <summary>
    ''' Builds four characters, least significant byte first, by taking bytes from the top and
    ''' prepending each one: &amp;H01020304 gives Chr(4) &amp; Chr(3) &amp; Chr(2) &amp; Chr(1).
    ''' nLongVal is ByRef and ends at 0.
    ''' </summary>
    Public Function LongToStr(ByRef nLongVal As Integer) As String

        Dim cPower As Short
        Dim i As Short

        LongToStr = ""

        cPower = 24 '2^24=&H1000000

        For i = cPower To 0 Step -8 ' 1 byte
            LongToStr = Chr(Int(nLongVal / (2 ^ cPower))) & LongToStr
            nLongVal = nLongVal Mod (2 ^ cPower)
            cPower = cPower - 8 'advance 1 byte
        Next

    End Function

    Public Function IseWellavioRunning() As Boolean

        Try

            IseWellavioRunning = True

        Catch ex As Exception
            IseWellavioRunning = False
        End Try

    End Function

    ''' <summary>
    ''' Needs mystreamReader open. It sets EOF only when a read returns no byte, and on an exception
    ''' it logs and returns Nothing.
    ''' </summary>
    Function ReadOneLine(Optional ByRef EOF As Boolean = False) As String

        Dim mystreamBuff(2) As Byte
        Dim pos As Integer = 0
        Dim IOCount As Integer
        Dim strLine As String

        Try
            mystreamBuff(0) = 0
            strLine = ""

            Do
                ' Reads one byte per call, always into index 0. CR ends the line; both CR and LF
                ' are dropped, and so is the old byte left in the buffer at end of file.
                IOCount = mystreamReader.Read(mystreamBuff, pos, 1)
                If IOCount > 0 And mystreamBuff(0) <> 10 And mystreamBuff(0) <> 13 Then
                    strLine = strLine & Chr(mystreamBuff(0))
                End If
            Loop Until mystreamBuff(0) = 13 Or IOCount < 1

            If IOCount = 0 Then EOF = True

            ReadOneLine = strLine

        Catch ex As Exception

            ErrHnd("Utils--ReadOneLine - " & Err.Description)
        End Try

    End Function
    Public Function CheckMessages() As Boolean
        ' Read blocked addresses from the text file and list those blocked in the last 15 minutes

        Dim EoF As Boolean = False
        Dim nFound As Boolean
        Dim lDiff As Long
        Dim sTimeStmp_ As String = String.empty
        Dim strBuff As String = String.empty
        Dim nPos As Integer
        Dim curString As String = String.empty
        Dim fRead As Boolean = False

        Try


            mystreamReader = IO.File.OpenRead(WELLAVIO_TEMP_PATH & "\Blocked.txt")

            Do

                curString = ReadOneLine(EoF)

                ' The final line is still parsed below before the loop ends, so a last line
                ' without a closing CR is kept.
                If EoF Then fRead = True

                ' Text before the first > goes to CDate, so an unparsable stamp throws and ends
                ' the scan with False. For "T>  host" with T ten minutes ago, lDiff is 10 and
                ' "host" is listed; future stamps give negative differences and are listed too.
                nPos = InStr(curString, ">")
                If nPos > 0 Then
                    sTimeStmp_ = Left(curString, nPos - 1)
                    lDiff = DateDiff(DateInterval.Minute, CDate(sTimeStmp_), Now)

                    If lDiff < 15 Then

                        strBuff = Trim(Microsoft.VisualBasic.Right(curString, Len(curString) - nPos))

                        Call frmBlockedAdr.ListBox1.Items.add(strBuff)
                        nFound = True
                    End If

                End If

            Loop Until fRead

            return  nFound
        Catch ex As Exception

            ErrHnd("Utils-CheckMessages - " & Err.Description)
            return false

        Finally
            If Not mystreamReader Is Nothing Then mystreamReader.Close()
        End Try

    End Function


End Module
