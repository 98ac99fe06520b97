<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class frmSelect
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    Private mnuMain As System.Windows.Forms.MainMenu
    Friend WithEvents mnuMainOk As System.Windows.Forms.MenuItem
    Friend WithEvents mnuMainCancel As System.Windows.Forms.MenuItem
    Friend WithEvents panelSIP As System.Windows.Forms.Panel
    Friend WithEvents panelMain As System.Windows.Forms.Panel
    Friend WithEvents sipInputPanel As Microsoft.WindowsCE.Forms.InputPanel
    Friend WithEvents listSelection As System.Windows.Forms.ListView
    Friend WithEvents mnuSelection As System.Windows.Forms.ContextMenu
    Friend WithEvents mnuSelect As System.Windows.Forms.MenuItem
    Friend WithEvents mnuCancel As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem1 As System.Windows.Forms.MenuItem
    Friend WithEvents mnuLarge As System.Windows.Forms.MenuItem
    Friend WithEvents mnuSmall As System.Windows.Forms.MenuItem
    Friend WithEvents mnuList As System.Windows.Forms.MenuItem
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.mnuMain = New System.Windows.Forms.MainMenu
        Me.mnuMainOk = New System.Windows.Forms.MenuItem
        Me.mnuMainCancel = New System.Windows.Forms.MenuItem
        Me.panelSIP = New System.Windows.Forms.Panel
        Me.panelMain = New System.Windows.Forms.Panel
        Me.listSelection = New System.Windows.Forms.ListView
        Me.mnuSelection = New System.Windows.Forms.ContextMenu
        Me.mnuSelect = New System.Windows.Forms.MenuItem
        Me.mnuCancel = New System.Windows.Forms.MenuItem
        Me.MenuItem1 = New System.Windows.Forms.MenuItem
        Me.mnuLarge = New System.Windows.Forms.MenuItem
        Me.mnuSmall = New System.Windows.Forms.MenuItem
        Me.mnuList = New System.Windows.Forms.MenuItem
        Me.sipInputPanel = New Microsoft.WindowsCE.Forms.InputPanel
        Me.panelMain.SuspendLayout()
        Me.SuspendLayout()
        '
        'mnuMain
        '
        Me.mnuMain.MenuItems.Add(Me.mnuMainOk)
        Me.mnuMain.MenuItems.Add(Me.mnuMainCancel)
        '
        'mnuMainOk
        '
        Me.mnuMainOk.Text = "Select"
        '
        'mnuMainCancel
        '
        Me.mnuMainCancel.Text = "Cancel"
        '
        'panelSIP
        '
        Me.panelSIP.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.panelSIP.Location = New System.Drawing.Point(0, 198)
        Me.panelSIP.Name = "panelSIP"
        Me.panelSIP.Size = New System.Drawing.Size(240, 70)
        '
        'panelMain
        '
        Me.panelMain.Controls.Add(Me.listSelection)
        Me.panelMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.panelMain.Location = New System.Drawing.Point(0, 0)
        Me.panelMain.Name = "panelMain"
        Me.panelMain.Size = New System.Drawing.Size(240, 198)
        '
        'listSelection
        '
        Me.listSelection.Activation = System.Windows.Forms.ItemActivation.OneClick
        Me.listSelection.CheckBoxes = True
        Me.listSelection.ContextMenu = Me.mnuSelection
        Me.listSelection.Dock = System.Windows.Forms.DockStyle.Fill
        Me.listSelection.Location = New System.Drawing.Point(0, 0)
        Me.listSelection.Name = "listSelection"
        Me.listSelection.Size = New System.Drawing.Size(240, 198)
        Me.listSelection.TabIndex = 0
        '
        'mnuSelection
        '
        Me.mnuSelection.MenuItems.Add(Me.mnuSelect)
        Me.mnuSelection.MenuItems.Add(Me.mnuCancel)
        Me.mnuSelection.MenuItems.Add(Me.MenuItem1)
        Me.mnuSelection.MenuItems.Add(Me.mnuLarge)
        Me.mnuSelection.MenuItems.Add(Me.mnuSmall)
        Me.mnuSelection.MenuItems.Add(Me.mnuList)
        '
        'mnuSelect
        '
        Me.mnuSelect.Text = "Select"
        '
        'mnuCancel
        '
        Me.mnuCancel.Text = "Cancel"
        '
        'MenuItem1
        '
        Me.MenuItem1.Text = "-"
        '
        'mnuLarge
        '
        Me.mnuLarge.Text = "Large Images"
        '
        'mnuSmall
        '
        Me.mnuSmall.Text = "Small Images"
        '
        'mnuList
        '
        Me.mnuList.Text = "List View"
        '
        'frmSelect
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96, 96)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.AutoScroll = True
        Me.ClientSize = New System.Drawing.Size(240, 268)
        Me.Controls.Add(Me.panelMain)
        Me.Controls.Add(Me.panelSIP)
        Me.Menu = Me.mnuMain
        Me.Name = "frmSelect"
        Me.Text = "Select Item"
        Me.panelMain.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
