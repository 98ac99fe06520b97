' A modal pick-one dialog that lists either the entries of an image collection or those of a theme
' collection, chosen by the mode, and hands back the chosen object. The list is rebuilt on every
' activation, and the last checked index is restored from m_nSelected. The ItemCheck handler keeps
' at most one item checked. The OK and cancel menus set m_bOk before calling Close, and the
' Closing handler turns the checked index into ImageResult or ThemeResult. Callers read the result
' only after the form has closed.
Partial Public Class frmSelect

    Public Enum SelectType As Integer
        Image = 0
        Theme = 1
    End Enum

    ''' <summary>
    ''' Both image lists come from the image data in either mode, because theme entries show their
    ''' icon through PortImage.ImgIndex into those same lists.
    ''' </summary>
    Public Sub New(ByVal clsImage As clsImageData, _
      ByVal clsTheme As clsThemeData, _
      ByVal nMode As SelectType)
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        m_cImage = clsImage
        m_cTheme = clsTheme
        m_nMode = nMode

        listSelection.SmallImageList = m_cImage.SmallThumbList
        listSelection.LargeImageList = m_cImage.LargeThumbList

    End Sub

    Private m_nMode As SelectType
    Private m_cImage As clsImageData
    Private m_cTheme As clsThemeData
    ''' <summary>
    ''' Index of the checked item, filled in by the Closing handler and set to -1 on cancel.
    ''' </summary>
    Private m_nResult As Integer
    ''' <summary>
    ''' True means that closing accepts the choice; only the cancel handler clears it before calling
    ''' Close.
    ''' </summary>
    Private m_bOk As Boolean = True
    Private m_cImageResult As clsImageSub
    Private m_cThemeResult As clsThemeSub

    '---Variable for remembering last selected item---
    Private m_nSelected As Integer

    Public Property Mode() As SelectType
        Get
            Return m_nMode
        End Get
        Set(ByVal Value As SelectType)
            m_nMode = Value
        End Set
    End Property

    '--Variable for remembering last selected item---
    Public Property Selected() As Integer
        Get
            Return m_nSelected
        End Get
        Set(ByVal Value As Integer)
            m_nSelected = Value
        End Set
    End Property

    Private Sub frmSelect_Activated( _
      ByVal sender As Object, _
      ByVal e As System.EventArgs) _
      Handles MyBase.Activated

        ' Reset on each activation so that a cancel from an earlier showing does not carry over
        ' into this one.
        m_bOk = True

        ' Clearing first means the counter i always equals the index of the item just added, so
        ' the ImageIndex lands on the right item.
        listSelection.Clear()

        If m_nMode = SelectType.Image Then

            Dim ocImg As clsImageSub
            Dim i As Integer = 0

            For Each ocImg In m_cImage
                listSelection.Items.Add(New ListViewItem(ocImg.Name))
                listSelection.Items(i).ImageIndex = ocImg.ImgIndex
                i = i + 1
            Next

        Else

            Dim ocThm As clsThemeSub
            Dim i As Integer = 0

            For Each ocThm In m_cTheme
                listSelection.Items.Add(New ListViewItem(ocThm.Name))
                ' A theme without a portrait image keeps the default ImageIndex and is listed
                ' without an icon.
                If Not ocThm.PortImage Is Nothing Then listSelection.Items(i).ImageIndex = ocThm.PortImage.ImgIndex
                i = i + 1
            Next

        End If

        ' Checking here raises ItemCheck, which unchecks the others. The bounds test skips
        ' restoring when the list has shrunk, for example m_nSelected 5 with only 3 items.
        If listSelection.Items.Count > m_nSelected And m_nSelected >= 0 Then _
              listSelection.Items(m_nSelected).Checked = True

    End Sub

    Public ReadOnly Property ImageResult() As clsImageSub
        Get
            Return m_cImageResult
        End Get
    End Property

    Public ReadOnly Property ThemeResult() As clsThemeSub
        Get
            Return m_cThemeResult
        End Get
    End Property

    Private Sub frmSelect_Closing(ByVal sender As Object, _
      ByVal e As System.ComponentModel.CancelEventArgs) _
      Handles MyBase.Closing

        Dim liCurrent As ListViewItem

        If m_bOk Then
            ' Since ItemCheck leaves at most one item checked, this loop finds the single chosen
            ' index.
            For Each liCurrent In listSelection.Items
                If liCurrent.Checked Then m_nResult = liCurrent.Index
            Next

            ' Only the result that matches the mode is set and the other is cleared, so a caller
            ' must read the property that fits the mode it opened.
            If m_nMode = SelectType.Image Then
                m_cImageResult = m_cImage.Item(m_nResult)
                m_cThemeResult = Nothing
            Else
                m_cThemeResult = m_cTheme.Item(m_nResult)
                m_cImageResult = Nothing
            End If

        Else
            ' Cancel yields index -1 and no object in either result.
            m_nResult = -1
            m_cImageResult = Nothing
            m_cThemeResult = Nothing
        End If

    End Sub

    Private Sub frmSelect_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize
        FormResize()
    End Sub

    ''' <summary>
    ''' Reserves the soft input panel's height below the main panel when it is shown. For example, a
    ''' form height of 268 with an input panel of 80 leaves a main panel of 188.
    ''' </summary>
    Private Sub FormResize()
        If sipInputPanel.Enabled Then
            Me.panelSIP.Height = Me.sipInputPanel.Bounds.Height

            Me.panelSIP.Visible = True
            Me.panelMain.Height = Me.Height - Me.panelSIP.Height

        Else
            Me.panelSIP.Visible = False
            Me.panelMain.Height = Me.Height

        End If

    End Sub

    Private Sub sipInputPanel_EnabledChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles sipInputPanel.EnabledChanged
        FormResize()
    End Sub

    Private Sub mnuMainOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuMainOk.Click, mnuSelect.Click
        m_bOk = True
        Me.Close()
    End Sub

    Private Sub mnuMainCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuMainCancel.Click, mnuCancel.Click
        m_bOk = False
        Me.Close()
    End Sub

    ''' <summary>
    ''' One handler serves three menus and tells them apart by comparing the sender's caption with
    ''' each menu's text.
    ''' </summary>
    Private Sub mnuLarge_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuLarge.Click, mnuSmall.Click, mnuList.Click
        Dim sCaption As String = CType(sender, MenuItem).Text
        If sCaption = Me.mnuLarge.Text Then
            Me.listSelection.View = View.LargeIcon
        ElseIf sCaption = Me.mnuSmall.Text Then
            Me.listSelection.View = View.SmallIcon
        ElseIf sCaption = Me.mnuList.Text Then
            Me.listSelection.View = View.List
        End If
    End Sub

    Private Sub listSelection_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles listSelection.SelectedIndexChanged
        ' Selecting an item also checks it, so a single tap makes the choice.
        If Not Me.listSelection.FocusedItem Is Nothing Then
            Me.listSelection.FocusedItem.Checked = True
        End If
    End Sub

    Private Sub listSelection_ItemCheck(ByVal sender As Object, ByVal e As System.Windows.Forms.ItemCheckEventArgs) Handles listSelection.ItemCheck
        Dim liCurrent As ListViewItem
        ' The checked item is remembered, so a list filled anew on reactivation keeps it.
        If e.NewValue = CheckState.Checked Then m_nSelected = e.Index
        For Each liCurrent In listSelection.Items
            ' Unchecking the others raises ItemCheck again with Unchecked, which leaves
            ' m_nSelected alone.
            If liCurrent.Index <> e.Index Then liCurrent.Checked = False
        Next
    End Sub

End Class
