Namespace My

    'The application framework's start: frmMain unless the first argument names frmLogin or Form1.
    Partial Friend Class MyApplication

        <Global.System.Diagnostics.DebuggerStepThroughAttribute()>
        Public Sub New()
            MyBase.New(Global.Microsoft.VisualBasic.ApplicationServices.AuthenticationMode.Windows)
            Me.IsSingleInstance = False
            Me.EnableVisualStyles = True
            Me.SaveMySettingsOnExit = True
            Me.ShutDownStyle = Global.Microsoft.VisualBasic.ApplicationServices.ShutdownMode.AfterMainFormCloses
        End Sub

        <Global.System.Diagnostics.DebuggerStepThroughAttribute()>
        Protected Overrides Sub OnCreateMainForm()
            Select Case If(Me.CommandLineArgs.Count > 0, Me.CommandLineArgs(0), "")
                Case "frmLogin"
                    Me.MainForm = Global.BrinoRix.frmLogin
                Case "Form1"
                    Me.MainForm = Global.BrinoRix.Form1
                Case Else
                    Me.MainForm = Global.BrinoRix.frmMain
            End Select
        End Sub
    End Class
End Namespace
