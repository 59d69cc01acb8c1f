Option Compare Text

''' <summary>
''' Drives the start-up screen from load to exit. Load resets shared flags and ends the program if
''' the version check fails. Shown calls Startup_Open. Continue packs the licence fields into a
''' command line for GASWorkS.exe and waits for it to exit. Every close path calls Sign_Off and then
''' starts gw_update.
''' </summary>
Public Class StartUp
    Inherits Form
    Public tt As New System.Windows.Forms.ToolTip()

    ''' <summary>
    ''' Runs after FormClosing, so Sign_Off has already run; the updater starts without waiting, and
    ''' any failure to start it is ignored.
    ''' </summary>
    Private Sub StartUp_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
        Try
            Shell(app_path + update_exe, AppWinStyle.NormalFocus, False)
        Catch ex As Exception

        End Try
    End Sub

    Private Sub StartUp_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        Sign_Off()
    End Sub

    Private Sub StartUp_Load(sender As Object, e As EventArgs) Handles Me.Load
        close_ok = 0
        update_ftp = 0
        ' On a negative result, End stops the process at once, so no close events or updater run.
        If Get_Dot_Net_Version() < 0 Then
            MsgBox("GASWorkS Requires .NET Framework 4.6.1 Or Higher ...", MsgBoxStyle.OkOnly + MsgBoxStyle.Critical, "GASWorkS Error")
            End
        End If

        lbl_copyright.Text = " Copyright " & Chr(169) & " 2022 - Example Software Co - All Rights Reserved."

        With tt
            .SetToolTip(cmd_join, "Click To Submit Contact Information")
            .SetToolTip(cmd_close, "Click To Exit Without Starting GASWorkS")
            .SetToolTip(cmd_continue, "Click To Start GASWorkS")

        End With

    End Sub

    Private Sub StartUp_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        Startup_Open()
    End Sub

    Private Sub Cmd_Continue_Click(sender As Object, e As EventArgs) Handles cmd_continue.Click
        Dim i As Int16
        Dim start_mode As String
        Dim ui As String
        Dim ret As Int16

        start_mode = "0"
        ui = "000"

        If cmd_continue.Tag <> 0 Then
            Startup_Open()
            Exit Sub
        End If
        Me.Hide()
        ' Index 0 sets start_mode to "1", and indices 1 to 3 choose a ui code, with the highest
        ' set index winning; e.g. opt = {1,0,1,0} gives "1100".
        For i = 0 To lic.opt.Count - 1
            If lic.opt(i) = 0 Then Continue For
            Select Case i
                Case 0 : start_mode = "1"
                Case 1 : ui = "104"
                Case 2 : ui = "100"
                Case 3 : ui = "102"
            End Select
        Next i

        start_mode = start_mode & ui
        Try
            ' With Wait=True this blocks until GASWorkS exits, then Shell returns 0 and the form
            ' closes.
            ret = Shell(app_path + app_name & ".exe /-lic" & Format(update_ftp, "") & lic_name & vbLf & lic_cid & vbLf & Format(lic.node_cnt, "") & vbLf & start_mode & vbLf, AppWinStyle.NormalFocus, True)
            If ret = 0 Then
                Close()
            End If

        Catch
            MessageBox.Show("Error Starting GASWorkS...", "Start Up Error...", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Close()
        End Try

    End Sub

    Private Sub Cmd_Close_Click(sender As Object, e As EventArgs) Handles cmd_close.Click
        Close()

    End Sub

    Private Sub Lbl_User_Click(sender As Object, e As EventArgs) Handles lbl_user.Click
        Show_Order(sender.text)
    End Sub

    Private Sub Cmd_Join_Click(sender As Object, e As EventArgs) Handles cmd_join.Click
        ContactInfo.ShowDialog()
    End Sub

    Private Sub Lbl_Msg_DoubleClick(sender As Object, e As EventArgs) Handles lbl_msg.DoubleClick
        Show_Order(sender.text)
    End Sub

End Class
