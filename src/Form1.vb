' Runs a timed synchronisation between an OLE DB source reached through dBaseConnection and a SQL
' Server database reached through CONN, and logs progress lines in ListBox1. Timer1 counts ticks
' and, on every 45th, runs Timer1Jobs, which corrects stock locations for Location rows flagged
' Input_Check = 1 and then starts BackgroundWorker1 and turns Timer2 back on. Timer2_Tick copies
' the whole inventory into TSInventory once per calendar date, recorded in TSUpdate_Flag, and
' starts BackgroundWorker1 whenever the TSSync flag is set. BackgroundWorker1 fills IN_Container
' and Ship_Status from the TS tables and clears the TSSync flag. The UI thread and the worker
' share both connections and the form-level fields, and each timer switches the other off while it
' does its own work.
Imports System.Data.SqlClient
Imports System.Data.OleDb
Imports System.Data.Common
Imports System.Windows.Forms
Imports System.IO.Path
Imports System.Web.Script.Serialization
Imports System.Web.Helpers
Imports System.Threading
Public Class Form1

    Dim adapter As OleDb.OleDbDataAdapter
    Dim reader As OleDbDataReader
    Dim cmd As SqlCommand
    ''' <summary>
    ''' Shared result set for Button1_Click and Timer1Jobs; it is reset or cleared before each fill
    ''' so Tables(0) always holds the latest query.
    ''' </summary>
    Dim ds As New DataSet
    Dim strSQL As String
    Dim Olecmd As OleDbCommand
    ''' <summary>
    ''' i is the grid row index in both Timer1Jobs loops; iResult counts rows whose location update
    ''' succeeded in either pass.
    ''' </summary>
    Dim i, iResult, iResult2 As Integer

    ''' <summary>
    ''' Counts Timer1 ticks since the last job run; Timer1_Tick resets it to 0 after Timer1Jobs
    ''' returns, so the jobs run on every 45th tick.
    ''' </summary>
    Private TimerCounter As Integer = 0
    ''' <summary>
    ''' Running failure count, appended to the error log tag so repeated failures can be told apart.
    ''' </summary>
    Private Timer1Error As Integer = 0

    ''' <summary>
    ''' Loads the inbound table from the OLE DB source into the grid. Fill opens a closed connection
    ''' itself, and the explicit Close covers the case where it was already open.
    ''' </summary>
    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        ' The dataset is reset first so the grid shows only the current inbound rows and columns.
        ds.Reset()
        adapter = New OleDb.OleDbDataAdapter(
                  "SELECT Pronumber, Owner, PONUMBER, RECV_Date, Pallets,Comments FROM inbound",
            dBaseConnection)
        adapter.Fill(ds)
        DataGrid1.DataSource() = ds.Tables(0)
        dBaseConnection.Close()
    End Sub

    ''' <summary>
    ''' Starts the background import as soon as the form opens, by reusing the Button4 handler; a
    ''' failure is only shown to the user.
    ''' </summary>
    Private Sub Form1_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Try
            Button4_Click(sender, e)

        Catch ex As Exception
            MsgBox(ex.Message)
        End Try

    End Sub


    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click
        ' Counts as one ordinary tick, so the jobs run only if this tick brings TimerCounter to
        ' 45.
        Timer1_Tick(sender, e)
    End Sub

    ''' <summary>
    ''' SqlBulkCopy raises SqlRowsCopied on the thread that calls WriteToServer, so the label is set
    ''' through the thread-safe helper. With NotifyAfter = 50 the label shows 50, 100, 150 and so
    ''' on.
    ''' </summary>
    Private Sub OnSqlRowsCopied(sender As Object, args As SqlRowsCopiedEventArgs)

        SetLabelText_ThreadSafe(Label1, "TSInbound Copied " & args.RowsCopied & " so far...")
    End Sub

    Private Sub OnSqlRowsCopied2(sender As Object, args As SqlRowsCopiedEventArgs)
        SetLabelText_ThreadSafe(Label2, "TSShipping Copied " & args.RowsCopied & " so far...")
    End Sub
    Private Sub OnSqlRowsCopied3(sender As Object, args As SqlRowsCopiedEventArgs)
        SetLabelText_ThreadSafe(Label3, "TSCustomer Copied " & args.RowsCopied & " so far...")
    End Sub
    Private Sub OnSqlRowsCopied4(sender As Object, args As SqlRowsCopiedEventArgs)
        SetLabelText_ThreadSafe(Label4, "TSLineitem Copied " & args.RowsCopied & " so far...")
    End Sub
    Private Sub OnSqlRowsCopied5(sender As Object, args As SqlRowsCopiedEventArgs)
        SetLabelText_ThreadSafe(Label5, "TSInventory Copied " & args.RowsCopied & " so far...")
    End Sub
    Private Sub OnSqlRowsCopied6(sender As Object, args As SqlRowsCopiedEventArgs)
    End Sub
    ''' <summary>
    ''' The signature matches SetLabelText_ThreadSafe so that method can be marshalled to the UI
    ''' thread through Invoke.
    ''' </summary>
    Public Delegate Sub SetLabelText_Delegate(ByVal Label As Label, ByVal [text] As String)
    Private Sub SetLabelText_ThreadSafe(ByVal Label As Label, ByVal [text] As String)
        ' InvokeRequired required compares the thread ID of the
        ' calling thread to the thread ID of the creating thread.
        ' If these threads are different, it returns true.
        If Label.InvokeRequired Then
            Dim d As New SetLabelText_Delegate(AddressOf SetLabelText_ThreadSafe)
            ' Invoke is synchronous. The caller waits while the UI thread re-enters this method,
            ' where InvokeRequired is False and the text is set directly.
            Me.Invoke(d, New Object() {Label, [text]})
        Else
            Label.Text = [text]
        End If
    End Sub

    ''' <summary>
    ''' Any exception is counted and logged, and then the form closes, which stops both timers.
    ''' </summary>
    Private Sub Timer1_Tick(sender As Object, e As EventArgs) Handles Timer1.Tick
        Try
            TimerCounter = TimerCounter + 1
            ' Countdown to the next job run; for example, after the 44th tick the label reads
            ' "REMAINING : 1".
            lblTimer.Text = "REMAINING : " & 45 - TimerCounter

            ' Ticks 1 to 44 only update the countdown.
            If (TimerCounter < 45) Then
                Exit Sub
            End If

            ListBox1.Items.Clear()
            Timer1Jobs()
            ' Reached only when Timer1Jobs returns normally.
            TimerCounter = 0

        Catch ex As Exception
            Timer1Error = Timer1Error + 1
            ErrorLog("Form1 TIMER1 -" & Timer1Error, ex.ToString)
            Me.Close()
        End Try

    End Sub

    ''' <summary>
    ''' Two passes over Location rows with Input_Check = 1. In the first pass, a row is written when
    ''' the aisle and bay of its lot in Inventry, with all spaces removed, equal Old_Location. The
    ''' new location, aisle and bay then go to inbndlst and inventry, and the flag is cleared when
    ''' exactly one inventry row changes. The second pass re-reads the remaining flagged rows and
    ''' tries the same match again. If that still fails, it takes the lot extension of stock found
    ''' at the old location and stores it in Inventory.Diff_Ext.
    ''' </summary>
    Private Sub Timer1Jobs()

        Try

            ' Timer2 stays off while the jobs run. It is turned back on only at the end of a run
            ' that succeeds; otherwise the form closes.
            Timer2.Enabled = False

            DBopen() 'SQL connection (ZENMEZO)

            ' INBNDLST LOCATION CORRECTION 
            ds.Reset()
            Dim strSQL As String
            ' The loops read cells by position: 0 Loc_ID, 1 Lot_No, 2 Lot_Ext, 4 Item_Name, 5 Qty,
            ' 7 Location, 8 Aisle, 9 Bay, 10 Old_Location, 13 Input_Check, 14 Barcode, 15
            ' Diff_Ext. Reordering this column list shifts all of those indexes.
            strSQL = "SELECT B.Loc_ID, A.Lot_No, A.Lot_Ext, A.Item_Code, A.Item_Name, A.Qty, A.Current_Qty, A.Location, A.Aisle, A.Bay, B.Old_Location, B.Date, B.Input_User, B.Input_Check ,B.Barcode, A.Diff_Ext "
            strSQL = strSQL & "FROM Inventory AS A INNER JOIN Location AS B ON A.Barcode = B.Barcode WHERE Input_Check = 1"
            Dim adapter = New SqlDataAdapter(
                strSQL,
                CONN)
            adapter.Fill(ds)
            ' The grid rows act as the working copy; each loop reads its values from the grid, not
            ' from the DataTable.
            DataGrid1.DataSource() = ds.Tables(0)

            iResult = 0


            ' OLE DB commands need an open connection before they execute; it is closed again
            ' after the second pass.
            If (dBaseConnection.State = ConnectionState.Closed) Then
                dBaseConnection.Open()
            End If

            DBopen() 'SQL connection (ZENMEZO)

            For i = 0 To DataGrid1.RowCount - 1

                ' Input_Check comes back as a Boolean, so only flagged rows are processed.
                If DataGrid1.Rows(i).Cells(13).Value = True Then

                    Dim dBaseCmd As OleDbCommand
                    Dim Loc, Lot_num, Lot_ext, LocAisle, LocBay, Qty As String
                    Dim OldLoc As String

                    Lot_num = DataGrid1.Rows(i).Cells(1).Value
                    Qty = DataGrid1.Rows(i).Cells(5).Value
                    OldLoc = DataGrid1.Rows(i).Cells(10).Value

                    ' Chooses the extension to match. A non-empty Diff_Ext wins. Otherwise a
                    ' Lot_Ext of 0 means no extension and becomes "", and any other Lot_Ext is
                    ' used as-is. For example, Diff_Ext "" with Lot_Ext 3 gives "3".
                    If DataGrid1.Rows(i).Cells(15).Value <> "" Then
                        Lot_ext = DataGrid1.Rows(i).Cells(15).Value
                    ElseIf DataGrid1.Rows(i).Cells(2).Value = 0 Then
                        Lot_ext = ""
                    Else
                        Lot_ext = DataGrid1.Rows(i).Cells(2).Value
                    End If

                    ' Cell 5 (Qty) is matched against CONTPERPLT, and only stock with QTY_AVAIL >
                    ' 0 counts. If no row matches, the aisle becomes "ZZ"; an aisle starting with
                    ' a space becomes "".
                    strSQL = "SELECT Aisle FROM Inventry "
                    strSQL = strSQL & " WHERE lot_num = ? AND lot_ext = ? AND CONTPERPLT = ? AND QTY_AVAIL > 0  "
                    dBaseCmd = NewDbaseCommand(strSQL, Lot_num, Lot_ext, DataGrid1.Rows(i).Cells(5).Value)
                    If dBaseCmd.ExecuteScalar Is Nothing Then
                        LocAisle = "ZZ"
                    Else
                        LocAisle = dBaseCmd.ExecuteScalar
                        If Mid(LocAisle, 1, 1) = " " Then
                            LocAisle = ""
                        End If
                    End If

                    strSQL = "SELECT Bay FROM Inventry "
                    strSQL = strSQL & " WHERE lot_num = ? AND lot_ext = ? AND CONTPERPLT = ? AND QTY_AVAIL > 0  "
                    dBaseCmd = NewDbaseCommand(strSQL, Lot_num, Lot_ext, DataGrid1.Rows(i).Cells(5).Value)
                    LocBay = dBaseCmd.ExecuteScalar
                    If Mid(LocBay, 1, 1) = " " Then
                        LocBay = ""
                    End If

                    Loc = LocAisle & LocBay

                    ' All spaces are removed before the comparison, so an aisle "D1" with a bay
                    ' "02 " gives "D102" to compare with Old_Location.
                    Loc = Loc.Replace(" ", Nothing)
                    If Loc = OldLoc Then

                        ' The placeholders, in order, are location, building, aisle, bay, lot_num,
                        ' lot_ext. When both aisle and bay cells are empty, a shorter statement is
                        ' used: it blanks Aisle and Bay with literals and leaves building
                        ' unchanged. It has three placeholders, matching the three values
                        ' NewLocationCommand passes in that case.
                        strSQL = "UPDATE inbndlst SET location= ?, "
                        strSQL += " building= ?, "
                        strSQL += " Aisle = ?, "
                        strSQL += " Bay = ? "
                        If DataGrid1.Rows(i).Cells(8).Value = "" And DataGrid1.Rows(i).Cells(9).Value = "" Then
                            strSQL = "UPDATE inbndlst SET location= ? "
                            strSQL += ", Aisle = '', Bay = '' "
                        End If
                        strSQL += " WHERE lot_num = ? AND lot_ext = ? "
                        dBaseCmd = NewLocationCommand(strSQL, DataGrid1.Rows(i), Lot_ext)
                        ' Only the inventry update below decides whether the row counts as done.
                        dBaseCmd.ExecuteNonQuery()

                        strSQL = "UPDATE inventry SET location= ?, "
                        strSQL += " building= ?, "
                        strSQL += " Aisle = ?, "
                        strSQL += " Bay = ? "

                        If DataGrid1.Rows(i).Cells(8).Value = "" And DataGrid1.Rows(i).Cells(9).Value = "" Then
                            strSQL = "UPDATE inventry SET location= ? "
                            strSQL += ", Aisle = '', Bay = '' "
                        End If

                        strSQL += " WHERE lot_num = ? AND lot_ext = ?"
                        dBaseCmd = NewLocationCommand(strSQL, DataGrid1.Rows(i), Lot_ext)
                        ' Success means exactly one inventry row changed. If none or several
                        ' change, Input_Check stays 1, so the row is picked up again on the next
                        ' run.
                        If dBaseCmd.ExecuteNonQuery = 1 Then
                            DataGrid1.Rows(i).Cells(13).Value = 0
                            ' Job_Number gets today's date as yyyyMMdd and Timestamp gets the
                            ' current time as text. Only Loc_ID is passed as a parameter.
                            strSQL = "UPDATE Location SET Input_Check = 0, Job_Number = '" & Format(Now(), "yyyyMMdd") & "', Timestamp = '" & Date.Now.ToString("yyyy/MM/dd HH:mm:ss") & "'  "
                            strSQL += " WHERE Loc_ID = @Loc_ID "
                            cmd = New SqlClient.SqlCommand(strSQL, CONN)
                            cmd.Parameters.AddWithValue("@Loc_ID", DataGrid1.Rows(i).Cells(0).Value)
                            cmd.ExecuteNonQuery()

                            iResult = iResult + 1
                        End If

                    Else
                    End If

                End If

            Next
            ' Clear keeps the table schema and removes the rows, so the refill below puts into
            ' Tables(0) only the rows that are still flagged.
            ds.Clear()
            strSQL = "SELECT B.Loc_ID, A.Lot_No, A.Lot_Ext, A.Item_Code, A.Item_Name, A.Qty, A.Current_Qty, A.Location, A.Aisle, A.Bay, B.Old_Location, B.Date, B.Input_User, B.Input_Check ,B.Barcode, A.Diff_Ext "
            strSQL = strSQL & "FROM Inventory AS A INNER JOIN Location AS B ON A.Barcode = B.Barcode WHERE Input_Check = 1"
            Dim adapter2 = New SqlDataAdapter(
                strSQL,
                CONN)
            adapter2.Fill(ds)
            DataGrid1.DataSource() = ds.Tables(0)


            For i = 0 To DataGrid1.RowCount - 1

                ' The second pass repeats the first-pass match for each row still flagged, then
                ' falls back to searching by old location.
                If DataGrid1.Rows(i).Cells(13).Value = True Then

                    Dim dBaseCmd As OleDbCommand
                    Dim Loc2, Lot_num2, Lot_ext, LocAisle, LocBay, Qty As String
                    Dim OldLoc, Lot_ext3 As String

                    Lot_num2 = DataGrid1.Rows(i).Cells(1).Value
                    Qty = DataGrid1.Rows(i).Cells(5).Value
                    OldLoc = DataGrid1.Rows(i).Cells(10).Value

                    If DataGrid1.Rows(i).Cells(15).Value <> "" Then
                        Lot_ext3 = DataGrid1.Rows(i).Cells(15).Value
                    ElseIf DataGrid1.Rows(i).Cells(2).Value = 0 Then
                        Lot_ext3 = ""
                    Else
                        Lot_ext3 = DataGrid1.Rows(i).Cells(2).Value
                    End If

                    strSQL = "SELECT Aisle FROM Inventry "
                    strSQL = strSQL & " WHERE lot_num = ? AND lot_ext = ? AND CONTPERPLT = ? AND QTY_AVAIL > 0  "
                    dBaseCmd = NewDbaseCommand(strSQL, Lot_num2, Lot_ext3, DataGrid1.Rows(i).Cells(5).Value)
                    If dBaseCmd.ExecuteScalar Is Nothing Then
                        LocAisle = "ZZ"
                    Else
                        LocAisle = dBaseCmd.ExecuteScalar
                        If Mid(LocAisle, 1, 1) = " " Then
                            LocAisle = ""
                        End If
                    End If

                    strSQL = "SELECT Bay FROM Inventry "
                    strSQL = strSQL & " WHERE lot_num = ? AND lot_ext = ? AND CONTPERPLT = ? AND QTY_AVAIL > 0  "
                    dBaseCmd = NewDbaseCommand(strSQL, Lot_num2, Lot_ext3, DataGrid1.Rows(i).Cells(5).Value)
                    LocBay = dBaseCmd.ExecuteScalar
                    If Mid(LocBay, 1, 1) = " " Then
                        LocBay = ""
                    End If

                    Loc2 = LocAisle & LocBay

                    Loc2 = Loc2.Replace(" ", Nothing)

                    If Loc2 = OldLoc Then

                        strSQL = "UPDATE inbndlst SET location= ?, "
                        strSQL += " building= ?, "
                        strSQL += " Aisle = ?, "
                        strSQL += " Bay = ? "
                        If DataGrid1.Rows(i).Cells(8).Value = "" And DataGrid1.Rows(i).Cells(9).Value = "" Then
                            strSQL = "UPDATE inbndlst SET location= ? "
                            strSQL += ", Aisle = '', Bay = '' "
                        End If
                        strSQL += " WHERE lot_num = ? AND lot_ext = ? "
                        dBaseCmd = NewLocationCommand(strSQL, DataGrid1.Rows(i), Lot_ext3)

                        dBaseCmd.ExecuteNonQuery()

                        strSQL = "UPDATE inventry SET location= ?, "
                        strSQL += " building= ?, "
                        strSQL += " Aisle = ?, "
                        strSQL += " Bay = ? "

                        If DataGrid1.Rows(i).Cells(8).Value = "" And DataGrid1.Rows(i).Cells(9).Value = "" Then
                            strSQL = "UPDATE inventry SET location= ? "
                            strSQL += ", Aisle = '', Bay = '' "
                        End If

                        strSQL += " WHERE lot_num = ? AND lot_ext = ?"
                        dBaseCmd = NewLocationCommand(strSQL, DataGrid1.Rows(i), Lot_ext3)

                        If dBaseCmd.ExecuteNonQuery = 1 Then
                            DataGrid1.Rows(i).Cells(13).Value = 0
                            strSQL = "UPDATE Location SET Input_Check = 0, Job_Number = '" & Format(Now(), "yyyyMMdd") & "', Timestamp = '" & Date.Now.ToString("yyyy/MM/dd HH:mm:ss") & "' "

                            strSQL += " WHERE Loc_ID = @Loc_ID "
                            cmd = New SqlClient.SqlCommand(strSQL, CONN)
                            cmd.Parameters.AddWithValue("@Loc_ID", DataGrid1.Rows(i).Cells(0).Value)
                            cmd.ExecuteNonQuery()

                            iResult = iResult + 1
                        End If

                    Else

                        'CHECKING SIMILAR LOT PATTERN.. SO CONFIRM CORRECT LOTEXT
                        strSQL = "SELECT Lot_ext FROM Inventry "
                        strSQL = strSQL & " WHERE lot_num = ? AND CONTPERPLT = ? AND QTY_AVAIL > 0 "
                        strSQL = strSQL & " AND Aisle = ? AND BAY = ?"
                        dBaseCmd = NewDbaseCommand(strSQL, Lot_num2, DataGrid1.Rows(i).Cells(5).Value, Mid(OldLoc, 1, 2), Mid(OldLoc, 3, 3))

                        If Not dBaseCmd.ExecuteScalar Is Nothing Then

                            Lot_ext = dBaseCmd.ExecuteScalar

                            strSQL = "UPDATE inbndlst SET location= ?, "
                            strSQL += " building= ?, "
                            strSQL += " Aisle = ?, "
                            strSQL += " Bay = ? "
                            If DataGrid1.Rows(i).Cells(8).Value = "" And DataGrid1.Rows(i).Cells(9).Value = "" Then
                                strSQL = "UPDATE inbndlst SET location= ? "
                                strSQL += ", Aisle = '', Bay = '' "
                            End If
                            strSQL += " WHERE lot_num = ? AND lot_ext = ? "
                            ' The updates match on the extension found at the old location, not on
                            ' the one chosen from cells 15 and 2.
                            dBaseCmd = NewLocationCommand(strSQL, DataGrid1.Rows(i), Lot_ext)

                            dBaseCmd.ExecuteNonQuery()

                            strSQL = "UPDATE inventry SET location= ?, "
                            strSQL += " building= ?, "
                            strSQL += " Aisle = ?, "
                            strSQL += " Bay = ? "

                            If DataGrid1.Rows(i).Cells(8).Value = "" And DataGrid1.Rows(i).Cells(9).Value = "" Then
                                strSQL = "UPDATE inventry SET location= ? "
                                strSQL += ", Aisle = '', Bay = '' "
                            End If

                            strSQL += " WHERE lot_num = ? AND lot_ext = ?"
                            dBaseCmd = NewLocationCommand(strSQL, DataGrid1.Rows(i), Lot_ext)

                            If dBaseCmd.ExecuteNonQuery = 1 Then
                                DataGrid1.Rows(i).Cells(13).Value = 0
                                ' Storing the found extension in Diff_Ext makes cell 15 choose it
                                ' first on later runs.
                                strSQL = "UPDATE Inventory SET Diff_Ext = @Diff_Ext "
                                strSQL += " WHERE Barcode = @Barcode "

                                cmd = New SqlClient.SqlCommand(strSQL, CONN)
                                cmd.Parameters.AddWithValue("@Diff_Ext", Lot_ext)
                                cmd.Parameters.AddWithValue("@Barcode", DataGrid1.Rows(i).Cells(14).Value)
                                cmd.ExecuteNonQuery()

                                'Updating Location table..
                                strSQL = "UPDATE Location SET Input_Check = 0, Job_Number = '" & Format(Now(), "yyyyMMdd") & "', Timestamp = '" & Date.Now.ToString("yyyy/MM/dd HH:mm:ss") & "' "
                                strSQL += " WHERE Loc_ID = @Loc_ID "
                                cmd = New SqlClient.SqlCommand(strSQL, CONN)
                                cmd.Parameters.AddWithValue("@Loc_ID", DataGrid1.Rows(i).Cells(0).Value)
                                cmd.ExecuteNonQuery()

                                iResult = iResult + 1
                            End If

                        Else
                            ' The message goes into the Item_Name cell of the grid only.
                            ' Input_Check stays set, so the row is tried again on the next run.
                            DataGrid1.Rows(i).Cells(4).Value = "Can't FInd different Ext"

                        End If 'LOC CORRECTION ENDS

                    End If  ''IF CHECKING IF LOT_EXT IS CORRECT OR WRONG

                End If ' IF FLAG = 1

            Next

            ' Closed before the worker starts, because BackgroundWorker1_DoWork opens this
            ' connection itself.
            dBaseConnection.Close()

            ListBox1.Items.Add(Now() & " Location UPDATED")
            ' The import is skipped for this run if the worker is still busy from an earlier
            ' start.
            If Not BackgroundWorker1.IsBusy Then
                BackgroundWorker1.RunWorkerAsync()
            Else
                ListBox1.Items.Add(Now() & " Background1 BUSY!!")
            End If

            Timer2.Enabled = True
            Timer2.Start()

        Catch ex As Exception
            ErrorLog("Form1 Timer1Jobs ", ex.ToString)
            Me.Close()
        End Try


    End Sub

    ''' <summary>
    ''' Maps the first letter of an aisle to a building code: D gives DRY, C gives CL, F and M both
    ''' give FZ, and anything else gives "". For example, "M04" gives "FZ". With no declared return
    ''' type, the result comes back as Object.
    ''' </summary>
    Function Find_Building(Aisle As String)
        Dim Building As String

        If Mid(Aisle, 1, 1) = "D" Then
            Building = "DRY"
        ElseIf Mid(Aisle, 1, 1) = "C" Then
            Building = "CL"
        ElseIf Mid(Aisle, 1, 1) = "F" Then
            Building = "FZ"
        ElseIf Mid(Aisle, 1, 1) = "M" Then
            Building = "FZ"
        Else
            Building = ""
        End If

        Return Building

    End Function

    ''' <summary>
    ''' OLE DB parameters are positional, so the parameter names are ignored and the values must
    ''' follow the order of the ? marks. A value of Nothing is sent as an empty string; DBNull.Value
    ''' is not Nothing and is passed through unchanged.
    ''' </summary>
    Private Function NewDbaseCommand(sql As String, ParamArray values() As Object) As OleDbCommand
        Dim command As New OleDbCommand(sql, dBaseConnection)
        For Each value As Object In values
            command.Parameters.AddWithValue("?", If(value, CObj(String.Empty)))
        Next
        Return command
    End Function

    ''' <summary>
    ''' Uses the same empty aisle-and-bay test as the callers that build the SQL. It passes location
    ''' and lot_num, or location, building, aisle, bay and lot_num, followed by the extension, so
    ''' the value count always equals the placeholder count.
    ''' </summary>
    Private Function NewLocationCommand(sql As String, row As DataGridViewRow, lotExt As String) As OleDbCommand
        If row.Cells(8).Value = "" And row.Cells(9).Value = "" Then
            Return NewDbaseCommand(sql, Convert.ToString(row.Cells(7).Value), Convert.ToString(row.Cells(1).Value), lotExt)
        End If
        Return NewDbaseCommand(sql, Convert.ToString(row.Cells(7).Value), Find_Building(row.Cells(8).Value),
                               Convert.ToString(row.Cells(8).Value), Convert.ToString(row.Cells(9).Value),
                               Convert.ToString(row.Cells(1).Value), lotExt)
    End Function

    ''' <summary>
    ''' Releases a COM object reference. If the release throws, the error is swallowed, and a full
    ''' garbage collection is forced in every case.
    ''' </summary>
    Private Sub releaseObject(ByVal obj As Object)
        Try
            System.Runtime.InteropServices.Marshal.ReleaseComObject(obj)
            obj = Nothing
        Catch ex As Exception
            obj = Nothing
        Finally
            GC.Collect()
        End Try
    End Sub

    Private Sub Button4_Click(sender As Object, e As EventArgs) Handles Button4.Click


        ' Starts the import only when the worker is idle; a second start while it is busy would
        ' throw.
        If Not BackgroundWorker1.IsBusy Then
            BackgroundWorker1.RunWorkerAsync()
        End If
    End Sub

    ''' <summary>
    ''' Copies TSShipping rows whose PRONUMBER is not yet in Ship_Status, then fills in ship dates
    ''' and line counts, and shows each affected-row count in a message box.
    ''' </summary>
    Private Sub Update_ShipStat() ' OLD 1st CONCEPT (Since 01/19/2018)

        DBopen()

        strSQL = "INSERT INTO Ship_Status (PRONUMBER, OWNER, PONumber, Location) "
        strSQL += "SELECT s.PRONUMBER, s.OWNER, s.PONUMBER, s.Owner_No "
        strSQL += "FROM TSShipping AS s "
        strSQL += "LEFT OUTER JOIN Ship_Status AS t ON s.PRONUMBER = t.PRONUMBER "
        strSQL += "WHERE (t.PRONUMBER IS NULL) "
        cmd = New SqlClient.SqlCommand(strSQL, CONN)
        MsgBox(cmd.ExecuteNonQuery() & " INSERT Ship_Status")

        strSQL = "UPDATE Ship_Status SET Ship_DATE = "
        ' Rearranges a text date in DD/MM/YYYY form into YYYYMMDD (year from position 7, month
        ' from position 4, day from the first two characters) before converting it to datetime.
        strSQL += "(SELECT CONVERT(datetime, SUBSTRING(Ship_Date, 7, 4) + SUBSTRING(Ship_Date, 4, 2) + LEFT(Ship_Date, 2), 120) "
        strSQL += "FROM TSShipping WHERE TSShipping.PRONUMBER = Ship_Status.PRONUMBER) "
        ' Each call fills the ship date for at most the 20 highest pronumbers whose ship date is
        ' still null.
        strSQL += "WHERE SHIP_STATUS.PRONUMBER IN (SELECT TOP(20) Pronumber FROM Ship_Status "
        strSQL += "WHERE Ship_Status.Ship_Date IS NULL ORDER BY Pronumber DESC) "
        cmd = New SqlClient.SqlCommand(strSQL, CONN)
        MsgBox(cmd.ExecuteNonQuery() & " Update Ship_Status Ship Date")

        strSQL = "UPDATE Ship_Status SET TS_Count = "
        strSQL += "(SELECT Count(*) as Count "
        strSQL += "FROM TSLineitem WHERE TSLineitem.PRONUMBER = Ship_Status.PRONUMBER) "
        ' Only rows whose Ship_Count is 0 get TS_Count refreshed from the TSLineitem row count.
        strSQL += "WHERE Ship_Status.Ship_Count = 0"
        cmd = New SqlClient.SqlCommand(strSQL, CONN)
        MsgBox(cmd.ExecuteNonQuery() & " Update Ship_Status Ship Date")

    End Sub
    ''' <summary>
    ''' Runs on a thread-pool thread and uses the same CONN, dBaseConnection and strSQL as the UI
    ''' thread. The steps run in order: new containers, receive dates, container locations, pallets,
    ''' then Ship_Status, and finally the TSSync flag is reset.
    ''' </summary>
    Private Sub BackgroundWorker1_DoWork(sender As Object, e As System.ComponentModel.DoWorkEventArgs) Handles BackgroundWorker1.DoWork

        ''TSINBND TIMER Can't be up faster than CONTAINER BGTIMER
        'CONTAINER IN BACKGROUND JOB : CREATION CONTAINER LOCATION & PALLETS AFTER TSXX IMPORT
        Try
            DBopen()
            ' Open throws if the connection is already open; that exception is logged by the
            ' Catch, and the Finally closes the connection.
            dBaseConnection.Open()

            ' Adds only TSInbound rows marked ISContainer = 1 whose PRONUMBER is not yet in
            ' IN_Container.
            strSQL = "INSERT INTO IN_Container (PRONUMBER, OWNER, CARRIER, PONUMBER, PALLETS, CARRIER_NO) "
            strSQL += "SELECT s.PRONUMBER, s.OWNER, s.CARRIER, s.PONUMBER, s.PALLETS, s.CARRIER_NO "
            strSQL += "FROM TSInbound AS s "
            strSQL += "LEFT OUTER JOIN IN_Container AS t ON s.PRONUMBER = t.PRONUMBER "
            strSQL += "WHERE (t.PRONUMBER IS NULL AND s.ISContainer = 1) "
            Dim cmd As New SqlClient.SqlCommand(strSQL, CONN)
            cmd.ExecuteNonQuery()

            strSQL = "UPDATE IN_Container SET RECV_DATE = "
            ' Uses the same DD/MM/YYYY to YYYYMMDD rearrangement as the ship dates, and applies it
            ' only to containers with no receive date yet.
            strSQL += "(SELECT CONVERT(datetime, SUBSTRING(RECV_DATE, 7, 4) + SUBSTRING(RECV_DATE, 4, 2) + LEFT(RECV_DATE, 2), 120) "
            strSQL += "FROM TSInbound WHERE TSInbound.PRONUMBER = IN_Container.PRONUMBER) "
            strSQL += "WHERE IN_Container.RECV_DATE IS NULL"
            cmd = New SqlClient.SqlCommand(strSQL, CONN)
            cmd.ExecuteNonQuery()

            Application.DoEvents()

            ' UPDATE LOCATION 1ST
            cmd = New SqlClient.SqlCommand("SELECT Count(*) FROM IN_Container WHERE Loc_Check = 0", CONN)
            Dim CntrLoc As String
            Dim Pronumber As Integer

            ' The count is read once when the loop starts. Each pass takes the first container
            ' still at Loc_Check = 0 and sets it to 1, so the next pass gets a different one; with
            ' 3 unchecked rows, j runs from 0 to 2.
            For j As Object = 0 To cmd.ExecuteScalar - 1

                cmd = New SqlClient.SqlCommand("SELECT Pronumber FROM IN_Container WHERE Loc_Check = 0", CONN)
                Pronumber = cmd.ExecuteScalar
                Dim cmd2 As New OleDb.OleDbCommand("SELECT Location FROM inventry WHERE Inbound_No = '" & Pronumber & "' ",
                                                   dBaseConnection)

                ' Convert.ToString turns a missing row (Nothing) or DBNull into "".
                CntrLoc = Convert.ToString(cmd2.ExecuteScalar)

                ' Keeps locations starting with ROY or FRA, keeps empty ones, and replaces any
                ' other location with "N/A".
                If Mid(CntrLoc, 1, 3) <> "ROY" And Mid(CntrLoc, 1, 3) <> "FRA" And CntrLoc <> "" Then
                    CntrLoc = "N/A"
                End If

                'PALLETS WAS FROM INVENTRY LOCATION(1STATS)
                cmd = New SqlClient.SqlCommand("UPDATE IN_Container SET Location = @Location, Loc_Check = 1 WHERE Pronumber = " & Pronumber & " ", CONN)
                cmd.Parameters.AddWithValue("@Location", CntrLoc)
                cmd.ExecuteNonQuery()

            Next

            ' Containers whose location came back empty are put back to Loc_Check = 0, so they are
            ' retried on the next run.
            cmd = New SqlClient.SqlCommand("UPDATE IN_Container SET Loc_Check = 0 WHERE Location = '' ", CONN)
            cmd.ExecuteNonQuery()

            Dim Pallets As Integer
            ' UPDATE Pallets 2ND
            cmd = New SqlClient.SqlCommand("SELECT Count(*) FROM IN_Container WHERE Pallets = 0 ", CONN)

            ' Same pattern as the location loop: each pass takes the first container with Pallets
            ' = 0 and sets its pallet count.
            For j As Object = 0 To cmd.ExecuteScalar - 1

                cmd = New SqlClient.SqlCommand("SELECT Pronumber FROM IN_Container WHERE Pallets = 0", CONN)
                Pronumber = cmd.ExecuteScalar
                Dim cmd4 As New OleDb.OleDbCommand("SELECT Pallets FROM inbound WHERE Pronumber = '" & Pronumber & "' ",
                                                   dBaseConnection)

                ' If no inbound row is found, ExecuteScalar returns Nothing, which converts to 0.
                Pallets = cmd4.ExecuteScalar
                If Pallets = 0 Then
                    ' A real count of 0 is stored as 9999 for now, so the row leaves the Pallets =
                    ' 0 set and the next pass moves on to another container.
                    Pallets = 9999
                End If

                'PALLETS WAS FROM INVENTRY LOCATION(1STATS)
                cmd = New SqlClient.SqlCommand("UPDATE IN_Container SET Pallets = '" & Pallets & "' WHERE Pronumber = " & Pronumber & " ", CONN)
                cmd.ExecuteNonQuery()

            Next

            ' Turns the temporary 9999 back into 0 once the loop is done.
            cmd = New SqlClient.SqlCommand("UPDATE IN_Container SET Pallets = 0 WHERE Pallets = 9999 ", CONN)
            cmd.ExecuteNonQuery()

            ListBox1.Items.Add(Now() & " CNTR IMPORTED")

            strSQL = "INSERT INTO Ship_Status (PRONUMBER, OWNER, PONumber, Location) "
            strSQL += "SELECT s.PRONUMBER, s.OWNER, s.PONUMBER, s.Owner_No "
            strSQL += "FROM TSShipping AS s "
            strSQL += "LEFT OUTER JOIN Ship_Status AS t ON s.PRONUMBER = t.PRONUMBER "
            strSQL += "WHERE (t.PRONUMBER IS NULL) "
            cmd = New SqlClient.SqlCommand(strSQL, CONN)
            cmd.ExecuteNonQuery()

            '3: Updating Ship_Status Ship_Date
            strSQL = "UPDATE Ship_Status SET Ship_DATE = "
            strSQL += "(SELECT CONVERT(datetime, SUBSTRING(Ship_Date, 7, 4) + SUBSTRING(Ship_Date, 4, 2) + LEFT(Ship_Date, 2), 120) "
            strSQL += "FROM TSShipping WHERE TSShipping.PRONUMBER = Ship_Status.PRONUMBER) "
            ' Unlike Update_ShipStat, this run fills every null ship date, with no limit of 20.
            strSQL += "WHERE Ship_Status.Ship_Date IS NULL"
            cmd = New SqlClient.SqlCommand(strSQL, CONN)
            cmd.ExecuteNonQuery()

            '4: Updating Ship_Status TS_Count
            strSQL = "UPDATE Ship_Status SET TS_Count = "
            strSQL += "(SELECT Count(*) as Count "
            strSQL += "FROM TSLineitem WHERE TSLineitem.PRONUMBER = Ship_Status.PRONUMBER) "
            strSQL += "WHERE Ship_Status.Ship_Count = 0"
            cmd = New SqlClient.SqlCommand(strSQL, CONN)
            cmd.ExecuteNonQuery()

            ListBox1.Items.Add(Now() & " SHIP STATUS UPDATED!")
            dBaseConnection.Close()

            ' Clears the flag that Timer2_Tick polls and stamps the time.
            cmd = New SqlClient.SqlCommand("UPDATE TSSync SET LTime = GETDATE(), Flag = 0 WHERE ID = '1'", CONN)
            cmd.ExecuteNonQuery()


        Catch ex As Exception
            ' Errors are logged and not rethrown, so RunWorkerCompleted still adds its line to the
            ' list.
            ErrorLog("Form1 BGWORK1 ", ex.ToString)

        Finally

            dBaseConnection.Close()

        End Try

    End Sub

    Private Sub BackgroundWorker1_ProgressChanged(sender As Object, e As System.ComponentModel.ProgressChangedEventArgs) Handles BackgroundWorker1.ProgressChanged

    End Sub

    Private Sub BackgroundWorker1_RunWorkerCompleted(sender As Object, e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles BackgroundWorker1.RunWorkerCompleted

        ' Raised on the UI thread when DoWork ends, whether it finished or stopped at a logged
        ' error.
        ListBox1.Items.Add(Now() & " BGW1 Completed")

    End Sub

    Private Sub Button7_Click(sender As Object, e As EventArgs) Handles Button7.Click
        ListBox1.Items.Clear()
    End Sub


    ''' <summary>
    ''' Does nothing while either worker is busy. Otherwise it runs the once-per-date inventory copy
    ''' and starts the import when TSSync asks for it.
    ''' </summary>
    Private Sub Timer2_Tick(sender As Object, e As EventArgs) Handles Timer2.Tick

        Try
            Dim cmd As SqlCommand
            lblTimer2.Text = DateTime.Now.ToString("hh:mm:ss yyyy-MM-dd")
            If Not BackgroundWorker1.IsBusy And Not BackgroundWorker2.IsBusy Then

                ' Timer1 stays off during this work; the Finally turns it back on, even after an
                ' error.
                Timer1.Enabled = False

                DBopen()

                'LOGIC FOR AUTO INSERT AFTER TRUNCATE EVERY MIDNIGHT
                strSQL = "SELECT Flag FROM TSUpdate_Flag WHERE CONVERT(VARCHAR, Date, 103) = '" & Now.ToString("dd/MM/yyyy", Globalization.CultureInfo.InvariantCulture) & "' "
                cmd = New SqlClient.SqlCommand(strSQL, CONN)

                ' With no row for today, the copy runs and a row with Flag = 1 is inserted. A row
                ' with Flag = False is copied again and set to 1, and a row with Flag = 1 causes
                ' no copy. So the copy runs at most once per date unless the flag is set back to
                ' 0.
                If cmd.ExecuteScalar Is Nothing Then
                    ' If SyncInventory throws, the flag row is neither inserted nor updated, so a
                    ' later tick tries the copy again.
                    SyncInventory()

                    'INSERT new Update_Flag Table Date Flag 1
                    strSQL = "INSERT INTO TSUpdate_Flag (Date, Flag, Last_Trans, Last_Trans_Date)"
                    strSQL += " VALUES (@Date, @Flag, @Trans, @Trans_Date)"
                    cmd = New SqlClient.SqlCommand(strSQL, CONN)
                    cmd.CommandType = CommandType.Text
                    cmd.Parameters.Add("@Date", SqlDbType.SmallDateTime).Value = Now
                    cmd.Parameters.Add("@Flag", SqlDbType.Bit).Value = 1
                    cmd.Parameters.Add("@Trans", SqlDbType.NVarChar, 50).Value = "Inserted"
                    cmd.Parameters.Add("@Trans_Date", SqlDbType.SmallDateTime).Value = Now
                    cmd.ExecuteNonQuery()
                Else
                    If cmd.ExecuteScalar = False Then

                        ' UPDATE Update_Flag Table Date Flag 1
                        SyncInventory()

                        strSQL = "UPDATE TSUpdate_Flag SET Flag = @Flag, Last_Trans = @Trans, Last_Trans_Date = @Trans_Date "
                        strSQL = strSQL & " WHERE CONVERT(VARCHAR, Date, 103) = '" & Now.ToString("dd/MM/yyyy", Globalization.CultureInfo.InvariantCulture) & "' "
                        cmd = New SqlClient.SqlCommand(strSQL, CONN)
                        cmd.Parameters.Add("@Flag", SqlDbType.Bit).Value = 1
                        cmd.Parameters.Add("@Trans", SqlDbType.NVarChar, 50).Value = "Manual Updated"
                        cmd.Parameters.Add("@Trans_Date", SqlDbType.SmallDateTime).Value = Now
                        cmd.ExecuteNonQuery()

                    End If
                End If

                cmd = New SqlClient.SqlCommand("SELECT Flag FROM TSSync WHERE ID = '1'", CONN)

                ' A set TSSync flag is cleared first, and then the import is started.
                If cmd.ExecuteScalar Then
                    'UPDATE FLAG ('1') to( 0)
                    cmd = New SqlClient.SqlCommand("UPDATE TSSync SET LTime = GETDATE(), Flag = 0 WHERE ID = '1'", CONN)
                    cmd.ExecuteNonQuery()

                    ' Started last: the worker shares CONN with this thread.
                    If Not BackgroundWorker1.IsBusy Then
                        BackgroundWorker1.RunWorkerAsync()
                    End If
                End If
                Timer1.Enabled = True ' Enable Timer1 Over Midnight
                Timer1.Start()

            End If

        Catch ex As Exception
            ErrorLog("Form1 TIMER2", ex.ToString)

        Finally
            Timer1.Enabled = True
            Timer1.Start()
        End Try

    End Sub

    Private Sub BackgroundWorker2_DoWork(sender As Object, e As System.ComponentModel.DoWorkEventArgs) Handles BackgroundWorker2.DoWork


    End Sub

    Private Sub SyncInventory()

        ' Opened before the Try, so a failure to open goes straight to the caller without the
        ' cleanup in the Catch.
        dBaseConnection.Open()
        Try
            DBopen()

            ' The table is emptied first. If a later step fails, TSInventory stays empty or partly
            ' filled until a later run succeeds.
            cmd = New SqlCommand("TRUNCATE TABLE TSInventory", CONN)
            cmd.ExecuteNonQuery()

            Olecmd = New OleDb.OleDbCommand("SELECT COUNT(*) FROM inventry", dBaseConnection)
            Dim iResult As Integer = Olecmd.ExecuteScalar()

            strSQL = "SELECT OWNER, ITEM_NUM, LOT_NUM, LOT_EXT, VENDORCODE, VENDORITEM, STATUS, RECV_DATE, "
            strSQL += "UOFM, PALLETS, CUBE, CONTPERPLT, QTY_ONHAND, QTY_SHIP, QTY_RECV, QTY_RESERV, QTY_ADJUST, QTY_AVAIL, TMP_ALLOC, "
            strSQL += "GROSS_WT, TARE_WT, NET_WT, GROSS_EACH, TARE_EACH, NET_EACH, GROSS_EAIN, TARE_EAIN, NET_EAIN, COST_AVG, COST_EACH, "
            strSQL += "CATCH_WT,  PRODUCTION_CODE, PROD_DATE, PROD_SHIFT, EXPIRATION, EXP_ADJUST, CROSS_DOCK,  Location, BUILDING, AISLE, BAY, RACK, "
            strSQL += "BATCHCODE, JOB_NUM, LAST_INVOICE, INBOUND_NO, Dispose, HOLD, HOLD_DATE, HOLD_NOTE, RELEASE_DATE, ENTER_BY, ARCHIVE, TOT_COUNT, "
            strSQL += "CATEGORY, UNIQUECODE, PKEY, TIMESTAMP, LAST_MODBY, LAST_MOD FROM inventry"

            Olecmd = New OleDb.OleDbCommand(strSQL, dBaseConnection)

            reader = Olecmd.ExecuteReader()

            ' With no column mappings, SqlBulkCopy matches columns by position, so the SELECT list
            ' must follow the column order of TSInventory.
            Dim bulk As New SqlBulkCopy(CONN)
            bulk.DestinationTableName = "dbo.[TSInventory]"

            ' A timeout of 0 removes the time limit for copying the whole table.
            bulk.BulkCopyTimeout = 0
            AddHandler bulk.SqlRowsCopied, New SqlRowsCopiedEventHandler(AddressOf OnSqlRowsCopied5)
            ' Label5 is updated through OnSqlRowsCopied5 after every 50 rows.
            bulk.NotifyAfter = 50
            bulk.WriteToServer(reader)
            reader.Close()

            ' Trailing spaces are trimmed from every copied column after the bulk copy.
            strSQL = "UPDATE TSInventory SET OWNER=RTRIM(OWNER), ITEM_NUM=RTRIM(ITEM_NUM), LOT_NUM=RTRIM(LOT_NUM), LOT_EXT=RTRIM(LOT_EXT), "
            strSQL += "VENDORCODE=RTRIM(VENDORCODE), VENDORITEM=RTRIM(VENDORITEM), STATUS=RTRIM(STATUS), RECV_DATE=RTRIM(RECV_DATE), "
            strSQL += "UOFM=RTRIM(UOFM), PALLETS=RTRIM(PALLETS), CUBE=RTRIM(CUBE), CONTPERPLT=RTRIM(CONTPERPLT), QTY_ONHAND=RTRIM(QTY_ONHAND), "
            strSQL += "QTY_SHIP=RTRIM(QTY_SHIP), QTY_RECV=RTRIM(QTY_RECV), QTY_RESERV=RTRIM(QTY_RESERV), QTY_ADJUST=RTRIM(QTY_ADJUST), QTY_AVAIL=RTRIM(QTY_AVAIL), "
            strSQL += "TMP_ALLOC=RTRIM(TMP_ALLOC), GROSS_WT=RTRIM(GROSS_WT), TARE_WT=RTRIM(TARE_WT), NET_WT=RTRIM(NET_WT), GROSS_EACH=RTRIM(GROSS_EACH), "
            strSQL += "TARE_EACH=RTRIM(TARE_EACH), NET_EACH=RTRIM(NET_EACH), GROSS_EAIN=RTRIM(GROSS_EAIN), TARE_EAIN=RTRIM(TARE_EAIN), NET_EAIN=RTRIM(NET_EAIN), "
            strSQL += "COST_AVG=RTRIM(COST_AVG), COST_EACH=RTRIM(COST_EACH), CATCH_WT=RTRIM(CATCH_WT),  PRODUCTION_CODE=RTRIM(PRODUCTION_CODE), "
            strSQL += "PROD_DATE=RTRIM(PROD_DATE), PROD_SHIFT=RTRIM(PROD_SHIFT), EXPIRATION=RTRIM(EXPIRATION),EXP_ADJUST=RTRIM(EXP_ADJUST), "
            strSQL += "CROSS_DOCK=RTRIM(CROSS_DOCK),  Location=RTRIM(Location), BUILDING=RTRIM(BUILDING), AISLE=RTRIM(AISLE), BAY=RTRIM(BAY), RACK=RTRIM(RACK), "
            strSQL += "BATCHCODE=RTRIM(BATCHCODE), JOB_NUM=RTRIM(JOB_NUM), LAST_INVOICE=RTRIM(LAST_INVOICE), INBOUND_NO=RTRIM(INBOUND_NO), Dispose=RTRIM(Dispose), HOLD=RTRIM(HOLD), "
            strSQL += "HOLD_DATE=RTRIM(HOLD_DATE), HOLD_NOTE=RTRIM(HOLD_NOTE), RELEASE_DATE=RTRIM(RELEASE_DATE), ENTER_BY=RTRIM(ENTER_BY), ARCHIVE=RTRIM(ARCHIVE), TOT_COUNT=RTRIM(TOT_COUNT), "
            strSQL += "CATEGORY=RTRIM(CATEGORY), UNIQUECODE=RTRIM(UNIQUECODE), PKEY=RTRIM(PKEY), TIMESTAMP=RTRIM(TIMESTAMP), LAST_MODBY=RTRIM(LAST_MODBY), LAST_MOD=RTRIM(LAST_MOD)"
            cmd = New SqlClient.SqlCommand(strSQL, CONN)
            cmd.ExecuteNonQuery()

            dBaseConnection.Close()
        Catch
            ' The reader and the dBase connection are released, so the next tick can open it again.
            If reader IsNot Nothing Then reader.Close()
            dBaseConnection.Close()
            ' The rethrow lets Timer2_Tick skip writing the daily flag, so the copy is retried.
            Throw
        End Try

        ' Logged only when the copy and the trim both succeeded.
        ListBox1.Items.Add(Now() & " TS INVENTORY UPDATED!")

    End Sub

End Class
