Option Strict Off
Option Explicit On

' The program's globals, its registry tool and the default form are shared, so no two tests run
' at once.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Public Class PopupTests

    ''' <summary>
    ''' The folder is deleted and made again each time, so a Blocked.txt or Wellavio.log left by
    ''' another test cannot change the result.
    ''' </summary>
    Private Shared Function NewFolder() As String
        Dim Folder As String = IO.Path.Combine(IO.Path.GetTempPath(), "BlockedAdrTests")

        If IO.Directory.Exists(Folder) Then IO.Directory.Delete(Folder, True)
        IO.Directory.CreateDirectory(Folder)
        Return Folder
    End Function

    Private Shared Function MinutesAgo(ByVal Minutes As Integer) As String
        ' DateDiff counts minute boundaries, so a time taken three minutes back gives 3, well
        ' under the limit of 15.
        Return Format(DateAdd(DateInterval.Minute, -Minutes, Now), "yyyy-MM-dd HH:mm:ss")
    End Function

    <Fact>
    Public Sub CheckMessagesListsJustTheRecentAddresses()
        ' CheckMessages adds to the default form instance, so the test must read that same list.
        Dim Popup As frmBlockedAdr = Global.BlockedAdr.My.MyProject.Forms.frmBlockedAdr

        WELLAVIO_TEMP_PATH = NewFolder()
        ' The fixed date is far more than 15 minutes old and is left out, and the line without ">"
        ' is skipped. The last line has no CR, so it shows that the line read at end of file is
        ' still parsed.
        IO.File.WriteAllText(IO.Path.Combine(WELLAVIO_TEMP_PATH, "Blocked.txt"),
            MinutesAgo(3) & ">ads.example.net" & vbCrLf &
            "2025-12-15 10:04:00>old.example.com" & vbCrLf &
            "no address here" & vbCrLf &
            MinutesAgo(1) & ">track.example.org")
        ' The default form outlives each test, so items from an earlier run are cleared.
        Popup.ListBox1.Items.Clear()

        Assert.True(CheckMessages())
        ' Items keep the order of the file.
        Assert.Equal({"ads.example.net", "track.example.org"}, Popup.ListBox1.Items.Cast(Of String)())
        ' The file is closed again.
        IO.File.Open(IO.Path.Combine(WELLAVIO_TEMP_PATH, "Blocked.txt"), IO.FileMode.Open, IO.FileAccess.Write, IO.FileShare.None).Close()
    End Sub

    <Fact>
    Public Sub WithoutBlockedTxtCheckMessagesFailsAndLogs()
        ' The fresh folder has no Blocked.txt, so OpenRead throws and CheckMessages logs from its
        ' Catch.
        WELLAVIO_TEMP_PATH = NewFolder()

        ' The first failure makes Wellavio.log, the second appends to it.
        Assert.False(CheckMessages())
        Assert.False(CheckMessages())
        Dim Lines() As String = IO.File.ReadAllLines(IO.Path.Combine(WELLAVIO_TEMP_PATH, "Wellavio.log"))
        Assert.Equal(2, Lines.Length)
        ' ErrHnd writes each line as the time, then "(BlockedAdr) : ", then the message.
        Assert.All(Lines, Sub(Line) Assert.Contains("(BlockedAdr) : Utils-CheckMessages - ", Line))
    End Sub

    <Fact>
    Public Sub AClickOnTheListKeepsThePopup()
        ' A new form is used here instead of the default one, and Using disposes it.
        Using Popup As New frmBlockedAdr
            ' Raises MouseDown on the list as a click does.
            GetType(Control).GetMethod("OnMouseDown", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance) _
                .Invoke(Popup.ListBox1, {New MouseEventArgs(MouseButtons.Left, 1, 5, 5, 0)})

            Assert.True(Popup.TimerBlkAdr.Enabled)
            Assert.Equal(30000, Popup.TimerBlkAdr.Interval)
            ' The timer is stopped by hand before the form is disposed.
            Popup.TimerBlkAdr.Enabled = False
        End Using
    End Sub

End Class
