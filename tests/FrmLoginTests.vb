Imports BrinoRix

Public Class FrmLoginTests
    Implements IDisposable

    Private ReadOnly Form As frmLogin
    ''' <summary>
    ''' Stands in place of the project's frmMain instance, so the test can see whether frmLogin
    ''' opened it.
    ''' </summary>
    Private ReadOnly Main As MainBehindGate

    ' frmMain as frmLogin opens it, begun behind its password gate: its Load and sync are not run.
    Private Class MainBehindGate
        Inherits frmMain
        ''' <summary>
        ''' Set by OnLoad. OnLoad does not call the base class, so frmMain's own Load never runs.
        ''' </summary>
        Public Opened As Boolean
        Protected Overrides Sub OnLoad(e As EventArgs)
            Opened = True
        End Sub
        Protected Overrides Sub OnShown(e As EventArgs)
        End Sub
    End Class

    Public Sub New()
        Reset()
        ' Username is shared at module level between tests, so it is cleared before each one.
        Module1.Username = ""
        ' The users are inserted out of name order, so the list test shows that sorting happens.
        ' Bob's sign-in is later expected to log User_ID 2.
        Sql("INSERT INTO Login (UserName, Password, Grade) VALUES ('zoe', 'z', 1), ('bob', 'secret', 2)")
        Form = New frmLogin
        Main = New MainBehindGate
        ' Replacing the backing field of My.Forms.frmMain makes frmLogin reach this test-owned
        ' instance.
        SetField(Global.BrinoRix.My.MyProject.Forms, "m_frmMain", Main)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Main.Dispose()
        Form.Dispose()
    End Sub

    Private Sub Enter()
        ' Sign-in is driven by the Enter key in the password box, so the KeyDown handler is called
        ' directly.
        Run(Form, "txtPass_KeyDown", Form.txtPass, New KeyEventArgs(Keys.Enter))
    End Sub

    Private Function Connected() As Boolean
        Return WaitFor(Function() Form.lblLOG.Text = "Database Server Connected!!")
    End Function

    <Fact>
    Public Sub The_username_list_holds_the_Login_users_in_name_order()
        Run(Form, "frmLogin_Shown", Form, EventArgs.Empty)
        Assert.Equal({"bob", "zoe"}, Form.cmbUser.Items.Cast(Of DataRowView).Select(Function(r) r("UserName")))
    End Sub

    <Fact>
    Public Sub Sign_in_checks_the_user_and_password_then_logs_in_and_opens_frmMain()
        ' An unknown user with an empty password must be refused with the same message as a wrong
        ' password.
        Form.cmbUser.Text = "nobody"
        Enter()
        Assert.Equal({"The username or password you entered is incorrect"}, Shown)
        Form.cmbUser.Text = "bob"
        Form.txtPass.Text = "wrong"
        Enter()
        Assert.Equal({"The username or password you entered is incorrect"}, Shown)
        Assert.Equal("", Module1.Username)
        Form.txtPass.Text = "secret"
        Enter()
        Assert.Empty(Shown)
        ' The first accepted Enter only greets the user. frmMain opens and the User_Log row is
        ' written only on the next Enter.
        Assert.Equal("Hello !! bob hit enter to continue", Form.lblLOG.Text)
        Assert.False(Main.Opened)
        Enter()
        Assert.Equal({2, "bob", Environment.MachineName, "IN v1.00"}, Rows("SELECT User_ID, User_Name, Station, Action FROM User_Log")(0).ItemArray)
        Assert.True(Main.Opened)
    End Sub

    <Fact>
    Public Sub The_status_line_connects_cancels_and_tries_again()
        Form.Show()
        Assert.Equal("CONNECTING", Form.lblLOG.Text)
        ' The worker waits on this thread for its label, so it is still busy here.
        Form.Panel1.Visible = True
        ' Cancel is expected to hide the panel even while the worker is still busy.
        Run(Form.btnCancel, "OnClick", EventArgs.Empty)
        Assert.False(Form.Panel1.Visible)
        Assert.True(Connected())
        ' Putting "Please Try Again" on the status line lets the test see that btnAgain connects
        ' once more.
        Form.lblLOG.Text = "Please Try Again"
        Run(Form.btnAgain, "OnClick", EventArgs.Empty)
        Assert.True(Connected())
    End Sub

    <Fact>
    Public Sub On_a_gateway_starting_19_the_gateway_connection_string_is_used()
        Dim gateway = ConnectionString & ";Application Name=gateway"
        Global.BrinoRix.My.Settings("HC_GatewayConnectionString") = gateway
        Run(Form, "frmLogin_Load", Form, EventArgs.Empty)
        ' The expected string depends on this machine's last gateway address other than "::". If
        ' it starts with "19", the gateway string is expected; otherwise the default one is, so
        ' the test passes on either network.
        Dim address = Net.NetworkInformation.NetworkInterface.GetAllNetworkInterfaces().
            SelectMany(Function(n) n.GetIPProperties().GatewayAddresses).Select(Function(g) g.Address.ToString()).LastOrDefault(Function(a) a <> "::")
        Assert.Equal(If(address IsNot Nothing AndAlso address.StartsWith("19"), gateway, ConnectionString), Module1.CONN.ConnectionString)
        Run(Form, "frmLogin_Shown", Form, EventArgs.Empty)
        ' Both strings reach the same server, so the two Login users load either way.
        Assert.Equal(2, Form.cmbUser.Items.Count)
    End Sub
End Class
