' Keeps a named list of themes, each pairing a portrait image entry with a landscape one, and
' mirrors the list in an optional ListView. Rows are added, renamed and removed at the same
' positions as the themes, so row order matches collection order only while every change goes
' through this class. A row's icon is taken from the portrait entry's ImgIndex, the thumbnail slot
' that clsImageData keeps. Themes hold references to the image entries, so renaming an image shows
' through in every theme that uses it.
Imports System.Collections
Imports System.Windows.Forms

Public Class clsThemeData
    Inherits CollectionBase

    Private m_clsThemeSub As New clsThemeSub
    Private m_listTheme As ListView

    ''' <summary>
    ''' Duplicate names (case-sensitive) return Nothing. An attached list gets the theme's row, so
    ''' that its rows stay in step with the themes.
    ''' </summary>
    Public Function Add(ByVal Value As clsThemeSub) As clsThemeSub
        For Each clsTheme As clsThemeSub In InnerList
            If clsTheme.Name = Value.Name Then
                Return Nothing
            End If
        Next

        InnerList.Add(Value)
        If Not Me.m_listTheme Is Nothing Then
            ' The row's icon is the portrait image's ImgIndex; without a portrait image it is unset.
            Dim objItem As New ListViewItem(Value.Name, If(Value.PortImage Is Nothing, -1, Value.PortImage.ImgIndex))
            ' Invoke moves the row insertion onto the ListView's thread when Add is called from
            ' another thread.
            If m_listTheme.InvokeRequired Then
                m_listTheme.Invoke(New clsInvoke.ApplyDelegate(AddressOf AddList), New Object() {objItem})
            Else
                AddList(objItem)
            End If
        End If
        Return Value
    End Function

    ''' <summary>
    ''' Builds a theme from its parts and passes it to the other Add, so the same duplicate check
    ''' applies and Nothing comes back for a name already in use.
    ''' </summary>
    Public Function Add(ByVal sName As String, _
                        ByVal cImagePort As clsImageSub, _
                        ByVal cImageLand As clsImageSub)
        Dim clsThemeSub As New clsThemeSub

        clsThemeSub.Name = sName
        clsThemeSub.PortImage = cImagePort
        clsThemeSub.LandImage = cImageLand

        Return Add(clsThemeSub)
    End Function

    Private Sub AddList(ByVal objListItem As ListViewItem)
        m_listTheme.Items.Add(objListItem)
    End Sub

    ''' <summary>
    ''' Changes only the stored name and the row text: no file is touched, and unlike image renaming
    ''' the new name is not checked against other themes. Out-of-range indexes are ignored.
    ''' </summary>
    Public Sub Rename(ByVal nIndex As Integer, ByVal sNewName As String)
        If nIndex > InnerList.Count - 1 Or nIndex < 0 Then
            Exit Sub
        End If

        CType(InnerList.Item(nIndex), clsThemeSub).Name = sNewName
        If Not m_listTheme Is Nothing Then
            m_listTheme.Items.Item(nIndex).Text = sNewName
        End If
    End Sub

    Public Property ListView() As ListView
        Get
            Return Me.m_listTheme
        End Get
        Set(ByVal Value As ListView)
            m_listTheme = Value
        End Set
    End Property

    ''' <summary>
    ''' Returns Nothing for an empty collection; replacing a theme through this setter leaves its
    ''' ListView row as it was.
    ''' </summary>
    Default Public Property Item(ByVal nIndex As Integer) As clsThemeSub
        Get
            If InnerList.Count = 0 Then
                Return Nothing
            End If
            Return CType(InnerList.Item(nIndex), clsThemeSub)
        End Get
        Set(ByVal Value As clsThemeSub)
            If InnerList.Count = 0 Then
                Exit Property
            End If
            InnerList.Item(nIndex) = Value
        End Set
    End Property

    ''' <summary>
    ''' Matches Name exactly and case-sensitively; the getter returns the first match and the setter
    ''' replaces every match.
    ''' </summary>
    Default Public Property Item(ByVal sName As String) As clsThemeSub
        Get
            Dim clsThemeSub As clsThemeSub
            For Each clsThemeSub In InnerList
                If clsThemeSub.Name = sName Then
                    Return clsThemeSub
                End If
            Next
            Return Nothing
        End Get
        Set(ByVal Value As clsThemeSub)
            For nIndex As Integer = 0 To InnerList.Count - 1
                If CType(InnerList.Item(nIndex), clsThemeSub).Name = sName Then
                    InnerList.Item(nIndex) = Value
                End If
            Next
        End Set
    End Property

    ''' <summary>
    ''' Finds the position by Name with an ordinal comparison rather than by reference, and returns
    ''' -1 when no theme has that name.
    ''' </summary>
    Public Function GetIndex(ByVal ThemeSub As clsThemeSub) As Integer
        Dim clsTheme As clsThemeSub
        Dim nIndex As Integer = 0

        For Each clsTheme In InnerList
            If String.Equals(clsTheme.Name, ThemeSub.Name) Then
                Return nIndex
            End If

            nIndex += 1
        Next

        Return -1
    End Function

    ''' <summary>
    ''' The row at the same position is removed too, which keeps rows aligned with themes; an
    ''' out-of-range index throws before either list changes.
    ''' </summary>
    Public Sub Remove(ByVal Index As Integer)
        InnerList.RemoveAt(Index)
        If Not m_listTheme Is Nothing Then
            m_listTheme.Items.RemoveAt(Index)
        End If
    End Sub

End Class

''' <summary>
''' Both images start as new empty entries, so a theme built without setting them has a non-null
''' PortImage whose ImgIndex is 0.
''' </summary>
Public Class clsThemeSub
    Private m_sName As String
    Private m_clsPortImage As New clsImageSub
    Private m_clsLandImage As New clsImageSub

    Public Property Name() As String
        Get
            Return m_sName
        End Get
        Set(ByVal Value As String)
            m_sName = Value
        End Set
    End Property

    Public Property PortImage() As clsImageSub
        Get
            Return m_clsPortImage
        End Get
        Set(ByVal Value As clsImageSub)
            m_clsPortImage = Value
        End Set
    End Property

    Public Property LandImage() As clsImageSub
        Get
            Return m_clsLandImage
        End Get
        Set(ByVal Value As clsImageSub)
            m_clsLandImage = Value
        End Set
    End Property

End Class
