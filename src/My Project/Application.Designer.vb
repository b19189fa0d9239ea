Namespace My

    ''' <summary>
    ''' Starts the program through the VB application framework: FormMain is the main form, and the
    ''' program ends when it closes.
    ''' </summary>
    Partial Friend Class MyApplication

        Public Sub New()
            MyBase.New(Global.Microsoft.VisualBasic.ApplicationServices.AuthenticationMode.Windows)
            Me.ShutdownStyle = Global.Microsoft.VisualBasic.ApplicationServices.ShutdownMode.AfterMainFormCloses
        End Sub

        Protected Overrides Sub OnCreateMainForm()
            Me.MainForm = Global.DocxXRecovery.FormMain
        End Sub

    End Class

End Namespace
