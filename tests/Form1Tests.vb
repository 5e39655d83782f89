Imports BrinoRix

''' <summary>
''' Each test gets a new Form1 over emptied tables, because xunit builds a fresh instance for every
''' test and calls Dispose after it.
''' </summary>
Public Class Form1Tests
    Implements IDisposable

    Private ReadOnly Form As Form1
    ''' <summary>
    ''' Taken before the form is made so that Job_Number checks can accept any date from the start
    ''' of the test to now, even when a run passes midnight.
    ''' </summary>
    Private ReadOnly Began As Date

    Public Sub New()
        Reset()
        Began = Now
        Form = New Form1
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Form.Dispose()
    End Sub

    Private Function Log() As String()
        ' The log lines carry a prefix before their message, so the tests compare only the line
        ' endings or cut the prefix off.
        Return Form.ListBox1.Items.Cast(Of Object).Select(Function(item) item.ToString()).ToArray()
    End Function

    Private Sub Click(button As Button)
        ' Going through OnClick raises the button's Click handlers as a real click would, and Run
        ' gathers any message box texts into Shown.
        Run(button, "OnClick", EventArgs.Empty)
    End Sub

    Private Function Completed() As Boolean
        ' Work done on the BGW1 worker ends asynchronously, so the tests pump messages here for up
        ' to WaitFor's ten seconds before they read any tables.
        Return WaitFor(Function() Log().Any(Function(line) line.EndsWith(" BGW1 Completed")))
    End Function

    <Fact>
    Public Sub Find_Building_maps_the_aisle_letter_to_its_building()
        ' Traced: "D12" gives DRY, "C01" gives CL, "FA" and "M02" both give FZ, and "X1" matches
        ' no building and gives the empty string.
        Assert.Equal({"DRY", "CL", "FZ", "FZ", ""}, {"D12", "C01", "FA", "M02", "X1"}.Select(Function(a) CStr(Form.Find_Building(a))))
    End Sub

    <Fact>
    Public Sub SEARCH_shows_the_dBase_inbound_rows()
        Click(Form.Button1)
        ' The first search runs on an empty inbound table, so the rows the second search shows can
        ' only come from the inserted data.
        Assert.Equal(0, Form.DataGrid1.RowCount)
        DBase("INSERT INTO inbound VALUES (1001, 'ACME', 'PO1', '05/12/2026', 12, 'first'), (1002, 'BETA', 'PO2', '06/12/2026', 3, '')")
        Click(Form.Button1)
        ' The grid columns are expected to follow the inbound fields in order, and the dates to
        ' come back as the same month/day text that was stored.
        Assert.Equal({"Pronumber", "Owner", "PONUMBER", "RECV_Date", "Pallets", "Comments"}, Form.DataGrid1.Columns.Cast(Of DataGridViewColumn).Select(Function(c) c.Name))
        Assert.Equal({"1001|ACME|PO1|05/12/2026|12|first", "1002|BETA|PO2|06/12/2026|3|"},
                     Form.DataGrid1.Rows.Cast(Of DataGridViewRow).Select(Function(r) String.Join("|", r.Cells.Cast(Of DataGridViewCell).Select(Function(c) c.Value))))
    End Sub

    <Fact>
    Public Sub SYNC_START_imports_containers_and_ship_status()
        ' Each entry is PRONUMBER|RECV_DATE|ISContainer, and 1004, with ISContainer 0, is expected
        ' to be missing from IN_Container.
        For Each entry In {"1001|05/12/2026|1", "1002|06/12/2026|1", "1003|07/12/2026|1", "1004|08/12/2026|0"}
            Dim f = entry.Split("|"c)
            Sql("INSERT INTO TSInbound (PRONUMBER, OWNER, RECV_DATE, ISContainer) VALUES (@p0, 'ACME', @p1, @p2)", CInt(f(0)), f(1), CInt(f(2)))
        Next
        ' In the expected rows, 1001 takes ROY CENTRE from inventry, 1002 shows N/A although its
        ' inventry row says DOCK 4, and 1003 has no row, so its location is empty and Loc_Check is
        ' False.
        DBase("INSERT INTO inventry (INBOUND_NO, Location) VALUES ('1001', 'ROY CENTRE'), ('1002', 'DOCK 4')")
        DBase("INSERT INTO inbound (Pronumber, Pallets) VALUES (1001, 12), (1002, 0)")
        Sql("INSERT INTO TSShipping (PRONUMBER, OWNER, PONUMBER, Owner_No, Ship_Date) VALUES (2001, 'ACME', 'PO9', 'O9', '03/12/2026')")
        ' The two line items for shipment 2001 are counted into TS_Count 2 on its Ship_Status row.
        Sql("INSERT INTO TSLineitem (PRONUMBER) VALUES (2001)")
        Sql("INSERT INTO TSLineitem (PRONUMBER) VALUES (2001)")
        ' The flag is raised before the click and is expected to be False again once the worker
        ' completes.
        Sql("UPDATE TSSync SET Flag = 1")
        Click(Form.Button4)
        Assert.True(Completed())
        ' The dates are formatted as yyyy-MM-dd, so the check does not depend on culture, and the
        ' stored text "05/12/2026" is expected back as 5 December, with the day first.
        Dim containers = Rows("SELECT PRONUMBER, RECV_DATE, Location, Loc_Check, PALLETS FROM IN_Container ORDER BY PRONUMBER").Cast(Of DataRow).
            Select(Function(r) String.Join("|", r(0), CDate(r(1)).ToString("yyyy-MM-dd"), r(2), r(3), r(4)))
        Assert.Equal({"1001|2026-12-05|ROY CENTRE|True|12", "1002|2026-12-06|N/A|True|0", "1003|2026-12-07||False|0"}, containers)
        Dim ship = Rows("SELECT PRONUMBER, Ship_Date, TS_Count FROM Ship_Status")(0)
        Assert.Equal({2001, CObj(#12/3/2026#), 2}, ship.ItemArray)
        Assert.Equal(False, Sql("SELECT Flag FROM TSSync"))
        ' Everything up to the first space after the first colon is cut off, so only the three
        ' messages and their order are compared.
        Assert.Equal({" CNTR IMPORTED", " SHIP STATUS UPDATED!", " BGW1 Completed"}, Log().Select(Function(line) line.Substring(line.IndexOf(" "c, line.IndexOf(":"c)))))
    End Sub

    <Fact>
    Public Sub TIMER_TGL_counts_down_and_the_45th_tick_writes_scanned_corrections_to_dBase()
        ' C1 was scanned from D11001, which matches the L1 row at aisle D11, bay 001. After the
        ' 45th tick, that row is expected at D12/045 in building DRY.
        Sql("INSERT INTO Inventory (Barcode, Lot_No, Lot_Ext, Qty, Location, Aisle, Bay) VALUES ('C1', 'L1', 0, 10, 'ROY CENTRE', 'D12', '045')")
        Sql("INSERT INTO Location (Barcode, Old_Location, Input_Check) VALUES ('C1', 'D11001', 1)")
        DBase("INSERT INTO inventry (LOT_NUM, LOT_EXT, CONTPERPLT, QTY_AVAIL, AISLE, BAY) VALUES ('L1', '', 10, 5, 'D11', '001')")
        DBase("INSERT INTO inbndlst (lot_num, lot_ext) VALUES ('L1', '')")
        ' The second pass finds the extension that stands at the old location.
        Sql("INSERT INTO Inventory (Barcode, Lot_No, Lot_Ext, Qty, Location, Aisle, Bay) VALUES ('C2', 'L2', 1, 10, 'ROY CENTRE', 'F10', '020')")
        ' L2 has extensions 1 and 4. Only extension 4 is expected to move to F10/020 and to be
        ' recorded as C2's Diff_Ext, while extension 1 stays at D30/001.
        Sql("INSERT INTO Location (Barcode, Old_Location, Input_Check) VALUES ('C2', 'D20003', 1)")
        DBase("INSERT INTO inventry (LOT_NUM, LOT_EXT, CONTPERPLT, QTY_AVAIL, AISLE, BAY) VALUES ('L2', '1', 10, 5, 'D30', '001'), ('L2', '4', 10, 3, 'D2', '000')")
        DBase("INSERT INTO inbndlst (lot_num, lot_ext) VALUES ('L2', '4')")
        ' Moved to a centre: no aisle or bay, and the building stays as it was.
        Sql("INSERT INTO Inventory (Barcode, Lot_No, Lot_Ext, Qty, Location) VALUES ('C3', 'L3', 0, 10, 'FRASERWOOD CENTRE')")
        ' L3 moves into FRASERWOOD CENTRE, so its inventry aisle and bay are expected empty and
        ' its inbndlst building is expected to stay DRY.
        Sql("INSERT INTO Location (Barcode, Old_Location, Input_Check) VALUES ('C3', 'D40001', 1)")
        DBase("INSERT INTO inventry (LOT_NUM, LOT_EXT, CONTPERPLT, QTY_AVAIL, BUILDING, AISLE, BAY) VALUES ('L3', '', 10, 5, 'DRY', 'D40', '001')")
        DBase("INSERT INTO inbndlst (lot_num, lot_ext, building) VALUES ('L3', '', 'DRY')")
        Click(Form.Button2)
        ' The first click only starts the countdown, which shows 44 ticks remaining.
        Assert.Equal("REMAINING : 44", Form.lblTimer.Text)
        ' Setting the private counter to 44 makes the next click act as the 45th tick, so the test
        ' does not wait out the countdown.
        SetField(Form, "TimerCounter", 44)
        Click(Form.Button2)
        Assert.True(Completed())
        Assert.EndsWith(" Location UPDATED", Log().First())
        Assert.Equal({"L1||ROY CENTRE|DRY|D12|045", "L2|4|ROY CENTRE|FZ|F10|020", "L3||FRASERWOOD CENTRE|DRY||"},
                     DBase("SELECT lot_num, lot_ext, location, building, Aisle, Bay FROM inbndlst ORDER BY lot_num").Cast(Of DataRow).Select(Function(r) String.Join("|", r.ItemArray)))
        Assert.Equal({"L1||D12|045", "L2|1|D30|001", "L2|4|F10|020", "L3|||"},
                     DBase("SELECT LOT_NUM, LOT_EXT, AISLE, BAY FROM inventry ORDER BY LOT_NUM, LOT_EXT").Cast(Of DataRow).Select(Function(r) String.Join("|", r.ItemArray)))
        ' After the tick, no scan may still have Input_Check 1, and each Job_Number must be a date
        ' within the run.
        Assert.Equal(0L, Sql("SELECT COUNT(*) FROM Location WHERE Input_Check = 1 OR Job_Number NOT BETWEEN @p0 AND @p1", Began.ToString("yyyyMMdd"), Now.ToString("yyyyMMdd")))
        Assert.Equal("4", Sql("SELECT Diff_Ext FROM Inventory WHERE Barcode = 'C2'"))
    End Sub

    <Fact>
    Public Sub SEARCH_and_the_45th_tick_each_fill_the_grid_with_their_own_columns()
        DBase("INSERT INTO inbound VALUES (1001, 'ACME', 'PO1', '05/12/2026', 12, 'first')")
        Sql("INSERT INTO Inventory (Barcode, Lot_No, Lot_Ext, Qty, Location, Aisle, Bay) VALUES ('C1', 'L1', 0, 10, 'ROY CENTRE', 'D12', '045')")
        Sql("INSERT INTO Location (Barcode, Old_Location, Input_Check) VALUES ('C1', 'D11001', 1)")
        DBase("INSERT INTO inventry (LOT_NUM, LOT_EXT, CONTPERPLT, QTY_AVAIL, AISLE, BAY) VALUES ('L1', '', 10, 5, 'D11', '001')")
        ' The grid is filled by SEARCH first. Whatever the 45th tick then does, a later SEARCH
        ' must rebuild the six inbound columns and their row.
        Click(Form.Button1)
        SetField(Form, "TimerCounter", 44)
        Click(Form.Button2)
        Assert.True(Completed())
        Assert.Equal("D12|045", String.Join("|", DBase("SELECT AISLE, BAY FROM inventry")(0).ItemArray))
        Assert.Equal(0L, Sql("SELECT COUNT(*) FROM Location WHERE Input_Check = 1"))
        Click(Form.Button1)
        Assert.Equal(6, Form.DataGrid1.ColumnCount)
        Assert.Equal("1001|ACME|PO1|05/12/2026|12|first", String.Join("|", Form.DataGrid1.Rows(0).Cells.Cast(Of DataGridViewCell).Select(Function(c) c.Value)))
    End Sub

    <Fact>
    Public Sub Timer2_copies_dBase_inventory_once_a_day_and_runs_the_flagged_sync()
        For i = 1 To 50
            ' The OWNER values carry trailing spaces, and the copy is expected to store them
            ' trimmed to 'ACME', with QTY_AVAIL compared as the text '5'.
            DBase("INSERT INTO inventry (OWNER, LOT_NUM, QTY_AVAIL) VALUES ('ACME   ', ?, 5)", "L" & i)
        Next
        ' The tick handler is called directly instead of waiting for the timer.
        Run(Form, "Timer2_Tick", Form, EventArgs.Empty)
        Assert.Equal("TSInventory Copied 50 so far...", Form.Label5.Text)
        Assert.Equal(50, Sql("SELECT COUNT(*) FROM TSInventory WHERE OWNER = 'ACME' AND QTY_AVAIL = '5'"))
        ' A TSUpdate_Flag row with Flag True and Last_Trans 'Inserted' marks that the day's copy
        ' was done.
        Assert.Equal("True|Inserted", String.Join("|", Rows("SELECT Flag, Last_Trans FROM TSUpdate_Flag")(0).ItemArray))
        ' With inventry emptied, a second tick that copied again would change the count.
        ' TSInventory must still hold 50 rows, while the raised sync flag is expected to be
        ' lowered.
        DBase("DELETE FROM inventry")
        Sql("UPDATE TSSync SET Flag = 1")
        Run(Form, "Timer2_Tick", Form, EventArgs.Empty)
        Assert.True(Completed())
        Assert.Equal(50, Sql("SELECT COUNT(*) FROM TSInventory"))
        Assert.Equal(False, Sql("SELECT Flag FROM TSSync"))
    End Sub

    <Fact>
    Public Sub Timer2_tries_the_daily_copy_again_after_it_failed()
        DBase("INSERT INTO inventry (OWNER, LOT_NUM, QTY_AVAIL) VALUES ('ACME', 'L1', 5)")
        ' Renaming LAST_MOD makes the copy fail. The Finally block renames it back even if Run
        ' throws, so later tests find the table whole.
        Sql("ALTER TABLE TSInventory RENAME COLUMN LAST_MOD TO LAST_MOD_AWAY")
        Try
            Run(Form, "Timer2_Tick", Form, EventArgs.Empty)
        Finally
            Sql("ALTER TABLE TSInventory RENAME COLUMN LAST_MOD_AWAY TO LAST_MOD")
        End Try
        ' The failure is posted to the errorlog hook with "Form1 TIMER2" as its stack trace.
        Assert.StartsWith("POST /errorlog {""appName"":""BrinoRix"",""stackTrace"":""Form1 TIMER2"",", Hooks().Single())
        ' No flag row is written after a failure, which is why the next tick copies again and then
        ' succeeds.
        Assert.Equal(0, Rows("SELECT Flag FROM TSUpdate_Flag").Count)
        Run(Form, "Timer2_Tick", Form, EventArgs.Empty)
        Assert.Equal("True|Inserted", String.Join("|", Rows("SELECT Flag, Last_Trans FROM TSUpdate_Flag")(0).ItemArray))
        Assert.Equal("ACME", Sql("SELECT OWNER FROM TSInventory"))
    End Sub

    <Fact>
    Public Sub CLEAR_LOG_empties_the_log()
        ' An item is added first so that the clear has something to remove.
        Form.ListBox1.Items.Add("line")
        Click(Form.Button7)
        Assert.Empty(Log())
    End Sub
End Class
