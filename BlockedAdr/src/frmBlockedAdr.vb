' Slides a small window up from the bottom right of the screen's working area, keeps it there for
' a while, then slides it down and ends the application. Load checks for messages, places the form
' and starts TimerBlkAdr. Each tick runs the step that iMode selects: 1 slides up and 2 slides
' down. A click on the list selects mode 2 with a fresh 30-second delay.
Option Strict Off
Option Explicit On

Imports System.Threading

Public Class frmBlockedAdr
	Inherits System.Windows.Forms.Form
	

	Private Const MODULE_ As String = "frmBlockedAdr-"

	
	Dim iMode As Integer
    Dim bBlockedAddresses As Boolean = False
    Dim TheRegLanguage As String = String.Empty


 
    Private Sub frmBlockedAdr_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try

            Initialize()
            iMode = 1


            ' End stops the whole application before the form is ever shown.
            If IseWellavioRunning() = False Then
                End
            End If

            If CheckMessages() = False Then
                Me.ListBox1.Items.Add("אין כתובות חסומות")
                bBlockedAddresses = False
            Else
                bBlockedAddresses = True
            End If

            Dim Rectangle1 As Rectangle
            Dim Point1 As Point
            Point1.X = Me.Left
            Point1.Y = Me.Top
            Rectangle1 = Screen.GetWorkingArea(Point1)
            ' The form starts at the working area's bottom right corner, with only its top 10
            ' pixels inside the area.
            Me.Left = Rectangle1.Right - Me.Width - 10 ' places form on far right  
            Me.Top = Rectangle1.Bottom - 10
            Me.TimerBlkAdr.Enabled = True
        Catch ex As Exception

        End Try
    End Sub

	Private Sub TimerBlkAdr_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TimerBlkAdr.Tick
		Dim i As Long

		If iMode = 1 Then
			
			Me.Visible = True
			Me.ListBox1.Visible = True
			' The form moves up 2 pixels about Height/2 times, so a 200-pixel form rises 200
			' pixels and ends with its bottom 10 pixels above the working area's bottom. The
			' sleeps block the UI thread for the whole slide.
			For i = 1 To Me.Height Step 2
                Me.Top = Me.top - 2
				Threading.Thread.Sleep(5) ' Pause for 5 milliseconds.
			Next 
			
			If bBlockedAddresses = True Then
				' This interval sets how long the form stays up before the slide down.
				TimerBlkAdr.interval = 20000
			Else
				TimerBlkAdr.interval = 7000
			End If
			iMode = 2
			
		Else
			If iMode = 2 Then
				For i = Me.Height To 1 Step -2
					Me.Top = Me.top + 2
					Threading.Thread.Sleep(5) ' Pause for 5 milliseconds.
				Next 
				Me.ListBox1.Visible = False
				Me.Visible = False
				TimerBlkAdr.interval = 20000
				iMode = 1
				End
			End If
			Application.DoEvents()
		End If
	End Sub

    Private Sub ListBox1_MouseDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles ListBox1.MouseDown
        ' Click on the ListBox1 - create the effect again
        TimerBlkAdr.Enabled = True
        iMode = 2
        ' Disabling and re-enabling the timer restarts its countdown, so the slide down begins 30
        ' seconds after the click.
        TimerBlkAdr.Enabled = False
        TimerBlkAdr.Interval = 30000
        TimerBlkAdr.Enabled = True
    End Sub

End Class
