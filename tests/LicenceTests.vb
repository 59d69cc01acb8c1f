''' <summary>
''' Licence validation, Sign_On through Startup_Open: each check refuses, and what it refuses with
''' is shown in lbl_user / lbl_msg and written to reject.log.
''' </summary>
Public Class LicenceTests

    ''' <summary>
    ''' With no licence file beside the exe, Startup_Open is expected to offer Retry and to log code
    ''' -30 to reject.log.
    ''' </summary>
    <Fact>
    Public Sub No_Licence_File_Asks_For_Retry()
        Fresh()
        Startup_Open()
        Assert.Equal("Unable To Detect Local License File...", Win.lbl_msg.Text)
        Assert.Equal("&Retry...", Win.cmd_continue.Text)
        Assert.Contains("Error Code: -30", File.ReadAllText(Bin & reject_file))
    End Sub

    <Fact>
    Public Sub Licence_File_Keeps_Every_Field()
        Fresh()
        Write_Lic("Acme Gas Co", verno_gw102, "01/31/2020")
        Dim l As New Lic_Dat
        ' Write_Lic saved this record with mode 1; mode 0 reads it back into an empty Lic_Dat.
        ' Every string, count and option must survive the round trip, and verno must come back as
        ' gw10.21.
        Assert.Equal(0, Local_Lic_IO(0, l))
        Assert.Equal({"gw10.21", "Acme Gas Co", "12345", "0", "01/31/2020", "12/01/2026"},
                     {l.verno, l.licensee, l.folder, l.username, l.expdate, l.datetime})
        Assert.Equal({2, 5, 1}, {l.node_cnt, l.offdays, l.status})
        Assert.Equal(New Short() {1, 0, 1, 1}, l.opt)
    End Sub

    <Fact>
    Public Sub Subscription_Is_Refused_By_The_Server()
        ' A licence written with verno_gw101 passes the local checks, so lbl_user names the
        ' licensee. The user-log request is then refused with HTTP 403, which is logged as -13,
        ' and Join stays enabled.
        Fresh()
        Write_Lic("Acme Gas Co", verno_gw101, "01/31/2020")
        Startup_Open()
        Assert.StartsWith("Licensed To: Acme Gas Co", Win.lbl_user.Text)
        Assert.Equal("Unable To Read User Log...", Win.lbl_msg.Text)
        Assert.True(Win.cmd_join.Enabled)
        Dim log = File.ReadAllText(Bin & reject_file)
        Assert.Contains("Error Code: -13", log)
        Assert.Contains("Server Error 403", log)
    End Sub

    <Fact>
    Public Sub Expired_Demonstration_And_Training_Are_Refused()
        Fresh()
        Dim uninstall = Bin & "../uninstall/uninstall.xml"
        Directory.CreateDirectory(Bin & "../uninstall")
        File.WriteAllText(uninstall, "<uninstall/>")
        ' Dating uninstall.xml back by demo_days + 5 days puts the DEMONSTRATION licence past its
        ' evaluation period.
        File.SetLastWriteTime(uninstall, Now.AddDays(-demo_days - 5))
        Write_Lic("DEMONSTRATION", verno_gw102, "01/31/2020")
        Assert.Equal(-101, Sign_On().Result)
        Assert.Contains("Evaluation Period Expired", Win.lbl_user.Text)
        Directory.Delete(Bin & "../uninstall", True)

        ' The expiry date is three days ago, written as MM/dd/yyyy in the invariant culture so it
        ' parses the same on any machine.
        Write_Lic("TRAINING", verno_gw102, Now.AddDays(-3).ToString("MM/dd/yyyy", Globalization.CultureInfo.InvariantCulture))
        Assert.Equal(-101, Sign_On().Result)
        Assert.Equal("Training License" & vbLf & "Expired" & vbLf, Win.lbl_user.Text)
        Assert.Contains("Error Code: -101", File.ReadAllText(Bin & reject_file))
    End Sub

End Class
