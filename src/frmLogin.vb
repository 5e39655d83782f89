Imports System.Data.SqlClient
Imports System.Net
Imports System.Net.Sockets
Imports System.Globalization
Imports System.Net.NetworkInformation

Public Class frmLogin
    Public Delegate Sub SetLabelText_Delegate(ByVal Label As Label, ByVal text As String)
    Private iDot As Integer
    Private gUpdateServer As String = "http://updates.example/Updates/App/update.xml"

    Private Sub BGW1_DoWork(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles BGW1.DoWork
        Try
            SetLabelText_ThreadSafe(Me.lblLOG, "Connecting Database")
            SetLabelText_ThreadSafe(Me.lblLOG, "CHECKING UPDATE")
            GetUserName()
            If Not RunPath = ("C:\Users\DevUser\Desktop\ZENMEZO_Inventory\ZENMEZO_Inventory\bin\Debug") Then
            End If

        Catch ex As SqlException
            If ex.Number = 53 Then
                Me.btnAgain.Visible = True
            Else
                MsgBox(ex.Number & " - " & ex.Message)
            End If
        End Try
    End Sub
    Function GetUserName() As String
        If TypeOf (My.User.CurrentPrincipal) Is System.Security.Principal.WindowsPrincipal Then
            Return Split(My.User.Name, "\")(1)
        Else
            Return My.User.Name
        End If
    End Function
    Function GetComputerName() As String
        Return System.Net.Dns.GetHostName()
    End Function
    Private Sub BGW1_ProgressChanged(ByVal sender As Object, ByVal e As System.ComponentModel.ProgressChangedEventArgs) Handles BGW1.ProgressChanged
        Me.PBar.Value = e.ProgressPercentage

    End Sub
    Private Sub BGW1_RunWorkerCompleted(ByVal sender As Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles BGW1.RunWorkerCompleted
        Me.Timer1.Enabled = False
        If e.Cancelled = True Then
            If Me.lblLOG.Text = "CHECKING UPDATE" Then
                Me.lblLOG.Text = "Database Server Connected!!"

            Else
                Me.lblLOG.Text = "Please Try Again"
                Me.btnAgain.Visible = True
            End If
        Else
            Me.lblLOG.Text = "Database Server Connected!!"
        End If
        Me.Panel1.Visible = False

    End Sub
    Private RunPath As String
    Private Sub frmLogin_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Dim ipAddress As String = ""
        RunPath = ""
        Dim aInterfaces() As NetworkInterface
        Dim oProperties As IPInterfaceProperties = Nothing
        Dim oAdresses As GatewayIPAddressInformationCollection = Nothing

        ' Builds RunPath as the folder holding the executable. For example, "C:\App\bin\x.exe"
        ' splits into {"C:", "App", "bin", "x.exe"}. The loop stops at Length - 2, which drops the
        ' file name and gives "C:\App\bin". A backslash is added only once RunPath is non-empty,
        ' so no separator leads the path.
        Dim ApplicationStartupPath As String = Application.ExecutablePath
        Dim dirs() As String = ApplicationStartupPath.Split("\"c)
        For iDir As Integer = 0 To dirs.Length - 2 ' Loop through all directories.
            If Not RunPath = ("") Then RunPath &= "\"
            RunPath &= dirs(iDir)  ' Add each folder to your path.
        Next

        ' Every interface is scanned, and each gateway address that is not the IPv6 unspecified
        ' "::" overwrites ipAddress. So the last qualifying gateway across all interfaces wins,
        ' and ipAddress stays empty if there is none.
        aInterfaces = NetworkInterface.GetAllNetworkInterfaces()
        For Each iNetwork As NetworkInterface In aInterfaces
            oProperties = iNetwork.GetIPProperties()
            oAdresses = oProperties.GatewayAddresses
            For Each oGateway As GatewayIPAddressInformation In oAdresses
                If Not oGateway.Address.ToString = "::" Then ipAddress = oGateway.Address.ToString
            Next
        Next

        If Mid(ipAddress, 1, 2) = "19" Then
            My.Settings.RunTimeConnectionString = My.Settings.HC_GatewayConnectionString
            CONN = New SqlConnection(My.Settings.HC_STORAGEConnectionString)
        End If
        ' Shows the version with a two-digit minor part, e.g. Major 2 and Minor 5 give "v.2.05".
        Me.Text = "System Login v." & String.Format("{0}.{1:00}", My.Application.Info.Version.Major, My.Application.Info.Version.Minor)
        Me.lblLOG.Text = "CONNECTING"
        ' The timer stays on until RunWorkerCompleted switches it off.
        Timer1.Enabled = True
        Me.cmbUser.Focus()
    End Sub
    ''' <summary>
    ''' Shown fires after Load, so RunPath and CONN are already set here. DBopen must run before
    ''' GetTable reads through CONN.
    ''' </summary>
    Private Sub frmLogin_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Shown
        DBopen()
        cmbUser.DataSource = GetTable("SELECT ID,UserName FROM dbo.Login ORDER BY Username ")
        cmbUser.DisplayMember = "UserName"
        cmbUser.ValueMember = "ID"
        ' Clearing the text after binding leaves no user shown as chosen, so the user has to pick
        ' or type a name.
        cmbUser.Text = ""
        ' With a debugger attached and the run folder matching this path, login is skipped with
        ' fixed user values. Otherwise the worker starts only if it is not already running.
        If Debugger.IsAttached AndAlso RunPath = ("C:\Users\DevUser\Desktop\ZENMEZO_Inventory\ZENMEZO_Inventory\bin\Debug") Then

            Username = "DevUser"
            UGrade = 1
            User_ID = 1
            frmMain.Show()
            Me.Hide()

        ElseIf Not BGW1.IsBusy Then
            BGW1.RunWorkerAsync()
        End If
    End Sub
    ''' <summary>
    ''' Fills a new table through the shared CONN. SqlDataAdapter.Fill opens a closed connection and
    ''' closes it again, but leaves an already open one open.
    ''' </summary>
    Function GetTable(ByVal query As String) As DataTable
        ' Usage:  Dim MyTable as DataTable = GetTable(mySQL)
        Dim mTable As DataTable
        Dim SqlData As SqlDataAdapter
        SqlData = New SqlDataAdapter(query, CONN)
        mTable = New DataTable
        SqlData.Fill(mTable)
        Return mTable
    End Function

    Private Sub txtPass_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtPass.GotFocus
        txtPass.SelectAll()
    End Sub
    ''' <summary>
    ''' Enter works in two stages. First, with Username empty, the password is checked and Username
    ''' is set. A second Enter with the same combo text logs the user in and opens the main form.
    ''' </summary>
    Private Sub txtPass_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtPass.KeyDown
        If e.KeyCode = Keys.Enter Then
            If Username = ("") Then
                DBopen()
                Dim cmd As New SqlCommand("SELECT * FROM Login WHERE Username = @Username ", CONN)
                cmd.CommandType = CommandType.Text
                cmd.Parameters.AddWithValue("@Username", Me.cmbUser.Text)
                ' ExecuteScalar returns Nothing when no row matches. After the message, the reader
                ' below then finds no rows, so nothing further happens.
                If cmd.ExecuteScalar = Nothing Then MsgBox("The username or password you entered is incorrect")
                Dim SQL As String = "SELECT * FROM Login WHERE Username = @Username"
                cmd = New SqlCommand(SQL, CONN)
                cmd.Parameters.AddWithValue("@Username", Me.cmbUser.Text)
                Dim reader As SqlDataReader = cmd.ExecuteReader()
                Try
                    ' Each row with this user name is compared in turn, so duplicate names are
                    ' checked one after another.
                    Do While reader.Read()
                        If Me.txtPass.Text = reader.Item("Password") Then
                            Username = Me.cmbUser.Text
                            UGrade = reader.Item("Grade")
                            User_ID = reader.Item("ID")
                            Me.lblLOG.Text = "Hello !! " & Username & " hit enter to continue"
                        Else
                            Dim pos As Point = Me.Location
                            Dim myX As Double = pos.X
                            Dim myY As Double = pos.Y
                            Dim d As Double
                            ' Shakes the form. d falls from 10 toward 0 in steps of 0.07, about
                            ' 143 passes, moving left then right by d. The Doubles are converted
                            ' to Integer for Point.
                            For d = 10 To 0 Step -0.07
                                Me.Location = New Point(myX - d, CInt(myY))
                                Me.Location = New Point(myX + d, CInt(myY))
                            Next
                            MsgBox("The username or password you entered is incorrect")
                        End If
                    Loop
                Finally
                    ' Finally closes the reader and the connection even when a comparison or
                    ' conversion throws.
                    reader.Close()
                    DBClose()
                End Try
            Else
                ' If the combo text changed after a good password, Username is cleared so the new
                ' name must be checked again.
                If Username = Me.cmbUser.Text Then
                    User_Log("IN v" & String.Format("{0}.{1:00}", My.Application.Info.Version.Major, My.Application.Info.Version.Minor))
                    frmMain.Show()
                    Me.Hide()
                Else
                    Username = ""
                    cmbUser.Focus()
                    cmbUser.SelectAll()
                End If
            End If
        End If

    End Sub

    Private Sub Timer1_Tick(sender As Object, e As EventArgs) Handles Timer1.Tick
    End Sub

    ''' <summary>
    ''' RunWorkerAsync throws if the worker is still busy. The button is only made visible from the
    ''' failure paths.
    ''' </summary>
    Private Sub btnAgain_Click(sender As Object, e As EventArgs) Handles btnAgain.Click
        BGW1.RunWorkerAsync()
    End Sub

    ''' <summary>
    ''' Returns True only when the whole string matches one of the two formats exactly. Any
    ''' exception from ParseExact, including one for null or empty input, becomes False.
    ''' </summary>
    Public Function Vaild_Date(ByVal TempDate As String) As Boolean
        Try
            Dim formats() As String = {"yyyy-MM-dd", "yy-MM-dd"}
            Dim dt As DateTime = DateTime.ParseExact(TempDate, formats, CultureInfo.InvariantCulture, DateTimeStyles.NoCurrentDateDefault)

            Return True


        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Later IPv4 entries overwrite earlier ones, so the last one in the host's address list is
    ''' returned. The result is an empty string when none exists.
    ''' </summary>
    Private Function GetIPv4Address() As String
        GetIPv4Address = String.Empty
        Dim strHostName As String = System.Net.Dns.GetHostName()
        Dim iphe As System.Net.IPHostEntry = System.Net.Dns.GetHostEntry(strHostName)

        For Each ipheal As System.Net.IPAddress In iphe.AddressList
            If ipheal.AddressFamily = System.Net.Sockets.AddressFamily.InterNetwork Then
                GetIPv4Address = ipheal.ToString()
            End If
        Next
    End Function

    ''' <summary>
    ''' On the worker thread InvokeRequired is True, so the method calls itself again on the UI
    ''' thread through the delegate. That second call takes the direct branch. Invoke blocks the
    ''' worker until the label is set.
    ''' </summary>
    Private Sub SetLabelText_ThreadSafe(ByVal Label As Label, ByVal text As String)
        If Label.InvokeRequired Then
            Me.Invoke(New SetLabelText_Delegate(AddressOf SetLabelText_ThreadSafe), New Object() {Label, text})
        Else
            Label.Text = text
        End If

    End Sub


    ''' <summary>
    ''' Cancellation is only asked for when the worker allows it. The panel is hidden at once, and
    ''' RunWorkerCompleted hides it again when the worker ends.
    ''' </summary>
    Private Sub btnCancel_Click(sender As Object, e As EventArgs) Handles btnCancel.Click
        If BGW1.IsBusy = True Then
            ' Notice that the RunWorkerCompleted event will fire when the cancellation completes. 
            ' So, you don't need to do anything here to reset the UI state - you can just put all of that in the RunWorkerCompleted event handler.
            If BGW1.WorkerSupportsCancellation Then
                BGW1.CancelAsync()
                Me.Panel1.Visible = False
            End If
        End If
    End Sub

End Class
