Imports BrinoRix

Public Class FrmMainTests
    Implements IDisposable

    Private ReadOnly Form As frmMain
    Private ReadOnly Began As Date

    Public Sub New()
        Reset()
        Began = Now
        Form = New frmMain
        Form.CheckBox1.Checked = False
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Form.Dispose()
    End Sub

    Private Function Log() As String()
        ' The items are cast straight to String, so every log entry here must be a string.
        Return Form.ListBox1.Items.Cast(Of String).ToArray()
    End Function

    <Fact>
    Public Sub Find_Building_maps_the_aisle_letter_to_its_building()
        Assert.Equal({"DRY", "CL", "FZ", "FZ", ""}, {"D12", "C01", "FA", "M02", "X1"}.Select(Function(a) CStr(Form.Find_Building(a))))
    End Sub

    <Fact>
    Public Sub Check_Sync_Time_sends_at_most_two_warnings_a_day_in_working_hours()
        ' TelegramLog.txt keeps the day's count of warnings sent. Deleting it lets the test start
        ' from zero.
        Dim logPath = IO.Path.Combine(Application.StartupPath, "TelegramLog.txt")
        IO.File.Delete(logPath)
        ' A last sync three hours ago makes the sync count as delayed.
        Sql("UPDATE TSSync SET Ltime = @p0 WHERE ID = 1", Now.AddHours(-3))
        For i = 1 To 3
            Run(Form, "Check_Sync_Time")
        Next
        ' The result depends on the clock. From 07:00 to 17:59, the first two checks send a
        ' warning and the third is skipped; outside those hours, nothing is sent.
        If Now.Hour >= 7 AndAlso Now.Hour < 18 Then
            Dim sent = Hooks(2)
            Assert.Equal(2, sent.Length)
            Assert.All(sent, Sub(line) Assert.StartsWith("GET /botYOUR_BOT_TOKEN/sendMessage?chat_id=YOUR_CHAT_ID&text=%5BWARNING%5D%20ZENMEZO%20SYNC%20Delayed", line))
            ' The text is URL-encoded, so "3%20hours%20ago" reads "3 hours ago".
            Assert.Contains("3%20hours%20ago", sent(0))
            ' The file holds the date and the count, as in "yyyy-MM-dd|2".
            Assert.Equal(Now.ToString("yyyy-MM-dd") & "|2", IO.File.ReadAllText(logPath))
            Assert.EndsWith(" - Telegram skipped (Daily limit reached)", Log().Last())
        Else
            Assert.Empty(Hooks(0))
            Assert.EndsWith(" - Telegram skipped (Outside working hours 07~18)", Log().Last())
        End If
    End Sub

    <Fact>
    Public Sub Check_Sync_Time_sends_nothing_after_a_recent_sync()
        ' A sync 30 minutes ago is recent enough that nothing is sent and nothing is logged.
        Sql("UPDATE TSSync SET Ltime = @p0 WHERE ID = 1", Now.AddMinutes(-30))
        Run(Form, "Check_Sync_Time")
        Assert.Empty(Hooks(0))
        Assert.Empty(Log())
    End Sub

    <Fact>
    Public Sub Location_Table_reports_and_deletes_duplicates_and_derives_aisle_bay_and_centre()
        ' B4's Inventory row supplies CALGARY CENTRE as the Centre of its scan.
        Sql("INSERT INTO Inventory (Barcode, Location) VALUES ('B4', 'CALGARY CENTRE')")
        ' Traced: B1's second scan, Loc_ID 2, is posted as a duplicate and deleted. D12045 splits
        ' into D12 and 045, FA0123 into FA and 0123, FA012 into FA and 012, CA012C is expected as
        ' CA and 0123, and ROY CENTRE leaves the aisle and bay empty.
        For Each entry In {"B1|D12045", "B1|D12045", "B2|FA0123", "B3|FA012", "B4|CA012C", "B5|ROY CENTRE"}
            Sql("INSERT INTO Location (Barcode, New_Location, ZENMEZO_Check) VALUES (@p0, @p1, 1)", entry.Split("|"c)(0), entry.Split("|"c)(1))
        Next
        Run(Form, "Location_Table")
        Assert.Empty(Shown)
        Assert.Equal("POST /duplicates {""rows"":[{""Loc_ID"":""2"",""Barcode"":""B1"",""New_Location"":""D12045"",""Date"":""""}]}", Hooks().Single())
        Dim derived = Rows("SELECT Loc_ID, Aisle, Bay, Centre FROM Location ORDER BY Loc_ID").Cast(Of DataRow).Select(Function(r) String.Join("/", r.ItemArray))
        Assert.Equal({"1/D12/045/", "3/FA/0123/", "4/FA/012/", "5/CA/0123/CALGARY CENTRE", "6///"}, derived)
    End Sub

    Private Sub Scan(barcode As String, newLocation As String, oldLocation As String, Optional inputCheck As Integer = 0, Optional zenmezoCheck As Integer = 1)
        ' Input_Check defaults to 0 and ZENMEZO_Check to 1.
        Sql("INSERT INTO Location (Barcode, New_Location, Old_Location, Input_Check, ZENMEZO_Check) VALUES (@p0, @p1, @p2, @p3, @p4)",
            barcode, newLocation, oldLocation, inputCheck, zenmezoCheck)
    End Sub

    Private Sub Stock(barcode As String, lot As String, ext As Integer, location As String, aisle As String, bay As String, Optional qty As Integer = 10, Optional diffExt As String = "")
        ' Qty is always 10, and the qty argument sets only Current_Qty.
        Sql("INSERT INTO Inventory (Barcode, Lot_No, Lot_Ext, Qty, Current_Qty, Location, Aisle, Bay, Diff_Ext) VALUES (@p0, @p1, @p2, 10, @p3, @p4, @p5, @p6, @p7)",
            barcode, lot, ext, qty, location, aisle, bay, diffExt)
    End Sub

    ' Closed during the test: Job_Number is the date of the run, which may pass midnight.
    Private Function Closed(barcode As String) As Boolean
        ' MAX gives DBNull when no closed scan of the barcode matches.
        Return Sql("SELECT MAX(Loc_ID) FROM Location WHERE Barcode = @p0 AND ZENMEZO_Check = 0 AND Job_Number BETWEEN @p1 AND @p2",
                   barcode, Began.ToString("yyyyMMdd"), Now.ToString("yyyyMMdd")) IsNot DBNull.Value
    End Function

    Private Function Logged() As String()
        Return Rows("SELECT Lot_No, Action, Location FROM Location_Log ORDER BY Log_ID").Cast(Of DataRow).Select(Function(r) String.Join("/", r.ItemArray)).ToArray()
    End Function

    <Fact>
    Public Sub LOCATION_UPDATE_moves_to_a_centre_closes_sold_out_lots_and_leaves_unmatched_scans()
        ' Traced: R1 moves to ROY CENTRE, so its aisle and bay are emptied and it is logged as a
        ' Centre Move. A1 has Current_Qty 0, so it is closed as ALL OUT #5.
        Stock("R1", "L1", 0, "FRASERWOOD CENTRE", "D11", "001")
        Scan("R1", "ROY CENTRE", "")
        Stock("A1", "L2", 0, "ROY CENTRE", "D11", "002", qty:=0)
        Scan("A1", "D12045", "")
        Stock("U1", "L7", 0, "FRASERWOOD CENTRE", "D41", "001")
        ' The old location D99999 matches no place where U1 stands, so the scan stays open and
        ' nothing is logged for it.
        Scan("U1", "D40001", "D99999")
        ' Stock that has no aisle or bay yet is not where the scan says it was.
        Sql("INSERT INTO Inventory (Barcode, Lot_No, Qty, Current_Qty, Location, Aisle, Bay) VALUES ('U2', 'L8', 10, 10, 'FRASERWOOD CENTRE', NULL, NULL)")
        ' U2 has no aisle or bay, so an old location of D41001 cannot match it either.
        Scan("U2", "D42001", "D41001")
        Run(Form, "LOCATION_UPDATE")
        Assert.Equal("ROY CENTRE//", String.Join("/", Rows("SELECT Location, Aisle, Bay FROM Inventory WHERE Barcode = 'R1'")(0).ItemArray))
        Assert.True(Closed("R1"))
        Assert.True(Closed("A1"))
        Assert.False(Closed("U1") OrElse Closed("U2"))
        Assert.Equal({"R1/Centre Move/ROY CENTRE", "A1/ALL OUT #5/D12045"}, Logged())
        Assert.EndsWith(" - LOCATION UPDATE FINISHED", Log().Last())
    End Sub

    <Fact>
    Public Sub LOCATION_UPDATE_applies_same_ext_diff_ext_and_different_ext_moves()
        ' #1: the old location comes from the barcode's earlier scan.
        Stock("S1", "L3", 1, "ROY CENTRE", "D11", "002")
        ' This earlier closed scan, with ZENMEZO_Check 0, supplies D11002, which is then written
        ' onto the later scan, Loc_ID 2, as its old location.
        Scan("S1", "D11002", "", zenmezoCheck:=0)
        Scan("S1", "D13050", "", inputCheck:=1)
        ' #2: another row of the lot carries this extension as its Diff_Ext.
        Stock("S3", "L5", 2, "ROY CENTRE", "D20", "001")
        ' S3b, extension 5, carries Diff_Ext "2" and stands at D21/001, where S3 was scanned from.
        ' S3b is expected to move to D22/003 while S3 stays put.
        Stock("S3b", "L5", 5, "ROY CENTRE", "D21", "001", diffExt:="2")
        Scan("S3", "D22003", "D21001")
        ' #3: the highest extension of the lot found at the old location.
        Stock("S4", "L6", 1, "ROY CENTRE", "D30", "001")
        Stock("S4b", "L6", 3, "ROY CENTRE", "D31", "0002")
        ' S4b, extension 3, stands at D31/0002. It takes the new place, S4's Diff_Ext becomes "3",
        ' and the move is logged as "DIFFERENT EXT #4".
        Scan("S4", "D32045", "D310002")
        ' Scanned twice, but neither scan is processed yet: the old location stays as scanned.
        Scan("S5", "D50001", "")
        ' Neither S5 scan is closed, so this one keeps the old location D40001 as it was entered.
        Scan("S5", "D50002", "D40001", inputCheck:=1)
        Run(Form, "LOCATION_UPDATE")
        Dim places = Rows("SELECT Barcode, Aisle, Bay, Diff_Ext FROM Inventory ORDER BY Barcode").Cast(Of DataRow).Select(Function(r) String.Join("/", r.ItemArray))
        Assert.Equal({"S1/D13/050/", "S3/D20/001/", "S3b/D22/003/2", "S4/D30/001/3", "S4b/D32/045/"}, places)
        Assert.Equal("D11002", Sql("SELECT Old_Location FROM Location WHERE Loc_ID = 2"))
        Assert.Equal("D40001", Sql("SELECT Old_Location FROM Location WHERE Barcode = 'S5' AND New_Location = 'D50002'"))
        Assert.True(Closed("S1") AndAlso Closed("S3") AndAlso Closed("S4"))
        Assert.Equal({"S1/SAME EXT #1/D13050", "S3/DIFF_Ext #2/D22003", "S4/DIFFERENT EXT #4/D32045"}, Logged())
    End Sub

    <Fact>
    Public Sub Ship_Stat_adds_new_shipments_with_their_date_and_item_count()
        ' Ship_Stat runs twice to show that a shipment is added only once. Owner_No is expected to
        ' land in the Location column.
        Sql("INSERT INTO Shipping (PRONUMBER, OWNER, PONUMBER, Owner_No, Ship_Date) VALUES (101, 'ACME', 'PO1', 'O1', '2026-12-01')")
        Sql("INSERT INTO Ship_Item (PRONUMBER) VALUES (101)")
        Sql("INSERT INTO Ship_Item (PRONUMBER) VALUES (101)")
        Run(Form, "Ship_Stat")
        Run(Form, "Ship_Stat")
        Dim row = Rows("SELECT PRONUMBER, OWNER, PONumber, Location, Ship_Date, TS_Count FROM Ship_Status").Cast(Of DataRow).Single()
        Assert.Equal({101, "ACME", "PO1", "O1", CObj(#12/1/2026#), 2}, row.ItemArray)
    End Sub

    <Fact>
    Public Sub SYNC_START_runs_the_whole_sync_and_stamps_the_sync_time()
        Sql("UPDATE TSSync SET Ltime = @p0 WHERE ID = 1", Now.AddMinutes(-30))
        Run(Form.Button1, "OnClick", EventArgs.Empty)
        ' A sync that succeeds stamps Ltime with the current time.
        Assert.True(CDate(Sql("SELECT Ltime FROM TSSync WHERE ID = 1")) > Now.AddMinutes(-1))
        Assert.EndsWith(" - FORM LOADED", Log().First())
        Assert.EndsWith(" - ALL PROCESS FINISHED", Log().Last())
    End Sub

    <Fact>
    Public Sub A_failing_step_goes_to_the_error_log_and_the_sync_time_stays()
        ' Within the hour, so no delay warning goes out whatever the time of day.
        Dim lastSync = Today.AddHours(Now.Hour)
        ' The hour is started from Today so that the stored value can be compared exactly
        ' afterwards.
        Sql("UPDATE TSSync SET Ltime = @p0 WHERE ID = 1", lastSync)
        ' Renaming Ship_Item makes a sync step fail. The Finally block restores it for later
        ' tests.
        Sql("ALTER TABLE Ship_Item RENAME TO Ship_Item_Away")
        Try
            Run(Form, "frmMain_Shown", Form, EventArgs.Empty)
        Finally
            Sql("ALTER TABLE Ship_Item_Away RENAME TO Ship_Item")
        End Try
        ' Exactly one error is posted, reported under "SYNC Location UPDATE".
        Assert.StartsWith("POST /errorlog {""appName"":""BrinoRix"",""stackTrace"":""SYNC Location UPDATE"",", Hooks().Single())
        ' After a failure, Ltime keeps its earlier value and ALL PROCESS FINISHED is never logged.
        Assert.Equal(lastSync, Sql("SELECT Ltime FROM TSSync WHERE ID = 1"))
        Assert.DoesNotContain(Log(), Function(line) line.EndsWith("ALL PROCESS FINISHED"))
    End Sub
End Class
