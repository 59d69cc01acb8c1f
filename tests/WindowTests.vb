''' <summary>
''' The jobs of the StartUp window itself: the start of gw100.exe, Retry, Cancel and the order page.
''' </summary>
Public Class WindowTests

    <Fact>
    Public Sub Start_Checks_The_Framework_And_Opens_The_Window()
        Fresh()
        ' This runs the real exe under mono with no licence file present. Wait_For polls for up to
        ' about ten seconds for reject.log. The window stays open, so Finally kills the process.
        Using p = Process.Start(New ProcessStartInfo("mono", "gw100.exe") With {.WorkingDirectory = Bin, .UseShellExecute = False})
            Try
                Assert.Contains("Error Code: -30", Wait_For(Bin & reject_file))
            Finally
                p.Kill()
            End Try
        End Using

        Const ndp As String = "SOFTWARE\Microsoft\NET Framework Setup\NDP\v4\Full\"
        ' The saved Release value is written back in Finally. Present, it gives 0; set to 394253,
        ' it gives -2; removed, it gives -1.
        Using key = Microsoft.Win32.Registry.LocalMachine.CreateSubKey(ndp)
            Dim release = key.GetValue("Release")
            Try
                Assert.Equal(0, Get_Dot_Net_Version())
                key.SetValue("Release", 394253)
                Assert.Equal(-2, Get_Dot_Net_Version())
                key.DeleteValue("Release")
                Assert.Equal(-1, Get_Dot_Net_Version())
            Finally
                key.SetValue("Release", release)
            End Try
        End Using
    End Sub

    <Fact>
    Public Sub Retry_Validates_Again()
        Fresh()
        Show_Win()
        Assert.Equal("&Retry...", Win.cmd_continue.Text)
        Write_Lic("Acme Gas Co", verno_gw102, "01/31/2020")
        Dim lic_bytes = File.ReadAllBytes(Bin & lic_file)
        ' Keeping only the first 12 bytes makes the next read fail with -31 instead of -30.
        File.WriteAllBytes(Bin & lic_file, lic_bytes.Take(12).ToArray())
        Win.cmd_continue.PerformClick()
        Settle()
        Assert.Equal("Error Reading Local License File...", Win.lbl_msg.Text)
        Assert.Contains("Error Code: -31", File.ReadAllText(Bin & reject_file))
        Win.Close()
    End Sub

    <Fact>
    Public Sub Cancel_Signs_Off_Then_Starts_The_Updater()
        Fresh()
        Show_Win()
        ' An empty usr_file is enough: Cancel must delete it before it starts gw_update.
        File.WriteAllText(Bin & usr_file, "")
        Win.cmd_close.PerformClick()
        Settle()
        Assert.False(File.Exists(Bin & usr_file))
        Assert.StartsWith("gw_update started", Wait_For(Bin & "gw_update.log"))
    End Sub

    <Fact>
    Public Sub Sales_Address_Opens_The_Order_Page()
        Fresh()
        Win.lbl_msg.Text = "Unable To Read User Log..."
        ' A double-click on a message with no sales address opens nothing. Each click with the
        ' address opens http_order_pdf once, so the log holds two lines.
        Click(Win.lbl_msg, True)
        Assert.False(File.Exists(Bin & "shell32.log"))
        Win.lbl_user.Text = "Demonstration License" & vbLf & "Contact sales@calritec.example To Purchase..."
        Click(Win.lbl_user)
        Win.lbl_msg.Text = Win.lbl_user.Text
        Click(Win.lbl_msg, True)
        Assert.Equal({"OPEN " & http_order_pdf, "OPEN " & http_order_pdf}, File.ReadAllLines(Bin & "shell32.log"))
    End Sub

End Class
