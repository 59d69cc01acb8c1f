''' <summary>
''' Shared steps of the tests: the folder of gw100.exe (the test output folder, where the rig puts
''' the stand-ins), a fresh StartUp window, licence files written through Local_Lic_IO, and the
''' clicks that StartUp's own handlers answer.
''' </summary>
Friend Module Rig

    Friend ReadOnly Bin As String = AppDomain.CurrentDomain.BaseDirectory.TrimEnd("/"c) & "/"

    Friend Function Win() As StartUp
        Return Global.gw_startup.My.MyProject.Forms.StartUp
    End Function

    ' a new StartUp window and none of the files that another test left beside the exe
    Friend Sub Fresh()
        Global.gw_startup.My.MyProject.Forms.StartUp = Nothing
        For Each f In {lic_file, reject_file, xm_file, usr_file, "gw_update.log", "shell32.log"}
            File.Delete(Bin & f)
        Next
    End Sub

    Friend Sub Write_Lic(licensee As String, verno As String, expdate As String)
        Dim l As New Lic_Dat With {.licensee = licensee, .folder = "12345", .username = "0",
            .node_cnt = 2, .datetime = "12/01/2026", .expdate = expdate, .offdays = 5,
            .status = 1, .opt = New Short() {1, 0, 1, 1}}
        app_path = Bin
        verno_lic = verno
        Assert.Equal(0, Local_Lic_IO(1, l))
    End Sub

    ' raises a control's Click or DoubleClick as a user's click does
    Friend Sub Click(c As Control, Optional double_click As Boolean = False)
        GetType(Control).GetMethod(If(double_click, "OnDoubleClick", "OnClick"),
            Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(c, {EventArgs.Empty})
    End Sub

    ' shows the window: Load checks the framework, Shown runs Startup_Open
    Friend Sub Show_Win()
        Win.Show()
        Settle()
    End Sub

    Friend Sub Settle()
        For i = 1 To 20
            Application.DoEvents()
            Threading.Thread.Sleep(25)
        Next
    End Sub

    Friend Function Wait_For(path As String) As String
        For i = 1 To 100
            If File.Exists(path) Then Return File.ReadAllText(path)
            Threading.Thread.Sleep(100)
        Next
        Return ""
    End Function

End Module
