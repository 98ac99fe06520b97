Imports System.Reflection
Imports System.Xml
Imports SenseConfig

''' <summary>The window's jobs, driven through frmMain's own menus on a stand-in device.</summary>
Public Class WindowTests
    ''' <summary>
    ''' Closes a message box that only informs.
    ''' </summary>
    Private Shared ReadOnly OK As Action(Of Form) = Sub(frm) frm.DialogResult = DialogResult.OK

    ''' <summary>
    ''' Reads Settings.xml anew on each call, so it shows what was last saved; it returns Nothing
    ''' when the XPath matches no node, which lets a deleted theme be checked with Assert.Null.
    ''' </summary>
    Private Shared Function Setting(ByVal dev As Device, ByVal sXPath As String) As String
        Dim xmlDoc As New XmlDocument
        xmlDoc.Load(dev.Config("Settings.xml"))
        Dim xmlNode As XmlNode = xmlDoc.SelectSingleNode(sXPath)
        Return If(xmlNode Is Nothing, Nothing, xmlNode.Value)
    End Function

    <Fact>
    Public Sub ImagesAddRenameDelete()
        Using dev As New Device()
            ' A JPEG copied outside the config folder, so that adding it must import it.
            Dim sOutside As String = Path.Combine(dev.Folder, "pic.jpg")
            File.Copy(dev.Config("Images", "field.jpg"), sOutside)
            Dim frm As frmMain = Device.OpenMain()
            ' Index 2 is the Images tab.
            frm.tabMain.SelectedIndex = 2

            ' Into the folder first, then the file: Mono's dialog stops on a message box when the folder
            ' it remembers from an earlier run (~/.mono/mwf_config) is gone.
            Dim AddImage As Action(Of String) = Sub(sFile) Device.Answering(Sub(box)
                                                                                Device.Typing(dev.Folder, "Open")(box)
                                                                                Device.Typing(sFile, "Open")(box)
                                                                            End Sub, AddressOf frm.mnuImageAdd.PerformClick)
            ' Importing the JPEG leaves a PNG of the same base name in the Images folder.
            AddImage("pic.jpg")
            Assert.True(File.Exists(dev.Config("Images", "pic.png")))
            ' Slot 0 of the thumbnails is the default image, so the third image shows slot 3.
            Assert.Equal(3, Device.Item(frm.listImage, "pic").ImageIndex)
            ' Four thumbnails: the default in slot 0 and three images.
            Assert.Equal(4, frm.listImage.LargeImageList.Images.Count)

            frm.listImage.FocusedItem = Device.Item(frm.listImage, "sky")
            ' Renaming sky to sea through the input box renames its PNG too.
            Device.Answering(Device.Typing("sea", "OK"), AddressOf frm.mnuImageEdit.PerformClick)
            Assert.True(File.Exists(dev.Config("Images", "sea.png")))
            Assert.False(File.Exists(dev.Config("Images", "sky.png")))
            ' A name in use is refused.
            frm.listImage.FocusedItem = Device.Item(frm.listImage, "sea")
            ' PIC differs from pic only in case and is still refused; OK closes the message box
            ' that follows the input box, and sea.png stays.
            Device.Answering(Device.Typing("PIC", "OK"), AddressOf frm.mnuImageEdit.PerformClick, OK)
            Assert.True(File.Exists(dev.Config("Images", "sea.png")))

            frm.listImage.FocusedItem = Device.Item(frm.listImage, "field")
            ' Deleting an image that is not the last asks nothing and removes its PNG.
            frm.mnuImageDel.PerformClick()
            Assert.False(File.Exists(dev.Config("Images", "field.png")))
            Assert.Equal({"pic", "sea"}, Device.Names(frm.listImage.Items).OrderBy(Function(s) s).ToArray())
            ' Thumbnails are renumbered after a deletion: the two remaining rows use slots 1 and
            ' 2, and the list keeps three thumbnails counting the default.
            Assert.Equal({1, 2}, frm.listImage.Items.Cast(Of ListViewItem).Select(Function(item) item.ImageIndex).ToArray())
            Assert.Equal(3, frm.listImage.LargeImageList.Images.Count)

            ' The last image is refused.
            frm.listImage.FocusedItem = Device.Item(frm.listImage, "pic")
            ' pic goes without a dialog, which leaves sea as the only image.
            frm.mnuImageDel.PerformClick()
            frm.listImage.FocusedItem = Device.Item(frm.listImage, "sea")
            ' Deleting the last image shows a message box, answered OK; the row and its PNG stay.
            Device.Answering(OK, AddressOf frm.mnuImageDel.PerformClick)
            Assert.Equal({"sea"}, Device.Names(frm.listImage.Items))
            Assert.True(File.Exists(dev.Config("Images", "sea.png")))

            ' An image whose PNG name the folder holds already keeps the user's file: deleting it
            ' leaves that file and the folder's PNG.
            Dim sOwn As String = Path.Combine(dev.Folder, "sea.jpg")
            File.Copy(sOutside, sOwn)
            ' sea.jpg is imported while sea.png already exists.
            AddImage("sea.jpg")
            ' Row 1 is the image just added, after the remaining sea row.
            frm.listImage.FocusedItem = frm.listImage.Items(1)
            frm.mnuImageDel.PerformClick()
            Assert.True(File.Exists(sOwn))
            Assert.True(File.Exists(dev.Config("Images", "sea.png")))
            frm.Dispose()
        End Using
    End Sub

    <Fact>
    Public Sub ThemesAddRenameDeleteSetImages()
        Using dev As New Device()
            Dim frm As frmMain = Device.OpenMain()
            ' Index 1 is the Themes tab.
            frm.tabMain.SelectedIndex = 1
            ' The last theme is refused.
            frm.listTheme.FocusedItem = Device.Item(frm.listTheme, "Theme 1")
            ' Deleting the only theme shows a message box, answered OK, and the theme stays.
            Device.Answering(OK, AddressOf frm.mnuThemeDel.PerformClick)
            Assert.Equal({"Theme 1"}, Device.Names(frm.listTheme.Items))

            ' Each add opens an input box; Typing fills it and presses OK.
            Device.Answering(Device.Typing("Night", "OK"), AddressOf frm.mnuThemeAdd.PerformClick)
            Device.Answering(Device.Typing("Spare", "OK"), AddressOf frm.mnuThemeAdd.PerformClick)
            frm.listTheme.FocusedItem = Device.Item(frm.listTheme, "Night")
            ' Renaming goes through the same input box, with the focused theme's row.
            Device.Answering(Device.Typing("Day", "OK"), AddressOf frm.mnuThemeEdit.PerformClick)
            frm.listTheme.FocusedItem = Device.Item(frm.listTheme, "Day")
            Device.Answering(Device.Choosing("sky"), AddressOf frm.mnuThemeSetPortImage.PerformClick)
            ' A theme's row shows the thumbnail of its portrait image, in the same slot the Images
            ' list uses.
            Assert.Equal(Device.Item(frm.listImage, "sky").ImageIndex, Device.Item(frm.listTheme, "Day").ImageIndex)
            Device.Answering(Device.Choosing("field"), AddressOf frm.mnuThemeSetLandImage.PerformClick)
            frm.listTheme.FocusedItem = Device.Item(frm.listTheme, "Spare")
            ' Deleting a theme that is not the last asks nothing.
            frm.mnuThemeDel.PerformClick()
            ' The remaining themes keep the order in which they were added, through both the
            ' rename and the delete.
            Assert.Equal({"Theme 1", "Day"}, Device.Names(frm.listTheme.Items))

            ' The Panel tab shows the panels' theme images anew when it is shown.
            For Each sImage As String In {"sky", "field"}
                ' Each round returns to the Themes tab, since the image is set from there.
                frm.tabMain.SelectedIndex = 1
                frm.listTheme.FocusedItem = Device.Item(frm.listTheme, "Theme 1")
                Device.Answering(Device.Choosing(sImage), AddressOf frm.mnuThemeSetPortImage.PerformClick)
                frm.tabMain.SelectedIndex = 0
                ' About uses Theme 1 here, so its icon follows Theme 1's new portrait image once
                ' tab 0 is shown.
                Assert.Equal(Device.Item(frm.listImage, sImage).ImageIndex, Device.Item(frm.listPanel, "About").ImageIndex)
            Next

            ' Closing the window saves the settings that Setting then reads.
            frm.Close()
            Assert.Equal("sky", Setting(dev, "/Settings/Themes/Theme[@Name = 'Day']/@PortImage"))
            Assert.Equal("field", Setting(dev, "/Settings/Themes/Theme[@Name = 'Day']/@LandImage"))
            ' No Name attribute for Spare means that the deleted theme was not saved.
            Assert.Null(Setting(dev, "/Settings/Themes/Theme[@Name = 'Spare']/@Name"))
        End Using
    End Sub

    <Fact>
    Public Sub PanelChecksSelectAllReverseUncheckAndTap()
        Using dev As New Device()
            Dim frm As frmMain = Device.OpenMain()
            Dim CheckedCount As Func(Of Integer) = Function() frm.listPanel.CheckedItems.Count
            ' All 45 panels become checked.
            frm.mnuPanelSelectAll.PerformClick()
            Assert.Equal(45, CheckedCount())
            ' Reverse flips each check, so 45 checked become 0.
            frm.mnuPanelSelectRev.PerformClick()
            Assert.Equal(0, CheckedCount())
            Device.Item(frm.listPanel, "Alarms").Checked = True
            ' One checked of 45 reverses to 44.
            frm.mnuPanelSelectRev.PerformClick()
            Assert.Equal(44, CheckedCount())
            frm.mnuPanelUncheckAll.PerformClick()
            Assert.Equal(0, CheckedCount())

            ' OnItemActivate is protected; invoking it through reflection acts as a tap on the
            ' focused row.
            Dim miActivate As MethodInfo = GetType(ListView).GetMethod("OnItemActivate", BindingFlags.NonPublic Or BindingFlags.Instance)
            frm.listPanel.FocusedItem = Device.Item(frm.listPanel, "Weather")
            ' A tap checks the focused row, and a second tap unchecks it.
            miActivate.Invoke(frm.listPanel, {EventArgs.Empty})
            Assert.True(Device.Item(frm.listPanel, "Weather").Checked)
            miActivate.Invoke(frm.listPanel, {EventArgs.Empty})
            Assert.Equal(0, CheckedCount())
            frm.Dispose()
        End Using
    End Sub

    <Fact>
    Public Sub PanelThemesAndDefaultsAreAppliedSavedAndReadBack()
        Using dev As New Device()
            Dim frm As frmMain = Device.OpenMain()
            frm.tabMain.SelectedIndex = 1
            ' Night gets sky and Theme 1 gets field, so the two themes' icons differ.
            Device.Answering(Device.Typing("Night", "OK"), AddressOf frm.mnuThemeAdd.PerformClick)
            frm.listTheme.FocusedItem = Device.Item(frm.listTheme, "Night")
            Device.Answering(Device.Choosing("sky"), AddressOf frm.mnuThemeSetPortImage.PerformClick)
            frm.listTheme.FocusedItem = Device.Item(frm.listTheme, "Theme 1")
            Device.Answering(Device.Choosing("field"), AddressOf frm.mnuThemeSetPortImage.PerformClick)
            frm.tabMain.SelectedIndex = 0
            ' sky's thumbnail slot, which About must show once it has Night.
            Dim nSky As Integer = Device.Item(frm.listImage, "sky").ImageIndex

            Device.Item(frm.listPanel, "About").Checked = True
            Device.Item(frm.listPanel, "Calendar").Checked = True
            ' The theme picked in frmSelect goes to every checked panel.
            Device.Answering(Device.Choosing("Night"), AddressOf frm.mnuPanelSetTheme.PerformClick)
            Assert.Equal(nSky, Device.Item(frm.listPanel, "About").ImageIndex)
            ' Setting a theme clears all checks.
            Assert.Equal(0, frm.listPanel.CheckedItems.Count)
            Device.Item(frm.listPanel, "Calendar").Checked = True
            Device.Item(frm.listPanel, "Panel Carousel").Checked = True
            ' Set default gives Calendar and Panel Carousel back the default, so their icon is
            ' slot 0, the default image.
            frm.mnuPanelSetDefault.PerformClick()
            Assert.Equal(0, Device.Item(frm.listPanel, "Calendar").ImageIndex)

            ' The apply is confirmed with Yes.
            Device.Answering(Device.Yes, AddressOf frm.mnuApply.PerformClick)
            Const sDialog As String = "/Layouts/Layers/Layer[@Name = 'Background']/@Dialog"
            Const sCache As String = "/Layouts/General/LayerAlign/@Cache"
            ' About's background dialog names Night's layout, which the archive also gains.
            Assert.Equal("MobileSense_Background_Night", dev.LayoutValue("About.xml", sDialog))
            Assert.Contains("MobileSense_Background_Night.xml", dev.ZipNames(Path.Combine(dev.ShellPath, "qa_layouts.dat")))
            ' Default panels get their own Dialog and Cache back; themed ones the theme's layout
            ' and, where they have a cache value, no cache.
            Assert.Equal("Background", dev.LayoutValue("Agenda.xml", sDialog))
            ' The default panels keep their own dialogs, Background and BackgroundDk, and
            ' Agenda.xml keeps cache 1.
            Assert.Equal("1", dev.LayoutValue("Agenda.xml", sCache))
            Assert.Equal("BackgroundDk", dev.LayoutValue("Panels3d.xml", sDialog))
            ' CallLog.xml was never set, so it keeps Theme 1's layout, and its cache becomes 0.
            Assert.Equal("MobileSense_Background_Theme_1", dev.LayoutValue("CallLog.xml", sDialog))
            Assert.Equal("0", dev.LayoutValue("CallLog.xml", sCache))
            frm.Close()

            ' A second window reads back the saved settings.
            Dim frm2 As frmMain = Device.OpenMain()
            ' Showing Themes and then Panel makes the panel tab redraw its icons.
            frm2.tabMain.SelectedIndex = 1
            frm2.tabMain.SelectedIndex = 0
            Assert.Equal(Device.Item(frm2.listImage, "sky").ImageIndex, Device.Item(frm2.listPanel, "About").ImageIndex)
            Assert.Equal(0, Device.Item(frm2.listPanel, "Calendar").ImageIndex)
            ' The themes come back in their saved order.
            Assert.Equal({"Theme 1", "Night"}, Device.Names(frm2.listTheme.Items))

            ' A theme and an image deleted while in use give way to the first ones when the settings
            ' are read back, where applying and saving keep working.
            frm2.tabMain.SelectedIndex = 1
            frm2.listTheme.FocusedItem = Device.Item(frm2.listTheme, "Theme 1")
            ' Theme 1's land image becomes sky, so that deleting sky hits an image in use.
            Device.Answering(Device.Choosing("sky"), AddressOf frm2.mnuThemeSetLandImage.PerformClick)
            frm2.listTheme.FocusedItem = Device.Item(frm2.listTheme, "Night")
            ' Night is still About's theme when it is deleted.
            frm2.mnuThemeDel.PerformClick()
            frm2.tabMain.SelectedIndex = 2
            frm2.listImage.FocusedItem = Device.Item(frm2.listImage, "sky")
            ' sky is still Theme 1's land image when it is deleted.
            frm2.mnuImageDel.PerformClick()
            frm2.Close()
            ' The command-line run reads these settings, applies the default menu and saves.
            modMain.Main({"Spb", "Default"})
            ' About falls back to Theme 1.
            Assert.Equal("Theme 1", Setting(dev, "/Settings/Panels/Panel[@Name = 'About']/Set[@Name = 'Theme']/@Value"))
            ' Theme 1's land image falls back to field, the only image left.
            Assert.Equal("field", Setting(dev, "/Settings/Themes/Theme[@Name = 'Theme 1']/@LandImage"))
        End Using
    End Sub

    <Fact>
    Public Sub MenuTabKeepsOneMenuChecked()
        Using dev As New Device()
            Dim frm As frmMain = Device.OpenMain()
            ' Index 3 is the Menu tab.
            frm.tabMain.SelectedIndex = 3
            Device.Item(frm.listMenu, "Sense Bar").Checked = True
            Assert.Equal({"Sense Bar"}, Device.Names(frm.listMenu.CheckedItems))
            ' Checking another menu unchecks the first, so only one stays checked.
            Device.Item(frm.listMenu, "Spb Default").Checked = True
            Assert.Equal({"Spb Default"}, Device.Names(frm.listMenu.CheckedItems))
            frm.Dispose()
        End Using
    End Sub

    <Fact>
    Public Sub AboutAndHelpShowTheirTexts()
        Using dev As New Device()
            Dim frm As frmMain = Device.OpenMain()
            ' Each case holds the menu item, the expected title and the resource text.
            For Each oCase In {Tuple.Create(frm.mnuAbout, "About", SenseConfig.My.Resources.strAbout),
                               Tuple.Create(frm.mnuHelp, "Help", SenseConfig.My.Resources.strHelp)}
                Dim sTitle As String = Nothing, sText As String = Nothing
                Device.Answering(Sub(box)
                                     sTitle = box.Text
                                     sText = DirectCast(box, frmAbout).TextBox1.Text
                                     ' The answer must close the form itself, or Answering would
                                     ' hang on it.
                                     box.Close()
                                 End Sub, AddressOf oCase.Item1.PerformClick)
                Assert.Equal(oCase.Item2, sTitle)
                ' Guards against an empty resource, for which the equality below would prove
                ' nothing.
                Assert.False(String.IsNullOrEmpty(oCase.Item3))
                Assert.Equal(oCase.Item3, sText)
            Next
            frm.Dispose()
        End Using
    End Sub

    <Fact>
    Public Sub SelectReturnsTheOneCheckedItemAndCancelReturnsNothing()
        Using dev As New Device()
            Dim frm As frmMain = Device.OpenMain()
            frm.tabMain.SelectedIndex = 1
            frm.listTheme.FocusedItem = Device.Item(frm.listTheme, "Theme 1")
            Dim asChecked() As String = Nothing, asReturned() As String = Nothing
            ' Items(0) is the theme's current land image, as the check below shows; Items(1) is
            ' another image.
            Dim sCurrent As String = frm.listImage.Items(0).Text, sOther As String = frm.listImage.Items(1).Text
            Device.Answering(Sub(box)
                                 Dim frmSel As frmSelect = DirectCast(box, frmSelect)
                                 ' It opens with the theme's current image checked.
                                 Assert.Equal({sCurrent}, Device.Names(frmSel.listSelection.CheckedItems))
                                 ' frmSelect's thumbnails use the same slots as the Images list.
                                 Assert.Equal(Device.Item(frm.listImage, "sky").ImageIndex, Device.Item(frmSel.listSelection, "sky").ImageIndex)
                                 Device.Item(frmSel.listSelection, "sky").Checked = True
                                 ' Checking field after sky unchecks sky, so only field stays
                                 ' checked.
                                 Device.Item(frmSel.listSelection, "field").Checked = True
                                 asChecked = Device.Names(frmSel.listSelection.CheckedItems)
                                 ' Another window and back: the list is filled anew, with the user's check.
                                 Device.Item(frmSel.listSelection, sOther).Checked = True
                                 Device.Activate(frmSel)
                                 asReturned = Device.Names(frmSel.listSelection.CheckedItems)
                                 ' OK returns the checked item, sOther.
                                 frmSel.mnuMainOk.PerformClick()
                             End Sub, AddressOf frm.mnuThemeSetLandImage.PerformClick)
            Assert.Equal({"field"}, asChecked)
            Assert.Equal({sOther}, asReturned)

            Device.Answering(Sub(box)
                                 Dim frmSel As frmSelect = DirectCast(box, frmSelect)
                                 Device.Item(frmSel.listSelection, "sky").Checked = True
                                 ' Cancel is pressed with sky checked.
                                 frmSel.mnuMainCancel.PerformClick()
                             End Sub, AddressOf frm.mnuThemeSetLandImage.PerformClick)
            frm.Close()
            ' After the cancel, the land image is still sOther.
            Assert.Equal(sOther, Setting(dev, "/Settings/Themes/Theme[@Name = 'Theme 1']/@LandImage"))
        End Using
    End Sub

    <Fact>
    Public Sub ViewMenusSwitchTheLists()
        Using dev As New Device()
            Dim frm As frmMain = Device.OpenMain()
            For Each oCase In {Tuple.Create(frm.listImage, frm.mnuImageLarge, frm.mnuImageSmall, frm.mnuImageList),
                               Tuple.Create(frm.listTheme, frm.mnuThemeLarge, frm.mnuThemeSmall, frm.mnuThemeList),
                               Tuple.Create(frm.listPanel, frm.mnuPanelLarge, frm.mnuPanelSmall, frm.mnuPanelList)}
                ' The Small, List and Large items each set the list's View in turn.
                oCase.Item3.PerformClick()
                Assert.Equal(View.SmallIcon, oCase.Item1.View)
                oCase.Item4.PerformClick()
                Assert.Equal(View.List, oCase.Item1.View)
                oCase.Item2.PerformClick()
                Assert.Equal(View.LargeIcon, oCase.Item1.View)
            Next
            ' A frmSelect built directly with empty collections and never shown still switches its
            ' list's view.
            Dim frmSel As New frmSelect(New clsImageData, New clsThemeData, frmSelect.SelectType.Image)
            For Each oCase In {Tuple.Create(frmSel.mnuSmall, View.SmallIcon), Tuple.Create(frmSel.mnuList, View.List), Tuple.Create(frmSel.mnuLarge, View.LargeIcon)}
                oCase.Item1.PerformClick()
                Assert.Equal(oCase.Item2, frmSel.listSelection.View)
            Next
            frm.Dispose()
        End Using
    End Sub
End Class
