''' <summary>
''' Join Our User List: Contact_IO, which the ContactInfo dialog's Submit calls, sends the contact
''' details to the support server's upload handler, or nothing when a field is empty.
''' </summary>
Public Class ContactTests

    Private ReadOnly stored As String = Bin & "../../stubs/run/store/12345/" & contact_file

    <Fact>
    Public Sub Submit_Uploads_The_Contact_Details()
        Fresh()
        File.Delete(stored)
        app_path = Bin
        lic_cid = "12345"
        contact_licensee = "Acme Gas Co"
        contact_cid = "12345"
        http_client = Nothing
        Assert.Equal(0, Contact_IO("Pat Smith", "pat@acme.example"))
        Assert.Equal({"Acme Gas Co", "12345", "Pat Smith", "pat@acme.example"}, File.ReadAllLines(stored))
        Assert.False(File.Exists(Bin & contact_file))
    End Sub

    <Fact>
    Public Sub Empty_Field_Sends_Nothing()
        Fresh()
        File.Delete(stored)
        app_path = Bin
        Assert.Equal(-41, Contact_IO(" ", "pat@acme.example"))
        Assert.Equal(-42, Contact_IO("Pat Smith", ""))
        Assert.False(File.Exists(stored))
        Assert.False(File.Exists(Bin & contact_file))
    End Sub

End Class
