<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmMain
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    Private components As System.ComponentModel.IContainer

    Private mnuFile As System.Windows.Forms.MainMenu
    Friend WithEvents mnuMain As System.Windows.Forms.MenuItem
    Friend WithEvents mnuApply As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem3 As System.Windows.Forms.MenuItem
    Friend WithEvents mnuQuit As System.Windows.Forms.MenuItem
    Friend WithEvents mnuImage As System.Windows.Forms.ContextMenu
    Friend WithEvents mnuImageAdd As System.Windows.Forms.MenuItem
    Friend WithEvents mnuImageDel As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem5 As System.Windows.Forms.MenuItem
    Friend WithEvents mnuImageEdit As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem7 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem8 As System.Windows.Forms.MenuItem
    Friend WithEvents mnuImageLarge As System.Windows.Forms.MenuItem
    Friend WithEvents mnuImageSmall As System.Windows.Forms.MenuItem
    Friend WithEvents mnuImageList As System.Windows.Forms.MenuItem
    Friend WithEvents mnuTheme As System.Windows.Forms.ContextMenu
    Friend WithEvents mnuThemeAdd As System.Windows.Forms.MenuItem
    Friend WithEvents mnuThemeDel As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem14 As System.Windows.Forms.MenuItem
    Friend WithEvents mnuThemeSetPortImage As System.Windows.Forms.MenuItem
    Friend WithEvents mnuThemeEdit As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem17 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem18 As System.Windows.Forms.MenuItem
    Friend WithEvents mnuThemeLarge As System.Windows.Forms.MenuItem
    Friend WithEvents mnuThemeSmall As System.Windows.Forms.MenuItem
    Friend WithEvents mnuThemeList As System.Windows.Forms.MenuItem
    Friend WithEvents mnuPanel As System.Windows.Forms.ContextMenu
    Friend WithEvents mnuPanelSetTheme As System.Windows.Forms.MenuItem
    Friend WithEvents mnuPanelSetDefault As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem30 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem31 As System.Windows.Forms.MenuItem
    Friend WithEvents mnuPanelLarge As System.Windows.Forms.MenuItem
    Friend WithEvents mnuPanelSmall As System.Windows.Forms.MenuItem
    Friend WithEvents mnuPanelList As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem32 As System.Windows.Forms.MenuItem
    Friend WithEvents mnuPanelSelectAll As System.Windows.Forms.MenuItem
    Friend WithEvents mnuPanelSelectRev As System.Windows.Forms.MenuItem
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.mnuFile = New System.Windows.Forms.MainMenu
        Me.mnuMain = New System.Windows.Forms.MenuItem
        Me.mnuApply = New System.Windows.Forms.MenuItem
        Me.MenuItem3 = New System.Windows.Forms.MenuItem
        Me.mnuQuit = New System.Windows.Forms.MenuItem
        Me.mnuHelpMain = New System.Windows.Forms.MenuItem
        Me.mnuAbout = New System.Windows.Forms.MenuItem
        Me.mnuHelp = New System.Windows.Forms.MenuItem
        Me.mnuImage = New System.Windows.Forms.ContextMenu
        Me.mnuImageAdd = New System.Windows.Forms.MenuItem
        Me.mnuImageDel = New System.Windows.Forms.MenuItem
        Me.MenuItem5 = New System.Windows.Forms.MenuItem
        Me.mnuImageEdit = New System.Windows.Forms.MenuItem
        Me.MenuItem7 = New System.Windows.Forms.MenuItem
        Me.MenuItem8 = New System.Windows.Forms.MenuItem
        Me.mnuImageLarge = New System.Windows.Forms.MenuItem
        Me.mnuImageSmall = New System.Windows.Forms.MenuItem
        Me.mnuImageList = New System.Windows.Forms.MenuItem
        Me.mnuTheme = New System.Windows.Forms.ContextMenu
        Me.mnuThemeAdd = New System.Windows.Forms.MenuItem
        Me.mnuThemeDel = New System.Windows.Forms.MenuItem
        Me.MenuItem14 = New System.Windows.Forms.MenuItem
        Me.mnuThemeSetPortImage = New System.Windows.Forms.MenuItem
        Me.mnuThemeSetLandImage = New System.Windows.Forms.MenuItem
        Me.mnuThemeEdit = New System.Windows.Forms.MenuItem
        Me.MenuItem17 = New System.Windows.Forms.MenuItem
        Me.MenuItem18 = New System.Windows.Forms.MenuItem
        Me.mnuThemeLarge = New System.Windows.Forms.MenuItem
        Me.mnuThemeSmall = New System.Windows.Forms.MenuItem
        Me.mnuThemeList = New System.Windows.Forms.MenuItem
        Me.mnuPanel = New System.Windows.Forms.ContextMenu
        Me.mnuPanelSetTheme = New System.Windows.Forms.MenuItem
        Me.mnuPanelSetDefault = New System.Windows.Forms.MenuItem
        Me.MenuItem30 = New System.Windows.Forms.MenuItem
        Me.MenuItem31 = New System.Windows.Forms.MenuItem
        Me.mnuPanelLarge = New System.Windows.Forms.MenuItem
        Me.mnuPanelSmall = New System.Windows.Forms.MenuItem
        Me.mnuPanelList = New System.Windows.Forms.MenuItem
        Me.MenuItem32 = New System.Windows.Forms.MenuItem
        Me.mnuPanelSelectAll = New System.Windows.Forms.MenuItem
        Me.mnuPanelSelectRev = New System.Windows.Forms.MenuItem
        Me.mnuPanelUncheckAll = New System.Windows.Forms.MenuItem
        Me.panelMain = New System.Windows.Forms.Panel
        Me.tabMain = New System.Windows.Forms.TabControl
        Me.tabPanel = New System.Windows.Forms.TabPage
        Me.listPanel = New System.Windows.Forms.ListView
        Me.tabTheme = New System.Windows.Forms.TabPage
        Me.listTheme = New System.Windows.Forms.ListView
        Me.tabImage = New System.Windows.Forms.TabPage
        Me.listImage = New System.Windows.Forms.ListView
        Me.tabEtc = New System.Windows.Forms.TabPage
        Me.listMenu = New System.Windows.Forms.ListView
        Me.progressMain = New System.Windows.Forms.ProgressBar
        Me.labelStatus = New System.Windows.Forms.Label
        Me.panelSIP = New System.Windows.Forms.Panel
        Me.sipInputPanel = New Microsoft.WindowsCE.Forms.InputPanel
        Me.panelMain.SuspendLayout()
        Me.tabMain.SuspendLayout()
        Me.tabPanel.SuspendLayout()
        Me.tabTheme.SuspendLayout()
        Me.tabImage.SuspendLayout()
        Me.tabEtc.SuspendLayout()
        Me.SuspendLayout()
        '
        'mnuFile
        '
        Me.mnuFile.MenuItems.Add(Me.mnuMain)
        Me.mnuFile.MenuItems.Add(Me.mnuHelpMain)
        '
        'mnuMain
        '
        Me.mnuMain.MenuItems.Add(Me.mnuApply)
        Me.mnuMain.MenuItems.Add(Me.MenuItem3)
        Me.mnuMain.MenuItems.Add(Me.mnuQuit)
        Me.mnuMain.Text = "Menu"
        '
        'mnuApply
        '
        Me.mnuApply.Text = "Apply"
        '
        'MenuItem3
        '
        Me.MenuItem3.Text = "-"
        '
        'mnuQuit
        '
        Me.mnuQuit.Text = "Exit"
        '
        'mnuHelpMain
        '
        Me.mnuHelpMain.MenuItems.Add(Me.mnuAbout)
        Me.mnuHelpMain.MenuItems.Add(Me.mnuHelp)
        Me.mnuHelpMain.Text = "Help"
        '
        'mnuAbout
        '
        Me.mnuAbout.Text = "About"
        '
        'mnuHelp
        '
        Me.mnuHelp.Text = "Help"
        '
        'mnuImage
        '
        Me.mnuImage.MenuItems.Add(Me.mnuImageAdd)
        Me.mnuImage.MenuItems.Add(Me.mnuImageDel)
        Me.mnuImage.MenuItems.Add(Me.MenuItem5)
        Me.mnuImage.MenuItems.Add(Me.mnuImageEdit)
        Me.mnuImage.MenuItems.Add(Me.MenuItem7)
        Me.mnuImage.MenuItems.Add(Me.MenuItem8)
        '
        'mnuImageAdd
        '
        Me.mnuImageAdd.Text = "Add Image"
        '
        'mnuImageDel
        '
        Me.mnuImageDel.Text = "Delete Image"
        '
        'MenuItem5
        '
        Me.MenuItem5.Text = "-"
        '
        'mnuImageEdit
        '
        Me.mnuImageEdit.Text = "Rename"
        '
        'MenuItem7
        '
        Me.MenuItem7.Text = "-"
        '
        'MenuItem8
        '
        Me.MenuItem8.MenuItems.Add(Me.mnuImageLarge)
        Me.MenuItem8.MenuItems.Add(Me.mnuImageSmall)
        Me.MenuItem8.MenuItems.Add(Me.mnuImageList)
        Me.MenuItem8.Text = "View"
        '
        'mnuImageLarge
        '
        Me.mnuImageLarge.Text = "Large"
        '
        'mnuImageSmall
        '
        Me.mnuImageSmall.Text = "Small"
        '
        'mnuImageList
        '
        Me.mnuImageList.Text = "List"
        '
        'mnuTheme
        '
        Me.mnuTheme.MenuItems.Add(Me.mnuThemeAdd)
        Me.mnuTheme.MenuItems.Add(Me.mnuThemeDel)
        Me.mnuTheme.MenuItems.Add(Me.MenuItem14)
        Me.mnuTheme.MenuItems.Add(Me.mnuThemeSetPortImage)
        Me.mnuTheme.MenuItems.Add(Me.mnuThemeSetLandImage)
        Me.mnuTheme.MenuItems.Add(Me.mnuThemeEdit)
        Me.mnuTheme.MenuItems.Add(Me.MenuItem17)
        Me.mnuTheme.MenuItems.Add(Me.MenuItem18)
        '
        'mnuThemeAdd
        '
        Me.mnuThemeAdd.Text = "Add Theme"
        '
        'mnuThemeDel
        '
        Me.mnuThemeDel.Text = "Delete Theme"
        '
        'MenuItem14
        '
        Me.MenuItem14.Text = "-"
        '
        'mnuThemeSetPortImage
        '
        Me.mnuThemeSetPortImage.Text = "Set Portrait Image"
        '
        'mnuThemeSetLandImage
        '
        Me.mnuThemeSetLandImage.Text = "Set Landscape Image"
        '
        'mnuThemeEdit
        '
        Me.mnuThemeEdit.Text = "Rename"
        '
        'MenuItem17
        '
        Me.MenuItem17.Text = "-"
        '
        'MenuItem18
        '
        Me.MenuItem18.MenuItems.Add(Me.mnuThemeLarge)
        Me.MenuItem18.MenuItems.Add(Me.mnuThemeSmall)
        Me.MenuItem18.MenuItems.Add(Me.mnuThemeList)
        Me.MenuItem18.Text = "View"
        '
        'mnuThemeLarge
        '
        Me.mnuThemeLarge.Text = "Large"
        '
        'mnuThemeSmall
        '
        Me.mnuThemeSmall.Text = "Small"
        '
        'mnuThemeList
        '
        Me.mnuThemeList.Text = "List"
        '
        'mnuPanel
        '
        Me.mnuPanel.MenuItems.Add(Me.mnuPanelSetTheme)
        Me.mnuPanel.MenuItems.Add(Me.mnuPanelSetDefault)
        Me.mnuPanel.MenuItems.Add(Me.MenuItem30)
        Me.mnuPanel.MenuItems.Add(Me.MenuItem31)
        Me.mnuPanel.MenuItems.Add(Me.MenuItem32)
        Me.mnuPanel.MenuItems.Add(Me.mnuPanelSelectAll)
        Me.mnuPanel.MenuItems.Add(Me.mnuPanelSelectRev)
        Me.mnuPanel.MenuItems.Add(Me.mnuPanelUncheckAll)
        '
        'mnuPanelSetTheme
        '
        Me.mnuPanelSetTheme.Text = "Set Theme"
        '
        'mnuPanelSetDefault
        '
        Me.mnuPanelSetDefault.Text = "Set Default"
        '
        'MenuItem30
        '
        Me.MenuItem30.Text = "-"
        '
        'MenuItem31
        '
        Me.MenuItem31.MenuItems.Add(Me.mnuPanelLarge)
        Me.MenuItem31.MenuItems.Add(Me.mnuPanelSmall)
        Me.MenuItem31.MenuItems.Add(Me.mnuPanelList)
        Me.MenuItem31.Text = "View"
        '
        'mnuPanelLarge
        '
        Me.mnuPanelLarge.Text = "Large"
        '
        'mnuPanelSmall
        '
        Me.mnuPanelSmall.Text = "Small"
        '
        'mnuPanelList
        '
        Me.mnuPanelList.Text = "List"
        '
        'MenuItem32
        '
        Me.MenuItem32.Text = "-"
        '
        'mnuPanelSelectAll
        '
        Me.mnuPanelSelectAll.Text = "Select All"
        '
        'mnuPanelSelectRev
        '
        Me.mnuPanelSelectRev.Text = "Select Reverse"
        '
        'mnuPanelUncheckAll
        '
        Me.mnuPanelUncheckAll.Text = "Uncheck All"
        '
        'panelMain
        '
        Me.panelMain.Controls.Add(Me.tabMain)
        Me.panelMain.Controls.Add(Me.progressMain)
        Me.panelMain.Controls.Add(Me.labelStatus)
        Me.panelMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.panelMain.Location = New System.Drawing.Point(0, 0)
        Me.panelMain.Name = "panelMain"
        Me.panelMain.Size = New System.Drawing.Size(240, 191)
        '
        'tabMain
        '
        Me.tabMain.Controls.Add(Me.tabPanel)
        Me.tabMain.Controls.Add(Me.tabTheme)
        Me.tabMain.Controls.Add(Me.tabImage)
        Me.tabMain.Controls.Add(Me.tabEtc)
        Me.tabMain.Location = New System.Drawing.Point(0, 0)
        Me.tabMain.Name = "tabMain"
        Me.tabMain.SelectedIndex = 0
        Me.tabMain.Size = New System.Drawing.Size(240, 166)
        Me.tabMain.TabIndex = 2
        '
        'tabPanel
        '
        Me.tabPanel.Controls.Add(Me.listPanel)
        Me.tabPanel.Location = New System.Drawing.Point(0, 0)
        Me.tabPanel.Name = "tabPanel"
        Me.tabPanel.Size = New System.Drawing.Size(240, 143)
        Me.tabPanel.Text = "Panel Settings"
        '
        'listPanel
        '
        Me.listPanel.Activation = System.Windows.Forms.ItemActivation.OneClick
        Me.listPanel.CheckBoxes = True
        Me.listPanel.ContextMenu = Me.mnuPanel
        Me.listPanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.listPanel.Location = New System.Drawing.Point(0, 0)
        Me.listPanel.Name = "listPanel"
        Me.listPanel.Size = New System.Drawing.Size(240, 143)
        Me.listPanel.TabIndex = 0
        Me.listPanel.View = System.Windows.Forms.View.List
        '
        'tabTheme
        '
        Me.tabTheme.Controls.Add(Me.listTheme)
        Me.tabTheme.Location = New System.Drawing.Point(0, 0)
        Me.tabTheme.Name = "tabTheme"
        Me.tabTheme.Size = New System.Drawing.Size(232, 140)
        Me.tabTheme.Text = "Themes"
        '
        'listTheme
        '
        Me.listTheme.ContextMenu = Me.mnuTheme
        Me.listTheme.Dock = System.Windows.Forms.DockStyle.Fill
        Me.listTheme.Location = New System.Drawing.Point(0, 0)
        Me.listTheme.Name = "listTheme"
        Me.listTheme.Size = New System.Drawing.Size(232, 140)
        Me.listTheme.TabIndex = 0
        '
        'tabImage
        '
        Me.tabImage.Controls.Add(Me.listImage)
        Me.tabImage.Location = New System.Drawing.Point(0, 0)
        Me.tabImage.Name = "tabImage"
        Me.tabImage.Size = New System.Drawing.Size(232, 140)
        Me.tabImage.Text = "Images"
        '
        'listImage
        '
        Me.listImage.ContextMenu = Me.mnuImage
        Me.listImage.Dock = System.Windows.Forms.DockStyle.Fill
        Me.listImage.Location = New System.Drawing.Point(0, 0)
        Me.listImage.Name = "listImage"
        Me.listImage.Size = New System.Drawing.Size(232, 140)
        Me.listImage.TabIndex = 0
        '
        'tabEtc
        '
        Me.tabEtc.Controls.Add(Me.listMenu)
        Me.tabEtc.Location = New System.Drawing.Point(0, 0)
        Me.tabEtc.Name = "tabEtc"
        Me.tabEtc.Size = New System.Drawing.Size(232, 140)
        Me.tabEtc.Text = "Menu"
        '
        'listMenu
        '
        Me.listMenu.CheckBoxes = True
        Me.listMenu.Dock = System.Windows.Forms.DockStyle.Fill
        Me.listMenu.Location = New System.Drawing.Point(0, 0)
        Me.listMenu.Name = "listMenu"
        Me.listMenu.Size = New System.Drawing.Size(232, 140)
        Me.listMenu.TabIndex = 0
        '
        'progressMain
        '
        Me.progressMain.Anchor = System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right
        Me.progressMain.Location = New System.Drawing.Point(157, 169)
        Me.progressMain.Name = "progressMain"
        Me.progressMain.Size = New System.Drawing.Size(82, 16)
        '
        'labelStatus
        '
        Me.labelStatus.Location = New System.Drawing.Point(3, 169)
        Me.labelStatus.Name = "labelStatus"
        Me.labelStatus.Size = New System.Drawing.Size(148, 16)
        Me.labelStatus.Text = "Label1"
        '
        'panelSIP
        '
        Me.panelSIP.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.panelSIP.Enabled = False
        Me.panelSIP.Location = New System.Drawing.Point(0, 191)
        Me.panelSIP.Name = "panelSIP"
        Me.panelSIP.Size = New System.Drawing.Size(240, 77)
        '
        'frmMain
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.AutoScroll = True
        Me.ClientSize = New System.Drawing.Size(240, 268)
        Me.Controls.Add(Me.panelMain)
        Me.Controls.Add(Me.panelSIP)
        Me.Menu = Me.mnuFile
        Me.Name = "frmMain"
        Me.Text = "MobileSense Config"
        Me.panelMain.ResumeLayout(False)
        Me.tabMain.ResumeLayout(False)
        Me.tabPanel.ResumeLayout(False)
        Me.tabTheme.ResumeLayout(False)
        Me.tabImage.ResumeLayout(False)
        Me.tabEtc.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents panelMain As System.Windows.Forms.Panel
    Friend WithEvents panelSIP As System.Windows.Forms.Panel
    Friend WithEvents sipInputPanel As Microsoft.WindowsCE.Forms.InputPanel
    Friend WithEvents progressMain As System.Windows.Forms.ProgressBar
    Friend WithEvents labelStatus As System.Windows.Forms.Label
    Friend WithEvents tabMain As System.Windows.Forms.TabControl
    Friend WithEvents tabImage As System.Windows.Forms.TabPage
    Friend WithEvents listImage As System.Windows.Forms.ListView
    Friend WithEvents tabTheme As System.Windows.Forms.TabPage
    Friend WithEvents listTheme As System.Windows.Forms.ListView
    Friend WithEvents tabPanel As System.Windows.Forms.TabPage
    Friend WithEvents listPanel As System.Windows.Forms.ListView
    Friend WithEvents mnuThemeSetLandImage As System.Windows.Forms.MenuItem
    Friend WithEvents tabEtc As System.Windows.Forms.TabPage
    Friend WithEvents mnuHelpMain As System.Windows.Forms.MenuItem
    Friend WithEvents mnuPanelUncheckAll As System.Windows.Forms.MenuItem
    Friend WithEvents mnuAbout As System.Windows.Forms.MenuItem
    Friend WithEvents mnuHelp As System.Windows.Forms.MenuItem
    Friend WithEvents listMenu As System.Windows.Forms.ListView
End Class
