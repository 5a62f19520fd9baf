''' <summary>
''' Runs the application through its real startup, closes the main window on the first idle tick so
''' that Run returns, and counts SettingsSaving events to check one save at shutdown and none once
''' SaveMySettingsOnExit is cleared.
''' </summary>
Public Class AppTests
    Private Shared Function SavesOnRun() As Integer
        Dim saves = 0
        ' Read the instance without My.Settings, so that only the program's start hooks the auto-save.
        Dim settings As Global.My.MySettings = GetType(Global.My.MySettings).GetField("defaultInstance",
            Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static).GetValue(Nothing)
        AddHandler settings.SettingsSaving, Sub() saves += 1
        Dim closeForm As EventHandler = Sub() Global.My.Application.OpenForms(0).Close()
        AddHandler System.Windows.Forms.Application.Idle, closeForm
        Try
            Global.My.Application.Run(New String() {})
        Finally
            ' Without this, the handlers from earlier runs would pile up on the shared Idle event.
            RemoveHandler System.Windows.Forms.Application.Idle, closeForm
        End Try
        Return saves
    End Function

    <Fact>
    Public Sub ClosingTheMainWindowSavesSettingsOnlyWhenAsked()
        Assert.Equal(1, SavesOnRun())
        Global.My.Application.SaveMySettingsOnExit = False
        Assert.Equal(0, SavesOnRun())
    End Sub
End Class
