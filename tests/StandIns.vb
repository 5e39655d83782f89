Imports System.Configuration
Imports System.Data.SqlClient
Imports System.Reflection
Imports Mono.Data.Sqlite

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

' Test helpers: the SQL Server and web-hook stand-ins started once on the addresses of the
' program's App.config, empty tables for each test, and ways to reach the forms' private steps.
Public Module StandIns
    Public ReadOnly HookLog As String = IO.Path.GetFullPath("webhooks-test.log")
    Private Started As Boolean

    ' Starts the stand-ins once; the program's modules are reached only after the settings are in.
    Public Sub Reset()
        If Not Started Then
            ' Forms made by a test install no context of their own on xunit's pool threads.
            WindowsFormsSynchronizationContext.AutoInstall = False
            LoadSettings()
            IO.File.Delete("tortevan-test.db")
            ' A file left by an earlier run may lack tables. Mono may start Module1 as soon as a test that
            ' names it is compiled, so its dBase connection is made anew: the stand-in gives a new file its tables.
            IO.File.Delete(DBaseFile)
            BrinoRix.Module1.dBaseConnection = Activator.CreateInstance(BrinoRix.Module1.dBaseConnection.GetType(), BrinoRix.My.Settings.dBaseConnectionString)
            Call New SqlServerStub.TdsServer(14330, "tortevan-test.db").Start()
            Dim hooks As New Threading.Thread(Sub() WebHooksStub.Program.Main({"18080", HookLog})) With {.IsBackground = True}
            hooks.Start()
            Started = True
        End If
        IO.File.WriteAllText(HookLog, "")
        EmptyTables()
    End Sub

    Private Sub EmptyTables()
        BrinoRix.Module1.CONN = New SqlConnection(ConnectionString)
        For Each table In {"Location", "Inventory", "Shipping", "Ship_Item", "Ship_Status", "Location_Log", "User_Log", "Login",
                           "TSUpdate_Flag", "TSInbound", "TSShipping", "TSLineitem", "TSInventory", "IN_Container"}
            Sql("DELETE FROM " & table)
        Next
        Sql("UPDATE TSSync SET Ltime = GETDATE(), Flag = 0")
        BrinoRix.Module1.dBaseConnection.Close()
        For Each table In {"inbound", "inbndlst", "inventry"}
            DBase("DELETE FROM " & table)
        Next
    End Sub

    ' Mono's settings provider reads the test host's own config, so the program's settings are
    ' taken from its App.config here, before any module reads them.
    Private Sub LoadSettings()
        Dim section = CType(ConfigurationManager.GetSection("applicationSettings/BrinoRix.My.MySettings"), ClientSettingsSection)
        For Each setting As SettingElement In section.Settings
            BrinoRix.My.Settings(setting.Name) = setting.Value.ValueXml.InnerText
        Next
    End Sub

    Public ReadOnly Property ConnectionString As String
        Get
            Return ConfigurationManager.ConnectionStrings("BrinoRix.My.MySettings.HC_STORAGEConnectionString").ConnectionString
        End Get
    End Property

    ' Runs T-SQL on the SQL Server stand-in with the values as @p0, @p1, ...; returns the first value.
    Public Function Sql(text As String, ParamArray values() As Object) As Object
        Using connection As New SqlConnection(ConnectionString), command As New SqlCommand(text, connection)
            For i = 0 To values.Length - 1
                command.Parameters.AddWithValue("@p" & i, values(i))
            Next
            connection.Open()
            Return command.ExecuteScalar()
        End Using
    End Function

    Public Function Rows(text As String) As DataRowCollection
        Dim table As New DataTable
        Using adapter As New SqlDataAdapter(text, ConnectionString)
            adapter.Fill(table)
        End Using
        Return table.Rows
    End Function

    ' Runs SQL on the dBase stand-in's file with the values as ?; returns the rows.
    Public Function DBase(text As String, ParamArray values() As Object) As DataRowCollection
        Dim table As New DataTable
        Using connection As New SqliteConnection("Data Source=" & DBaseFile & ";Version=3"),
              command As New SqliteCommand(text, connection)
            For Each value In values
                command.Parameters.Add(New SqliteParameter With {.Value = value})
            Next
            connection.Open()
            table.Load(command.ExecuteReader())
        End Using
        Return table.Rows
    End Function

    Private ReadOnly Property DBaseFile As String
        Get
            Return New Common.DbConnectionStringBuilder With {.ConnectionString = BrinoRix.My.Settings.dBaseConnectionString}("Data Source").ToString()
        End Get
    End Property

    ' The message boxes the last Run showed.
    Public Shown As New List(Of String)

    ' Calls a form's private step, as its events do, closing any message box it shows.
    Public Function Run(target As Object, name As String, ParamArray args() As Object) As Object
        Dim method = target.GetType().GetMethod(name, BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.Public)
        Dim result As Object = Nothing
        ' Without a synchronization context the program's async posts finish on the thread pool,
        ' so xunit does not wait on them after the test.
        Threading.SynchronizationContext.SetSynchronizationContext(Nothing)
        Shown = Dialogs(Sub()
                            Try
                                result = method.Invoke(target, args)
                            Catch ex As TargetInvocationException
                                Throw ex.InnerException
                            End Try
                        End Sub)
        Return result
    End Function

    Public Sub SetField(target As Object, name As String, value As Object)
        target.GetType().GetField(name, BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.Public).SetValue(target, value)
    End Sub

    ' Pumps the message loop until the condition holds or the seconds run out.
    Public Function WaitFor(condition As Func(Of Boolean), Optional seconds As Integer = 10) As Boolean
        Dim deadline = Now.AddSeconds(seconds)
        While Not condition() AndAlso Now < deadline
            Application.DoEvents()
            Threading.Thread.Sleep(20)
        End While
        Return condition()
    End Function

    ' The requests the web-hook stand-in recorded, one line each.
    Public Function Hooks(Optional expected As Integer = 1) As String()
        WaitFor(Function() IO.File.ReadAllLines(HookLog).Length >= expected, 5)
        Return IO.File.ReadAllLines(HookLog)
    End Function

    ' Runs the action, closing each message box it shows; returns their texts.
    Public Function Dialogs(action As Action) As List(Of String)
        Dim texts As New List(Of String)
        Dim closer As New Timer With {.Interval = 100}
        AddHandler closer.Tick, Sub()
                                    For Each form In Application.OpenForms.Cast(Of Form).Where(Function(f) f.GetType().Name.Contains("MessageBox")).ToList()
                                        Dim field = form.GetType().GetField("msgbox_text", BindingFlags.Instance Or BindingFlags.NonPublic)
                                        texts.Add(If(field Is Nothing, form.Text, CStr(field.GetValue(form))))
                                        form.Close()
                                    Next
                                End Sub
        closer.Start()
        Try
            action()
        Finally
            closer.Dispose()
        End Try
        Return texts
    End Function
End Module
