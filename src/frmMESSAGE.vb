''' <summary>
''' Shows a message whose header, object, number and text come from fields of cDB, and holds back
''' the reply buttons behind a countdown. Load fills the text boxes and starts the one-second
''' Timer1. Each tick lowers intTIME, and once it drops below 1 the tick makes the buttons flagged
''' in cDB visible and stops itself. Each click stores the reply in the shared intRESP and closes
''' the form, first mailing txt02 through cMES when chk04 is checked.
''' </summary>
Public Class frmMESSAGE
    ''' <summary>
    ''' Seconds left before the buttons are shown; set in Load and lowered by one on each tick.
    ''' </summary>
    Dim intTIME As Integer
    Private Sub but04_Click(sender As Object, e As EventArgs) Handles but04.Click
        If chk04.CheckState = CheckState.Checked Then cMES.sendERRMAIL(txt02.Text)
        ' Stores 0 rather than a MsgBoxResult value, unlike the other three buttons.
        intRESP = 0
        Me.Close()
    End Sub
    Private Sub frmMESSAGE_Load(sender As Object, e As System.EventArgs) Handles MyBase.Load
        With cDB
            lbl00.Text = .tMESHED
            txt01.Text = .tMESOBJ & " - " & .tMESNR
            txt02.Text = .tMESTX & vbCrLf & strPcERRMES
            txt03.Text = strBUG
            If .tMESSEC > 0 Then
                intTIME = .tMESSEC
                Timer1.Interval = 1000
                Timer1.Enabled = True
            Else
                ' A zero or negative tMESSEC still runs one tick, so the buttons appear after
                ' about a second.
                intTIME = 1
                Timer1.Interval = 1000
                Timer1.Enabled = True
            End If
        End With
    End Sub
    Private Sub Timer1_Tick(sender As Object, e As System.EventArgs) Handles Timer1.Tick
        intTIME -= 1
        lbl04.Text = intTIME
        ' With tMESSEC = 3 the label shows 2, 1, then 0, and the buttons appear on the third tick.
        If intTIME < 1 Then
            With cDB
                If .tMESYES Then but03.Visible = True
                If .tMESNO Then but02.Visible = True
                If .tMESCAN Then but01.Visible = True
                If .tMESOK Then but04.Visible = True
                ' These Focus calls run in order, so when several flags are set the last one wins;
                ' tMESSFO overrides tMESSFY.
                If .tMESSFY Then
                    but03.Focus()
                End If
                If .tMESSFN Then
                    but02.Focus()
                End If
                If .tMESSFC Then
                    but01.Focus()
                End If
                If .tMESSFO Then
                    but04.Focus()
                End If
            End With
            lbl04.Text = ""
            Timer1.Enabled = False
        End If
    End Sub
    Private Sub but03_Click(sender As Object, e As System.EventArgs) Handles but03.Click
        If chk04.CheckState = CheckState.Checked Then cMES.sendERRMAIL(txt02.Text)
        intRESP = MsgBoxResult.Yes
        Me.Close()
    End Sub
    Private Sub but02_Click(sender As Object, e As System.EventArgs) Handles but02.Click
        If chk04.CheckState = CheckState.Checked Then cMES.sendERRMAIL(txt02.Text)
        intRESP = MsgBoxResult.No
        Me.Close()
    End Sub
    Private Sub but01_Click(sender As Object, e As System.EventArgs) Handles but01.Click
        If chk04.CheckState = CheckState.Checked Then cMES.sendERRMAIL(txt02.Text)
        intRESP = MsgBoxResult.Cancel
        Me.Close()
    End Sub
End Class
