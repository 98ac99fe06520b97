Imports SenseConfig

''' <summary>Rules the jobs rest on.</summary>
Public Class RuleTests
    <Fact>
    Public Sub BackgroundArchiveIsRebuiltOnlyWhenTheSetOfImagesChanges()
        Using dev As New Device()
            Dim sZip As String = Path.Combine(dev.SensePath, "mobilesense_backgrounds.zip")
            ' An old timestamp that any rebuild of the archive would overwrite.
            Dim dtOld As New Date(2000, 1, 1)
            Dim frm As frmMain = Device.OpenMain()
            ' The first apply builds the archive from the images the themes use.
            Device.Answering(Device.Yes, AddressOf frm.mnuApply.PerformClick)
            File.SetLastWriteTime(sZip, dtOld)
            ' A second apply with the same images must leave the archive untouched, so its time
            ' stays old.
            Device.Answering(Device.Yes, AddressOf frm.mnuApply.PerformClick)
            Assert.Equal(dtOld, File.GetLastWriteTime(sZip))

            ' Index 1 is the Themes tab; FocusedItem chooses the theme that the menu items act on.
            frm.tabMain.SelectedIndex = 1
            frm.listTheme.FocusedItem = Device.Item(frm.listTheme, "Theme 1")
            ' Giving the theme sky and field changes the set of used images, so the next apply
            ' must rebuild.
            Device.Answering(Device.Choosing("sky"), AddressOf frm.mnuThemeSetPortImage.PerformClick)
            Device.Answering(Device.Choosing("field"), AddressOf frm.mnuThemeSetLandImage.PerformClick)
            Device.Answering(Device.Yes, AddressOf frm.mnuApply.PerformClick)
            Assert.NotEqual(dtOld, File.GetLastWriteTime(sZip))
            ' Both used images are now packed as BMPs beside index.xml.
            Assert.Equal({"/", "field.bmp", "index.xml", "sky.bmp"}, dev.ZipNames(sZip).OrderBy(Function(s) s).ToArray())
            frm.Dispose()
        End Using
    End Sub

    <Fact>
    Public Sub MenuDataTakesSizesFromOffsetsAndSkipsIncompleteRows()
        ' The menu takes its name from the folder holding data.xml, so that folder is named My
        ' Menu inside a random temp folder.
        Dim sDir As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName(), "My Menu")
        Directory.CreateDirectory(sDir)
        Try
            File.WriteAllText(Path.Combine(sDir, "data.xml"),
                "<Settings><Config><Set Name=""PortHeight"" Value=""60"" /><Set Name=""LandWidth"" /></Config>" &
                "<Panels><Panel FileName=""LockScreen.xml"" MenuScript=""A"" /><Panel FileName=""Launcher.xml"" /></Panels></Settings>")
            Dim cMenu As clsMenuSub = New clsMenuData().Add(Path.Combine(sDir, "data.xml"))
            Assert.Equal("My Menu", cMenu.Name)
            ' PortHeight 60 gives 320 − 60 = 260 and 400 − 60 = 340; LandWidth has no Value, so
            ' W320x240 stays 0.
            Assert.Equal(260, cMenu.Resolution.H240x320)
            Assert.Equal(340, cMenu.Resolution.H240x400)
            Assert.Equal(0, cMenu.Resolution.W320x240)
            ' The Launcher.xml row has no MenuScript and is skipped, leaving one row.
            Assert.Equal(1, cMenu.MenuData.Count)
            Assert.Equal("A", cMenu.MenuData(0).MenuScript)
        Finally
            ' Deletes the random parent folder along with My Menu.
            Directory.Delete(Path.GetDirectoryName(sDir), True)
        End Try
    End Sub

    <Fact>
    Public Sub ThemeRowsGetTheirOwnIconAndAreRemovedWithTheirTheme()
        Dim cImage As New clsImageSub With {.ImgIndex = 2}
        ' A theme added before the list is attached has no row: the next theme's icon goes on its own row.
        Dim cTheme As New clsThemeData, lst As New ListView
        ' A is added before ListView is set, so it gets no row.
        cTheme.Add("A", Nothing, Nothing)
        cTheme.ListView = lst
        ' B's icon, ImgIndex 2 of its portrait image, must land on B's own row even though A has
        ' none.
        cTheme.Add("B", cImage, cImage)
        Assert.Equal(2, Device.Item(lst, "B").ImageIndex)

        ' A theme added as an object gets its row too, so removing it removes that row.
        cTheme = New clsThemeData With {.ListView = New ListView}
        ' Added as an object while the list is attached, so A also gets a row.
        cTheme.Add(New clsThemeSub With {.Name = "A", .PortImage = cImage})
        cTheme.Add("B", cImage, Nothing)
        ' Remove(0) takes theme A and its row, leaving only B's row with its icon.
        cTheme.Remove(0)
        Assert.Equal({"B"}, Device.Names(cTheme.ListView.Items))
        Assert.Equal(2, cTheme.ListView.Items(0).ImageIndex)
    End Sub

    <Fact>
    Public Sub LoadingAMissingSettingsFileLeavesTheCollectionsAsTheyAre()
        Dim cTheme As New clsThemeData, cPanel As New clsPanelData
        cTheme.Add("Theme 1", Nothing, Nothing)
        Dim cXML As New clsXML(New clsImageData, cTheme, cPanel, New clsPanelData, New ProgressBar, New Label)
        ' A random path that does not exist.
        cXML.LoadSettings(Path.Combine(Path.GetTempPath(), Path.GetRandomFileName()))
        ' The theme added earlier stays and no panels appear: a missing file neither resets nor
        ' fills the collections.
        Assert.Equal(1, cTheme.Count)
        Assert.Equal(0, cPanel.Count)
    End Sub
End Class
