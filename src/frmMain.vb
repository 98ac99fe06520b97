' Main window of a Windows CE tool for managing images, themes that pair a portrait and a
' landscape image, panels that each use a theme or a default, and one selected menu. The form owns
' the data collections, binds each to its ListView and the shared thumbnail lists, and hands them
' all to clsMainProcess, which loads, saves and applies settings. The constructor checks two
' registry install paths, loads menus, then starts a worker thread that reads images and settings.
' bThread blocks closing and applying until that thread clears it. Panel commands edit cPanelData
' in place, and RefreshPanel redraws the panel icons from it.
Imports Microsoft.WindowsCE.Forms

Public Class frmMain

    ''' <summary>
    ''' cImageData's thumbnail lists are shared by the image, theme and panel lists, so one ImgIndex
    ''' names the same picture in all three; cMain is built in New only after the lists are wired.
    ''' </summary>
    Private cImageData As New clsImageData, _
            cThemeData As New clsThemeData, _
            cPanelData As New clsPanelData, _
            cMenuData As New clsMenuData, _
            cOldPanelData As New clsPanelData, _
            cMain As clsMainProcess

    ''' <summary>
    ''' bThread is True while Init runs; bDefaultValue holds each panel's IsDefault flag in
    ''' cPanelData order as of the last snapshot; bEmergency marks a failed start so Closing skips
    ''' saving.
    ''' </summary>
    Private bThread As Boolean = False, _
                frmSel As frmSelect, _
                bDefaultValue() As Boolean, _
                bDefaultMenu As Boolean, _
                bEmergency As Boolean = False, _
                bIsPanelChanged As Boolean = False

    Private Sub sipInputPanel_EnabledChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles sipInputPanel.EnabledChanged
        FormResize()
    End Sub

    ''' <summary>
    ''' Shrinks panelMain by the input panel's height while it is shown, so the tabs and the status
    ''' row stay above it, then places labelStatus and progressMain two pixels under the tab
    ''' control.
    ''' </summary>
    Private Sub FormResize()

        If sipInputPanel.Enabled Then
            panelSIP.Height = sipInputPanel.Bounds.Height
            panelSIP.Visible = True
            panelMain.Height = Me.Height - panelSIP.Height
        Else
            panelSIP.Visible = False
            panelMain.Height = Me.Height
        End If
        tabMain.Width = panelMain.Width
        If Me.AutoScaleDimensions.Width < 192 Then     ' if QVGA mode
            ' A 20-pixel strip is reserved below the tabs at low resolution and a 36-pixel strip
            ' otherwise; e.g. a 320-high form with the input panel hidden gives a 300-high tab
            ' control and status controls at Top 302.
            tabMain.Height = panelMain.Height - 20
        Else                           ' if VGA mode
            tabMain.Height = panelMain.Height - 36
        End If
        labelStatus.Top = tabMain.Height + 2
        progressMain.Top = tabMain.Height + 2

    End Sub

    ''' <summary>
    ''' Refuses to close while bThread is set, because Init may still be filling the collections;
    ''' otherwise it saves settings and removes cMain.TempPath with everything inside it.
    ''' </summary>
    Private Sub frmMain_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
        
        If bThread Then
            MsgBox("You can't exit while working in progress.", MsgBoxStyle.OkOnly, "Worning")
            e.Cancel = True
            Exit Sub
        End If

        If bEmergency Then Exit Sub  ' After initializing, if there was any error?

        ' cMain always exists here, since New creates it before either path check can fail.
        cMain.SaveSettings(True)

        If System.IO.Directory.Exists(cMain.TempPath) Then
            System.IO.Directory.Delete(cMain.TempPath, True)
        End If

    End Sub

    Private Sub frmMain_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize
        FormResize()
    End Sub

    ''' <summary>
    ''' Wires each list to its image lists and data collection before building cMain, which receives
    ''' those collections. If either registry path is missing, it shows an error and exits the
    ''' application with bEmergency set.
    ''' </summary>
    Public Sub New()

        Dim ThreadInit As System.Threading.Thread

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        listImage.SmallImageList = cImageData.SmallThumbList
        listImage.LargeImageList = cImageData.LargeThumbList
        listTheme.SmallImageList = cImageData.SmallThumbList
        listTheme.LargeImageList = cImageData.LargeThumbList
        listPanel.SmallImageList = cImageData.SmallThumbList
        listPanel.LargeImageList = cImageData.LargeThumbList

        listMenu.SmallImageList = cMenuData.SmallImageList
        listMenu.LargeImageList = cMenuData.LargeImageList

        cImageData.ListView = listImage
        cThemeData.ListView = listTheme
        cPanelData.ListView = listPanel
        cMenuData.ListView = listMenu

        cMain = New clsMainProcess(cImageData, cThemeData, cPanelData, cMenuData, cOldPanelData, progressMain, labelStatus)

        Dim stMobileShellPath As String = GetMobileShellPath()
        Dim stMobileSensePath As String = GetMobileSensePath()
        ' In VB, comparing a String with Nothing by = is also true for an empty string, so a blank
        ' registry value counts as missing.
        If stMobileShellPath = Nothing Then
            MsgBox("Spb mobile shell path not found in registry" & vbCrLf & vbCrLf & "Reinstall spb mobile shell and try again", MsgBoxStyle.Critical, "Error")
        Else
            cMain.MobileShellPath = stMobileShellPath

            If stMobileSensePath = Nothing Then
                MsgBox("MobileSense path not found in registry" & vbCrLf & vbCrLf & "Reinstall MobileSense and try again", MsgBoxStyle.Critical, "Error")
            Else
                cMain.MobileSensePath = stMobileSensePath

                cMain.LoadMenus()   ' Loads menu data before initialize to view menu settings

                cImageData.ImageFolder = cMain.ImagePath

                ' frmSel is created once and reused by the theme-image and panel-theme commands,
                ' which set its Mode before each use.
                frmSel = New frmSelect(cImageData, cThemeData, frmSelect.SelectType.Image)

                ThreadInit = New System.Threading.Thread(AddressOf Init)
                ' The flag is set here as well as inside Init, so it is already True before the
                ' worker thread gets scheduled, and a Close or Apply in that gap is refused.
                bThread = True
                ThreadInit.Start()

                FormResize()
                Exit Sub
            End If
        End If

        ' Reached only when a registry path is missing; bEmergency makes Closing skip SaveSettings
        ' and the temp-folder cleanup.
        bEmergency = True
        Application.Exit()

    End Sub

    ''' <summary>
    ''' Runs on the worker thread: loads images and then settings through cMain, and snapshots the
    ''' panels' default flags so later comparisons start from the loaded state.
    ''' </summary>
    Public Sub Init()

        bThread = True

        cMain.GetImages()
        cMain.GetSettings()

        UpdateDefaultValue()

        bThread = False

    End Sub

    ''' <summary>
    ''' Walks cPanelData and the snapshot together by position and returns True at the first
    ''' IsDefault difference; theme changes alone do not count. The snapshot must have been taken
    ''' with the current panel count, since the array is indexed by position.
    ''' </summary>
    Private Function IsChanged() As Boolean
        Dim i As Integer = 0, bReturn As Boolean = False, objPanel As clsPanelSub

        For Each objPanel In cPanelData
            If bDefaultValue(i) <> objPanel.IsDefault Then
                bReturn = True
                Exit For
            End If

            i += 1
        Next

        Return bReturn
    End Function

    ''' <summary>
    ''' ReDim without Preserve discards the old flags and sizes the array to the panel count; with 3
    ''' panels it holds indexes 0 to 2, copied in collection order.
    ''' </summary>
    Private Sub UpdateDefaultValue()

        Dim i As Integer = 0, objPanel As clsPanelSub

        ReDim bDefaultValue(0 To cPanelData.Count - 1)

        For Each objPanel In cPanelData
            bDefaultValue(i) = objPanel.IsDefault
            i += 1
        Next

    End Sub

    Private Sub mnuQuit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuQuit.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' One handler serves the three Large menu items, and sender decides which list switches view;
    ''' the Small and List handlers below follow the same pattern.
    ''' </summary>
    Private Sub mnuImageLarge_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles _
        mnuImageLarge.Click, mnuThemeLarge.Click, mnuPanelLarge.Click

        If sender.Equals(mnuImageLarge) Then
            listImage.View = View.LargeIcon
        ElseIf sender.Equals(mnuThemeLarge) Then
            listTheme.View = View.LargeIcon
        ElseIf sender.Equals(mnuPanelLarge) Then
            listPanel.View = View.LargeIcon
        End If

    End Sub

    Private Sub mnuImageSmall_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles _
        mnuImageSmall.Click, mnuThemeSmall.Click, mnuPanelSmall.Click

        If sender.Equals(mnuImageSmall) Then
            listImage.View = View.SmallIcon
        ElseIf sender.Equals(mnuThemeSmall) Then
            listTheme.View = View.SmallIcon
        ElseIf sender.Equals(mnuPanelSmall) Then
            listPanel.View = View.SmallIcon
        End If

    End Sub

    Private Sub mnuImageList_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles _
        mnuImageList.Click, mnuThemeList.Click, mnuPanelList.Click

        If sender.Equals(mnuImageList) Then
            listImage.View = View.List
        ElseIf sender.Equals(mnuThemeList) Then
            listTheme.View = View.List
        ElseIf sender.Equals(mnuPanelList) Then
            listPanel.View = View.List
        End If

    End Sub

    ''' <summary>
    ''' Lets the user pick a portrait or landscape image for the focused theme through frmSel, with
    ''' the current image preselected. Only a portrait choice changes the theme's list icon.
    ''' </summary>
    Private Sub mnuThemeSetImage_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _
        mnuThemeSetPortImage.Click, mnuThemeSetLandImage.Click

        ' We're sure that listTheme.FocusedItem exists, but used this.
        If listTheme.FocusedItem Is Nothing Then Exit Sub

        frmSel.Mode = frmSelect.SelectType.Image

        If sender.Equals(mnuThemeSetPortImage) Then
            ' Theme list positions must match cThemeData indexes. An image's list position is its
            ' ImgIndex - 1, since thumbnail slot 0 is the default image.
            If cThemeData(listTheme.FocusedItem.Index).PortImage IsNot Nothing Then
                frmSel.Selected = cThemeData(listTheme.FocusedItem.Index).PortImage.ImgIndex - 1
            End If
        Else
            If cThemeData(listTheme.FocusedItem.Index).LandImage IsNot Nothing Then
                frmSel.Selected = cThemeData(listTheme.FocusedItem.Index).LandImage.ImgIndex - 1
            End If
        End If

        frmSel.ShowDialog()

        If frmSel.ImageResult IsNot Nothing Then
            If sender.Equals(mnuThemeSetPortImage) Then
                cThemeData(listTheme.FocusedItem.Index).PortImage = frmSel.ImageResult
                ' List icons use ImgIndex directly, without the minus one needed for the frmSel
                ' position.
                listTheme.FocusedItem.ImageIndex = frmSel.ImageResult.ImgIndex
            Else
                cThemeData(listTheme.FocusedItem.Index).LandImage = frmSel.ImageResult
            End If
        End If

    End Sub

    ''' <summary>
    ''' Sets each panel item's icon by position: slot 0 for a default panel, else its theme's
    ''' portrait thumbnail. A non-default panel whose theme has no portrait image keeps its current
    ''' icon. Off the UI thread, each update goes through Invoke.
    ''' </summary>
    Private Sub RefreshPanel()
        Dim i As Integer = 0, objPanel As clsPanelSub

        For Each objPanel In cPanelData
            If objPanel.IsDefault Then
                If listPanel.InvokeRequired Then
                    ' Invoke runs ApplyListIndex on the thread that owns listPanel, with the item
                    ' position and the image index as its two arguments.
                    listPanel.Invoke(New clsInvoke.ApplyDelegate2(AddressOf ApplyListIndex), New Object() {i, 0})
                Else
                    listPanel.Items(i).ImageIndex = 0
                End If
            ElseIf objPanel.Theme.PortImage IsNot Nothing Then
                If listPanel.InvokeRequired Then
                    listPanel.Invoke(New clsInvoke.ApplyDelegate2(AddressOf ApplyListIndex), New Object() {i, objPanel.Theme.PortImage.ImgIndex})
                Else
                    listPanel.Items(i).ImageIndex = objPanel.Theme.PortImage.ImgIndex
                End If
            End If

            i += 1
        Next

    End Sub

    Private Sub ApplyListIndex(ByVal nIndex As Integer, ByVal nImageIndex As Integer)
        listPanel.Items(nIndex).ImageIndex = nImageIndex
    End Sub

    Private Sub tabMain_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles tabMain.SelectedIndexChanged

        ' Selecting the first tab redraws the panel icons, so they reflect theme image changes
        ' made on other tabs.
        If tabMain.SelectedIndex = 0 Then RefreshPanel()

    End Sub

    Private Sub UnCheckAll()
        Dim item As ListViewItem

        For Each item In listPanel.Items
            item.Checked = False
        Next
    End Sub

    ''' <summary>
    ''' Selecting a menu item checks it, and listMenu_ItemCheck then unchecks the rest, so the menu
    ''' list acts as a single choice.
    ''' </summary>
    Private Sub listMenu_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles listMenu.SelectedIndexChanged
        If listMenu.FocusedItem IsNot Nothing Then listMenu.FocusedItem.Checked = True
    End Sub

    ''' <summary>
    ''' e.Index is the item whose check is changing, so only the other items are cleared.
    ''' </summary>
    Private Sub listMenu_ItemCheck(ByVal sender As Object, ByVal e As System.Windows.Forms.ItemCheckEventArgs) Handles listMenu.ItemCheck
        If listMenu.InvokeRequired Then
            Exit Sub
        End If

        For Each item As ListViewItem In listMenu.Items
            If item.Index <> e.Index Then item.Checked = False
        Next
    End Sub

    ''' <summary>
    ''' Refused while Init runs. After the prompt, the default-flag snapshot is retaken and
    ''' bIsPanelChanged is cleared, whether the answer was Yes or No.
    ''' </summary>
    Private Sub mnuApply_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuApply.Click

        If bThread Then
            MsgBox("Now working. Retry later", MsgBoxStyle.OkOnly, "Error")
        Else
            If MsgBox("All the panel settings will be applied." & vbCrLf & vbCrLf & _
                "Will you apply them?", MsgBoxStyle.YesNo, "Apply Settings") = MsgBoxResult.Yes Then
                cMain.ApplySettings(False, "")
            End If

            UpdateDefaultValue()
            bIsPanelChanged = False

        End If

    End Sub

    Private Sub mnuImageAdd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuImageAdd.Click
        Dim dlgOpen As New OpenFileDialog

        ' The first filter entry matches all four extensions at once, and each later entry limits
        ' the dialog to one type.
        dlgOpen.Filter = "Image Files(*.png;*.jpg;*.gif;*.bmp)|*.PNG;*.BMP;*.JPG;*.GIF|PNG Files (*.png)|*.png|JPG Files (*.jpg)|*.jpg|GIF Files (*.gif)|*.gif|BMP Files (*.bmp)|*.bmp"

        If dlgOpen.ShowDialog() = DialogResult.OK Then
            cImageData.Add(dlgOpen.FileName)
        End If

    End Sub

    ''' <summary>
    ''' Refuses to remove the last image. The list position is passed as the collection index, so
    ''' listImage order must match cImageData.
    ''' </summary>
    Private Sub mnuImageDel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuImageDel.Click

        If listImage.FocusedItem Is Nothing Then
            Exit Sub
        ElseIf cImageData.Count < 2 Then
            MsgBox("The last image cannot be deleted.", MsgBoxStyle.OkOnly, "Error")
        Else
            cImageData.Remove(listImage.FocusedItem.Index)
        End If

    End Sub

    Private Sub mnuImageEdit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuImageEdit.Click
        Dim strName As String

        If listImage.FocusedItem Is Nothing Then Exit Sub
        strName = InputBox("Input a new name.", "Rename", listImage.FocusedItem.Text)

        ' A cancelled InputBox returns an empty string, so both cancel and blank input leave the
        ' name unchanged.
        If Not String.IsNullOrEmpty(strName) Then cImageData.Rename(listImage.FocusedItem.Index, strName)

    End Sub

    Private Sub mnuThemeAdd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuThemeAdd.Click

        Dim strName As String

        strName = InputBox("Input a new theme name", "Add Theme")

        If Not String.IsNullOrEmpty(strName) Then
            ' New themes start with image 0 in both orientations; mnuImageDel never removes the
            ' last remaining image, so an image 0 is there.
            cThemeData.Add(strName, cImageData(0), cImageData(0))
        End If

    End Sub

    ''' <summary>
    ''' Keeps at least one theme and, like image deletion, uses the list position as the collection
    ''' index.
    ''' </summary>
    Private Sub mnuThemeDel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuThemeDel.Click

        If listTheme.FocusedItem Is Nothing Then
            Exit Sub
        ElseIf cThemeData.Count < 2 Then
            MsgBox("The last theme cannot be deleted.", MsgBoxStyle.OkOnly, "Error")
        Else
            cThemeData.Remove(listTheme.FocusedItem.Index)
        End If

    End Sub

    Private Sub mnuThemeEdit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuThemeEdit.Click

        Dim strName As String

        If listTheme.FocusedItem Is Nothing Then Exit Sub

        strName = InputBox("Input a new name", "Rename", listTheme.FocusedItem.Text)

        If Not String.IsNullOrEmpty(strName) Then cThemeData.Rename(listTheme.FocusedItem.Index, strName)

    End Sub

    ''' <summary>
    ''' Uses the first checked panel's theme to preselect the dialog, then gives the chosen theme to
    ''' every checked panel and clears their default flag.
    ''' </summary>
    Private Sub mnuPanelSetTheme_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuPanelSetTheme.Click

        Dim nSelCount As Integer = 0, firstItem As New ListViewItem

        For Each item As ListViewItem In listPanel.Items
            If item.Checked Then
                firstItem = item
                ' nSelCount only works as a found flag: -1 once any checked item is seen, and 0 if
                ' none is.
                nSelCount = -1
                Exit For
            End If
        Next

        If nSelCount = 0 Then
            MsgBox("Please check list to set panels and retry.", MsgBoxStyle.OkOnly, "Error")
            Exit Sub
        End If

        frmSel.Mode = frmSelect.SelectType.Theme
        ' GetIndex maps the first checked panel's theme object back to its position in cThemeData,
        ' which is the position frmSel shows.
        frmSel.Selected = cThemeData.GetIndex(cPanelData(firstItem.Index).Theme)
        frmSel.ShowDialog()

        If frmSel.ThemeResult IsNot Nothing Then
            bIsPanelChanged = True
            For Each item As ListViewItem In listPanel.Items
                If item.Checked Then
                    cPanelData(item.Index).Theme = frmSel.ThemeResult
                    cPanelData(item.Index).IsDefault = False
                End If
            Next
        End If

        ' Icons are redrawn and all checks cleared even when the dialog returned no theme.
        RefreshPanel()
        UnCheckAll()

    End Sub

    ''' <summary>
    ''' Marks every checked panel as default and leaves its Theme untouched, so RefreshPanel shows
    ''' icon slot 0 for it.
    ''' </summary>
    Private Sub mnuPanelSetDefault_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuPanelSetDefault.Click

        Dim nSelCount As Integer = 0

        For Each item As ListViewItem In listPanel.Items
            If item.Checked Then
                nSelCount = -1
                Exit For
            End If
        Next

        If nSelCount = 0 Then
            MsgBox("Please check list to set panels and retry.", MsgBoxStyle.OkOnly, "Error")
            Exit Sub
        End If

        For Each item As ListViewItem In listPanel.Items
            If item.Checked Then
                cPanelData(item.Index).IsDefault = True
            End If
        Next

        RefreshPanel()
        UnCheckAll()

    End Sub

    ''' <summary>
    ''' Activating an item toggles its check, which builds the multi-selection that the panel
    ''' commands read.
    ''' </summary>
    Private Sub listPanel_ItemActivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles listPanel.ItemActivate

        listPanel.FocusedItem.Checked = Not listPanel.FocusedItem.Checked

    End Sub

    Private Sub mnuPanelSelectAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuPanelSelectAll.Click
        For Each item As ListViewItem In listPanel.Items
            item.Checked = True
        Next
    End Sub

    Private Sub mnuPanelSelectRev_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuPanelSelectRev.Click
        For Each item As ListViewItem In listPanel.Items
            item.Checked = Not item.Checked
        Next
    End Sub

    Private Sub mnuPanelUncheckAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuPanelUncheckAll.Click
        UnCheckAll()
    End Sub

    ''' <summary>
    ''' About and Help both reuse frmAbout and differ only in the caption and the resource text they
    ''' show.
    ''' </summary>
    Private Sub mnuAbout_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuAbout.Click
        Dim frmInfo As New frmAbout

        frmInfo.Text = "About"
        frmInfo.TextBox1.Text = My.Resources.strAbout
        frmInfo.ShowDialog()

    End Sub

    Private Sub mnuHelp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuHelp.Click
        Dim frmInfo As New frmAbout

        frmInfo.Text = "Help"
        frmInfo.TextBox1.Text = My.Resources.strHelp
        frmInfo.ShowDialog()

    End Sub
End Class
