' Holds process-wide state shared by the application: SQL Server and OLE DB connections built from
' settings, and globals for the current user, invoice, tax rates and report. Helpers open and
' close the shared CONN around audit inserts, play scan feedback sounds, read settings files from
' fixed paths, and forward error text to LogManager. User_Log writes the User_ID and Username
' globals directly, so those must be set before it is called.
Imports System.IO
Imports System.Data.SqlClient
Imports System.Security.Cryptography
Imports System.Data.OleDb
Module Module1
    ''' <summary>
    ''' The helpers here reuse this single connection object, and DBopen and DBClose change its
    ''' state instead of creating new connections.
    ''' </summary>
    Public CONN As New SqlConnection(My.Settings.HC_STORAGEConnectionString)
    Public CONNBBY As New SqlConnection(My.Settings.HC_BBYConnectionString)
    Public dBaseConnection As New System.Data.OleDb.OleDbConnection(My.Settings.dBaseConnectionString)
    Public Ship_ID As Integer
    Public Receive_ID As Integer
    Public Username As String = ""
    Public Inv_form As String
    Public Detail_form As String
    Public Inv_Number As String
    Public Station As Integer = 1
    Public User_ID As Integer
    Public Customer_ID As Integer
    Public InvNo As Integer
    Public GST As Double
    Public PST As Double
    Public UGrade As Integer
    Public PDFExport As Boolean = False
    Public ConnectionString As String
    Public CR_Name As String
    Public CR_Param As String
    Public Report_Name As String
    Public pdfFile As String

    Public Sub Load_Setting()
        Dim sr As StreamReader = New StreamReader("C:\Setting.ini") ' Setting.ini loading

        Do While sr.Peek() <> -1
            Dim strBuff As String = sr.ReadLine()

            If strBuff.Contains("Scale") Then
            End If

            If strBuff.StartsWith("[") And strBuff.EndsWith("]") Then
            End If

        Loop
        sr.Close()

    End Sub

    Public Sub DBopen()
        'DB OPEN
        Try
            ' Only a closed connection is opened, so calling DBopen while CONN is already open
            ' does nothing.
            If CONN.State = ConnectionState.Closed Then
                CONN.Open()
            ElseIf CONN.State = ConnectionState.Broken Then
                MessageBox.Show(CONN.DataSource & "Fail to Connected")

            End If
        Catch ex As Exception
            ' Open failures are shown to the user and not rethrown, so the caller goes on and a
            ' later command on the closed CONN raises its own error.
            MessageBox.Show(ex.ToString(), "오류 메시지", MessageBoxButtons.OK, MessageBoxIcon.Error)


        End Try

    End Sub

    Public Sub DBClose()
        'DB CLOSE
        Try
            If CONN.State = ConnectionState.Open Then CONN.Close()
        Catch exp As Exception
            MsgBox(exp.Message)
        End Try

    End Sub
    Public Sub Sound(Check As Integer)
        ' scan and Next sound
        Dim snd As New System.Media.SoundPlayer
        ' A Check of 1 plays Chimes as the success cue, and any other value plays Chord.
        If Check = 1 Then
            snd.SoundLocation = "C:\Windows\Media\Chimes.wav"
            snd.Load()
            snd.Play()

        Else

            snd.SoundLocation = "C:\Windows\Media\Chord.wav"
            snd.Load()
            snd.Play()
        End If
    End Sub
    Public Sub ErrorLog(strPosition As String, strErrorMsg As String) ' Error Handling
        Try
            ' SendLogAsync is an Async Sub, so this returns before the post completes. The user
            ' argument is empty, so LogManager records only the Windows account and the machine.
            LogManager.SendLogAsync("BrinoRix", strPosition, strErrorMsg, "")
        Catch ex As Exception
        End Try

    End Sub
    Public Sub User_Log(Temp_Stat As String)
        DBopen()
        Dim SQL As String

        Dim Command As SqlCommand
        SQL = "INSERT INTO User_Log (User_ID, User_Name, Station, Action, Date) "
        SQL &= "VALUES (@UID,@UName,@Station,@Status,@Time)"


        ' The values go through typed parameters rather than being joined into the SQL text. The
        ' Station column records the machine name, not the Station global.
        Command = New SqlCommand(SQL, CONN)
        Command.CommandType = CommandType.Text

        Command.Parameters.Add("@UID", SqlDbType.Int).Value = User_ID
        Command.Parameters.Add("@UName", SqlDbType.NVarChar, 50).Value = Username
        Command.Parameters.Add("@Station", SqlDbType.NVarChar, 50).Value = Environment.MachineName
        Command.Parameters.Add("@Status", SqlDbType.NVarChar, 50).Value = Temp_Stat
        Command.Parameters.Add("@Time", SqlDbType.SmallDateTime).Value = Now
        Try
            Command.ExecuteNonQuery()
        Finally
            DBClose()
        End Try

    End Sub
    Function FileExists(ByVal FileFullPath As String) As Boolean
        Dim FilePath As New IO.FileInfo(FileFullPath)
        Return FilePath.Exists
    End Function
    Function FolderExists(ByVal FolderPath As String) As Boolean
        Dim FolderInfo As New IO.DirectoryInfo(FolderPath)
        Return FolderInfo.Exists
    End Function
    Public Function Load_Address() As String
        Dim file As String = "C:\ZENMEZO_Inventory\Setting.ini"
        Dim fileInfo As String = ""
        If System.IO.File.Exists(file) = True Then

            ' Open the file to read from.
            Dim sr As StreamReader = New StreamReader(file)
            Do While sr.Peek() <> -1
                Dim strBuff As String = sr.ReadLine

                ' Each pass replaces fileInfo, so the result is the file's last line plus a
                ' newline, and an empty file gives an empty string.
                fileInfo = strBuff & vbNewLine

            Loop
            sr.Close()
            Return fileInfo
        Else
            ' When the file is missing, the default server name SERVER0 is returned.
            Return "SERVER0"
        End If
    End Function

    Public Function RemoveWhitespace(fullString As String) As String
        ' Drops every whitespace character, including inner ones, so " A 1" & vbTab & "B " becomes
        ' "A1B".
        Return New String(fullString.Where(Function(x) Not Char.IsWhiteSpace(x)).ToArray())
    End Function
    Public Sub Location_Log(Loc_ID As Integer, Lot_NO As String, Action As String, Location As String)
        ' Uses the shared CONN opened by DBopen, and the Date column takes the local time at the
        ' moment of the insert.
        DBopen()
        Dim SQL As String

        Dim Command As SqlCommand
        SQL = "INSERT INTO Location_Log (Loc_ID, Lot_No, Action, Location, Date) "
        SQL &= "VALUES (@Loc_ID, @Lot_No, @Action, @Location, @Date)"
        Command = New SqlCommand(SQL, CONN)
        Command.CommandType = CommandType.Text

        Command.Parameters.Add("@Loc_ID", SqlDbType.Int).Value = Loc_ID
        Command.Parameters.Add("@Lot_No", SqlDbType.NVarChar, 50).Value = Lot_NO
        Command.Parameters.Add("@Action", SqlDbType.NVarChar, 50).Value = Action
        Command.Parameters.Add("@Location", SqlDbType.NVarChar, 50).Value = Location
        Command.Parameters.Add("@Date", SqlDbType.SmallDateTime).Value = Now
        Command.ExecuteNonQuery()


    End Sub

End Module
