Imports BrinoRix

Public Class Module1Tests
    Public Sub New()
        Reset()
    End Sub

    <Fact>
    Public Sub Location_Log_writes_the_move_with_a_whole_minute_date()
        ' The date is expected truncated to the minute, with Second at 0, and within one minute of
        ' now.
        Module1.Location_Log(7, "LOT1", "SAME EXT #1", "D12045")
        Dim row = Rows("SELECT Loc_ID, Lot_No, Action, Location, Date FROM Location_Log")(0)
        Assert.Equal({7, "LOT1", "SAME EXT #1", "D12045"}, {row(0), row(1), row(2), row(3)})
        Assert.Equal(0, CDate(row(4)).Second)
        Assert.True(Math.Abs((CDate(row(4)) - Now).TotalMinutes) <= 1)
    End Sub

    <Fact>
    Public Sub User_Log_writes_the_user_the_machine_and_the_action()
        ' User_Log reads the user from these module-wide values, not from a parameter.
        Module1.User_ID = 3
        Module1.Username = "bob"
        Module1.User_Log("IN v1.00")
        Dim row = Rows("SELECT User_ID, User_Name, Station, Action FROM User_Log")(0)
        Assert.Equal({3, "bob", Environment.MachineName, "IN v1.00"}, row.ItemArray)
    End Sub

    <Fact>
    Public Sub ErrorLog_posts_the_error_to_the_error_log_hook()
        ' The error is posted as JSON to /errorlog. The userName field starts with "-" and gives
        ' the user and machine names.
        Module1.ErrorLog("Form1 TIMER2", "boom")
        Dim line = Hooks().Single()
        Assert.StartsWith("POST /errorlog ", line)
        Assert.Contains("""appName"":""BrinoRix""", line)
        Assert.Contains("""stackTrace"":""Form1 TIMER2"",""errorMessage"":""boom""", line)
        Assert.Contains("""userName"":""-" & Environment.UserName & " (" & Environment.MachineName & ")""", line)
    End Sub
End Class
