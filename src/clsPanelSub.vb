' Keeps a list of named panel records and mirrors it into an optional ListView, so that a panel's
' position in the list is also its row index in the view. clsPanelData rejects duplicate names and
' builds each record from its arguments. When a panel is added from a thread other than the
' control's, the row and its image are applied through delegates run with Invoke. clsPanelSub only
' holds one panel's settings. clsInvoke does the same thread handoff for a progress bar and a
' label, ignoring progress values outside the bar's range.
Option Explicit On

''' <summary>
''' The ListView rows are expected to line up one-to-one, in order, with the InnerList entries,
''' because rows are added, addressed and removed by the same index as the entries.
''' </summary>
Public Class clsPanelData
    Inherits CollectionBase

    Private m_listPanel As ListView
    Private m_clsPanelSub As New clsPanelSub
    Private m_nIndex As Integer = -1

    ''' <summary>
    ''' A duplicate name returns Nothing and leaves the list unchanged. Unlike the other overload,
    ''' this one adds no ListView row.
    ''' </summary>
    Public Function Add(ByVal Value As clsPanelSub) As clsPanelSub
        For Each item As clsPanelSub In Me.InnerList
            If item.Name = Value.Name Then
                Return Nothing
            End If
        Next
        InnerList.Add(Value)
        Return Value
    End Function

    ''' <summary>
    ''' Builds a new panel from the arguments and appends it. If the name is already present, it
    ''' returns Nothing and adds nothing to the list or the view.
    ''' </summary>
    Public Function Add(sName As String, sFileName As String, objTheme As clsThemeSub, sPortValue As String, sLandValue As String, _
                        sDialog As String, _
                        sDialogDef As String, sCacheDef As String, sMenuSense As String, sMenuDef As String, bIsDefault As Boolean)

        For Each item As clsPanelSub In Me.InnerList
            If item.Name = sName Then
                Return Nothing
            End If
        Next

        Dim objPanel As New clsPanelSub
        ' Create New Items based on input
        objPanel.Name = sName
        objPanel.File = sFileName
        objPanel.Theme = objTheme
        objPanel.PortValue = sPortValue
        objPanel.LandValue = sLandValue
        objPanel.Dialog = sDialog
        objPanel.DialogDefault = sDialogDef
        objPanel.CacheDefault = sCacheDef
        objPanel.MenuSense = sMenuSense
        objPanel.MenuDefault = sMenuDef
        objPanel.IsDefault = bIsDefault
        InnerList.Add(objPanel)

        ' The view is updated only when a ListView has been attached through the ListView
        ' property.
        If m_listPanel Is Nothing = False Then
            ' Invoke blocks until the UI thread has run AddList, so the row already exists when
            ' ApplyImageIndex addresses it on the following lines.
            If m_listPanel.InvokeRequired Then
                m_listPanel.Invoke(New clsInvoke.ApplyDelegate(AddressOf AddList), New Object() {New ListViewItem(objPanel.Name)})
                ' With no theme, the row keeps its default image, but the panel is still returned
                ' as added.
                If objTheme Is Nothing Then Return objPanel

                If Not (objTheme.PortImage Is Nothing) Then
                    If bIsDefault Then
                        ' The new row's index is InnerList.Count - 1. For example, a third panel
                        ' that is not default and has ImgIndex 4 sets row 2 to image 4. A default
                        ' panel always gets image 0.
                        m_listPanel.Invoke(New clsInvoke.ApplyDelegate2(AddressOf ApplyImageIndex), New Object() {InnerList.Count - 1, 0})
                    Else
                        m_listPanel.Invoke(New clsInvoke.ApplyDelegate2(AddressOf ApplyImageIndex), New Object() {InnerList.Count - 1, objTheme.PortImage.ImgIndex})
                    End If
                End If
            Else
                m_listPanel.Items.Add(New ListViewItem(objPanel.Name))
                If objTheme Is Nothing Then Return objPanel
                If Not (objTheme.PortImage Is Nothing) Then
                    If objPanel.IsDefault Then
                        m_listPanel.Items(InnerList.Count - 1).ImageIndex = 0
                    Else
                        m_listPanel.Items(InnerList.Count - 1).ImageIndex = objTheme.PortImage.ImgIndex
                    End If
                End If
            End If
        End If
        Return objPanel
    End Function

    ''' <summary>
    ''' Target of ApplyDelegate, run on the ListView's thread by Invoke.
    ''' </summary>
    Private Sub AddList(objListItem As ListViewItem)
        m_listPanel.Items.Add(objListItem)
    End Sub

    Private Sub ApplyImageIndex(nIndex As Integer, nImgIndex As Integer)
        m_listPanel.Items(nIndex).ImageIndex = nImgIndex
    End Sub

    ''' <summary>
    ''' Returns Nothing only when the list is empty. On a non-empty list, an index out of range
    ''' throws from the underlying ArrayList. The setter does nothing on an empty list and never
    ''' updates the ListView row.
    ''' </summary>
    Default Property Items(ByVal nIndex As Integer) As clsPanelSub
        Get
            If InnerList.Count = 0 Then Return Nothing
            Return CType(InnerList.Item(nIndex), clsPanelSub)
        End Get
        Set(ByVal Value As clsPanelSub)
            If InnerList.Count = 0 Then Exit Property
            InnerList.Item(nIndex) = Value
        End Set
    End Property

    ''' <summary>
    ''' The getter returns the first entry with a matching name, or Nothing. The setter replaces
    ''' every entry with that name, and does nothing if there is none.
    ''' </summary>
    Default Property Items(ByVal sName As String) As clsPanelSub
        Get
            For Each item As clsPanelSub In Me.InnerList
                If item.Name = sName Then
                    Return item
                End If
            Next
            Return Nothing
        End Get
        Set(ByVal value As clsPanelSub)
            For nIndex As Integer = 0 To Me.InnerList.Count - 1
                If CType(Me.InnerList.Item(nIndex), clsPanelSub).Name = sName Then
                    Me.InnerList.Item(nIndex) = value
                End If
            Next
        End Set
    End Property

    ''' <summary>
    ''' Removes the entry and then the view row at the same position, which keeps the two aligned.
    ''' An invalid index throws before the view is touched.
    ''' </summary>
    Public Sub Remove(ByVal Index As Integer)
        InnerList.RemoveAt(Index)
        If m_listPanel Is Nothing = False Then
            m_listPanel.Items.RemoveAt(Index)
        End If
    End Sub

    ''' <summary>
    ''' Attaching a view adds no rows for existing entries; only later calls to the named Add
    ''' overload create rows.
    ''' </summary>
    Public Property ListView As ListView
        Get
            Return m_listPanel
        End Get
        Set(ByVal Value As ListView)
            m_listPanel = Value
        End Set
    End Property
End Class

''' <summary>
''' Plain holder for one panel's settings. Theme starts as a new clsThemeSub rather than Nothing, so
''' the Theme Is Nothing checks in Add only apply when a caller passes Nothing.
''' </summary>
Public Class clsPanelSub
    Private m_sName As String
    Private m_clsTheme As New clsThemeSub
    Private m_bIsDefault As Boolean

    Private m_sFile As String
    Private m_sPortValue As String
    Private m_sLandValue As String

    Private m_sDialog As String
    Private m_sDialogDef As String
    Private m_sCacheDef As String
    Private m_sMenuSense As String
    Private m_sMenuDef As String

    Public Property Name As String
        Get
            Return m_sName
        End Get
        Set(ByVal Value As String)
            m_sName = Value
        End Set
    End Property

    Public Property Theme As clsThemeSub
        Get
            Return m_clsTheme
        End Get
        Set(ByVal Value As clsThemeSub)
            m_clsTheme = Value
        End Set
    End Property

    Public Property Dialog As String
        Get
            Return m_sDialog
        End Get
        Set(ByVal Value As String)
            m_sDialog = Value
        End Set
    End Property
    Public Property DialogDefault As String
        Get
            Return m_sDialogDef
        End Get
        Set(ByVal Value As String)
            m_sDialogDef = Value
        End Set
    End Property
    Public Property MenuSense As String
        Get
            Return m_sMenuSense
        End Get
        Set(ByVal Value As String)
            m_sMenuSense = Value
        End Set
    End Property
    Public Property MenuDefault As String
        Get
            Return m_sMenuDef
        End Get
        Set(ByVal Value As String)
            m_sMenuDef = Value
        End Set
    End Property

    Public Property CacheDefault As String
        Get
            Return m_sCacheDef
        End Get
        Set(ByVal Value As String)
            m_sCacheDef = Value
        End Set
    End Property


    Public Property PortValue As String
        Get
            Return m_sPortValue
        End Get
        Set(ByVal Value As String)
            m_sPortValue = Value
        End Set
    End Property
    Public Property LandValue As String
        Get
            Return m_sLandValue
        End Get
        Set(ByVal Value As String)
            m_sLandValue = Value
        End Set
    End Property

    Public Property File As String
        Get
            Return m_sFile
        End Get
        Set(ByVal Value As String)
            m_sFile = Value
        End Set
    End Property

    Public Property IsDefault As Boolean
        Get
            Return m_bIsDefault
        End Get
        Set(ByVal Value As Boolean)
            m_bIsDefault = Value
        End Set
    End Property
End Class

''' <summary>
''' Holds a progress bar and a label so that worker threads can update them. Each public *Invoke
''' method sends its Apply* counterpart to the control's thread when needed.
''' </summary>
Class clsInvoke
    Private m_ctlLabel As System.Windows.Forms.Label
    Private m_ctlProgress As System.Windows.Forms.ProgressBar

    Delegate Sub ApplyDelegate(ByVal value As Object)
    Delegate Sub ApplyDelegate2(ByVal value As Object, ByVal value2 As Object)

    Public Sub New(ByRef ctlProgress As System.Windows.Forms.ProgressBar, ByRef ctlLabel As System.Windows.Forms.Label)
        m_ctlProgress = ctlProgress
        m_ctlLabel = ctlLabel
    End Sub

    Public ReadOnly Property Label As System.Windows.Forms.Label
        Get
            Return m_ctlLabel
        End Get
    End Property

    Public ReadOnly Property ProgressBar As System.Windows.Forms.ProgressBar
        Get
            Return m_ctlProgress
        End Get
    End Property


    ''' <summary>
    ''' Invoke waits for the UI thread to finish, so the bar holds the new value when this call
    ''' returns. On the UI thread, ApplyValue runs directly.
    ''' </summary>
    Public Sub ProgressValueInvoke(ByVal nValue As Integer)
        If m_ctlProgress.InvokeRequired Then
            m_ctlProgress.Invoke(New ApplyDelegate(AddressOf ApplyValue), New Object() {nValue})
        Else
            ApplyValue(nValue)
        End If
    End Sub

    Public Sub ProgressMaxInvoke(ByVal nValue As Integer)
        If m_ctlProgress.InvokeRequired Then
            m_ctlProgress.Invoke(New ApplyDelegate(AddressOf ApplyMax), New Object() {nValue})
        Else
            ApplyMax(nValue)
        End If
    End Sub

    Public Sub LabelTextInvoke(ByVal sText As String)
        If m_ctlLabel.InvokeRequired Then
            m_ctlLabel.Invoke(New ApplyDelegate(AddressOf ApplyText), New Object() {sText})
        Else
            ApplyText(sText)
        End If
    End Sub

    Public Sub ApplyValue(ByVal nValue As Integer)
        ' Out-of-range values are ignored instead of raising an exception. With Minimum 0 and
        ' Maximum 100, the value 150 is dropped, -5 is dropped, and 40 is applied.
        If m_ctlProgress.Maximum >= nValue And nValue >= m_ctlProgress.Minimum And nValue >= 0 Then
            m_ctlProgress.Value = nValue
        End If
    End Sub

    Public Sub ApplyMax(ByVal nValue As Integer)
        ' Zero or negative maximums are ignored, so the bar keeps its current maximum.
        If nValue > 0 Then m_ctlProgress.Maximum = nValue
    End Sub

    Public Sub ApplyText(ByVal sText As String)
        m_ctlLabel.Text = sText
    End Sub

End Class
