' Runs a database sync from a Windows form. It checks how long ago the last sync was stamped and
' may send a Telegram warning. It then reconciles scanned Location rows (ZENMEZO_Check = 1)
' against Inventory in several passes, fills Ship_Status from Shipping, and finally stamps
' TSSync.Ltime. The methods run in a fixed order from frmMain_Shown on the UI thread and share the
' class-level strSQL, cmd, adapter, ds and i instead of passing values. Location_Table must run
' before each reload in LOCATION_UPDATE so that Aisle, Bay and Centre are derived before rows are
' compared.
Imports System.Data.SqlClient
Imports System.Net
Imports System.Net.NetworkInformation
Imports System.Threading
Public Class frmMain

    Private iDot As Integer

    Dim strSQL As String

    ''' <summary>
    ''' cmd, adapter and strSQL are overwritten by each method in turn. Location_Table declares its
    ''' own local adapter, but it still assigns the shared strSQL.
    ''' </summary>
    Dim adapter As SqlDataAdapter
    Dim reader As OleDb.OleDbDataReader
    Dim cmd As SqlCommand
    ''' <summary>
    ''' ds is refilled three times by LOCATION_UPDATE and is bound to DataGrid1, so the passes there
    ''' read their values through grid cells.
    ''' </summary>
    Dim ds As New DataSet
    Dim ds2 As New DataSet
    Dim ds3 As New DataSet
    Dim Olecmd As OleDb.OleDbCommand
    Dim sqlreader As SqlDataReader
    ''' <summary>
    ''' This is the loop counter for all three LOCATION_UPDATE loops, held at class level rather
    ''' than inside each loop.
    ''' </summary>
    Dim i As Integer
    ''' <summary>
    ''' Counts the Location rows closed within one LOCATION_UPDATE pass and is reset to zero before
    ''' each pass.
    ''' </summary>
    Dim iResult As Integer
    Dim iResult2 As Integer

    Private OAisle As String
    Private OBay As String


    Private Sub frmMain_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        '00 IP CHECK
        Dim psd As String = "YOUR_PASSWORD"

        ' On any machine not named SYNCSERVER01, a password is asked for. A wrong entry, or a
        ' cancelled prompt (InputBox returns an empty string), ends the application at once
        ' through End, before the form is shown.
        If Not SystemInformation.ComputerName = "SYNCSERVER01" Then
            Dim pw As String = InputBox("This program only run on server.  Enter your password:", "Password Prompt")
            If Not pw = psd Then End
        End If


        Dim ipAddress As String = ""
        Dim objAdapters As NetworkInterface() = NetworkInterface.GetAllNetworkInterfaces()
        Dim objIPInterfaceProperties As IPInterfaceProperties = Nothing
        Dim objGateways As GatewayIPAddressInformationCollection = Nothing

        ' Each adapter's gateways are scanned and ipAddress is overwritten each time, so the last
        ' gateway that is not the unspecified IPv6 address "::" is the one kept.
        For Each objAdapter As NetworkInterface In objAdapters
            objIPInterfaceProperties = objAdapter.GetIPProperties
            objGateways = objIPInterfaceProperties.GatewayAddresses

            For Each objGateway As GatewayIPAddressInformation In objGateways
                If objGateway.Address.ToString <> "::" Then
                    ipAddress = objGateway.Address.ToString
                End If

            Next
        Next

        ' The minor version is padded to two digits, so version 3.5 gives the title "ZENMEZO SYNC
        ' v.3.05".
        Me.Text = "ZENMEZO SYNC v." & String.Format("{0}.{1:00}",
                                    My.Application.Info.Version.Major,
                                    My.Application.Info.Version.Minor)

    End Sub

    ''' <summary>
    ''' Sends at most two Telegram warnings per calendar day, and only during local hours 07:00 to
    ''' 17:59, when TSSync row 1 shows no sync for two hours or more. A NULL or non-date Ltime does
    ''' nothing. Any error is written to ListBox1 and is not rethrown.
    ''' </summary>
    Private Sub Check_Sync_Time()
        Try
            DBopen()

            Dim sLTime As Object
            strSQL = "SELECT Ltime FROM TSSync WHERE ID = '1'"
            cmd = New SqlCommand(strSQL, CONN)
            sLTime = cmd.ExecuteScalar()

            If sLTime IsNot Nothing AndAlso IsDate(sLTime) Then
                Dim lastSyncTime As DateTime = CDate(sLTime)
                ' Ltime is written by the database server's GETDATE() in frmMain_Shown but
                ' compared here with this machine's Now. Any difference between the two clocks
                ' shifts the two-hour threshold.
                Dim elapsedHours As Double = DateDiff(DateInterval.Hour, lastSyncTime, Now())

                If elapsedHours >= 2 Then
                    If Now.Hour >= 7 AndAlso Now.Hour < 18 Then

                        Dim logPath As String = Application.StartupPath & "\TelegramLog.txt"
                        Dim todayDate As String = Now.ToString("yyyy-MM-dd")
                        Dim sentCount As Integer = 0

                        ' The log file holds one line, "yyyy-MM-dd|count". A count is used only
                        ' when its date is today, so a line from an earlier day starts the count
                        ' again at 0. A malformed line throws, and the error lands in the catch
                        ' below.
                        If System.IO.File.Exists(logPath) Then
                            Dim lines() As String = System.IO.File.ReadAllLines(logPath)
                            If lines.Length > 0 Then
                                Dim saveInfo As String() = lines(0).Split("|"c)
                                If saveInfo(0) = todayDate Then
                                    sentCount = Convert.ToInt32(saveInfo(1))
                                End If
                            End If
                        End If

                        ' For example, a first line of today's date with count 1 lets one more
                        ' message go out and rewrites the line with count 2. The next check then
                        ' logs "Daily limit reached".
                        If sentCount < 2 Then
                            Dim strMsg As String = "[WARNING] ZENMEZO SYNC Delayed! Last Sync: " & lastSyncTime.ToString("yyyy-MM-dd HH:mm:ss") &
                               " (" & Math.Floor(elapsedHours) & " hours ago)"

                            ' Send_Telegram_Message handles its own errors. The count below is
                            ' therefore incremented even when the send failed.
                            Send_Telegram_Message(strMsg)
                            ListBox1.Items.Add(Now & " - WARNING SENT TO TELEGRAM")

                            ' WriteAllText replaces the whole file, so only the single date|count
                            ' line ever remains.
                            System.IO.File.WriteAllText(logPath, todayDate & "|" & (sentCount + 1).ToString())
                        Else
                            ListBox1.Items.Add(Now & " - Telegram skipped (Daily limit reached)")
                        End If

                    Else
                        ListBox1.Items.Add(Now & " - Telegram skipped (Outside working hours 07~18)")
                    End If
                End If
            End If

        Catch ex As Exception
            ListBox1.Items.Add(Now & " - Check Sync Time Error: " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Sends the message through the Telegram Bot API sendMessage method as a GET request. The base
    ''' address comes from My.Settings.TelegramApiUrl. Errors are listed in ListBox1 and never
    ''' thrown to the caller.
    ''' </summary>
    Private Sub Send_Telegram_Message(message As String)
        Dim strURL As String
        Try
            ' This forces TLS 1.2 for every later web request in the process, not just this one.
            ServicePointManager.SecurityProtocol = SecurityProtocolType.Tls12

            Dim botToken As String = "YOUR_BOT_TOKEN"
            Dim chatId As String = "YOUR_CHAT_ID"
            ' The text is percent-encoded, so spaces, brackets and '&' in the message cannot break
            ' the query string.
            Dim encodedMessage As String = Uri.EscapeDataString(message)

            strURL = $"{My.Settings.TelegramApiUrl}/bot{botToken}/sendMessage?chat_id={chatId}&text={encodedMessage}"

            Dim request As WebRequest = WebRequest.Create(strURL)
            request.Method = "GET"
            Dim response As WebResponse = request.GetResponse()
            ' The response body is not read. Closing it releases the connection.
            response.Close()

        Catch ex As Exception
            ListBox1.Items.Add("Telegram Send Error: " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Brings Ship_Status up to date from Shipping in three statements. There is no handler here,
    ''' so a failed statement propagates to frmMain_Shown, which then skips the TSSync stamp.
    ''' </summary>
    Private Sub Ship_Stat()


        DBopen()

        ' This anti-join inserts only the Shipping rows whose PRONUMBER is not yet in Ship_Status,
        ' so running it again adds no duplicates. Owner_No is stored in the Location column.
        strSQL = "INSERT INTO Ship_Status (PRONUMBER, OWNER, PONumber, Location) "
        strSQL = strSQL & "SELECT s.PRONUMBER, s.OWNER, s.PONUMBER, s.Owner_No "
        strSQL = strSQL & "FROM Shipping AS s "
        strSQL = strSQL & "LEFT OUTER JOIN Ship_Status AS t ON s.PRONUMBER = t.PRONUMBER "
        strSQL = strSQL & "WHERE (t.PRONUMBER IS NULL) "
        cmd = New SqlCommand(strSQL, CONN)
        cmd.ExecuteNonQuery()

        ' Fills Ship_Date for at most 200 rows that lack it, highest PRONUMBER first. Rows whose
        ' Shipping date is still NULL stay NULL and are picked up again on a later run.
        strSQL = "UPDATE Ship_Status SET Ship_DATE = "
        strSQL = strSQL & "(SELECT Ship_Date "
        strSQL = strSQL & "FROM Shipping WHERE Shipping.PRONUMBER = Ship_Status.PRONUMBER) "
        strSQL = strSQL & "WHERE SHIP_STATUS.PRONUMBER IN (SELECT TOP(200) Pronumber FROM Ship_Status "
        strSQL = strSQL & "WHERE Ship_Status.Ship_Date IS NULL ORDER BY Pronumber DESC) "
        cmd = New SqlCommand(strSQL, CONN)
        cmd.ExecuteNonQuery()

        ' TS_Count is set to the number of Ship_Item rows for the PRONUMBER, but only on rows
        ' whose Ship_Count is 0. A PRONUMBER with no items gets 0.
        strSQL = "UPDATE Ship_Status SET TS_Count = "
        strSQL = strSQL & "(SELECT Count(*) as Count "
        strSQL = strSQL & "FROM Ship_Item WHERE Ship_Item.PRONUMBER = Ship_Status.PRONUMBER) "
        strSQL = strSQL & "WHERE Ship_Status.Ship_Count = 0"
        cmd = New SqlCommand(strSQL, CONN)
        cmd.ExecuteNonQuery()

        ListBox1.Items.Add(Now() & " - SHIP STATUS UPDATE")
        ' DoEvents lets ListBox1 repaint, because the whole sync runs on the UI thread.
        Application.DoEvents()


    End Sub

    ''' <summary>
    ''' Removes duplicate scans and derives Aisle, Bay and Centre for Location rows still flagged
    ''' ZENMEZO_Check = 1.
    ''' </summary>
    Private Sub Location_Table()
        DBopen()
        Dim commandb As New SqlCommand
        Dim dt As New DataTable
        Dim adapter As SqlDataAdapter
        Dim strSql2 As String
        Try
            ' Here we will find if there is any duplicate for ZENMEZO_Check = 1 user input location but same location already done once. Mainly same barcode use for multiple rows 
            Dim strsqlTD As String = "SELECT [Loc_ID], [Barcode], [New_Location], [Date] FROM (SELECT *, ROW_NUMBER() OVER (PARTITION BY [Barcode], [New_Location] ORDER BY [Loc_ID]) AS RowNum       FROM [TORTEVAN].[dbo].[Location] WHERE [ZENMEZO_CHECK] = 1) AS T WHERE RowNum > 1"

            ' ROW_NUMBER numbers rows within each Barcode and New_Location pair in Loc_ID order,
            ' and RowNum > 1 keeps the lowest Loc_ID out of the list. For example, Loc_IDs 10, 14
            ' and 20 sharing a pair return 14 and 20, and only those are deleted below.
            adapter = New SqlDataAdapter(strsqlTD, CONN)
            adapter.Fill(dt)
            If dt.Rows.Count > 0 Then
                Dim duplicateDataList As New List(Of Dictionary(Of String, String))
                For Each row As DataRow In dt.Rows
                    Dim rowData As New Dictionary(Of String, String)
                    rowData.Add("Loc_ID", row("Loc_ID").ToString())
                    rowData.Add("Barcode", row("Barcode").ToString())
                    rowData.Add("New_Location", row("New_Location").ToString())
                    Dim strDate As String = If(IsDBNull(row("Date")), "", Convert.ToDateTime(row("Date")).ToString("yyyy-MM-dd HH:mm:ss"))
                    rowData.Add("Date", strDate)
                    duplicateDataList.Add(rowData)
                Next
                ' The list holds string copies of the row values. The async send is started
                ' without waiting, and the DELETE below runs straight away.
                LogManager.SendDuplicateDataAsync(duplicateDataList)
                strSql2 = "DELETE FROM [TORTEVAN].[dbo].[Location] WHERE Loc_ID IN (SELECT [Loc_ID] FROM (SELECT [Loc_ID], ROW_NUMBER() OVER (PARTITION BY [Barcode], [New_Location] ORDER BY [Loc_ID]) AS RowNum FROM [TORTEVAN].[dbo].[Location] WHERE [ZENMEZO_CHECK] = 1) AS T WHERE RowNum > 1)"
                commandb = New SqlCommand(strSql2, CONN)
                commandb.ExecuteNonQuery()
            End If

            ' If the second character passes ISNUMERIC, Aisle is the first three characters,
            ' otherwise the first two. ISNUMERIC also returns 1 for characters such as '+', '-',
            ' '.' and '$'. For example, 'D12045' gives 'D12' and 'AB123' gives 'AB'. Locations
            ' ending in CENTRE are left alone.
            strSQL = "UPDATE LOCATION SET Aisle = CASE ISNUMERIC(SUBSTRING(New_Location,2,1)) WHEN 1 THEN SUBSTRING(New_Location,1,3) ELSE SUBSTRING(NEW_LOCATION,1,2) END "
            strSQL = strSQL & "WHERE ZENMEZO_Check = 1 AND New_Location NOT LIKE '%CENTRE' "
            commandb = New SqlCommand(strSQL, CONN)
            commandb.ExecuteNonQuery()

            ' Bay follows the same test. 'D12045' gives SUBSTRING(4,4) = '045'. For the two-letter
            ' form, a six-character 'AB123A' gives '123A' and a five-character 'AB123' gives
            ' '123'.
            strSQL = "UPDATE LOCATION SET Bay = CASE ISNUMERIC(SUBSTRING(New_Location,2,1)) WHEN 1 THEN SUBSTRING(New_Location,4,4) ELSE "
            strSQL = strSQL & "(CASE LEN(NEW_LOCATION) WHEN 6 THEN SUBSTRING(NEW_LOCATION,3,4) ELSE SUBSTRING(NEW_LOCATION,3,3) END) END "
            strSQL = strSQL & "WHERE ZENMEZO_Check = 1 AND New_Location NOT LIKE '%CENTRE'"
            commandb = New SqlCommand(strSQL, CONN)
            commandb.ExecuteNonQuery()

            ' Centre is copied from the Inventory row with the same barcode, or '' if there is
            ' none. If Inventory holds more than one row for the barcode, the subquery raises an
            ' error, which is handled by the catch below.
            strSQL = "UPDATE LOCATION SET Centre= ISNULL((SELECT A.Location FROM Inventory A WHERE A.Barcode = TORTEVAN.dbo.LOCATION.Barcode),'') WHERE ZENMEZO_CHECK = 1"
            commandb = New SqlCommand(strSQL, CONN)
            commandb.ExecuteNonQuery()

            ' This must run after Centre is set. For Calgary rows, a final letter A to E in Bay
            ' becomes 1 to 5, so '045B' becomes '0452'. Digits map to themselves, so repeating
            ' this on the same row in later calls leaves Bay unchanged.
            strSQL = "UPDATE LOCATION SET BAY = CASE WHEN LEN(Bay) > 0 THEN LEFT(Bay, LEN(Bay)-1) ELSE Bay END + CASE WHEN RIGHT(Bay,1) = 'A' THEN '1'      WHEN RIGHT(Bay,1) = 'B' THEN '2'      WHEN RIGHT(Bay,1) = 'C' THEN '3'      WHEN RIGHT(Bay,1) = 'D' THEN '4'      WHEN RIGHT(Bay,1) = 'E' THEN '5'      ELSE RIGHT(Bay,1) END WHERE ZENMEZO_CHECK = 1 AND Centre = 'CALGARY CENTRE' AND Bay <> ''"
            commandb = New SqlCommand(strSQL, CONN)
            commandb.ExecuteNonQuery()


        Catch ex As Exception
            ' The error is not rethrown. The caller carries on with whatever updates completed,
            ' and the message box holds the UI thread until someone clicks it.
            ErrorLog("Location_Table Exception", ex.ToString)
            MessageBox.Show("Location_Table Error: " & ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

    End Sub

    ''' <summary>
    ''' Resolves old locations, then runs a series of passes that each reload the still-flagged
    ''' Location rows and move the matching Inventory row to the scanned Aisle and Bay, closing the
    ''' Location row (ZENMEZO_Check = 0) on success. Rows not closed stay flagged and are retried on
    ''' the next sync. There is no handler here, so any exception ends the method and frmMain_Shown
    ''' then skips Ship_Stat and the TSSync stamp.
    ''' </summary>
    Private Sub LOCATION_UPDATE()
        Dim strLot As String = ""
        Dim strExt As String = ""
        Dim str1 As String
        Dim cmd2 As SqlCommand
        Dim cmd3 As SqlCommand
        Dim qty As String = ""
        Dim OLoc1 As String = ""
        Dim OLoc2 As String = ""
        Dim OLoc As String = ""
        Dim OldLoc As String = ""
        Dim PrevLocation As String = ""

        iResult = 0

        DBopen()
        Location_Table()

        ' Clear removes the rows left from an earlier fill, so Fill does not append to them.
        ds.Clear()

        ' Cell indexes below follow this SELECT's column order: 0 Loc_ID, 1 Lot_No, 2 Lot_Ext, 5
        ' Qty, 6 Current_Qty, 7 Location, 8 Aisle, 9 Bay, 10 Old_Location, 13 ZENMEZO_Check, 14
        ' Barcode, 15 Diff_Ext, 16 Input_Check. Reordering or dropping a column shifts every
        ' index. Only this first query returns Input_Check, so cell 16 exists only in the first
        ' loop.
        strSQL = "SELECT B.Loc_ID, A.Lot_No, A.Lot_Ext, A.Item_Code, A.Item_Name, A.Qty, A.Current_Qty, A.Location, B.Aisle, B.Bay, B.Old_Location, B.Date, B.Input_User, B.ZENMEZO_Check, B.Barcode, A.Diff_Ext, B.Input_Check "
        strSQL += "FROM Location AS B LEFT JOIN Inventory AS A ON B.Barcode = A.Barcode WHERE ZENMEZO_Check = 1"

        adapter = New SqlDataAdapter(strSQL, CONN)
        adapter.Fill(ds)

        DataGrid1.DataSource = ds.Tables(0)

        ListBox1.Items.Add(Now() & " - DATA LOADED")
        Application.DoEvents()
        ' DoEvents lets the log line paint first. Sleep then holds the UI thread for three
        ' seconds, during which the form does not respond.
        Thread.Sleep(3000)
        For i = 0 To DataGrid1.RowCount - 1
            ' Rows with Input_Check set get their old location resolved first. Input_Check is then
            ' cleared so the lookup is not repeated on a later sync.
            If DataGrid1.Rows(i).Cells(16).Value = True Then
                strSQL = "SELECT COUNT(Barcode) FROM LOCATION WHERE BARCODE = @Barcode "
                cmd = New SqlCommand(strSQL, CONN)
                cmd.Parameters.AddWithValue("@Barcode", DataGrid1.Rows(i).Cells(14).Value)

                ' A count above one means this barcode was scanned before. The newest earlier row
                ' already processed (ZENMEZO_CHECK = 0) supplies the old location; without one the
                ' row keeps its own. Only the first of the TOP 2 rows is read.
                If cmd.ExecuteScalar > 1 Then
                    strSQL = "SELECT TOP 2 New_Location FROM LOCATION WHERE BARCODE = @Barcode AND "
                    strSQL += "Loc_ID <> @LocID  AND ZENMEZO_CHECK = 0 ORDER BY LOC_ID desc "
                    cmd = New SqlCommand(strSQL, CONN)
                    cmd.Parameters.AddWithValue("@Barcode", DataGrid1.Rows(i).Cells(14).Value)
                    cmd.Parameters.AddWithValue("@LocID", DataGrid1.Rows(i).Cells(0).Value)
                    PrevLocation = DataGrid1.Rows(i).Cells(10).Value.ToString
                    Dim strReader As SqlDataReader = cmd.ExecuteReader
                    If strReader.Read Then
                        PrevLocation = strReader.Item("New_Location")
                    End If
                    strReader.Close()

                    ' A CENTRE location is not written to Old_Location in the database. The grid
                    ' cell below still takes it, and pass #1 compares against that cell during
                    ' this sync.
                    If PrevLocation.Contains("CENTRE") = False Then
                        Try
                            ' For a Calgary item whose sixth character is a letter, the letter
                            ' becomes its alphabet position, matching the A-to-digit Bay mapping
                            ' in Location_Table. For example, 'AB123C' gives Asc("C") - 64 = 3, so
                            ' 'AB1233'. The last character is the one replaced. Any exception here
                            ' is swallowed and PrevLocation stays as read.
                            If DataGrid1.Rows(i).Cells(7).Value = "CALGARY CENTRE" And Not IsNumeric(Mid(PrevLocation, 6, 1)) Then
                                Dim LetterPosition As Integer = Asc(Char.ToUpper(CChar(Mid(PrevLocation, 6, 1)))) - 64
                                PrevLocation = PrevLocation.Substring(0, PrevLocation.Length - 1) & LetterPosition.ToString
                            End If
                        Catch ex As Exception
                        End Try

                        cmd3 = New SqlCommand("UPDATE LOCATION SET Old_Location = @OldLocation WHERE Loc_ID = @LocID ", CONN)
                        cmd3.Parameters.AddWithValue("@OldLocation", PrevLocation)
                        cmd3.Parameters.AddWithValue("@LocID", DataGrid1.Rows(i).Cells(0).Value)
                        cmd3.ExecuteNonQuery()
                    End If

                    DataGrid1.Rows(i).Cells(10).Value = PrevLocation
                End If

                ' Input_Check is cleared for every row in this branch, whether or not an earlier
                ' scan was found.
                cmd = New SqlCommand("UPDATE LOCATION SET Input_Check = 0 WHERE Loc_ID = @LocID ", CONN)
                cmd.Parameters.AddWithValue("@LocID", DataGrid1.Rows(i).Cells(0).Value)
                cmd.ExecuteNonQuery()

            End If
        Next
        ListBox1.Items.Add(Now() & " - OLD LOCATION UPDATE")

        Application.DoEvents()

        ' This loop runs the branches in a fixed order. First come centre moves (ROY, FRA, CAL
        ' prefixes with stock). Next comes the all-out check for zero stock with a location. Rows
        ' without an Inventory match are skipped. The rest go to pass #1 (same extension).
        For i = 0 To DataGrid1.RowCount - 1

            str1 = ""
            ' New_Location is not in the grid's SELECT, so it is read fresh for each row. NULL or
            ' a missing row leaves str1 empty, which matches no prefix.
            cmd = New SqlCommand("SELECT New_Location FROM LOCATION WHERE Loc_ID = @LocID ", CONN)
            cmd.Parameters.AddWithValue("@LocID", DataGrid1.Rows(i).Cells(0).Value)
            Dim NewLocationLocal = cmd.ExecuteScalar
            If NewLocationLocal IsNot Nothing AndAlso Not IsDBNull(NewLocationLocal) Then
                str1 = NewLocationLocal.ToString()
            End If
            Dim INQty As Integer = 0
            ' With the LEFT JOIN, a Location row without an Inventory match has NULL Current_Qty
            ' and Location. These become 0 and "", which sends the row to the skip branch.
            If Not IsDBNull(DataGrid1.Rows(i).Cells(6).Value) Then INQty = Convert.ToInt32(DataGrid1.Rows(i).Cells(6).Value)
            Dim INLoc As String = ""
            If Not IsDBNull(DataGrid1.Rows(i).Cells(7).Value) Then INLoc = DataGrid1.Rows(i).Cells(7).Value.ToString()
            ' A centre move clears Aisle and Bay on the Inventory row for this barcode. The
            ' Location row is closed only when exactly one Inventory row was changed. A scan
            ' starting ROY with zero stock falls through to the all-out branch instead.
            If Mid(str1, 1, 3) = "ROY" And INQty > 0 Then
                strSQL = "UPDATE Inventory SET location= 'ROY CENTRE', Aisle = '', Bay = '' "
                strSQL = strSQL + " WHERE Barcode = @Barcode "
                cmd2 = New SqlCommand(strSQL, CONN)
                cmd2.Parameters.AddWithValue("@Barcode", DataGrid1.Rows(i).Cells(14).Value)
                If (cmd2.ExecuteNonQuery = 1) Then
                    DataGrid1.Rows(i).Cells(13).Value = 0
                    ' Job_Number is the run date as yyyyMMdd. In the Timestamp format, '/' is
                    ' replaced by the current culture's date separator.
                    strSQL = "UPDATE Location SET ZENMEZO_Check = 0, Job_Number = '" & Format(Now, "yyyyMMdd") & "', Timestamp = '" & Now.ToString("yyyy/MM/dd HH:mm:ss") & "'  "
                    strSQL = strSQL + " WHERE Loc_ID = @LocID "

                    cmd2 = New SqlCommand(strSQL, CONN)
                    cmd2.Parameters.AddWithValue("@LocID", DataGrid1.Rows(i).Cells(0).Value)
                    cmd2.ExecuteNonQuery()

                    Location_Log(DataGrid1.Rows(i).Cells(0).Value, DataGrid1.Rows(i).Cells(14).Value, "Centre Move", str1)

                End If

            ElseIf Mid(str1, 1, 3) = "FRA" And INQty > 0 Then

                strSQL = "UPDATE Inventory SET location= 'FRASERWOOD CENTRE', Aisle = '', Bay = '' "
                strSQL = strSQL + " WHERE Barcode = @Barcode "
                cmd2 = New SqlCommand(strSQL, CONN)
                cmd2.Parameters.AddWithValue("@Barcode", DataGrid1.Rows(i).Cells(14).Value)
                If (cmd2.ExecuteNonQuery = 1) Then
                    DataGrid1.Rows(i).Cells(13).Value = 0
                    strSQL = "UPDATE Location SET ZENMEZO_Check = 0, Job_Number = '" & Format(Now, "yyyyMMdd") & "', Timestamp = '" & Now.ToString("yyyy/MM/dd HH:mm:ss") & "'  "
                    strSQL = strSQL + " WHERE Loc_ID = @LocID "

                    cmd2 = New SqlCommand(strSQL, CONN)
                    cmd2.Parameters.AddWithValue("@LocID", DataGrid1.Rows(i).Cells(0).Value)
                    cmd2.ExecuteNonQuery()

                    Location_Log(DataGrid1.Rows(i).Cells(0).Value, DataGrid1.Rows(i).Cells(14).Value, "Centre Move", str1)

                End If

            ElseIf Mid(str1, 1, 3) = "CAL" And INQty > 0 Then

                strSQL = "UPDATE Inventory SET location= 'CALGARY CENTRE', Aisle = '', Bay = ''  "
                strSQL = strSQL + " WHERE Barcode = @Barcode "
                cmd2 = New SqlCommand(strSQL, CONN)
                cmd2.Parameters.AddWithValue("@Barcode", DataGrid1.Rows(i).Cells(14).Value)
                If (cmd2.ExecuteNonQuery = 1) Then
                    DataGrid1.Rows(i).Cells(13).Value = 0
                    strSQL = "UPDATE Location SET ZENMEZO_Check = 0, Job_Number = '" & Format(Now, "yyyyMMdd") & "', Timestamp = '" & Now.ToString("yyyy/MM/dd HH:mm:ss") & "'  "
                    strSQL = strSQL + " WHERE Loc_ID = @LocID "

                    cmd2 = New SqlCommand(strSQL, CONN)
                    cmd2.Parameters.AddWithValue("@LocID", DataGrid1.Rows(i).Cells(0).Value)
                    cmd2.ExecuteNonQuery()

                    Location_Log(DataGrid1.Rows(i).Cells(0).Value, DataGrid1.Rows(i).Cells(14).Value, "Centre Move", str1)
                End If

            ElseIf INQty = 0 And INLoc <> "" Then
                ' The total covers every extension of the lot. If either SUM is NULL (no rows, or
                ' every value in that column NULL), the total is NULL, counts as 0, and the row is
                ' closed as ALL OUT #5.
                strSQL = "SELECT (Sum(Current_Qty)+Sum(Reserve_Qty)) As Total FROM Inventory "
                strSQL += "WHERE Lot_no = @LotNo"

                cmd = New SqlCommand(strSQL, CONN)
                cmd.Parameters.AddWithValue("@LotNo", DataGrid1.Rows(i).Cells(1).Value)
                Dim INQuantity As Integer = 0
                Dim INResult = cmd.ExecuteScalar
                If INResult IsNot Nothing AndAlso Not IsDBNull(INResult) Then
                    INQuantity = Convert.ToInt32(INResult)
                End If
                If INQuantity = 0 Then
                    strSQL = "UPDATE Location SET ZENMEZO_Check = 0, Job_Number = '" & Format(Now, "yyyyMMdd") & "', Timestamp = '" & Now.ToString("yyyy/MM/dd HH:mm:ss") & "'  "
                    strSQL = strSQL + " WHERE Loc_ID = @LocID "
                    cmd2 = New SqlCommand(strSQL, CONN)
                    cmd2.Parameters.AddWithValue("@LocID", DataGrid1.Rows(i).Cells(0).Value)
                    cmd2.ExecuteNonQuery()
                    Location_Log(DataGrid1.Rows(i).Cells(0).Value, DataGrid1.Rows(i).Cells(14).Value, "ALL OUT #5", DataGrid1.Rows(i).Cells(8).Value & DataGrid1.Rows(i).Cells(9).Value)
                End If

            ElseIf INQty = 0 And INLoc = "" Then
                ' The row stays flagged with ZENMEZO_Check = 1 and is looked at again on the next
                ' sync.
                GoTo SkipToNextRecord
            ElseIf DataGrid1.Rows(i).Cells(13).Value = True And Not DataGrid1.Rows(i).Cells(1).Value.ToString = "" Then

                ' >>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>> #1  Check again than update for SAME EXT

                strLot = DataGrid1.Rows(i).Cells(1).Value
                ' Values come from grid cells: 1 Lot_No, 2 Lot_Ext, 5 Qty, 10 Old_Location. Qty
                ' narrows the lookup below but not the update.
                strExt = DataGrid1.Rows(i).Cells(2).Value
                qty = DataGrid1.Rows(i).Cells(5).Value
                OldLoc = DataGrid1.Rows(i).Cells(10).Value

                ' This reads Inventory's current Aisle and Bay for this lot, extension and
                ' quantity. "ZZ" is used when nothing matches or Aisle is NULL, so OLoc cannot equal
                ' an Old_Location unless that also starts with ZZ. A NULL Bay or a leading space
                ' counts as empty, and all spaces are removed before comparing.
                strSQL = "SELECT Aisle FROM Inventory "
                strSQL = strSQL + " WHERE Lot_No = @LotNo AND Lot_ext = @LotExt AND Qty = @Qty AND (Current_Qty > 0 OR Reserve_Qty > 0)  "

                cmd = New SqlCommand(strSQL, CONN)
                cmd.Parameters.AddWithValue("@LotNo", strLot)
                cmd.Parameters.AddWithValue("@LotExt", strExt)
                cmd.Parameters.AddWithValue("@Qty", qty)
                ' Each ExecuteScalar call runs the query again. With several matching Inventory
                ' rows, the first row the server returns is used, since there is no ORDER BY.
                If cmd.ExecuteScalar Is Nothing OrElse IsDBNull(cmd.ExecuteScalar) Then
                    OLoc1 = "ZZ"
                Else
                    OLoc1 = cmd.ExecuteScalar
                    If Mid(OLoc1, 1, 1) = " " Then OLoc1 = ""
                End If

                strSQL = "SELECT Bay FROM Inventory "
                strSQL = strSQL + " WHERE Lot_No = @LotNo AND Lot_ext = @LotExt AND Qty = @Qty AND (Current_Qty > 0 OR Reserve_Qty > 0)  "

                cmd = New SqlCommand(strSQL, CONN)
                cmd.Parameters.AddWithValue("@LotNo", strLot)
                cmd.Parameters.AddWithValue("@LotExt", strExt)
                cmd.Parameters.AddWithValue("@Qty", qty)
                OLoc2 = Convert.ToString(cmd.ExecuteScalar)
                If Mid(OLoc2, 1, 1) = " " Then OLoc2 = ""

                OLoc = (OLoc1 & OLoc2).Replace(" ", Nothing)

                ' The move is applied only when inventory still sits at the scanned old location;
                ' OldLoc holds Old_Location from cell 10. For example, Aisle 'D12' and Bay '045'
                ' give 'D12045', which must equal Old_Location 'D12045'. The row is closed only
                ' when exactly one Inventory row has this lot and extension.
                If OLoc = OldLoc Then
                    strSQL = "UPDATE Inventory SET "
                    strSQL = strSQL + " Aisle = @Aisle, "
                    strSQL = strSQL + " Bay = @Bay "
                    strSQL = strSQL + " WHERE Lot_No = @LotNo AND Lot_ext = @LotExt "

                    cmd2 = New SqlCommand(strSQL, CONN)
                    cmd2.Parameters.AddWithValue("@Aisle", DataGrid1.Rows(i).Cells(8).Value)
                    cmd2.Parameters.AddWithValue("@Bay", DataGrid1.Rows(i).Cells(9).Value)
                    cmd2.Parameters.AddWithValue("@LotNo", DataGrid1.Rows(i).Cells(1).Value)
                    cmd2.Parameters.AddWithValue("@LotExt", strExt)
                    If (cmd2.ExecuteNonQuery = 1) Then
                        DataGrid1.Rows(i).Cells(13).Value = 0
                        strSQL = "UPDATE Location SET ZENMEZO_Check = 0, Job_Number = '" & Format(Now, "yyyyMMdd") & "', Timestamp = '" & Now.ToString("yyyy/MM/dd HH:mm:ss") & "'  "
                        strSQL = strSQL + " WHERE Loc_ID = @LocID "

                        cmd2 = New SqlCommand(strSQL, CONN)
                        cmd2.Parameters.AddWithValue("@LocID", DataGrid1.Rows(i).Cells(0).Value)
                        cmd2.ExecuteNonQuery()

                        iResult = iResult + 1
                        Location_Log(DataGrid1.Rows(i).Cells(0).Value, DataGrid1.Rows(i).Cells(14).Value, "SAME EXT #1", DataGrid1.Rows(i).Cells(8).Value & DataGrid1.Rows(i).Cells(9).Value)

                    End If
                End If
            End If
SkipToNextRecord:
        Next

        ' Called again so that rows scanned since the first call also get Aisle, Bay and Centre
        ' before the reload.
        Location_Table()

        ds.Clear()

        strSQL = "SELECT B.Loc_ID, A.Lot_No, A.Lot_Ext, A.Item_Code, A.Item_Name, A.Qty, A.Current_Qty, A.Location, B.Aisle, B.Bay, B.Old_Location, B.Date, B.Input_User, B.ZENMEZO_Check, B.Barcode, A.Diff_Ext "
        ' INNER JOIN drops Location rows without an Inventory match, and rows closed in pass #1 no
        ' longer have ZENMEZO_Check = 1.
        strSQL += "FROM Location AS B INNER JOIN Inventory AS A ON A.Barcode = B.Barcode WHERE ZENMEZO_Check = 1"

        adapter = New SqlDataAdapter(strSQL, CONN)
        adapter.Fill(ds)

        DataGrid1.DataSource = ds.Tables(0)
        iResult = 0
        ' >>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>  #2 Check again than update for DIFF_EXT


        ListBox1.Items.Add(Now() & " - FIRST UPDATE FINISHED")
        Application.DoEvents()
        ' This three-second pause blocks the UI thread, as the earlier one does.
        Thread.Sleep(3000)

        For i = 0 To DataGrid1.RowCount - 1
            ' Any non-null flag passes, since the query only returns rows with ZENMEZO_Check = 1.
            ' This pass is the same as pass #1, except that the row's Lot_Ext is matched against
            ' Inventory's Diff_ext.
            If If(IsDBNull(DataGrid1.Rows(i).Cells(13).Value), 0, 1) And (If(IsDBNull(DataGrid1.Rows(i).Cells(1).Value), "", DataGrid1.Rows(i).Cells(1).Value)) <> "" Then
                strLot = DataGrid1.Rows(i).Cells(1).Value
                strExt = DataGrid1.Rows(i).Cells(2).Value
                qty = DataGrid1.Rows(i).Cells(5).Value
                OldLoc = DataGrid1.Rows(i).Cells(10).Value
                strSQL = "SELECT Aisle FROM Inventory "
                strSQL = strSQL + " WHERE Lot_No = @LotNo AND Diff_ext = @DiffExt AND Qty = @Qty AND (Current_Qty > 0 OR Reserve_Qty > 0)  "

                cmd = New SqlCommand(strSQL, CONN)
                cmd.Parameters.AddWithValue("@LotNo", strLot)
                cmd.Parameters.AddWithValue("@DiffExt", strExt)
                cmd.Parameters.AddWithValue("@Qty", qty)
                If cmd.ExecuteScalar Is Nothing OrElse IsDBNull(cmd.ExecuteScalar) Then
                    OLoc1 = "ZZ"
                Else
                    OLoc1 = cmd.ExecuteScalar
                    If Mid(OLoc1, 1, 1) = " " Then OLoc1 = ""
                End If
                strSQL = "SELECT Bay FROM Inventory "
                strSQL = strSQL + " WHERE Lot_No = @LotNo AND Diff_ext = @DiffExt AND Qty = @Qty AND (Current_Qty > 0 OR Reserve_Qty > 0) "

                cmd = New SqlCommand(strSQL, CONN)
                cmd.Parameters.AddWithValue("@LotNo", strLot)
                cmd.Parameters.AddWithValue("@DiffExt", strExt)
                cmd.Parameters.AddWithValue("@Qty", qty)
                OLoc2 = Convert.ToString(cmd.ExecuteScalar)
                If Mid(OLoc2, 1, 1) = " " Then OLoc2 = ""
                OLoc = (OLoc1 & OLoc2).Replace(" ", Nothing)
                If OLoc = OldLoc Then
                    strSQL = "UPDATE Inventory SET "
                    strSQL = strSQL + " Aisle = @Aisle, "
                    strSQL = strSQL + " Bay = @Bay "
                    ' The Inventory row is found by its Diff_ext, which holds the extension
                    ' recorded by pass #3's fallback on an earlier sync.
                    strSQL = strSQL + " WHERE Lot_No = @LotNo AND Diff_ext = @DiffExt "
                    cmd2 = New SqlCommand(strSQL, CONN)
                    cmd2.Parameters.AddWithValue("@Aisle", DataGrid1.Rows(i).Cells(8).Value)
                    cmd2.Parameters.AddWithValue("@Bay", DataGrid1.Rows(i).Cells(9).Value)
                    cmd2.Parameters.AddWithValue("@LotNo", DataGrid1.Rows(i).Cells(1).Value)
                    cmd2.Parameters.AddWithValue("@DiffExt", strExt)
                    If (cmd2.ExecuteNonQuery = 1) Then
                        DataGrid1.Rows(i).Cells(13).Value = 0
                        strSQL = "UPDATE Location SET ZENMEZO_Check = 0, Job_Number = '" & Format(Now, "yyyyMMdd") & "', Timestamp = '" & Now.ToString("yyyy/MM/dd HH:mm:ss") & "'  "
                        strSQL = strSQL + " WHERE Loc_ID = @LocID "
                        cmd2 = New SqlCommand(strSQL, CONN)
                        cmd2.Parameters.AddWithValue("@LocID", DataGrid1.Rows(i).Cells(0).Value)
                        cmd2.ExecuteNonQuery()
                        iResult = iResult + 1
                        Location_Log(DataGrid1.Rows(i).Cells(0).Value, DataGrid1.Rows(i).Cells(14).Value, "DIFF_Ext #2", DataGrid1.Rows(i).Cells(8).Value & DataGrid1.Rows(i).Cells(9).Value)
                    End If
                End If
            End If
        Next
        ' Location_Table runs once more for the same reason as before the second reload, and the
        ' reload then holds only the rows still open.
        Location_Table()

        ds.Clear()

        strSQL = "SELECT B.Loc_ID, A.Lot_No, A.Lot_Ext, A.Item_Code, A.Item_Name, A.Qty, A.Current_Qty, A.Location, B.Aisle, B.Bay, B.Old_Location, B.Date, B.Input_User, B.ZENMEZO_Check, B.Barcode, A.Diff_Ext "
        strSQL += "FROM Location AS B INNER JOIN Inventory AS A ON A.Barcode = B.Barcode WHERE ZENMEZO_Check = 1"

        adapter = New SqlDataAdapter(strSQL, CONN)
        adapter.Fill(ds)

        DataGrid1.DataSource = ds.Tables(0)
        iResult = 0

        ' >>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>> #3  Check again than update for SAME EXT

        ListBox1.Items.Add(Now() & " - Second UPDATE FINISHED")
        Application.DoEvents()
        Thread.Sleep(3000)

        For i = 0 To DataGrid1.RowCount - 1
            If If(IsDBNull(DataGrid1.Rows(i).Cells(13).Value), 0, 1) And (If(IsDBNull(DataGrid1.Rows(i).Cells(1).Value), "", DataGrid1.Rows(i).Cells(1).Value)) <> "" Then

                strLot = DataGrid1.Rows(i).Cells(1).Value
                qty = DataGrid1.Rows(i).Cells(5).Value
                OldLoc = DataGrid1.Rows(i).Cells(10).Value

                ' Diff_Ext wins when it is set. Otherwise Lot_Ext is used, and a value equal to 0
                ' (such as '0' or '00' under loose comparison) becomes "00". For example, Diff_Ext
                ' '' and Lot_Ext '03' give '03'.
                If DataGrid1.Rows(i).Cells(15).Value <> "" Then
                    strExt = DataGrid1.Rows(i).Cells(15).Value
                Else
                    If DataGrid1.Rows(i).Cells(2).Value = 0 Then
                        strExt = "00"
                    Else
                        strExt = DataGrid1.Rows(i).Cells(2).Value
                    End If
                End If

                strSQL = "SELECT Aisle FROM Inventory "
                strSQL = strSQL + " WHERE Lot_No = @LotNo AND Lot_ext = @LotExt AND Qty = @Qty AND (Current_Qty > 0 OR Reserve_Qty > 0) "
                cmd = New SqlCommand(strSQL, CONN)
                cmd.Parameters.AddWithValue("@LotNo", strLot)
                cmd.Parameters.AddWithValue("@LotExt", strExt)
                cmd.Parameters.AddWithValue("@Qty", qty)
                ' The result is stored and reused here, unlike passes #1 and #2, which run the
                ' query again.
                Dim OLoc1Result = cmd.ExecuteScalar
                If OLoc1Result Is Nothing OrElse IsDBNull(OLoc1Result) Then
                    OLoc1 = "ZZ"
                Else
                    OLoc1 = OLoc1Result.ToString()
                    If Mid(OLoc1, 1, 1) = " " Then OLoc1 = ""
                End If

                strSQL = "SELECT Bay FROM Inventory "
                strSQL = strSQL + " WHERE Lot_No = @LotNo AND Lot_ext = @LotExt AND Qty = @Qty AND (Current_Qty > 0 OR Reserve_Qty > 0) "
                cmd = New SqlCommand(strSQL, CONN)
                cmd.Parameters.AddWithValue("@LotNo", strLot)
                cmd.Parameters.AddWithValue("@LotExt", strExt)
                cmd.Parameters.AddWithValue("@Qty", qty)
                Dim OLoc2Result = cmd.ExecuteScalar
                ' A missing or NULL Bay counts as empty, so OLoc is just the Aisle part.
                If OLoc2Result Is Nothing OrElse IsDBNull(OLoc2Result) Then
                    OLoc2 = ""
                Else
                    OLoc2 = OLoc2Result.ToString()
                    If Mid(OLoc2, 1, 1) = " " Then OLoc2 = ""
                End If

                OLoc = (OLoc1 & OLoc2).Replace(" ", Nothing)
                If OLoc = OldLoc Then
                    strSQL = "UPDATE Inventory SET "
                    strSQL = strSQL + " Aisle = @Aisle, "
                    strSQL = strSQL + " Bay = @Bay "
                    strSQL = strSQL + " WHERE Lot_No = @LotNo AND Lot_ext = @LotExt "
                    cmd2 = New SqlCommand(strSQL, CONN)
                    cmd2.Parameters.AddWithValue("@Aisle", DataGrid1.Rows(i).Cells(8).Value)
                    cmd2.Parameters.AddWithValue("@Bay", DataGrid1.Rows(i).Cells(9).Value)
                    cmd2.Parameters.AddWithValue("@LotNo", DataGrid1.Rows(i).Cells(1).Value)
                    cmd2.Parameters.AddWithValue("@LotExt", strExt)
                    If (cmd2.ExecuteNonQuery = 1) Then
                        DataGrid1.Rows(i).Cells(13).Value = 0
                        strSQL = "UPDATE Location SET ZENMEZO_Check = 0, Job_Number = '" & Format(Now, "yyyyMMdd") & "', Timestamp = '" & Now.ToString("yyyy/MM/dd HH:mm:ss") & "'  "
                        strSQL = strSQL + " WHERE Loc_ID = @LocID "
                        cmd2 = New SqlCommand(strSQL, CONN)
                        cmd2.Parameters.AddWithValue("@LocID", DataGrid1.Rows(i).Cells(0).Value)
                        cmd2.ExecuteNonQuery()
                        iResult = iResult + 1
                        Location_Log(DataGrid1.Rows(i).Cells(0).Value, DataGrid1.Rows(i).Cells(14).Value, "Same Ext #3", DataGrid1.Rows(i).Cells(8).Value & DataGrid1.Rows(i).Cells(9).Value)
                    End If
                Else
                    ' Fallback for when no row at this extension sits at the old location. It
                    ' looks for the highest Lot_ext of the same lot and quantity, with stock, at
                    ' Old_Location.
                    Dim findAisle As String = ""
                    Dim findBay As String = ""
                    strSQL = "SELECT MAX(Lot_ext) FROM Inventory "
                    strSQL = strSQL + " WHERE Lot_No = @LotNo AND Qty = @Qty AND (Current_Qty > 0 OR Reserve_Qty > 0) "
                    ' An empty Old_Location matches Inventory rows whose Aisle and Bay are both
                    ' blank or NULL.
                    If OldLoc = "" Then
                        strSQL = strSQL + " AND (Aisle = '' OR Aisle Is Null) AND (BAY = '' OR BAY Is Null) "
                    Else
                        ' Old_Location is split by centre. ROY 'D12045' gives 'D12' and '045'.
                        ' FRASERWOOD 'AB123' gives 'AB' and '123'. CALGARY 'AB1234' gives 'AB' and
                        ' '1234'.
                        If DataGrid1.Rows(i).Cells(7).Value.ToString.Contains("ROY") Then
                            findAisle = Mid(OldLoc, 1, 3)
                            findBay = Mid(OldLoc, 4, 4)
                            strSQL = strSQL + " AND Aisle = @Aisle AND BAY = @Bay"
                        ElseIf DataGrid1.Rows(i).Cells(7).Value.ToString.Contains("FRASERWOOD") Then
                            findAisle = Mid(OldLoc, 1, 2)
                            findBay = Mid(OldLoc, 3, 3)
                            strSQL = strSQL + " AND Aisle = @Aisle AND BAY = @Bay"
                        ElseIf DataGrid1.Rows(i).Cells(7).Value.ToString.Contains("CALGARY") Then
                            findAisle = Mid(OldLoc, 1, 2)
                            findBay = Mid(OldLoc, 3, 4)
                            strSQL = strSQL + " AND Aisle = @Aisle AND BAY = @Bay"
                        Else
                            ' For any other centre the filter is Aisle 'VVVV'. The @Aisle and @Bay
                            ' parameters are still added below but are not referenced.
                            strSQL = strSQL + " AND Aisle = 'VVVV'"
                        End If
                    End If

                    cmd = New SqlCommand(strSQL, CONN)
                    cmd.Parameters.AddWithValue("@LotNo", strLot)
                    cmd.Parameters.AddWithValue("@Qty", qty)
                    cmd.Parameters.AddWithValue("@Aisle", findAisle)
                    cmd.Parameters.AddWithValue("@Bay", findBay)
                    Dim Strdiff = cmd.ExecuteScalar

                    ' MAX always returns one row, so "no match" arrives as DBNull rather than
                    ' Nothing.
                    If Strdiff IsNot Nothing And Strdiff IsNot DBNull.Value Then

                        ' This runs the query a second time to get the extension.
                        strExt = cmd.ExecuteScalar
                        strSQL = "UPDATE Inventory SET "
                        strSQL = strSQL + " Aisle = @Aisle, "
                        strSQL = strSQL + " Bay = @Bay "
                        strSQL = strSQL + " WHERE Lot_No = @LotNo AND Lot_ext = @LotExt"
                        cmd2 = New SqlCommand(strSQL, CONN)
                        cmd2.Parameters.AddWithValue("@Aisle", DataGrid1.Rows(i).Cells(8).Value)
                        cmd2.Parameters.AddWithValue("@Bay", DataGrid1.Rows(i).Cells(9).Value)
                        cmd2.Parameters.AddWithValue("@LotNo", DataGrid1.Rows(i).Cells(1).Value)
                        cmd2.Parameters.AddWithValue("@LotExt", strExt)
                        If (cmd2.ExecuteNonQuery = 1) Then
                            DataGrid1.Rows(i).Cells(13).Value = 0

                            ' The found extension is saved as Diff_Ext on the barcode's Inventory
                            ' rows. Later syncs then match it directly, in pass #2 and through the
                            ' Diff_Ext branch of pass #3.
                            strSQL = "UPDATE Inventory SET Diff_Ext = @DiffExt "
                            strSQL = strSQL + " WHERE Barcode = @Barcode "
                            cmd = New SqlCommand(strSQL, CONN)
                            cmd.Parameters.AddWithValue("@DiffExt", strExt)
                            cmd.Parameters.AddWithValue("@Barcode", DataGrid1.Rows(i).Cells(14).Value)
                            cmd.ExecuteNonQuery()

                            strSQL = "UPDATE Location SET ZENMEZO_Check = 0, Job_Number = '" & Format(Now, "yyyyMMdd") & "', Timestamp = '" & Now.ToString("yyyy/MM/dd HH:mm:ss") & "' "
                            strSQL = strSQL + " WHERE Loc_ID = @LocID "
                            cmd2 = New SqlCommand(strSQL, CONN)
                            cmd2.Parameters.AddWithValue("@LocID", DataGrid1.Rows(i).Cells(0).Value)
                            cmd2.ExecuteNonQuery()

                            iResult = iResult + 1
                            Location_Log(DataGrid1.Rows(i).Cells(0).Value, DataGrid1.Rows(i).Cells(14).Value, "DIFFERENT EXT #4", DataGrid1.Rows(i).Cells(8).Value & DataGrid1.Rows(i).Cells(9).Value)
                        End If
                        strExt = ""
                    Else
                        ' This text goes into the Item_Name cell of the grid only, for display.
                        ' Nothing is written to the database, and the row stays flagged.
                        DataGrid1.Rows(i).Cells(4).Value = "Can't FInd different Ext"
                    End If

                End If
            End If
        Next

        ListBox1.Items.Add(Now() & " - LOCATION UPDATE FINISHED")


    End Sub



    ''' <summary>
    ''' Returns this machine's DNS host name.
    ''' </summary>
    Public Function GetComputerName() As String
        Return System.Net.Dns.GetHostName()
    End Function

    ''' <summary>
    ''' Returns the last IPv4 address in the host's DNS entry, or an empty string if it has none.
    ''' </summary>
    Private Function GetIPv4Address() As String
        Dim strIP4Address As String = String.Empty

        Dim strHostName As String = System.Net.Dns.GetHostName()
        Dim iphe As System.Net.IPHostEntry = System.Net.Dns.GetHostEntry(strHostName)

        For Each ipheal As System.Net.IPAddress In iphe.AddressList
            If ipheal.AddressFamily = System.Net.Sockets.AddressFamily.InterNetwork Then
                strIP4Address = ipheal.ToString()
            End If
        Next

        Return strIP4Address
    End Function

    ''' <summary>
    ''' Maps the first letter of an aisle, case-sensitively, to a building code: D gives DRY, C
    ''' gives CL, F and M give FZ. Any other letter, or an empty aisle, gives "".
    ''' </summary>
    Function Find_Building(ByVal Aisle As String)

        If Mid(Aisle, 1, 1) = "D" Then
            Find_Building = "DRY"
        ElseIf Mid(Aisle, 1, 1) = "C" Then
            Find_Building = "CL"
        ElseIf Mid(Aisle, 1, 1) = "F" Then
            Find_Building = "FZ"
        ElseIf Mid(Aisle, 1, 1) = "M" Then
            Find_Building = "FZ"
        Else
            Find_Building = ""
        End If

    End Function

    ''' <summary>
    ''' The whole sync runs synchronously on the UI thread after the form is shown, and again on
    ''' each SYNC START click. The DoEvents calls let the log list repaint between steps.
    ''' </summary>
    Private Sub frmMain_Shown(sender As Object, e As EventArgs) Handles MyBase.Shown, Button1.Click
        Try
            ListBox1.Items.Add(Now() & " - FORM LOADED")

            ' Check_Sync_Time runs before the stamp below, so it measures from the previous
            ' successful sync.
            Check_Sync_Time()

            ' LOCATION_UPDATE has no handler of its own. If it throws, execution jumps to the
            ' catch below, and Ship_Stat and the stamp are skipped.
            LOCATION_UPDATE()

            Ship_Stat()

            ' The connection is opened again before the stamp.
            DBopen()

            ' The stamp is written only after every step has succeeded. A run that fails leaves
            ' Ltime old, so Check_Sync_Time can warn later.
            cmd = New SqlCommand("UPDATE TSSync SET Ltime = GETDATE() WHERE ID = '1' ", CONN)
            cmd.ExecuteNonQuery()

            ListBox1.Items.Add(Now() & " - ALL PROCESS FINISHED")

            ' With CheckBox1 ticked, End closes the application as soon as one run finishes.
            If CheckBox1.Checked Then
                End
            End If

        Catch ex As Exception
            ' Errors are recorded through ErrorLog only, with no entry in ListBox1.
            ErrorLog("SYNC Location UPDATE", ex.ToString())
        End Try

    End Sub

End Class
