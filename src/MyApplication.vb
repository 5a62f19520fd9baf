Namespace My
    Partial Friend Class MyApplication
        Public Sub New()
            MyBase.New(AuthenticationMode.Windows)
            ' The application framework saves My.Settings at shutdown only while this is True.
            Me.SaveMySettingsOnExit = True
        End Sub

        Protected Overrides Sub OnCreateMainForm()
            ' Rereads stored settings before the main form is created.
            My.Settings.Reload()
            Me.MainForm = New Form()
        End Sub
    End Class
End Namespace
