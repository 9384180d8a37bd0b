Option Strict On
Option Explicit On


Namespace My

    'My.Application: the compiler's Sub Main runs it, and it opens Form1 as the main form.
    Partial Friend Class MyApplication

        <Global.System.Diagnostics.DebuggerStepThroughAttribute()> _
        Protected Overrides Sub OnCreateMainForm()
            Me.MainForm = Global.ImageAvgColor.Form1
        End Sub
    End Class
End Namespace
