''' <summary>
''' The Join Our User List dialog: shows the licensee and customer id that Sign_On read, takes the
''' contact's name and e-mail address, and hands them to Contact_IO, which sends them to the
''' support server.
''' </summary>
Public Class ContactInfo
    Inherits Form

    Private Sub ContactInfo_Load(sender As Object, e As EventArgs) Handles Me.Load
        lbl_licensee.Text = "Licensee: " & contact_licensee
        lbl_cid.Text = "Customer ID: " & contact_cid
    End Sub

    Private Sub Cmd_Submit_Click(sender As Object, e As EventArgs) Handles cmd_submit.Click
        Select Case Contact_IO(txt_name.Text, txt_email.Text)
            Case -41
                MessageBox.Show("Please Enter Your Name...", "Contact Information...", msg_ask_ok, msg_icon_warn)
            Case -42
                MessageBox.Show("Please Enter Your E-Mail Address...", "Contact Information...", msg_ask_ok, msg_icon_warn)
            Case Is < 0
                MessageBox.Show("Unable To Submit Contact Information" & vbLf & "Please Try Again Later...", "Contact Information...", msg_ask_ok, msg_icon_err)
            Case Else
                MessageBox.Show("Thank You For Joining Our User List...", "Contact Information...", msg_ask_ok, msg_icon_info)
                Close()
        End Select
    End Sub

    Private Sub Cmd_Cancel_Click(sender As Object, e As EventArgs) Handles cmd_cancel.Click
        Close()
    End Sub

End Class
