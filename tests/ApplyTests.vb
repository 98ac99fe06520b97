Imports Microsoft.Win32
Imports SenseConfig

Public Class ApplyTests
    ''' <summary>
    ''' The panel layout in which the size and menu checks below look up values.
    ''' </summary>
    Private Const sLock As String = "LockScreen.xml"
    ''' <summary>
    ''' XPath template where {0} is a layout name and {1} an attribute, so String.Format(sRect,
    ''' "240x320", "Height") selects the Height of the 240x320 layout's Rect.
    ''' </summary>
    Private Const sRect As String = "/Layouts/Layout[@Name = '{0}']/General/Rect/@{1}"
    ''' <summary>
    ''' Selects the Dialog attribute of the Menu layer, which names the menu script a panel layout
    ''' uses.
    ''' </summary>
    Private Const sMenuDialog As String = "/Layouts/Layers/Layer[@Name = 'Menu']/@Dialog"

    <Fact>
    Public Sub WindowStartLoadsEverythingAndSavesFirstSettings()
        Using dev As New Device()
            ' Device's constructor deletes the Menu value, so setting it here is what makes the
            ' window check Sense Bar when it loads.
            Registry.LocalMachine.OpenSubKey("Software\Apps\milevio MobileSense", True).SetValue("Menu", "Sense Bar")
            Dim frm As frmMain = Device.OpenMain()
            Assert.Equal("MobileSense Config", frm.Text)
            ' The 45 rows are the same panel count that default settings hold.
            Assert.Equal(45, frm.listPanel.Items.Count)
            Assert.Equal({"Theme 1"}, Device.Names(frm.listTheme.Items))
            ' Sorted so that the assertion does not depend on the order in which the lists are
            ' filled.
            Assert.Equal({"field", "sky"}, Device.Names(frm.listImage.Items).OrderBy(Function(s) s).ToArray())
            Assert.Equal({"Sense Bar", "Spb Default"}, Device.Names(frm.listMenu.Items).OrderBy(Function(s) s).ToArray())
            ' Assert.Single also fails if a second menu is checked, so the registry's menu must be
            ' the only checked one.
            Assert.Equal("Sense Bar", Assert.Single(frm.listMenu.CheckedItems.Cast(Of ListViewItem)).Text)
            Assert.True(File.Exists(dev.Config("Settings.xml")))
            frm.Dispose()

            ' A Menus folder without any data.xml gives an empty Menu tab.
            For Each sMenu As String In {"Spb Default", "Sense Bar"}
                ' Only the data.xml files go; the menu folders themselves stay.
                File.Delete(dev.Config("Menus", sMenu, "data.xml"))
            Next
            frm = Device.OpenMain()
            Assert.Empty(frm.listMenu.Items)
            frm.Dispose()
        End Using
    End Sub

    <Fact>
    Public Sub CommandLineAppliesTheNamedMenu()
        Using dev As New Device()
            ' The two arguments together name the Sense Bar menu, as the registry value checked
            ' below shows; no window is opened.
            modMain.Main({"Sense", "Bar"})

            Dim lstLayouts As List(Of String) = dev.ZipNames(Path.Combine(dev.ShellPath, "qa_layouts.dat"))
            ' Archive names turn a theme's spaces into underscores (Theme 1 gives Theme_1) and
            ' drop a menu's spaces (Sense Bar gives SenseBar).
            Assert.Contains("MobileSense_Background_Theme_1.xml", lstLayouts)
            Assert.Contains("MobileSense_Menu_SenseBar.xml", lstLayouts)
            ' data.xml of Sense Bar: PortHeight 50, LandWidth 40.
            Assert.Equal("270", dev.LayoutValue(sLock, String.Format(sRect, "240x320", "Height")))
            ' Each size is the screen's long side minus the menu's offset: 320 − 50 = 270 above,
            ' 400 − 50 = 350 here, then 320 − 40 = 280 and 400 − 40 = 360 for the landscape
            ' widths.
            Assert.Equal("350", dev.LayoutValue(sLock, String.Format(sRect, "240x400", "Height")))
            Assert.Equal("280", dev.LayoutValue(sLock, String.Format(sRect, "320x240", "Width")))
            Assert.Equal("360", dev.LayoutValue(sLock, String.Format(sRect, "400x240", "Width")))
            Assert.Equal("$MobileSense.Menu.SenseBar.Main", dev.LayoutValue(sLock, sMenuDialog))
            ' CallLog.xml has no row in Sense Bar's data.xml: it falls back to its MenuDef.
            Assert.Equal("MenuBarContacts", dev.LayoutValue("CallLog.xml", sMenuDialog))
            ' Only field.bmp is packed: sky joins the archive once a theme is given it, as the
            ' rule tests show.
            Assert.Equal({"/", "field.bmp", "index.xml"}, dev.ZipNames(Path.Combine(dev.SensePath, "mobilesense_backgrounds.zip")).OrderBy(Function(s) s).ToArray())
            ' The applied menu is stored in the same registry value that the window reads when it
            ' starts.
            Assert.Equal("Sense Bar", Registry.LocalMachine.OpenSubKey("Software\Apps\milevio MobileSense").GetValue("Menu"))
            Assert.True(File.Exists(Path.Combine(dev.SensePath, "va_bkg_now.dat")))
            ' A command-line run removes its Temp folder at once, unlike the window's apply, which
            ' leaves it until quit.
            Assert.False(Directory.Exists(dev.Config("Temp")))
        End Using
    End Sub

    <Fact>
    Public Sub DefaultMenuGetsFixedSizesAndEachPanelsMenuDef()
        Using dev As New Device()
            modMain.Main({"Spb", "Default"})

            ' The default menu uses fixed offsets: 320 − 76 = 244, 400 − 76 = 324, 320 − 50 = 270
            ' and 400 − 50 = 350.
            Assert.Equal("244", dev.LayoutValue(sLock, String.Format(sRect, "240x320", "Height")))
            Assert.Equal("324", dev.LayoutValue(sLock, String.Format(sRect, "240x400", "Height")))
            Assert.Equal("270", dev.LayoutValue(sLock, String.Format(sRect, "320x240", "Width")))
            Assert.Equal("350", dev.LayoutValue(sLock, String.Format(sRect, "400x240", "Width")))
            Assert.Equal("MenuBar", dev.LayoutValue(sLock, sMenuDialog))
            Assert.Equal("MenuBarContacts", dev.LayoutValue("CallLog.xml", sMenuDialog))
            ' Only the applied menu's layout is packed, so Sense Bar's layout is absent.
            Assert.DoesNotContain("MobileSense_Menu_SenseBar.xml", dev.ZipNames(Path.Combine(dev.ShellPath, "qa_layouts.dat")))
        End Using
    End Sub

    <Fact>
    Public Sub WindowApplyStopsTheShellAppliesTheCheckedMenuAndRestartsIt()
        Using dev As New Device()
            ' Run waits for the launcher, which must exit with code 0; the shell it starts keeps
            ' running and is found by its PID.
            Device.Run(Path.Combine(dev.ShellPath, "MenuLauncher.exe"), "")
            ' Pump processes window messages until one shell is up and fails after 30 seconds.
            Device.Pump(Function() Device.ShellPids().Count = 1)
            Dim sOldPid As String = Device.ShellPids()(0)
            Dim frm As frmMain = Device.OpenMain()
            Device.Item(frm.listMenu, "Sense Bar").Checked = True

            ' The apply asks for confirmation, answered Yes; Answering fails if that answer goes
            ' unused.
            Device.Answering(Sub(box) box.DialogResult = DialogResult.Yes, AddressOf frm.mnuApply.PerformClick)

            Assert.Equal("$MobileSense.Menu.SenseBar.Programs", dev.LayoutValue("Launcher.xml", sMenuDialog))
            Assert.Equal("Sense Bar", Registry.LocalMachine.OpenSubKey("Software\Apps\milevio MobileSense").GetValue("Menu"))
            ' A single shell with another PID shows that the old one was stopped and a new one
            ' started.
            Device.Pump(Function() Device.ShellPids().Count = 1 AndAlso Device.ShellPids()(0) <> sOldPid)

            ' Closing saves the settings and removes the temporary folder the apply left.
            Assert.True(Directory.Exists(dev.Config("Temp")))
            ' Deleted so that its return proves that quitting wrote it.
            File.Delete(dev.Config("Settings.xml"))
            frm.mnuQuit.PerformClick()
            Assert.True(File.Exists(dev.Config("Settings.xml")))
            Assert.False(Directory.Exists(dev.Config("Temp")))
        End Using
    End Sub
End Class
