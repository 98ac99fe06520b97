Imports SenseConfig

Public Class SettingsTests
    <Fact>
    Public Sub GetSettingsCreatesDefaultsAndReadsThemBack()
        Dim sDir As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
        ' An empty folder, so GetSettings finds no settings file.
        Directory.CreateDirectory(sDir)
        Try
            Dim cPanel As New clsPanelData, cTheme As New clsThemeData
            Dim cMain As New clsMainProcess(New clsImageData, cTheme, cPanel, New clsMenuData, New clsPanelData, New ProgressBar, New Label)
            cMain.MobileSensePath = sDir
            cMain.GetImages()
            cMain.GetSettings()

            ' With no file, defaults are written: 45 panels, each with Theme 1.
            Assert.True(File.Exists(Path.Combine(sDir, "Config", "Settings.xml")))
            Assert.Equal(45, cPanel.Count)
            Assert.Equal("Theme 1", cTheme(0).Name)

            Dim cPanel2 As New clsPanelData, cTheme2 As New clsThemeData
            ' A second process with fresh collections reads back the file just written.
            Dim cMain2 As New clsMainProcess(New clsImageData, cTheme2, cPanel2, New clsMenuData, New clsPanelData, New ProgressBar, New Label)
            cMain2.MobileSensePath = sDir
            cMain2.GetSettings()
            Assert.Equal(45, cPanel2.Count)
            ' Index 44 is the last of the 45 panels; its theme comes back from the file as Theme
            ' 1.
            Assert.Equal("Theme 1", cPanel2(44).Theme.Name)
        Finally
            Directory.Delete(sDir, True)
        End Try
    End Sub
End Class
