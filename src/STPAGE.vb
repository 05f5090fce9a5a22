Imports System.Management
Imports Microsoft.Win32
Imports System.Linq
Imports System.ComponentModel
Imports System.Diagnostics
Imports System.Data.SqlClient
''' <summary>
''' On load, the form builds a machine ID from the last characters of the processor and baseboard
''' serial numbers and shows it in plain and Base64 form. It then checks a stored license code
''' against that ID and reads a stored trial start date to decide whether to show the sidebar,
''' launch a separate activation program, or register a new trial in a remote database. The methods
''' pass intermediate results through fields: REPLAZINGSTRING writes replacedvalustring, and
''' swidcreation fills swid, which enco reads. So swidcreation, and through it enco, must run before
''' deco, because deco compares against syskey.Text. A background worker queries the same database
''' for the newest version number and offers a download.
''' </summary>
Public Class STPAGE
    Dim replacedvalustring As String = ""
    Dim swid As String = ""
    ''' <summary>
    ''' Receives the Base64 text of the machine ID in enco; the integer initializer converts to the
    ''' string "1" until then.
    ''' </summary>
    Dim base64encoded As String = 1
    ''' <summary>
    ''' Primary screen size captured when the form is constructed; wdhgseting uses it to place the
    ''' form and stores it in the registry.
    ''' </summary>
    Dim wds As Integer = Screen.PrimaryScreen.Bounds.Width
    Dim hd As Integer = Screen.PrimaryScreen.Bounds.Height
    Dim myProcess As Process = Process.GetCurrentProcess

    ''' <summary>
    ''' Stores today's date as text under the "lic" value, which STPAGE_Load later reads back as the
    ''' trial start date.
    ''' </summary>
    Function rege() As Boolean
        My.Computer.Registry.SetValue("HKEY_LOCAL_MACHINE\Software\MireDor\easys", "lic", CStr(Date.Today))
        Return True
    End Function

    ''' <summary>
    ''' Records a trial for this machine, keyed by the machine ID in syskey.Text, or stamps a
    ''' retrial date if that key already exists.
    ''' </summary>
    Public Function autoreg() As Boolean
        If My.Computer.Network.IsAvailable = True Then
            Dim softwareno = syskey.Text

            Dim activstatus As String = "Trail"
            Dim conn As New SqlConnection

            conn.ConnectionString = My.Settings.ActivationConnectionString

            Try

                Dim myCommand1 As SqlCommand = New SqlCommand

                myCommand1.Connection = conn

                myCommand1.CommandText = "INSERT INTO Activationeasys (software_no,activation_status,trial_date,sys_id) VALUES (@software_no,@activation_status,@trial_date,@sys_id)"
                myCommand1.Parameters.AddWithValue("@software_no", softwareno)
                myCommand1.Parameters.AddWithValue("@activation_status", activstatus)
                myCommand1.Parameters.AddWithValue("@trial_date", CStr(Date.Today))
                myCommand1.Parameters.AddWithValue("@sys_id", sysuid.Text)

                conn.Open()

                ' Runs after the connection opens but before the insert, so the local trial date
                ' is written even when the insert then fails as a duplicate.
                rege()

                myCommand1.ExecuteNonQuery()


            Catch ex As SqlException

                ' 2601 and 2627 are SQL Server's duplicate-key errors, so a machine already on
                ' record gets its retrial column set instead of a new row.
                If ex.Number = 2601 Or ex.Number = 2627 Then

                    Dim myCommand1 As SqlCommand = New SqlCommand

                    myCommand1.Connection = conn

                    myCommand1.CommandText = "UPDATE Activationeasys SET retrial =@retrial where software_no=@software_no"
                    myCommand1.Parameters.AddWithValue("@retrial", CStr(Date.Today))
                    myCommand1.Parameters.AddWithValue("@software_no", softwareno)


                    ' The connection opened in the Try block is still open here, because Close
                    ' only runs after the whole Try statement.
                    myCommand1.ExecuteNonQuery()

                ElseIf ex.Number = -2146232060 Then

                    MsgBox("Please make sure of your internet connection", MsgBoxStyle.OkOnly)

                End If

            Catch exc As Exception
            End Try

            conn.Close()
        Else
            MsgBox("Please make sure that you have an internet connection")

        End If


    End Function

    ''' <summary>
    ''' On first run, stores the screen height and width, moves the form to the bottom-right corner
    ''' 70 pixels above the bottom edge, and makes it fully transparent; for example, a 1920x1080
    ''' screen and a 300x200 form give location (1620, 810). The start counter "C" begins at "1" and
    ''' is increased on each later run until it exceeds 15, then left alone: 15 becomes 16, and 16
    ''' stays 16.
    ''' </summary>
    Sub wdhgseting()
        ' Any failing registry call is skipped, so the remaining steps still run.
        On Error Resume Next
        Dim reg As RegistryKey = Registry.CurrentUser.OpenSubKey("SOFTWARE\MireDor", True)
        If (reg Is Nothing) Then
            reg = Registry.CurrentUser.CreateSubKey("SOFTWARE\MireDor")
        End If
        Dim reg_app As RegistryKey = Registry.CurrentUser.OpenSubKey("SOFTWARE\MireDor\System Help", True)
        If (reg_app Is Nothing) Then
            reg_app = Registry.CurrentUser.CreateSubKey("SOFTWARE\MireDor\System Help")
        End If
        If IsNothing(reg_app.GetValue("H", Nothing)) Then
            reg_app.SetValue("H", hd)
            reg_app.SetValue("W", wds)
            Me.Location = New Point(wds - Me.Width, hd - Me.Height - 70)

            Me.Opacity = 0
        End If

        If IsNothing(reg_app.GetValue("C", Nothing)) Then
            reg_app.SetValue("C", "1")
        Else
            Dim count As String
            Dim startCount As Integer
            count = CType(reg_app.GetValue("C"), String)
            startCount = Convert.ToInt32(count)
            If startCount > 15 Then

            Else
                startCount += 1
                reg_app.SetValue("C", startCount)
            End If

        End If
        reg_app.Close()
        reg.Close()
    End Sub

    ''' <summary>
    ''' If more than one process with this name is running, it ends every one of them, matching by
    ''' name over all processes, so the calling instance is ended too when its name matches.
    ''' </summary>
    Function countchk()
        Dim Name As String = "WinEasyShutDownPro"
        Dim p() As Process

        p = Process.GetProcessesByName(Name)

        If p.Count > 1 Then

            Dim allprocesses() As Process = Process.GetProcesses
            Dim i As Integer

            For i = 0 To allprocesses.Length - 1
                Dim pro As Process = allprocesses(i)
                If pro.ProcessName = "WinEasyShutDownPro" Then
                    pro.Kill()
                End If
            Next

        End If
    End Function


    ''' <summary>
    ''' Order matters: registry setup, raised priority, the update check on the worker thread, then
    ''' swidcreation (which calls enco to fill syskey), then deco against syskey, and only then the
    ''' trial-date checks, which depend on ok.Text set by deco.
    ''' </summary>
    Private Sub STPAGE_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        On Error Resume Next

        wdhgseting()

        myProcess.PriorityClass = ProcessPriorityClass.High

        Me.ShowInTaskbar = False

        BackgroundWorker1.RunWorkerAsync()

        Dim dd1 As DateTime = DateTime.Today

        Dim lic As String = My.Computer.Registry.GetValue("HKEY_LOCAL_MACHINE\Software\MireDor\easys", "licode", Nothing)
        Dim licserial As String = lic

        swidcreation()

        deco(licserial)


        Dim fip As String = My.Computer.Registry.GetValue("HKEY_LOCAL_MACHINE\Software\MireDor\easys", "lic", Nothing)
        Dim dd2 As DateTime = fip
        Dim licensecontent As String = fip

        Dim diff As TimeSpan
        diff = dd1.Subtract(dd2)

        Dim days As Double
        ' Days elapsed since the stored trial date; a trial started three days ago gives 3.
        days = diff.TotalDays

        Dim convertedsec As String

        convertedsec = days.ToString

        ' No stored trial date means a first run: the state file gets "new", the activation
        ' program is launched from the application folder, the trial is registered remotely, and
        ' only the sidebar stays visible.
        If licensecontent = Nothing Then


            My.Computer.FileSystem.WriteAllText("C:\ProgramData\MireDor\easys\loc\actst" & "." & "P CELL", "new", False)
            Process.Start(My.Application.Info.DirectoryPath & "\Wineasyshutdownact.exe")
            autoreg()
            Me.Visible = False
            sidebar.Visible = True

        Else
            ' deco sets ok.Text to "ok" only when the stored license code matches this machine's
            ' ID, so licensed machines skip the trial check.
            If ok.Text = "ok" Then


                ok.Text = "ok"
                Me.Hide()
                sidebar.Visible = True


            Else
                ' The trial ends after more than 10 days, or when the stored date is more than a
                ' day in the future. A start 12 days ago gives 12 and takes the expired path; 4
                ' days ago shows the sidebar.
                If convertedsec > 10 Or convertedsec < -1 Then


                    My.Computer.FileSystem.WriteAllText("C:\ProgramData\MireDor\easys\loc\actst" & "." & "P CELL", "t", False)
                    Process.Start(My.Application.Info.DirectoryPath & "\Wineasyshutdownact.exe")
                    Me.Visible = False
                    Me.Dispose()

                Else
                    Me.Hide()
                    sidebar.Visible = True
                End If

            End If

        End If

    End Sub


    ''' <summary>
    ''' Takes the last up to four characters of each value. With several processors or boards, the
    ''' last one enumerated wins, and a serial shorter than two characters leaves that part empty.
    ''' For example, board "ABC12345" and processor "BFEBFBFF000906EA" give "2345" + "06EA" =
    ''' "234506EA". The three branches all take the last min(length, 4) characters.
    ''' </summary>
    Sub swidcreation()
        On Error Resume Next
        Dim cpuid As String = ""
        Dim motherboardId As String = ""
        Dim swid1 As String = ""
        Dim tempid As String = ""
        Dim returnidnum As String = ""
        Dim allid As String
        '''''''''''''''''''' gather the keys

        Dim processorid As New ManagementObjectSearcher("Select * From Win32_processor")
        Dim colprocessorid As ManagementObjectCollection = processorid.Get()

        Dim cpuserialnum = "" : Dim cpuserialnumberlength As Integer
        For Each moproc As ManagementObject In colprocessorid
            cpuserialnum = moproc("ProcessorID").ToString()
            cpuserialnumberlength = cpuserialnum.Length()

            If cpuserialnumberlength >= 4 Then

                cpuid = cpuserialnum.Substring(cpuserialnumberlength - 4, 4)

            ElseIf cpuserialnumberlength = 3 Then

                cpuid = cpuserialnum.Substring(cpuserialnumberlength - 3, 3)

            ElseIf cpuserialnumberlength = 2 Then

                cpuid = cpuserialnum.Substring(cpuserialnumberlength - 2, 2)

            End If

        Next

        ''''''''''motherboard ser id

        Dim mobo As New ManagementObjectSearcher("SELECT * FROM Win32_BaseBoard")

        Dim moboid As ManagementObjectCollection = mobo.Get()

        Dim moboserialnumber As String = ""

        Dim moboserialnum_length As Integer

        '### Get the Motherboard Id ###
        For Each mobo2 As ManagementObject In moboid


            moboserialnumber = mobo2("SerialNumber")

            moboserialnum_length = moboserialnumber.Length()

            If moboserialnum_length >= 4 Then

                motherboardId = moboserialnumber.Substring(moboserialnum_length - 4, 4)

            ElseIf moboserialnum_length = 3 Then

                motherboardId = moboserialnumber.Substring(moboserialnum_length - 3, 3)

            ElseIf moboserialnum_length = 2 Then

                motherboardId = moboserialnumber.Substring(moboserialnum_length - 2, 2)

            End If

        Next

        ' The board part comes first, then the processor part; this order must match the ID the
        ' license codes were built from.
        allid = motherboardId + cpuid

        tempid = allid

        returnidnum = tempid

        swid = returnidnum
        sysuid.Text = swid
        enco()


    End Sub

    ''' <summary>
    ''' Maps each uppercase letter to its mirror in the alphabet (A↔Z, B↔Y, … M↔N) and leaves any
    ''' other character, including digits and lowercase letters, unchanged. The result goes to the
    ''' field replacedvalustring rather than a return value, so callers must read that field right
    ''' after each call. Applying the mapping twice restores the input: "2345ABCD" becomes
    ''' "2345ZYXW" and back.
    ''' </summary>
    Sub REPLAZINGSTRING(ByVal D As String)
        On Error Resume Next

        Dim replaced As String = ""

        If D = "A" Then
            replaced = D.Replace(D, "Z")

        End If

        If D = "B" Then
            replaced = D.Replace(D, "Y")

        End If

        If D = "C" Then
            replaced = D.Replace(D, "X")

        End If

        If D = "D" Then
            replaced = D.Replace(D, "W")

        End If

        If D = "E" Then
            replaced = D.Replace(D, "V")

        End If

        If D = "F" Then
            replaced = D.Replace(D, "U")

        End If

        If D = "G" Then
            replaced = D.Replace(D, "T")

        End If

        If D = "H" Then
            replaced = D.Replace(D, "S")

        End If

        If D = "I" Then
            replaced = D.Replace(D, "R")

        End If

        If D = "J" Then
            replaced = D.Replace(D, "Q")

        End If

        If D = "K" Then
            replaced = D.Replace(D, "P")

        End If

        If D = "L" Then
            replaced = D.Replace(D, "O")

        End If

        If D = "M" Then
            replaced = D.Replace(D, "N")

        End If

        If D = "N" Then
            replaced = D.Replace(D, "M")

        End If

        If D = "O" Then
            replaced = D.Replace(D, "L")

        End If

        If D = "P" Then
            replaced = D.Replace(D, "K")

        End If

        If D = "Q" Then
            replaced = D.Replace(D, "J")

        End If

        If D = "R" Then
            replaced = D.Replace(D, "I")

        End If

        If D = "S" Then
            replaced = D.Replace(D, "H")

        End If

        If D = "T" Then
            replaced = D.Replace(D, "G")

        End If

        If D = "U" Then
            replaced = D.Replace(D, "F")

        End If

        If D = "V" Then
            replaced = D.Replace(D, "E")

        End If

        If D = "W" Then
            replaced = D.Replace(D, "D")

        End If

        If D = "X" Then
            replaced = D.Replace(D, "C")

        End If

        If D = "Y" Then
            replaced = D.Replace(D, "B")

        End If

        If D = "Z" Then
            replaced = D.Replace(D, "A")

        End If


        If replaced = "" Then

            replacedvalustring = D

        Else


            replacedvalustring = replaced


        End If

    End Sub

    ''' <summary>
    ''' Mirrors each character of swid into enco_key, but syskey receives the unmirrored ID. The
    ''' Base64 of its ASCII bytes goes to act and base64encoded.
    ''' </summary>
    Sub enco()

        On Error Resume Next

        Dim x As String = swid

        Dim a As String
        Dim get_id As String

        Dim enco_key As String = ""

        Dim enco_key_subarr As String()

        Dim x_length As Integer = x.Length : Dim x_arr As String

        enco_key_subarr = New String(x_length + 1) {}

        For encinr = 0 To (x_length - 1)

            x_arr = x.Substring(encinr, 1)

            REPLAZINGSTRING(x_arr)
            enco_key_subarr(encinr) = replacedvalustring
            ' Rejoins the whole array on each pass, so the value after the loop is the full
            ' mirrored string. The extra trailing slots are still Nothing and add nothing to the
            ' join.
            enco_key = String.Join(",", enco_key_subarr).Replace(",", "")

        Next

        syskey.Text = x

        Dim plainTextBytes As Byte() = System.Text.Encoding.ASCII.GetBytes(x)
        Dim base64text As String = System.Convert.ToBase64String(plainTextBytes)

        get_id = base64text

        Dim lentgh_base64swid As Integer = get_id.Length

        Dim stringform_base64swid As String = get_id

        Dim noodaredintarray As Integer = lentgh_base64swid - 12

        ' Groups the Base64 text as four-four-four-rest; "234506EA" encodes to "MjM0NTA2RUE=",
        ' giving "MjM0-NTA2-RUE=-" because the rest is empty.
        a = stringform_base64swid.Substring(0, 4) + "-" + stringform_base64swid.Substring(4, 4) + "-" + stringform_base64swid.Substring(8, 4) + "-" + stringform_base64swid.Substring(12, noodaredintarray)

        base64encoded = base64text

        act.Text = base64text


    End Sub

    ''' <summary>
    ''' Decodes the license code from Base64 as ASCII, mirrors every letter with REPLAZINGSTRING,
    ''' and compares the result with the plain machine ID in syskey.Text. A matching code is
    ''' therefore the Base64 of the mirrored ID: ID "234506EA" mirrors to "234506VZ". A missing or
    ''' malformed code makes the decoding steps fail and be skipped, leaving deco_key empty so it
    ''' cannot match a non-empty ID. Either outcome is written to the marker file as one of two
    ''' values.
    ''' </summary>
    Sub deco(ByVal d As String)
        On Error Resume Next

        Dim deco_key As String = ""

        Dim deco_key_subarr As String()

        Dim editedstring1 As String = d

        Dim data3 As Byte() = System.Convert.FromBase64String(editedstring1)

        Dim decodestring As String = System.Text.Encoding.ASCII.GetString(data3)

        Dim decodestring_length As Integer = decodestring.Length : Dim decodestring_arr As String


        ' Sized one slot larger than the decoded text; the unused last slot stays Nothing and adds
        ' nothing to the join.
        deco_key_subarr = New String(decodestring_length) {}

        For decinr = 0 To (decodestring_length - 1)

            decodestring_arr = decodestring.Substring(decinr, 1)

            REPLAZINGSTRING(decodestring_arr)
            deco_key_subarr(decinr) = replacedvalustring
            deco_key = String.Join(",", deco_key_subarr).Replace(",", "")

        Next

        If deco_key = syskey.Text Then
            ok.Text = "ok"
            My.Computer.FileSystem.WriteAllText("C:\ProgramData\MireDor\easys\loc\rty" & "." & "P CELL", "cvd", False)
        Else
            My.Computer.FileSystem.WriteAllText("C:\ProgramData\MireDor\easys\loc\rty" & "." & "P CELL", "gft", False)
        End If

    End Sub

    ''' <summary>
    ''' Runs on the worker thread started in STPAGE_Load. It reads the highest number in the update
    ''' table and compares it numerically with App_ver.Text using Val, so a server value of 3
    ''' against "2" triggers the prompt.
    ''' </summary>
    Private Sub BackgroundWorker1_DoWork(ByVal sender As System.Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles BackgroundWorker1.DoWork
        On Error Resume Next

        If My.Computer.Network.IsAvailable = True Then
            Dim updatever As String

            Dim conn As New SqlConnection

            conn.ConnectionString = My.Settings.ActivationConnectionString

            Dim myCommand1 As New SqlCommand

            myCommand1.Connection = conn

            myCommand1.CommandText = "select max(number) from [updateeasys]"

            conn.Open()

            updatever = myCommand1.ExecuteScalar
            conn.Close()


            If Val(updatever) > Val(App_ver.Text) Then
                Dim result = MessageBox.Show("A new version of this software is now available.Do you want to download it now ?", "Update Available", MessageBoxButtons.YesNoCancel)
                ' Cancel and No both end the check without further action; only Yes starts the
                ' download.
                If (result = DialogResult.Cancel) Then
                    Return
                ElseIf (result = DialogResult.No) Then
                    Return
                ElseIf (result = DialogResult.Yes) Then

                    Process.Start("https://miredor.com/EasyShutdownPro/easyshutdownupdate.exe")

                End If
            Else

            End If


        End If


    End Sub
End Class
