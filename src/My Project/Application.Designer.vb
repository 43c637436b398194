'------------------------------------------------------------------------------
' The Visual Basic application framework's settings for this program: it opens
' frmMain and, by the framework's default, ends when frmMain closes.
'------------------------------------------------------------------------------

Namespace My

    Partial Friend Class MyApplication

        <Global.System.Diagnostics.DebuggerStepThroughAttribute()>
        Protected Overrides Sub OnCreateMainForm()
            Me.MainForm = Global.SwimDBDowngrader.frmMain
        End Sub
    End Class
End Namespace
