' Validates the application's license at startup and signs the user off at shutdown: it reads a
' binary local license file, downloads a per-customer validation file and a shared user log over
' HTTP, adds or removes this machine's log entry and uploads the log again, and checks for newer
' program archives. Sign_On needs Local_Lic_IO(0) to succeed first, because the customer number it
' reads builds lic_folder and the HttpClient headers. Routines share data through module fields
' (lic, vld, usr, lic_folder, reject_msg, update_req, online_ok, update_ftp, http_client) rather
' than parameters. Failures return negative Short codes that Sign_On maps to messages and
' Reject_IO logs.
Option Compare Text
Imports System.Drawing


Imports System.Threading.Tasks
Imports System.Net.Http
Imports System.Net.Http.Headers
Imports System.Text

Imports System.IO
Imports System.Collections
Imports Microsoft.VisualBasic.ControlChars

Imports System.IO.Compression
Imports Microsoft.Win32

''' <summary>
''' Option Compare Text makes every string =, &lt;&gt; and Select Case comparison in this module
''' case-insensitive, so version tags, the DEMONSTRATION/TRAINING names and the machine/user matches
''' in the user log all ignore letter case.
''' </summary>
Module fnct_app


#Region "Constants"
    'app name
    Public Const app_name As String = "GASWorkS"

    'lic/vld files
    Public Const xm_file As String = "gwxm.ini"
    ''' <summary>
    ''' Executable folder with a trailing backslash, set by Sign_On and Sign_Off; every local file
    ''' path is this value plus a file name, so it must be set before any file routine runs.
    ''' </summary>
    Public app_path As String
    ''' <summary>
    ''' Shared license record: filled by Local_Lic_IO(0), partly overwritten with server values in
    ''' Sign_On, and written back by Local_Lic_IO(1).
    ''' </summary>
    Public lic As Lic_Dat
    ''' <summary>
    ''' Seeds lic.verno before reading: in binary mode FileGet reads as many characters into a
    ''' string as it already holds, so this seven-character value sets how many characters of
    ''' version tag are read. It is also sent as the "verno" request header.
    ''' </summary>
    Public Const verno_lic_bin As String = "gw10.00"
    ''' <summary>
    ''' Version tags of the newest binary layout, the one with a username field; Sign_On assigns one
    ''' of them to verno_lic from the validation version, and that is the tag Local_Lic_IO(1)
    ''' writes.
    ''' </summary>
    Public Const verno_gw101 As String = "gw10.12"
    Public Const verno_gw102 As String = "gw10.21"
    ''' <summary>
    ''' Values parsed from the downloaded validation file by Get_Vld_File; Sign_On copies them over
    ''' the local license when the download succeeds.
    ''' </summary>
    Public vld As Vld_Dat
    ''' <summary>
    ''' Validation file version tags; their first five characters become prog_id, so "gw101.1"
    ''' yields "gw101".
    ''' </summary>
    Public Const vldno_gw101 As String = "gw101.1"
    Public Const vldno_gw102 As String = "gw102.1"
    ''' <summary>
    ''' Users from the downloaded log, stored from index 1; User_Log_IO sizes it to count + 1, so
    ''' callers get the count as upper bound minus 1.
    ''' </summary>
    Public usr() As Usr_Dat
    ''' <summary>
    ''' First line written into the uploaded user log, picked by Sign_On from the validation
    ''' version.
    ''' </summary>
    Public Const usrno_gw101 As String = "gw101.1"
    Public Const usrno_gw102 As String = "gw102.1"
    ''' <summary>
    ''' Path segment under http_root for the license and update folders, and the value of the "pid"
    ''' request header.
    ''' </summary>
    Public Const pid_gw101 As String = "gw101"
    Public Const pid_gw102 As String = "gw102"

    ''' <summary>
    ''' Created by Http_Client_Open with headers taken from module state at that moment; the HTTP
    ''' routines below all send through it and block on .Result.
    ''' </summary>
    Public http_client As HttpClient
    ''' <summary>
    ''' Licensee name and customer number copied from the local license; Contact_IO writes them to
    ''' the contact file and Startup_Open enables the join button only when the name is non-empty.
    ''' </summary>
    Public contact_licensee As String
    Public contact_cid As String

    'logs
    Public Const reject_file As String = "reject.log"
    ''' <summary>
    ''' Same name is used locally and under lic_folder on the server; local copies are deleted at
    ''' the start and end of Sign_On and Sign_Off so each run works from a freshly downloaded log.
    ''' </summary>
    Public Const usr_file As String = "usr_log.txt"
    Public Const contact_file As String = "contact_info.txt"

    'private
    Public Const lic_file As String = "gwlic.lic"
    ''' <summary>
    ''' Read only from the server; local copies with this name are deleted at the start and end of
    ''' Sign_On and Sign_Off.
    ''' </summary>
    Public Const vld_file As String = "lic_valid.txt"
    Public Const opn_file As String = "lic_open.txt"

    'cloud urls
    Public Const http_root As String = "https://www.calritec.example/app_support/"
    ''' <summary>
    ''' Endpoint that Http_Upload posts the user log and the contact file to.
    ''' </summary>
    Public Const http_handler As String = "https://www.calritec.example/app_support/http_upload.aspx"
    ''' <summary>
    ''' Document opened by Show_Order.
    ''' </summary>
    Public Const http_order_pdf As String = "https://www.calritec.example/docs/gw102_order.pdf"

    'app files
    Public Const app_file As String = "app_update.zip"
    ''' <summary>
    ''' Base name of the startup program: Sign_On compares the local startup_exe.exe with
    ''' startup_exe.zip on the server to decide whether that archive needs downloading.
    ''' </summary>
    Public Const startup_exe As String = "gw100"
    Public Const update_exe As String = "gw_update"

    'messageboxes
    Public Const msg_ask_ok As MessageBoxButtons = MessageBoxButtons.OK
    Public Const msg_ask_yn As MessageBoxButtons = MessageBoxButtons.YesNo

    'messagebox icons
    Public Const msg_icon_err As MessageBoxIcon = MessageBoxIcon.Error
    Public Const msg_icon_info As MessageBoxIcon = MessageBoxIcon.Information
    Public Const msg_icon_warn As MessageBoxIcon = MessageBoxIcon.Warning

    'messagebox returns
    Public Const msg_rtrn_y As Short = 6

    ''' <summary>
    ''' Length of the demonstration period, counted from the timestamp of the uninstall file beside
    ''' the install folder.
    ''' </summary>
    Public Const demo_days As Short = 10

    'colors
    Public Const color_red As Long = &HFF


#End Region
#Region "Variables"

    ''' <summary>
    ''' Version tag that Local_Lic_IO(1) writes as the first field; taken from the local file, then
    ''' replaced from the validation version in Sign_On.
    ''' </summary>
    Public verno_lic As String = ""
    ''' <summary>
    ''' Empty until Sign_On picks it from the license version and later from the first five
    ''' characters of the validation version.
    ''' </summary>
    Public prog_id As String = ""
    ''' <summary>
    ''' Written as the first line of the user log by Sign_On and Sign_Off.
    ''' </summary>
    Public verno_usr As String = ""
    ''' <summary>
    ''' Validation file version that selects verno_lic and verno_usr in Sign_On.
    ''' </summary>
    Public verno_vld As String = ""
    Public verno_reject As String = ""

    ''' <summary>
    ''' Customer folder URL ending in "/"; file names are appended to it for the validation and
    ''' user-log downloads.
    ''' </summary>
    Public lic_folder As String = ""
    ''' <summary>
    ''' Licensee name; Sign_On and Sign_Off treat "DEMONSTRATION" and "TRAINING" as licenses checked
    ''' locally only.
    ''' </summary>
    Public lic_name As String = ""
    ''' <summary>
    ''' Customer number as decimal text from the license file; goes into the server paths and the
    ''' "cid" header.
    ''' </summary>
    Public lic_cid As String = ""
    Public xm_ck As Short = 0

    ''' <summary>
    ''' Diagnostic text appended by each failing routine; Sign_On clears it at the start and
    ''' Reject_IO writes it out.
    ''' </summary>
    Public reject_msg As String = ""
    ''' <summary>
    ''' Update folder URL, set only after the validation file was read without error.
    ''' </summary>
    Public app_root As String = ""
    Public lic_root As String = ""

    ''' <summary>
    ''' Nonzero when a server file has an unknown version or a program update is required;
    ''' Startup_Open then disables the continue button.
    ''' </summary>
    Public update_req As Short
    ''' <summary>
    ''' Set to 1 by Get_Vld_File and cleared only when that request throws; Sign_On stops trying the
    ''' online steps once it is 0.
    ''' </summary>
    Public online_ok As Short
    ''' <summary>
    ''' Set to 1 when Sign_On finishes its online path or Sign_Off rewrites the license, and to 0 on
    ''' the offline path; Sign_On appends the user-count line only when it is nonzero.
    ''' </summary>
    Public update_ftp As Short
    Public close_ok As Short

#End Region
#Region "Datatypes & Structures"

    'stucture to hold licensing information
    Public Structure Lic_Dat
        ''' <summary>
        ''' Local_Lic_IO reads and writes these in file order verno, licensee, folder, username,
        ''' node_cnt, datetime, expdate, offdays, status, opt, not in declaration order; folder and
        ''' username are stored as 8-byte Long numbers and held here as text.
        ''' </summary>
        Public verno As String      'gw100.0
        Public folder As String     'customer cid
        Public licensee As String   'customers company name
        Public expdate As String    'license expiration date
        Public datetime As String   'date/time license file was created (generated)
        ''' <summary>
        ''' Not stored in the license file; User_Log_IO sets it from the log's second line and
        ''' Sign_On raises it when a new user pushes the count higher.
        ''' </summary>
        Public maxcnt As Short      'historical max users
        Public status As Short      'active/in active(0/1)
        Public usr_info() As Usr_Dat 'array of Usr_Info for each current user (up to 4)
        Public node_cnt As Integer  'number of nodes for this app/customer (limits max user cnt)
        ''' <summary>
        ''' Four 0/1 flags, matching the four-bit BitArray in Local_Lic_IO.
        ''' </summary>
        Public opt() As Short       'array (0/1) to specify program options
        Public offdays As Short     'days license is valid for w/o internet
        Public username As String   'username
    End Structure

    ''' <summary>
    ''' One log entry, stored in the server log as three lines: machine, name, datetime.
    ''' </summary>
    Public Structure Usr_Dat
        Public name As String
        Public machine As String
        Public datetime As String
        Public rejectcnt As Short
    End Structure

    ''' <summary>
    ''' Filled line by line from the validation text file; numeric fields rely on implicit String
    ''' conversion, so a non-numeric line throws inside Get_Vld_File.
    ''' </summary>
    Public Structure Vld_Dat
        Public verno As String
        Public licensee As String
        Public limit As Short
        Public count As Short
        Public basedate As String   'created on date
        Public expdate As String    'expiration date
        Public status As Short
        Public nodecnt As Integer
        Public offdays As Short
        Public opt() As Short
    End Structure
#End Region
    'general
    Public Sub Set_App_Wait(ByRef ACTION As Short)
        ' -1 shows the wait cursor; any other value restores the default one.
        Select Case ACTION
            Case -1
                Cursor.Current = Cursors.WaitCursor
            Case Else
                Cursor.Current = Cursors.Default
        End Select
    End Sub

    ''' <summary>
    ''' Returns CNT spaces, with a minimum of one because the loop starts at 2: CNT 3 gives three
    ''' spaces, CNT 0 gives one. Local_Lic_IO uses it to size a string before FileGet so the stored
    ''' number of characters is read.
    ''' </summary>
    Public Function Init_Str(ByVal CNT As Short) As String
        Dim Idx As Short
        Init_Str = " "
        For Idx = 2 To CNT
            Init_Str = Init_Str & " "
        Next

    End Function
    'license file functions
    Public Function Local_Lic_IO(ByVal action As Short, ByRef lic As Lic_Dat) As Short
        ' Action 0 reads the license file into lic and action 1 writes lic to it; returns 0, -30
        ' when the file is missing, -31 on a read error or -33 on a write error. A read with an
        ' unrecognized version tag still returns 0 with only verno filled in. Licensee, datetime
        ' and expdate are each stored as a Short length followed by the characters.
        Dim FHdl As Short, Ercd As Short
        Dim u_cnt As Short, l_str As String
        Dim b_date As Long, e_date As Long
        ' Four bits, one per entry of lic.opt, stored in the file as Booleans.
        Dim bit_opt As New BitArray(4)
        Ercd = 0
        Select Case action
            Case 0 'get
                ' A missing file gives -30 without opening anything, which Sign_On reports as no
                ' local license.
                If Not File.Exists(app_path & lic_file) Then
                Ercd = -30
                Else
                    Try
                        FHdl = FreeFile()
                        FileOpen(FHdl, app_path & lic_file, OpenMode.Binary, OpenAccess.Default)

                        lic.verno = verno_lic_bin           'get version
                        FileGet(FHdl, lic.verno)
                        ' Tags compare case-insensitively under Option Compare Text; the two
                        ' newest tags share the layout that includes the username field.
                        Select Case lic.verno
                            Case verno_gw101, verno_gw102  'gw101
                                ' Length prefix for the licensee: a stored 5 makes Init_Str return
                                ' five spaces, so FileGet reads exactly five characters.
                                FileGet(FHdl, u_cnt)        'license name
                                lic.licensee = Init_Str(u_cnt)
                                FileGet(FHdl, lic.licensee)
                                ' Folder is stored as a Long and turned into decimal text, so a
                                ' stored 1234 becomes "1234".
                                FileGet(FHdl, b_date)       'lic/lic folder
                                lic.folder = Format(b_date)
                                ' Username is also stored as a Long; Sign_On puts a DateTime tick
                                ' count there, which is numeric text.
                                FileGet(FHdl, e_date)       'username
                                lic.username = Format(e_date)
                                FileGet(FHdl, lic.node_cnt) 'node count
                                FileGet(FHdl, u_cnt)        'license date/time
                                lic.datetime = Init_Str(u_cnt)
                                FileGet(FHdl, lic.datetime)
                                lic.datetime = Trim(lic.datetime)
                                FileGet(FHdl, u_cnt)        'license expiration
                                lic.expdate = Init_Str(u_cnt)
                                FileGet(FHdl, lic.expdate)
                                lic.expdate = Trim(lic.expdate)
                                FileGet(FHdl, lic.offdays)  'offline days
                                FileGet(FHdl, lic.status)   'active (1=yes/0=no)
                                ' ReDim so lic.opt has four entries, one per bit.
                                ReDim lic.opt(bit_opt.Count - 1)
                                For Idx As Integer = 0 To bit_opt.Count - 1
                                    ' The BitArray indexer is passed ByRef, so VB copies the read
                                    ' Boolean back into the bit; True then becomes 1 and False 0.
                                    FileGet(FHdl, bit_opt(Idx))   'get bit options
                                    lic.opt(Idx) = Convert.ToInt16(bit_opt.Get(Idx))
                                Next
                            ' Older layout without the username Long; the Windows user name is
                            ' used in its place.
                            Case "gw10.11" 'gw_10.01
                                FileGet(FHdl, u_cnt)        'license name
                                lic.licensee = Init_Str(u_cnt)
                                FileGet(FHdl, lic.licensee)
                                FileGet(FHdl, b_date)       'lic/lic folder
                                lic.folder = Format(b_date)
                                FileGet(FHdl, lic.node_cnt) 'node count
                                FileGet(FHdl, u_cnt)        'license date/time
                                lic.datetime = Init_Str(u_cnt)
                                FileGet(FHdl, lic.datetime)
                                lic.datetime = Trim(lic.datetime)
                                FileGet(FHdl, u_cnt)        'license expiration
                                lic.expdate = Init_Str(u_cnt)
                                FileGet(FHdl, lic.expdate)
                                lic.expdate = Trim(lic.expdate)
                                FileGet(FHdl, lic.offdays)  'offline days
                                FileGet(FHdl, lic.status)   'active (1=yes/0=no)
                                ReDim lic.opt(bit_opt.Count - 1)
                                For Idx As Integer = 0 To bit_opt.Count - 1
                                    FileGet(FHdl, bit_opt(Idx))   'get bit options
                                    lic.opt(Idx) = Convert.ToInt16(bit_opt.Get(Idx))
                                Next
                                'do not save/use windows username to local license file
                                lic.username = Environment.UserName
                            ' Oldest layout also lacks status, so lic.status keeps whatever the
                            ' caller's record held.
                            Case "gw10.10" 'gw_10.00
                                FileGet(FHdl, u_cnt)        'license name
                                lic.licensee = Init_Str(u_cnt)
                                FileGet(FHdl, lic.licensee)
                                FileGet(FHdl, b_date)       'lic/lic folder
                                lic.folder = Format(b_date)
                                FileGet(FHdl, lic.node_cnt) 'node count
                                FileGet(FHdl, u_cnt)        'license date/time
                                lic.datetime = Init_Str(u_cnt)
                                FileGet(FHdl, lic.datetime)
                                lic.datetime = Trim(lic.datetime)
                                FileGet(FHdl, u_cnt)        'license expiration
                                lic.expdate = Init_Str(u_cnt)
                                FileGet(FHdl, lic.expdate)
                                lic.expdate = Trim(lic.expdate)
                                FileGet(FHdl, lic.offdays)  'offline days
                                ReDim lic.opt(bit_opt.Count - 1)
                                For Idx As Integer = 0 To bit_opt.Count - 1
                                    FileGet(FHdl, bit_opt(Idx))   'get bit options
                                    lic.opt(Idx) = Convert.ToInt16(bit_opt.Get(Idx))
                                Next
                                'do not save/use windows username to local license file
                                lic.username = Environment.UserName
                        End Select
                    Catch ex As Exception
                        ' GetBaseException gives the innermost message; Finally closes the handle
                        ' whether or not the read failed.
                        reject_msg &= Chr(10) & ex.GetBaseException.Message
                        Ercd = -31
                    Finally
                        FileClose(FHdl)
                    End Try
                End If
            ' Writes in the field order of the newest read layout, tagged with the current
            ' verno_lic rather than lic.verno.
            Case 1
                Try
                    FHdl = FreeFile()
                    FileOpen(FHdl, app_path & lic_file, OpenMode.Binary, OpenAccess.Default)
                    FilePut(FHdl, verno_lic)              'put licensing version
                    u_cnt = Len(lic.licensee)                 'find length of company name string 
                    FilePut(FHdl, u_cnt)                      'licensee name length
                    FilePut(FHdl, lic.licensee)               'licensee
                    ' Implicit String-to-Long conversion: folder and username must be numeric
                    ' text, otherwise it throws and the write returns -33.
                    b_date = lic.folder                       'customer path/folder
                    FilePut(FHdl, b_date)
                    e_date = lic.username                     'customer windows username
                    FilePut(FHdl, e_date)
                    FilePut(FHdl, lic.node_cnt)                'number of nodes licensed
                    ' Sign_Off passes " " here; the reader trims it back to empty, which Sign_On's
                    ' offline branch treats as having no login stamp.
                    l_str = lic.datetime                      'get existing/current license time
                    u_cnt = Len(l_str)                        'find length of date/time string 
                    FilePut(FHdl, u_cnt)                      'lic_date/time length
                    FilePut(FHdl, l_str)                      'lic_date/time
                    u_cnt = Len(lic.expdate)                  'get expiration date length
                    FilePut(FHdl, u_cnt)                      'lic_expdate length
                    FilePut(FHdl, lic.expdate)                'lic_expdate
                    FilePut(FHdl, lic.offdays)                'offline days
                    FilePut(FHdl, lic.status)                 'active (1=yes/0=no)
                    ' lic.opt must hold at least four entries, otherwise indexing throws and -33
                    ' is returned.
                    For Idx As Integer = 0 To bit_opt.Count - 1
                        bit_opt.Set(Idx, lic.opt(Idx) <> 0)   'set bit_option array
                        FilePut(FHdl, bit_opt(Idx))           'put bit_options
                    Next
                Catch ex As Exception
                    reject_msg &= Chr(10) & ex.GetBaseException.Message
                    Ercd = -33
                Finally
                    FileClose(FHdl)
                End Try
        End Select
        Return Ercd
    End Function

    ''' <summary>
    ''' Removes this machine's entry from the server user log at close and rewrites the local
    ''' license with a blank login stamp. DEMONSTRATION and TRAINING licenses skip everything, and a
    ''' nonzero value in xm_file skips straight to cleanup.
    ''' </summary>
    Public Sub Sign_Off()
        Dim max_usr As Short, FHdl As Short
        Dim dta_str As String, crpt_str As String
        Dim u_cnt As Short, xm_val As Short
        Dim Idx As Short

        Call Set_App_Wait(-1)
        'save main app path
        app_path = My.Application.Info.DirectoryPath
        ' Trailing backslash so file names can be concatenated directly.
        If Not Microsoft.VisualBasic.Right(app_path, 1) = "\" Then app_path &= "\"

        'initialize licensing variables
        lic = New Lic_Dat
        ' Empty array until User_Log_IO downloads the log.
        ReDim usr(-1)
        contact_licensee = ""
        contact_cid = ""
        xm_val = 0

        StartUp.lbl_msg.Text = "Closing GASWorkS..."
        ' DoEvents lets the label repaint, because the work that follows blocks the UI thread.
        Application.DoEvents()


        Try
            ' Old local copies are removed first so only a freshly downloaded log gets written and
            ' uploaded; errors here are ignored.
            If File.Exists(app_path & vld_file) Then Kill(app_path & vld_file)
            If File.Exists(app_path & usr_file) Then Kill(app_path & usr_file)
        Catch ex As Exception
        End Try

        Select Case UCase(lic_name)
            Case "DEMONSTRATION", "TRAINING"
            Case Else
                ' A nonzero first value in xm_file jumps to SignOff, leaving the server log and
                ' license file untouched; a read error is ignored and the normal path runs.
                If File.Exists(app_path & xm_file) Then
                    Try
                        FHdl = FreeFile()
                        FileOpen(FHdl, app_path & xm_file, OpenMode.Input, OpenAccess.Default)
                        Input(FHdl, xm_val)
                        FileClose(FHdl)
                        If xm_val <> 0 Then GoTo SignOff
                    Catch ex As Exception
                    End Try
                End If
                ' The license read and the log download must both succeed, and no update may be
                ' pending, before the log is changed.
                If Local_Lic_IO(0, lic) = 0 Then    'get license info
                    If Not (User_Log_IO(0) < 0 Or update_req <> 0) Then
                        ' User_Log_IO sizes usr to count + 1, so 3 logged users give usr(4) and
                        ' max_usr 3.
                        max_usr = usr.GetUpperBound(0) - 1
                        'check for valid license type
                        dta_str = Environment.MachineName
                        crpt_str = lic.username
                        Idx = 0
                        For u_cnt = 1 To max_usr
                            If usr(u_cnt).machine = dta_str AndAlso usr(u_cnt).name = crpt_str Then
                                Idx = u_cnt
                                Exit For
                            End If
                        Next
                        ' Any nonzero index counts as True, so this runs only when a matching
                        ' entry was found.
                        If Idx Then                                         'user exist so remove from list
                            ' New count is one less than before, never below 0.
                            u_cnt = max_usr - 1
                            If u_cnt < 0 Then u_cnt = 0
                            Try
                                FHdl = FreeFile()
                                ' Output mode replaces the file; the layout is version, max count,
                                ' date, count, then three lines per remaining entry.
                                FileOpen(FHdl, app_path & usr_file, OpenMode.Output, OpenAccess.Default)
                                PrintLine(FHdl, verno_usr)
                                PrintLine(FHdl, lic.maxcnt)
                                PrintLine(FHdl, Now.ToString("MM/dd/yyyy", Globalization.CultureInfo.InvariantCulture))
                                PrintLine(FHdl, u_cnt)
                                ' Every entry except the matched one is copied, in the original
                                ' order.
                                For u_cnt = 1 To max_usr
                                    If Not u_cnt = Idx Then
                                        PrintLine(FHdl, usr(u_cnt).machine)
                                        PrintLine(FHdl, usr(u_cnt).name)
                                        PrintLine(FHdl, usr(u_cnt).datetime)
                                    End If
                                Next
                                FileClose(FHdl)
                            Catch ex As Exception
                                ' A write failure closes the handle and skips the upload and the
                                ' license update.
                                FileClose(FHdl)
                                GoTo SignOff
                            End Try
                        End If
                        ' The license is rewritten only if the upload reports no error.
                        If User_Log_IO(1) >= 0 Then
                            lic.datetime = " "
                            If Local_Lic_IO(1, lic) = 0 Then
                                update_ftp = 1
                            End If
                        End If

                    End If
                End If

' Reached normally or by GoTo; disposal sits in a Try because http_client may be Nothing when no
' client was ever created.
SignOff:
                Try
                    usr = Nothing
                    http_client.Dispose()
                Catch ex As Exception

                End Try
                Try
                    ' Local copies are deleted again so the log written here does not remain on
                    ' disk.
                    If File.Exists(app_path & vld_file) Then Kill(app_path & vld_file)
                    If File.Exists(app_path & usr_file) Then Kill(app_path & usr_file)
                Catch ex As Exception
                End Try
        End Select
SignEx:
        Call Set_App_Wait(0)
    End Sub

    ''' <summary>
    ''' Opens the order document through ShellExecute when the label text contains the sales
    ''' address, compared case-insensitively; any failure is swallowed.
    ''' </summary>
    Public Sub Show_Order(ByVal lbl_str As String)

        If InStr(1, lbl_str, "sales@calritec.example", vbTextCompare) Then
            Try
                ShellExecute(StartUp.Handle.ToInt32, "OPEN", http_order_pdf, "", "", 1)
            Catch ex As Exception

            End Try

        End If

    End Sub


    Public Function Update_Support(ByVal app_path As String) As Short

        Dim FHdl As Integer, Ercd As Short
        Dim str_lic As String, str_usr As String
        Ercd = 0
        str_lic = ""
        str_usr = ""


        StartUp.lbl_msg.Text = "Checking Support Files For Updates..."
        Application.DoEvents()

        Try
            FHdl = FreeFile()
            FileOpen(FHdl, str_usr, OpenMode.Input, OpenAccess.Default)
            Input(FHdl, str_lic)
            FileClose(FHdl)

        Catch ex As Exception
            Ercd = -2
            GoTo Fin
        End Try



        Ercd = -3


Fin:


        Return Ercd
    End Function

    ''' <summary>
    ''' Downloads lic_folder + vld_file and parses it into vld according to its first line. Returns
    ''' 0, -99 for an unknown version (also setting update_req), -2 for a non-success HTTP status or
    ''' -1 when the request or parsing throws; the call blocks on .Result.
    ''' </summary>
    Public Function Get_Vld_File() As Short
        Dim Idx As Short, Ercd As Short
        Ercd = 0
        ' Set first, so only an exception clears it; a non-success status keeps the online steps
        ' possible.
        online_ok = 1                                       'return true if no errors
        Try
            Using response As Net.Http.HttpResponseMessage = http_client.GetAsync(lic_folder & vld_file).Result
                If response.IsSuccessStatusCode Then
                    Using stream As Stream = response.Content.ReadAsStreamAsync.Result
                        Using sr As StreamReader = New System.IO.StreamReader(stream)
                            vld.verno = sr.ReadLine()      'keep this first line of lic file
                            Select Case vld.verno
                                ' Older formats carry no status line; status is forced to -1 after
                                ' the options are read.
                                Case "gw100.1", "gw10.1"                'added to validate vers. 10.0
                                    vld.licensee = sr.ReadLine()        'licensee
                                    ' Implicit conversions: a non-numeric line throws and ends in
                                    ' the -1 branch with online_ok cleared.
                                    vld.limit = sr.ReadLine()           'user limits
                                    vld.nodecnt = sr.ReadLine()         'node count
                                    vld.expdate = sr.ReadLine()         'expiration date
                                    'ignore status (set to -1)  old apps
                                    vld.offdays = sr.ReadLine()         'offline days allowed
                                    vld.basedate = sr.ReadLine()        'creation/update date of lic file
                                    ' vld.opt takes its size from lic.opt, so the local license
                                    ' must have been read first; with four entries, a fifth
                                    ' remaining line overflows the array and throws.
                                    ReDim vld.opt(lic.opt.Count() - 1)
                                    Idx = 0
                                    While sr.Peek >= 0
                                        vld.opt(Idx) = sr.ReadLine()    'module options/individual licensing
                                        Idx = Idx + 1
                                    End While
                                    vld.status = -1
                                ' Current format adds a status line between the expiration date
                                ' and the offline days.
                                Case "gw101.1", "gw102.1"       'from gw10.1 on
                                    vld.licensee = sr.ReadLine()        'licensee
                                    vld.limit = sr.ReadLine()           'user limits
                                    vld.nodecnt = sr.ReadLine()         'node count
                                    vld.expdate = sr.ReadLine()         'expiration date
                                    vld.status = sr.ReadLine()          'license status
                                    vld.offdays = sr.ReadLine()         'offline days allowed
                                    vld.basedate = sr.ReadLine()        'creation/update date of lic file
                                    ReDim vld.opt(lic.opt.Count() - 1)
                                    Idx = 0
                                    While sr.Peek >= 0
                                        vld.opt(Idx) = sr.ReadLine()    'module options/individual licensing
                                        Idx = Idx + 1
                                    End While
                                ' Any other first line is a format this code cannot parse, so an
                                ' update is flagged.
                                Case Else
                                    update_req = 1                  'version error
                                    Ercd = -99
                            End Select
                        End Using
                    End Using
                Else
                    ' Status code and request text are kept for the reject log.
                    reject_msg &= vbLf & "Server Error " & CStr(response.StatusCode) & ": " & response.ReasonPhrase
                    reject_msg &= vbLf & response.RequestMessage.ToString
                    Ercd = -2
                End If
            End Using
        Catch ex As Exception
            reject_msg &= Chr(10) & ex.GetBaseException.Message
            Ercd = -1
            online_ok = 0
        End Try
        Return Ercd
    End Function

    ''' <summary>
    ''' Action 0 downloads lic_folder + usr_file into usr and lic.maxcnt; action 1 uploads the local
    ''' usr_file. Returns 0, -98 for an unknown version (setting update_req), -13 for a non-success
    ''' status, -12 when the request throws, or Http_Upload's code.
    ''' </summary>
    Public Function User_Log_IO(ByVal action As Short) As Short

        Dim Idx As Short, Ercd As Short
        Ercd = 0
        Select Case action
            Case 0              'update user log file (read and write file to all online current users)
                Try
                    Using response As Net.Http.HttpResponseMessage = http_client.GetAsync(lic_folder & usr_file).Result
                        If response.IsSuccessStatusCode Then
                            Using stream As Stream = response.Content.ReadAsStreamAsync.Result
                                Using sr As StreamReader = New System.IO.StreamReader(stream, System.Text.Encoding.Default)
                                    Dim usr_verno As String = sr.ReadLine()      'keep this first line of lic file
                                    Select Case usr_verno
                                        Case "gw102.1", "gw101.1", "gw100.1"                'added to validate vers. 10.0
                                            ' Second line is the licensed user count; implicit
                                            ' conversion throws on non-numeric text.
                                            lic.maxcnt = sr.ReadLine()        'licensed user cnt
                                            ' Third line, the upload timestamp, is read only to
                                            ' move past it.
                                            Dim tmp = sr.ReadLine()           'update date/timestamp
                                            Idx = sr.ReadLine()               'number of users logged in
                                            ' Slots 0 and count + 1 stay unused; a count of 0
                                            ' gives usr(1), and callers then see 0 users.
                                            ReDim usr(Idx + 1)
                                            For u_cnt As Integer = 1 To Idx
                                                ' ReadLine returns Nothing at the end of the stream,
                                                ' so a short file leaves these fields Nothing rather
                                                ' than "".
                                                usr(u_cnt).machine = ""
                                                usr(u_cnt).machine = sr.ReadLine()     'machine name
                                                usr(u_cnt).name = ""
                                                usr(u_cnt).name = sr.ReadLine()        'user name (possibly email address)
                                                usr(u_cnt).datetime = ""
                                                usr(u_cnt).datetime = sr.ReadLine()    'user date/timestamp
                                            Next
                                        Case Else
                                            update_req = 1
                                            Ercd = -98                       'version error
                                    End Select
                                End Using
                            End Using
                        Else
                            reject_msg &= vbLf & "Server Error " & CStr(response.StatusCode) & ": " & response.ReasonPhrase
                            reject_msg &= vbLf & response.RequestMessage.ToString
                            Ercd = -13
                        End If
                    End Using
                Catch ex As Exception
                    reject_msg &= Chr(10) & ex.GetBaseException.Message
                    Ercd = -12
                End Try

            Case 1
                Ercd = Http_Upload(usr_file)
        End Select

        Return Ercd
    End Function

    'uploads a file in app_path as the "file" part of a multipart POST to http_handler
    Public Function Http_Upload(ByVal up_file As String) As Short
        ' Returns 0, -19 when the server answers with a non-success status, or -18 when the local
        ' file cannot be opened or the request throws. The file name is sent as the form part's
        ' file name, so the server receives the same name.
        Dim Ercd As Short
        Ercd = 0
        Try
            Using file_stream As Stream = New FileStream(app_path & up_file, FileMode.Open, FileAccess.Read)
                Using filecontent As StreamContent = New StreamContent(file_stream)
                    Using formData As MultipartFormDataContent = New MultipartFormDataContent
                        formData.Add(filecontent, "file", up_file)
                        Using response As Net.Http.HttpResponseMessage = http_client.PostAsync(http_handler, formData).Result
                            If Not response.IsSuccessStatusCode Then
                                reject_msg &= vbLf & "Server Error " & CStr(response.StatusCode) & ": " & response.ReasonPhrase
                                reject_msg &= vbLf & response.RequestMessage.ToString
                                Ercd = -19
                            End If
                        End Using
                    End Using
                End Using
            End Using
        Catch ex As Exception
            reject_msg &= Chr(10) & ex.GetBaseException.Message
            Ercd = -18
        End Try
        Return Ercd
    End Function

    'writes the contact details to contact_file and uploads it (-41/-42: no name/e-mail)
    Public Function Contact_IO(ByVal name As String, ByVal email As String) As Short
        ' Returns -43 when writing the file or creating the client fails, otherwise Http_Upload's
        ' result; the local file is deleted afterwards whether the upload worked or not.
        Dim FHdl As Short, Ercd As Short
        If Trim(name) = "" Then Return -41
        If Trim(email) = "" Then Return -42
        Try
            FHdl = FreeFile()
            FileOpen(FHdl, app_path & contact_file, OpenMode.Output, OpenAccess.Default)
            PrintLine(FHdl, contact_licensee)
            PrintLine(FHdl, contact_cid)
            PrintLine(FHdl, name)
            PrintLine(FHdl, email)
            FileClose(FHdl)
            ' A client made here copies whatever lic_cid holds at this moment into its "cid"
            ' header.
            If IsNothing(http_client) Then Http_Client_Open()
        Catch ex As Exception
            FileClose(FHdl)
            reject_msg &= Chr(10) & ex.GetBaseException.Message
            Return -43
        End Try
        Ercd = Http_Upload(contact_file)
        Try
            If File.Exists(app_path & contact_file) Then Kill(app_path & contact_file)
        Catch ex As Exception
        End Try
        Return Ercd
    End Function

    ''' <summary>
    ''' Extracts every entry of app_path + zip_file flat into file_path by entry name, overwriting
    ''' existing files, then deletes the archive. Returns 0, or -23 after the first entry that
    ''' fails; same-named entries from different folders land in one file, the later one winning.
    ''' Exceptions from opening or deleting the archive reach the caller.
    ''' </summary>
    Public Function Unzip_File_Update(ByVal zip_file As String, ByVal file_path As String) As Short
        Dim Ercd As Short
        Ercd = 0
        Using archive As ZipArchive = ZipFile.Open(app_path & zip_file, ZipArchiveMode.Update)
            For Each entry As ZipArchiveEntry In archive.Entries
                Try
                    entry.ExtractToFile(file_path & entry.Name, True)
                Catch ex As Exception
                    reject_msg &= Chr(10) & entry.Name
                    reject_msg &= Chr(10) & ex.GetBaseException.Message
                    Ercd = -23
                    Exit For
                End Try
            Next
        End Using

        ' Delete runs after Using has closed the archive, even when extraction stopped early.
        File.Delete(app_path & zip_file)
        Return Ercd
    End Function

    ''' <summary>
    ''' Compares the local file's last write time with the Last-Modified header of the server copy.
    ''' Returns the whole days the server copy is newer, 0 when it is not newer or the request or
    ''' parsing fails, -1 when the local file is missing and -2 when its timestamp cannot be read.
    ''' Sign_On treats negative results as a required update.
    ''' </summary>
    Public Function Ck_File_Update(ByVal local_file As String, _
                                   ByVal update_path As String, _
                                   ByVal update_file As String) As Long

        Dim local_date As String
        Dim file_date As Long, update_str As String
        Dim req_msg As HttpRequestMessage

        file_date = 0
        update_str = ""
        ' HEAD fetches only the headers, not the file body.
        req_msg = New HttpRequestMessage(HttpMethod.Head, update_path & update_file)
        Ck_File_Update = 0
        'get local file timestamps or set to dummy value if not exist
        If Not File.Exists(app_path & local_file) Then
            Ck_File_Update = -1
            GoTo FinEx
        Else
            Try
                ' Converted to UTC and stored as current-culture text; CDate turns it back into a
                ' date later.
                local_date = FileDateTime(app_path & local_file).ToUniversalTime()
            Catch ex As Exception
                Ck_File_Update = -2
                GoTo FinEx
            End Try
        End If
        Try
            Using response As Net.Http.HttpResponseMessage = http_client.SendAsync(req_msg).Result
                ' GetValues throws when the header is absent, which lands in the failure branch
                ' and makes the result 0.
                update_str = response.Content.Headers.GetValues("Last-Modified")(0)
            End Using
        Catch ex As Exception
            file_date = -1
            GoTo FinEx
        End Try

        Try
            ' Parsed date is assigned back into the string variable, and CDate converts it again
            ' for DateDiff.
            update_str = Date.Parse(update_str, System.Globalization.CultureInfo.InvariantCulture,
                                    Globalization.DateTimeStyles.None)
            ' DateDiff by day counts whole days: a server copy 2.5 days newer gives 2, an older
            ' one a negative value.
            file_date = DateDiff(DateInterval.Day, CDate(local_date), CDate(update_str))
        Catch ex As Exception
            file_date = -2
        End Try


FinEx:
        ' Only a positive difference is returned; the -1 and -2 from the request or parsing stay
        ' internal and the result is 0.
        If file_date > 0 Then Ck_File_Update = file_date
        req_msg.Dispose()
    End Function

    ''' <summary>
    ''' Reads Release from the 32-bit registry view of the v4 Full setup key: -1 when the key or
    ''' value is missing, -2 when Release is below 394254, 0 otherwise.
    ''' </summary>
    Public Function Get_Dot_Net_Version() As Short
        Dim Ercd As Short
        Dim reg_key As String

        Ercd = 0
        reg_key = "SOFTWARE\Microsoft\NET Framework Setup\NDP\v4\Full\"
        Using ndpKey = Microsoft.Win32.RegistryKey.OpenBaseKey(Microsoft.Win32.RegistryHive.LocalMachine,
                                                               Microsoft.Win32.RegistryView.Registry32).OpenSubKey(reg_key)
            If IsNothing(ndpKey) OrElse IsNothing(ndpKey.GetValue("Release")) Then
                Ercd = -1                         'no framework installed
            Else
                ' GetValue returns Object, so this comparison is late-bound against the numeric
                ' value.
                If ndpKey.GetValue("Release") < 394254 Then
                    Ercd = -2                     'not running current version
                End If

            End If
        End Using

        Return Ercd
    End Function

    ''' <summary>
    ''' Appends a block to reject.log in the app folder: separator, timestamp, separator, code,
    ''' message and the accumulated reject_msg. Append mode creates the file if needed; returns 0,
    ''' or -1002 when writing fails.
    ''' </summary>
    Public Function Reject_IO(ByVal err_code As Short, ByVal err_msg As String) As Short
        Dim FHdl As Short, Ercd As Integer
        Dim Nw_Date As String

        Ercd = 0
        Call Set_App_Wait(-1)
        ' An empty format string means the general date/time pattern, here with invariant culture.
        Nw_Date = Now().ToString("", Globalization.CultureInfo.InvariantCulture)

        Try
            FHdl = FreeFile()
            FileOpen(FHdl, app_path & reject_file, OpenMode.Append, OpenAccess.Default)
            PrintLine(FHdl, StrDup(20, "-"))
            PrintLine(FHdl, Nw_Date)
            PrintLine(FHdl, StrDup(20, "-"))
            PrintLine(FHdl, "Error Code: " & err_code)
            PrintLine(FHdl, err_msg)
            PrintLine(FHdl, reject_msg)
            FileClose(FHdl)
        Catch ex As Exception
            FileClose(FHdl)
            Ercd = -1002
        End Try


        Return Ercd
    End Function

    ''' <summary>
    ''' Async Sub, so its caller does not wait: it awaits Sign_On, then labels the continue button
    ''' Retry with Tag 1 on a negative code or Continue with Tag 0 otherwise. A pending update
    ''' disables continue and relabels the cancel button as close.
    ''' </summary>
    Public Async Sub Startup_Open()
        Dim Ercd As Short

        Ercd = Await Sign_On()
        If Ercd < 0 Then
            StartUp.cmd_continue.Text = "&Retry..."
            StartUp.cmd_continue.Tag = 1
            StartUp.tt.SetToolTip(StartUp.cmd_continue, "Click To Retry License Validation")
        Else
            StartUp.cmd_continue.Text = "&Continue..."
            StartUp.cmd_continue.Tag = 0
            StartUp.tt.SetToolTip(StartUp.cmd_continue, "Click To Start GASWorkS")
        End If
        If update_req Then
            StartUp.cmd_continue.Enabled = False
            StartUp.cmd_close.Text = "&Close..."
        Else
            StartUp.cmd_continue.Enabled = True
            StartUp.cmd_close.Text = "Ca&ncel..."
        End If
        StartUp.cmd_close.Enabled = True
        If contact_licensee <> "" Then StartUp.cmd_join.Enabled = True
    End Sub

    ''' <summary>
    ''' Validates the license and returns 0 or a negative code. Order: single-instance check, local
    ''' license read, DEMONSTRATION/TRAINING handled locally, client creation, validation download,
    ''' expiration check, optional offline branch, user log update and upload, local license
    ''' rewrite, update check, then SignEx maps the code to a message. Most work runs synchronously
    ''' on the UI thread with DoEvents; only the update downloads are awaited.
    ''' </summary>
    Public Async Function Sign_On() As Task(Of Short)
        Dim Ercd As Short, FHdl As Short, Idx As Short, u_cnt As Short, new_cnt As Short
        Dim max_usr As Short, demo_flg As Short, cid_num As Integer
        Dim xm_val As Short = 0, upd_flg As Short = 0, app_upd As Short = 0, exe_upd As Short = 0
        Dim dta_str As String, crpt_str As String, lbl_str As String, msg_str As String
        Dim log_date As Date
        Dim days_left As Long, off_days As Long, used_days As Long
        Dim exp_str As String, dte_str As String, demo_file As String, off_str As String, cnt_str As String

        Call Set_App_Wait(-1)
        Ercd = 0
        'save main app path
        app_path = My.Application.Info.DirectoryPath
        If Not Microsoft.VisualBasic.Right(app_path, 1) = "\" Then app_path &= "\"

        'initialize licensing variables
        lic = New Lic_Dat
        vld = New Vld_Dat
        ReDim usr(-1)
        new_cnt = -1
        lbl_str = ""
        crpt_str = ""
        lic_folder = ""
        demo_file = ""
        demo_flg = 0
        contact_licensee = ""
        contact_cid = ""
        update_req = 0
        max_usr = 0
        ' Cleared so the reject log gets only this attempt's details.
        reject_msg = ""

        'check if instance of app is running
        If UBound(Process.GetProcessesByName(app_name), 1) >= 0 Then
            MessageBox.Show("An Instance Of GASWorkS Is Already Running On This Machine...", "GASWorkS Warning...", msg_ask_ok, msg_icon_warn)
            update_ftp = 0
            StartUp.Close()
            Return -35
        End If

        StartUp.lbl_msg.Text = "Validating License..."
        Application.DoEvents()

        Try
            If File.Exists(app_path & vld_file) Then Kill(app_path & vld_file)
            If File.Exists(app_path & usr_file) Then Kill(app_path & usr_file)
        Catch ex As Exception
        End Try

        ' Codes -30 and -31 go straight to SignEx.
        Ercd = Local_Lic_IO(0, lic)                         'get license info
        If Ercd <> 0 Then GoTo SignEx
        verno_lic = lic.verno
        lic_name = lic.licensee
        lic_cid = lic.folder
        contact_licensee = lic_name
        contact_cid = lic_cid
        cid_num = CLng(lic_cid)

        ' Both special names are checked locally only; no HTTP client is created for them.
        Select Case UCase(lic_name)
            Case "DEMONSTRATION"
                demo_flg = 1
                demo_file = Left(app_path, Len(app_path) - 4) & "uninstall\uninstall.xml"
                If Not File.Exists(demo_file) Then
                    Ercd = -100
                    GoTo SignEx
                End If
                dte_str = FileDateTime(demo_file).ToUniversalTime()
                Try
                    ' A parse failure counts the full period as used, so days_left becomes 0.
                    used_days = DateDiff(DateInterval.Day, CDate(dte_str), Now)
                Catch ex As Exception
                    used_days = demo_days
                End Try
                ' With demo_days 10, 7 days used leaves 3 ("Expires In 3 Days"); 10 used leaves 0
                ' and 11 leaves -1, which is expired.
                days_left = demo_days - used_days
                Select Case days_left
                    Case Is < 0
                        lbl_str = "Demonstration License" & vbLf & "Evaluation Period Expired" & vbLf & vbLf & "Contact sales@calritec.example To Purchase..."
                    Case 0
                        lbl_str = "Demonstration License" & vbLf & "Evaluation Period Expires Today" & vbLf & vbLf & "Contact sales@calritec.example To Purchase..."
                    Case 1
                        lbl_str = "Demonstration License" & vbLf & "Evaluation Period Expires Tomorrow" & vbLf & vbLf & "Contact sales@calritec.example To Purchase..."
                    Case Else
                        lbl_str = "Demonstration License" & vbLf & "Evaluation Period Expires In " & Format(days_left) & " Days" & vbLf & vbLf & "Enjoy..."
                End Select
                StartUp.lbl_msg.Text = ""
                ' A non-negative result jumps straight to ShowUsr, returning 0 and skipping
                ' SignEx's cleanup and logging; an expired period returns -101.
                If days_left >= 0 Then GoTo ShowUsr
                Ercd = -101
                GoTo SignEx
            Case "TRAINING"
                demo_flg = 1
                dte_str = lic.expdate
                Try
                    ' Whole days until the expiration date plus one: an expiration 2.5 days away
                    ' gives 3. A bad date gives -1, which counts as expired with code -101.
                    days_left = DateDiff(DateInterval.Day, Now, CDate(dte_str)) + 1
                Catch ex As Exception
                    days_left = -1
                End Try
                Select Case days_left
                    Case Is < 0
                        Ercd = -101
                        lbl_str = "Training License" & vbLf & "Expired" & vbLf
                    Case 0
                        lbl_str = "Training License" & vbLf & "Expires Today" & vbLf
                    Case 1
                        lbl_str = "Training License" & vbLf & "Expires Tomorrow" & vbLf
                    Case Else
                        lbl_str = "Training License" & vbLf & "Expires In " & Format(days_left) & " Days" & vbLf
                End Select
                StartUp.lbl_msg.Text = ""
                ' Training always ends through SignEx; demo_flg keeps the user-count line off the
                ' label.
                GoTo SignEx
        End Select

        ' Initial program id from the local license version; it is replaced once the validation
        ' file is read.
        Select Case verno_lic
            Case verno_gw101, "gw10.11", "gw10.10"
                prog_id = pid_gw101
                verno_vld = vldno_gw101
            Case verno_gw102
                prog_id = pid_gw102
                verno_vld = vldno_gw102
        End Select
        lic_folder = http_root & prog_id & "/lic/" & lic_cid & "/"
        Try
            ' Must follow the lic_cid assignment because the client copies it into its headers.
            Http_Client_Open()
        Catch ex As Exception
            reject_msg &= Chr(10) & ex.GetBaseException.Message
            Ercd = -100
            GoTo SignEx
        End Try

        'get validation file
        Ercd = Get_Vld_File()
        ' Server values override the local ones, including the licensee name shown on the label.
        If Ercd >= 0 Then
            lic.offdays = vld.offdays
            lic.expdate = vld.expdate
            lic.status = vld.status
            lic.node_cnt = vld.nodecnt
            If vld.licensee <> lic.licensee Then
                lic.licensee = vld.licensee
                lic_name = lic.licensee
            End If
            ' "gw102.1" gives "gw102", and both URLs are rebuilt from it.
            prog_id = Left(vld.verno, 5)
            verno_vld = vld.verno
            lic_folder = http_root & prog_id & "/lic/" & lic_cid & "/"
            app_root = http_root & prog_id & "/updates/app/"
        End If
        ' Unknown validation versions leave verno_lic and verno_usr as they were.
        Select Case verno_vld
            Case vldno_gw101
                verno_lic = verno_gw101
                verno_usr = usrno_gw101
            Case vldno_gw102
                verno_lic = verno_gw102
                verno_usr = usrno_gw102
        End Select
        ' Added after creation, so every later request from this client carries the program id.
        http_client.DefaultRequestHeaders.Add("pid", prog_id)
        lbl_str = "Licensed To: " & lic_name & vbLf
        StartUp.lbl_user.Text = lbl_str
        Application.DoEvents()
        ' A pending update skips the expiry, offline and user-log steps.
        If update_req <> 0 Then GoTo CkUpdate

        'check license expiration
        If prog_id = pid_gw101 Then
            days_left = lic.offdays + 1
        Else
            ' An empty or unparseable expdate keeps -1, which counts as expired.
            days_left = -1
            If lic.expdate <> "" Then
                Try
                    exp_str = Date.ParseExact(lic.expdate, "MM/dd/yyyy", Globalization.CultureInfo.InvariantCulture, Globalization.DateTimeStyles.None)
                    ' An expiration 9.5 days away gives 9 + 1 = 10, shown as "Expires In: 10
                    ' Days".
                    days_left = DateDiff(DateInterval.Day, Now, CDate(exp_str)) + 1
                Catch ex As Exception
                End Try
            End If
            ' Expired: code -5, and the server's values are saved to the local license before
            ' leaving.
            Select Case days_left
                Case Is < 0
                    Ercd = -5
                    Local_Lic_IO(1, lic)
                    GoTo SignEx
                Case 0
                    lbl_str &= "Expires Today" & vbLf & "Contact sales@calritec.example To Renew..." & vbLf
                Case 1
                    lbl_str &= "Expires Tomorrow" & vbLf & "Contact sales@calritec.example To Renew..." & vbLf
                Case Else
                    lbl_str = lbl_str & "Expires In: " & Format(days_left) & " Days" & vbLf
            End Select
        End If

        'check for offline license
        If File.Exists(app_path & xm_file) Then
            Try
                FHdl = FreeFile()
                FileOpen(FHdl, app_path & xm_file, OpenMode.Input, OpenAccess.Default)
                Input(FHdl, xm_val)
                FileClose(FHdl)
                If xm_val <> 0 Then
                    Ercd = 0
                    GoTo Offline
                End If
            Catch ex As Exception
            End Try
        End If

' The offline branch returns here; with online_ok 0 the current code is returned, such as -1 after
' a failed validation request.
RetryOnline:
        If online_ok = 0 Then GoTo SignEx

        StartUp.lbl_msg.Text = "Updating User Log - Downloading File..."
        Application.DoEvents()
        ' A version error (-98 with update_req set) skips the log work and falls through to
        ' CkUpdate; other failures end sign-on.
        Ercd = User_Log_IO(0)
        If Ercd < 0 Then
            If update_req = 0 Then GoTo SignEx
        Else
            max_usr = usr.GetUpperBound(0) - 1
            StartUp.lbl_msg.Text = "Updating User Log - Checking File..."
            Application.DoEvents()
            dta_str = Environment.MachineName
            crpt_str = lic.username
            Idx = 0
            For u_cnt = 1 To max_usr
                If usr(u_cnt).machine = dta_str AndAlso usr(u_cnt).name = crpt_str Then
                    Idx = u_cnt
                    Exit For
                End If
            Next
            ' An existing entry for this machine and user only shows its original login time; the
            ' log is not rewritten.
            If Idx <> 0 Then                                    'user already logged in
                lbl_str = lbl_str & "Logged In Since: " & usr(Idx).datetime & vbLf
            Else
                ' A limit of 0 or less imposes no cap; limit 3 with 3 entries already logged gives
                ' -6.
                If vld.limit > 0 AndAlso max_usr >= vld.limit Then
                    Ercd = -6
                    GoTo SignEx
                End If
                log_date = Now
                ' The tick count of the login time becomes this entry's name column and
                ' lic.username, so Sign_Off can find the entry again.
                crpt_str = log_date.Ticks.ToString
                ' A later start's offline branch counts days from this date.
                lic.datetime = log_date.ToString("MM/dd/yyyy", Globalization.CultureInfo.InvariantCulture)
                new_cnt = max_usr + 1
                ' The historical maximum only grows: 4 entries with maxcnt 3 raise it to 4.
                If new_cnt > lic.maxcnt Then lic.maxcnt = new_cnt
                StartUp.lbl_msg.Text = "Updating User Log - Writing File..."
                Application.DoEvents()
                Try
                    FHdl = FreeFile()
                    FileOpen(FHdl, app_path & usr_file, OpenMode.Output, OpenAccess.Default)
                    PrintLine(FHdl, verno_usr)
                    PrintLine(FHdl, lic.maxcnt)
                    ' log_date is printed in the current culture's format; readers skip this line.
                    PrintLine(FHdl, log_date)
                    PrintLine(FHdl, new_cnt)
                    For u_cnt = 1 To max_usr
                        PrintLine(FHdl, usr(u_cnt).machine)
                        PrintLine(FHdl, usr(u_cnt).name)
                        PrintLine(FHdl, usr(u_cnt).datetime)
                    Next
                    ' The new entry goes last: machine, tick string, login time.
                    PrintLine(FHdl, dta_str)
                    PrintLine(FHdl, crpt_str)
                    PrintLine(FHdl, log_date)
                    FileClose(FHdl)
                Catch ex As Exception
                    FileClose(FHdl)
                    reject_msg &= Chr(10) & ex.GetBaseException.Message
                    Ercd = -17
                    GoTo SignEx
                End Try
                StartUp.lbl_msg.Text = "Updating User Log - Uploading File..."
                Application.DoEvents()
                ' An upload failure ends sign-on with -19 or -18.
                Ercd = User_Log_IO(1)
                If Ercd < 0 Then GoTo SignEx
            End If
            StartUp.lbl_msg.Text = "Updating Local License File..."
            Application.DoEvents()
            ' Relies on Get_Vld_File having sized vld.opt like lic.opt.
            For u_cnt = 0 To lic.opt.Count() - 1
                lic.opt(u_cnt) = vld.opt(u_cnt)
            Next
            ' Either the new tick string or the existing lic.username when the user was already
            ' logged in.
            lic.username = crpt_str
            Ercd = Local_Lic_IO(1, lic)
            If Ercd <> 0 Then GoTo SignEx
        End If

CkUpdate:
        StartUp.lbl_msg.Text = "Checking Program Files For Updates..."
        Application.DoEvents()
        Call Set_App_Wait(-1)
        ' Main program archive checked against the local app_name.exe; a positive day count offers
        ' an update, and a negative result (local file missing or unreadable) makes it required
        ' with -97.
        Select Case Ck_File_Update(app_name & ".exe", app_root, app_file)
            Case Is > 0
                upd_flg = 1
                app_upd = 1
            Case Is < 0
                Ercd = -97
                upd_flg = 1
                app_upd = 1
                update_req = 1
        End Select
        ' Same check for the startup program archive, with -96 when required.
        Select Case Ck_File_Update(startup_exe & ".exe", app_root, startup_exe & ".zip")
            Case Is > 0
                ' upd_flg is only tested for nonzero.
                upd_flg = 2
                exe_upd = 1
            Case Is < 0
                Ercd = -96
                upd_flg = 1
                exe_upd = 1
                update_req = 1
        End Select
        If upd_flg <> 0 Then
            If update_req Then
                msg_str = "An Update For GASWorkS Is Required - Update Now..."
            Else
                msg_str = "An Update For GASWorkS Is Available - Update Now..."
            End If
            ' Declining keeps any -97/-96 code, so SignEx still reports a required update.
            If MessageBox.Show(msg_str, "Update Warning...", msg_ask_yn, msg_icon_warn) = DialogResult.Yes Then
                StartUp.lbl_msg.Text = "Updating Program Files" & vbLf & "Please Wait..."
                Application.DoEvents()
                If exe_upd <> 0 Then
                    ' Only downloaded and checked here; when both archives are fetched, this code
                    ' is replaced by the main archive's result.
                    Ercd = Await Get_File_Update(startup_exe & ".zip", app_root)
                End If
                If app_upd <> 0 Then
                    ' Download plus extraction into app_path; a failure returns a code from -20 to
                    ' -23.
                    Ercd = Await App_File_Update(app_file, app_root)
                    If Ercd < 0 Then GoTo SignEx
                End If
            End If
        End If
        ' Marks the online path as finished so the user-count line is shown.
        update_ftp = 1
        GoTo SignEx

Offline:
        ' lic.datetime holds the trimmed login stamp from the local license; an empty stamp resets
        ' xm_file to 0 below and goes online.
        If lic.datetime <> "" Then
            Try
                Try
                    ' The first ten characters are parsed as MM/dd/yyyy, then as MM-dd-yyyy; if
                    ' both fail the code is -37.
                    off_str = Date.ParseExact(Left(lic.datetime, 10), "MM/dd/yyyy", Globalization.CultureInfo.InvariantCulture, Globalization.DateTimeStyles.None)
                Catch ex As Exception
                    Try
                        off_str = Date.ParseExact(Left(lic.datetime, 10), "MM-dd-yyyy", Globalization.CultureInfo.InvariantCulture, Globalization.DateTimeStyles.None)
                    Catch ex2 As Exception
                        reject_msg &= Chr(10) & ex2.GetBaseException.Message
                        Ercd = -37
                        GoTo SignEx
                    End Try
                End Try
                ' Remaining offline days: an allowance of 14 with a stamp 5 days old leaves 9, and
                ' a smaller days_left such as 3 caps it to 3.
                off_days = DateDiff(DateInterval.Day, CDate(off_str), Now)
                off_days = lic.offdays - off_days
                If days_left < off_days Then off_days = days_left
                ' Offline mode; the user-count line is left off the label.
                update_ftp = 0
                Select Case off_days
                    Case Is < 0
                        lbl_str &= "Offline License Expired" & vbLf
                        Ercd = -34
                        xm_val = 0
                        ' The Hidden attribute is cleared around the rewrite and restored after
                        ' it; writing 0 stops later starts from taking the offline branch.
                        File.SetAttributes(app_path & xm_file, FileAttributes.Normal)
                        FHdl = FreeFile()
                        FileOpen(FHdl, app_path & xm_file, OpenMode.Output, OpenAccess.Default)
                        Print(FHdl, xm_val)
                        FileClose(FHdl)
                        File.SetAttributes(app_path & xm_file, FileAttributes.Hidden)
                    Case 0
                        lbl_str &= "Using Offline License - Expires Today" & vbLf
                    Case 1
                        lbl_str &= "Using Offline License - Expires Tomorrow" & vbLf
                    Case Else
                        lbl_str = lbl_str & "Using Offline License - Expires In " & Format(off_days) & " Days" & vbLf
                End Select
            Catch ex As Exception
                reject_msg &= Chr(10) & ex.GetBaseException.Message
                Ercd = -37
                GoTo SignEx
            End Try
            ' While the server is reachable the online steps still run, and their result replaces
            ' the offline code.
            If online_ok = 0 Then GoTo SignEx
            GoTo RetryOnline
        End If
        ' No stamp: xm_file is reset to 0 the same way and the online path is tried.
        xm_val = 0
        File.SetAttributes(app_path & xm_file, FileAttributes.Normal)
        FHdl = FreeFile()
        FileOpen(FHdl, app_path & xm_file, OpenMode.Output, OpenAccess.Default)
        Print(FHdl, xm_val)
        FileClose(FHdl)
        File.SetAttributes(app_path & xm_file, FileAttributes.Hidden)
        GoTo RetryOnline

' Common exit: releases usr and deletes the local log and validation copies before reporting.
SignEx:
        Call Set_App_Wait(0)
        Try
            usr = Nothing
        Catch ex As Exception
        End Try
        Try
            If File.Exists(app_path & vld_file) Then Kill(app_path & vld_file)
            If File.Exists(app_path & usr_file) Then Kill(app_path & usr_file)
        Catch ex As Exception
        End Try

        msg_str = ""
        ' -101 and -100 add no message; -99 to -96 clear update_req so Startup_Open enables the
        ' button, labelled Retry because the code is negative, and hide the user count.
        Select Case Ercd
            Case -101, -100
            Case -99 To -96
                msg_str = "Unable To Start GASWorkS - Program File Update Is Required..."
                update_req = 0
                max_usr = -1
            Case -35
                msg_str = "Unable To Start - Only One Instance Of GASWorkS Is Allowed Per Device"
            Case 0
                ' Success after an update asks for a restart and hides the user count.
                If update_req Then
                    msg_str = "Please Close This Window And Restart GASWorkS To Complete Update..."
                    max_usr = -1
                Else
                    msg_str = "Click Continue To Start Application..."
                End If
            Case -1
                msg_str = "Unable To Connect To License Server" & vbLf & "Check Your Internet Connection..."
            Case -2
                msg_str = "Unable To Access Validation File..."
            Case -9, -8, -7
                msg_str = "Unable To Update Validation File..."
            Case -5
                msg_str = "Unable To Continue" & vbLf & "Subscription Has Expired - Please Renew..."
            Case -6
                msg_str = "User Limit Exceeded" & vbLf & "Try Again Later..."
            Case -30
                msg_str = "Unable To Detect Local License File..."
            Case -31
                msg_str = "Error Reading Local License File..."
            Case -32
                msg_str = "Mismatched License & Validation File..."
            Case -34
                msg_str = "An Internet Connection Is Required To Validate License..."
            Case -37, -36
                msg_str = "Error Reading Offline License File..."
            Case -13, -12
                msg_str = "Unable To Read User Log..."
            Case -17
                msg_str = "Unable To Update User Log..."
            Case -19, -18
                msg_str = "Unable To Upload User Log..."
            Case -23, -22, -21, -20
                msg_str = "Unable To Update Program File" & vbLf & "Please Try Again Or Contact Support..."
        End Select
        If msg_str <> "" Then
            StartUp.lbl_msg.Text = msg_str
            Application.DoEvents()
        End If
        ' Each negative code is logged with its message and reject_msg.
        If Ercd < 0 Then Reject_IO(Ercd, msg_str)
        If demo_flg = 0 AndAlso max_usr >= 0 Then
            cnt_str = ""
            ' Str puts a leading space before non-negative numbers, so limit 3 prints "User Limit:
            ' 3"; a negative limit prints UnLimited.
            If vld.limit >= 0 Then
                cnt_str = cnt_str & "User Limit: " & Str(vld.limit)
            Else
                cnt_str &= "User Limit: UnLimited"
            End If
            ' max_usr is the count read from the server log, before any entry added in this call.
            cnt_str = cnt_str & "     Current Users: " & Str(max_usr)
            If update_ftp Then lbl_str &= cnt_str
        End If

' Demo licenses still within their period arrive here directly from the demo branch.
ShowUsr:
        StartUp.lbl_user.Text = lbl_str
        Application.DoEvents()
        Return Ercd
    End Function

    ''' <summary>
    ''' Replaces http_client with a new client: 60-second timeout, "cid" from lic_cid as it stands
    ''' now, the fixed binary version tag as "verno", and no-cache on every request.
    ''' </summary>
    Public Sub Http_Client_Open()
        http_client = New HttpClient
        http_client.Timeout = TimeSpan.FromSeconds(60)
        With http_client.DefaultRequestHeaders
            .Add("cid", lic_cid)
            .Add("verno", verno_lic_bin)
            .CacheControl = New CacheControlHeaderValue
            .CacheControl.NoCache = True
        End With
    End Sub

    ''' <summary>
    ''' Saves update_path + file_name as app_path + file_name and reopens it as a zip to check it
    ''' has entries. Returns 0, -20 for a non-success status, -22 for an empty archive, or -21 when
    ''' the download or zip open throws, as with an invalid archive.
    ''' </summary>
    Public Async Function Get_File_Update(ByVal file_name As String, ByVal update_path As String) As Task(Of Short)
        Dim Ercd As Short
        Ercd = 0
        Call Set_App_Wait(-1)
        Try
            ' GetAsync blocks on .Result, while the body copy is awaited.
            Using response As Net.Http.HttpResponseMessage = http_client.GetAsync(update_path & file_name).Result
                If response.IsSuccessStatusCode Then
                    Using file_stream As FileStream = New FileStream(app_path & file_name, FileMode.Create, FileAccess.Write)
                        Await response.Content.CopyToAsync(file_stream)
                    End Using
                Else
                    reject_msg &= vbLf & "Server Error " & CStr(response.StatusCode) & ": " & response.ReasonPhrase
                    reject_msg &= vbLf & response.RequestMessage.ToString
                    Ercd = -20
                End If
            End Using
            'verify downloaded archive
            Using archive As ZipArchive = ZipFile.Open(app_path & file_name, ZipArchiveMode.Read)
                If archive.Entries.Count <= 0 Then
                    reject_msg &= Chr(10) & file_name
                    Ercd = -22
                End If
            End Using
        Catch ex As Exception
            reject_msg &= Chr(10) & file_name
            reject_msg &= Chr(10) & ex.GetBaseException.Message
            Ercd = -21
        End Try
        Call Set_App_Wait(0)
        Return Ercd
    End Function

    ''' <summary>
    ''' Extraction into app_path runs only after a download without error; Unzip_File_Update then
    ''' deletes the archive.
    ''' </summary>
    Public Async Function App_File_Update(ByVal zip_file As String, ByVal update_path As String) As Task(Of Short)
        Dim Ercd As Short
        Ercd = 0
        Ercd = Await Get_File_Update(zip_file, update_path)
        If Ercd >= 0 Then
            Ercd = Unzip_File_Update(zip_file, app_path)
        End If
        Return Ercd
    End Function

End Module
