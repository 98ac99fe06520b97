' Keeps a collection of image entries loaded from files, each with a bitmap, a name taken from its
' path, and an index into two thumbnail ImageLists sized from the screen. Slot 0 of both thumbnail
' lists holds a default picture added by the constructor, so an entry at position n uses thumbnail
' n+1, and Add and Remove keep that offset in step. When a ListView is attached, its rows mirror
' the collection order, with row n showing thumbnail n+1. With a ListView attached, adding a file
' also writes a PNG copy into ImageFolder when none exists there.
Imports System.Collections
Imports System.IO
Imports System.Drawing
Imports System.Drawing.Imaging
Imports System.Windows.Forms

Public Class clsImageData
    Inherits CollectionBase

    Private m_sImageFolder As String
    Private m_clsImageSub As New clsImageSub
    Private m_nIndex As Integer = -1
    Private m_imgSmallThumb As New ImageList
    Private m_imgLargeThumb As New ImageList
    Private m_listImage As ListView
    ''' <summary>
    ''' Shorter screen side in pixels, set once in the constructor; below 480 it selects the smaller
    ''' thumbnail sizes in Add.
    ''' </summary>
    Private m_nScale As Integer

    Public Sub New()
        Dim nW As Integer = Screen.PrimaryScreen.Bounds.Width
        Dim nH As Integer = Screen.PrimaryScreen.Bounds.Height
        ' The embedded default picture becomes thumbnail 0 in both lists, and the later index
        ' arithmetic relies on that slot being there.
        Dim stmDef As Stream = System.Reflection.Assembly.GetExecutingAssembly.GetManifestResourceStream("SenseConfig.def.png")
        Dim bmp As New Bitmap(stmDef)
        ' Swapping makes nW the shorter side in either orientation: an 800x480 screen gives nW
        ' 480, which selects the 32 and 128 pixel sizes.
        If nW > nH Then
            nW = Screen.PrimaryScreen.Bounds.Height
            nH = Screen.PrimaryScreen.Bounds.Width
        End If
        m_nScale = nW
        If nW < 480 Then
            m_imgSmallThumb.ImageSize = New Size(16, 16)
            m_imgLargeThumb.ImageSize = New Size(64, 64)
            m_imgSmallThumb.Images.Add(getThumb(bmp, 16, 16))
            m_imgLargeThumb.Images.Add(getThumb(bmp, 64, 64))
        Else
            m_imgSmallThumb.ImageSize = New Size(32, 32)
            m_imgLargeThumb.ImageSize = New Size(128, 128)
            m_imgSmallThumb.Images.Add(getThumb(bmp, 32, 32))
            m_imgLargeThumb.Images.Add(getThumb(bmp, 128, 128))
        End If
        ' getThumb draws into new bitmaps, so the source bitmap and stream can be released once
        ' both thumbnails exist.
        bmp.Dispose()
        stmDef.Dispose()
    End Sub

    ''' <summary>
    ''' Adds a ready-made entry only if no entry has the same Name (case-sensitive); this overload
    ''' adds no thumbnails and no ListView row, so ImgIndex stays as the caller set it.
    ''' </summary>
    Public Function Add(ByVal Value As clsImageSub) As clsImageSub
        For Each clsImage As clsImageSub In InnerList
            If clsImage.Name = Value.Name Then
                Return Nothing
            End If
        Next

        InnerList.Add(Value)
        Return Value
    End Function

    ''' <summary>
    ''' Returns Nothing, without loading anything, when an entry already has the same file name and
    ''' extension ignoring case, even if it is in another folder.
    ''' </summary>
    Public Function Add(ByVal sFilePath As String) As clsImageSub
        Dim clsImageSubData As New clsImageSub

        For Each clsImage As clsImageSub In InnerList
            If Path.GetFileName(clsImage.FilePath).ToLower = Path.GetFileName(sFilePath).ToLower Then
                Return Nothing
            End If
        Next
        
        clsImageSubData.FilePath = sFilePath
        clsImageSubData.Bitmap = New Bitmap(Path.GetFullPath(sFilePath))
        ' This is the count before the add plus one, and the thumbnails appended below land at
        ' that slot because slot 0 is the default: the third file gets ImgIndex 3.
        clsImageSubData.ImgIndex = InnerList.Count + 1

        If m_nScale < 480 Then
            m_imgSmallThumb.Images.Add(getThumb(clsImageSubData.Bitmap, 16, 16))
            m_imgLargeThumb.Images.Add(getThumb(clsImageSubData.Bitmap, 64, 64))
        Else
            m_imgSmallThumb.Images.Add(getThumb(clsImageSubData.Bitmap, 32, 32))
            m_imgLargeThumb.Images.Add(getThumb(clsImageSubData.Bitmap, 128, 128))
        End If

        InnerList.Add(clsImageSubData)

        ' Without a ListView the entry is returned here, so no row is made and no PNG copy is
        ' written.
        If Me.ListView Is Nothing Then
            Return clsImageSubData
        End If

        ' Invoke runs the row insertion and then the icon update on the ListView's thread, in that
        ' order, because ApplyImageIndex addresses the row by the new entry's position.
        If m_listImage.InvokeRequired Then
            m_listImage.Invoke(New clsInvoke.ApplyDelegate(AddressOf AddList), New Object() {New ListViewItem(clsImageSubData.Name)})
            m_listImage.Invoke(New clsInvoke.ApplyDelegate2(AddressOf ApplyImageIndex), New Object() {InnerList.Count - 1, clsImageSubData.ImgIndex})
        Else
            AddList(New ListViewItem(clsImageSubData.Name))
            ApplyImageIndex(InnerList.Count - 1, clsImageSubData.ImgIndex)
        End If
        ' The copy is named from the source's base name: "C:\pics\sky.jpg" with ImageFolder
        ' "C:\img" gives "C:\img\sky.png", and since the setter recomputes Name from the new path,
        ' Name stays "sky".
        Dim sResizedPNG As String = m_sImageFolder & "\" & Path.GetFileNameWithoutExtension(sFilePath) & ".png"
        ' If a PNG of that name already exists it is left as it is, and FilePath keeps pointing at
        ' the source file.
        If Not File.Exists(sResizedPNG) Then
            Dim bmp As New Bitmap(Path.GetFullPath(sFilePath))
            bmp.Save(Path.GetFullPath(sResizedPNG), System.Drawing.Imaging.ImageFormat.Png)
            clsImageSubData.FilePath = sResizedPNG
        End If

        Return clsImageSubData
    End Function

    Private Sub AddList(ByVal objListItem As ListViewItem)
        m_listImage.Items.Add(objListItem)
    End Sub

    ''' <summary>
    ''' nIndex is the row position and nImgIndex the thumbnail slot; they differ by one because of
    ''' the default picture.
    ''' </summary>
    Private Sub ApplyImageIndex(ByVal nIndex As Integer, ByVal nImgIndex As Integer)
        m_listImage.Items(nIndex).ImageIndex = nImgIndex
    End Sub

    ''' <summary>
    ''' Out-of-range indexes are ignored silently, while a name that any entry already uses,
    ''' compared ignoring case, shows a message and changes nothing.
    ''' </summary>
    Public Sub Rename(ByVal nIndex As Integer, ByVal sNewName As String)
        Dim clsImage As clsImageSub
        Dim fiImage As FileInfo
        Dim sNewPath As String

        If nIndex > InnerList.Count - 1 Or nIndex < 0 Then
            Exit Sub
        End If
        For Each clsImage In InnerList
            If clsImage.Name.ToLower = sNewName.ToLower Then
                MsgBox("This name is not available", , "Error")
                Exit Sub
            End If
        Next

        fiImage = New FileInfo(CType(InnerList.Item(nIndex), clsImageSub).FilePath)
        ' The file keeps its folder and extension: "C:\img\sky.png" renamed to "sea" moves to
        ' "C:\img\sea.png". FileInfo.MoveTo throws if that path exists, and it does so before any
        ' in-memory state changes.
        sNewPath = fiImage.DirectoryName & "\" & sNewName & fiImage.Extension
        fiImage.MoveTo(sNewPath)
        ' Setting FilePath also recomputes Name from the new path.
        CType(InnerList.Item(nIndex), clsImageSub).FilePath = sNewPath
        If Not m_listImage Is Nothing Then
            m_listImage.Items.Item(nIndex).Text = sNewName
        End If
    End Sub

    Public Sub Remove(ByVal Index As Integer)
        Dim nCnt As Integer
        Dim sFilePath As String

        sFilePath = CType(InnerList.Item(Index), clsImageSub).FilePath
        ' The file is deleted only while a ListView is attached, and only from the image folder: an
        ' image added beside a PNG of its name keeps pointing at the user's own file.
        If Not m_listImage Is Nothing Then
            If File.Exists(sFilePath) And Path.GetDirectoryName(Path.GetFullPath(sFilePath)) = Path.GetFullPath(m_sImageFolder) Then
                File.Delete(sFilePath)
            End If
        End If
        InnerList.RemoveAt(Index)
        ' Thumbnail slots are one past the entry position, so removing entry 2 drops slot 3 and
        ' leaves the default at slot 0.
        If m_imgSmallThumb.Images.Count > 0 Then
            m_imgSmallThumb.Images.RemoveAt(Index + 1)
            m_imgLargeThumb.Images.RemoveAt(Index + 1)
        End If

        If Not m_listImage Is Nothing Then m_listImage.Items.RemoveAt(Index)

        If InnerList.Count = 0 Then Exit Sub
        ' Entries after the removed one have shifted down, so each ImgIndex and row icon is reset
        ' to its position plus one, matching the compacted thumbnail lists.
        For nCnt = 0 To InnerList.Count - 1
            CType(InnerList.Item(nCnt), clsImageSub).ImgIndex = nCnt + 1
            If Not m_listImage Is Nothing Then
                m_listImage.Items.Item(nCnt).ImageIndex = nCnt + 1
            End If
        Next
    End Sub

    Public Property ListView() As ListView
        Get
            Return Me.m_listImage
        End Get
        Set(ByVal Value As ListView)
            m_listImage = Value
        End Set
    End Property

    Public Property ImageFolder() As String
        Get
            Return m_sImageFolder
        End Get
        Set(ByVal Value As String)
            m_sImageFolder = Value
        End Set
    End Property

    Public Property SmallThumbList() As ImageList
        Get
            Return m_imgSmallThumb
        End Get
        Set(ByVal Value As ImageList)
            m_imgSmallThumb = Value
        End Set
    End Property

    Public Property LargeThumbList() As ImageList
        Get
            Return m_imgLargeThumb
        End Get
        Set(ByVal Value As ImageList)
            m_imgLargeThumb = Value
        End Set
    End Property

    ''' <summary>
    ''' An empty collection gives Nothing, and writes to it are dropped; on a non-empty collection
    ''' an out-of-range index throws from the underlying list.
    ''' </summary>
    Default Public Property Item(ByVal nIndex As Integer) As clsImageSub
        Get
            If InnerList.Count = 0 Then
                Return Nothing
            End If
            Return CType(InnerList.Item(nIndex), clsImageSub)
        End Get
        Set(ByVal Value As clsImageSub)
            If InnerList.Count = 0 Then
                Exit Property
            End If
            InnerList.Item(nIndex) = Value
        End Set
    End Property

    ''' <summary>
    ''' Looks up by exact, case-sensitive Name and returns the first match; the setter replaces
    ''' every entry with that name and adds nothing when none matches.
    ''' </summary>
    Default Public Property Item(ByVal sName As String) As clsImageSub
        Get
            Dim clsImage As clsImageSub
            For Each clsImage In InnerList
                If clsImage.Name = sName Then
                    Return clsImage
                End If
            Next
            Return Nothing
        End Get
        Set(ByVal Value As clsImageSub)
            For nIndex As Integer = 0 To InnerList.Count - 1
                If CType(InnerList.Item(nIndex), clsImageSub).Name = sName Then
                    InnerList.Item(nIndex) = Value
                End If
            Next
        End Set
    End Property

    ''' <summary>
    ''' Scales the image to fit inside nX by nY, keeping its aspect ratio, and centres it on a
    ''' canvas of exactly that size so it matches its ImageList slot.
    ''' </summary>
    Public Function getThumb(ByVal image As Bitmap, _
                             ByVal nX As Integer, _
                             ByVal nY As Integer) As Bitmap
        Dim W As Integer = image.Width
        Dim H As Integer = image.Height

        Dim dFactor As Double = W / H

        Dim rW As Integer
        Dim rH As Integer

        ' The longer side fills the box: a 200x100 image drawn into 64x64 gives dFactor 2, rW 64,
        ' rH 32, rX 0 and rY 16, leaving 16-pixel bands above and below.
        If image.Width >= image.Height Then
            rW = nX
            rH = rW / dFactor
        Else
            rH = nY
            rW = rH * dFactor
        End If

        ' Assigning the Double results to Integer rounds them to a whole number.
        Dim rX As Integer = (nX - rW) / 2
        Dim rY As Integer = (nY - rH) / 2

        Dim Preview As Bitmap = New Bitmap(nX, nY, _
            System.Drawing.Imaging.PixelFormat.Format24bppRgb)

        Dim graphic_area As Graphics = Graphics.FromImage(Preview)

        graphic_area.Clear(Color.Transparent)

        graphic_area.DrawImage(image, _
        New Rectangle(rX, rY, rW, rH), _
        New Rectangle(0, 0, W, H), _
        GraphicsUnit.Pixel)
        graphic_area.Dispose()

        Return Preview
    End Function
End Class

''' <summary>
''' Holds one image entry; its Name cannot be set directly and only follows FilePath.
''' </summary>
Public Class clsImageSub
    Private m_sName As String
    Private m_sFilePath As String
    Private m_nImgIndex As Integer
    Private m_bmpImage As Bitmap

    Public ReadOnly Property Name() As String
        Get
            Return m_sName
        End Get
    End Property

    Public Property FilePath() As String
        Get
            Return m_sFilePath
        End Get
        Set(ByVal Value As String)
            m_sFilePath = Value

            ' An empty or Nothing path leaves the previous Name in place.
            If Value = "" Then
                Exit Property
            End If

            ' "\Themes\sky.jpg" gives "sky".
            m_sName = Path.GetFileNameWithoutExtension(FilePath)
        End Set
    End Property

    ''' <summary>
    ''' Slot in the owner's thumbnail lists; clsImageData sets it to the entry's position plus one.
    ''' </summary>
    Public Property ImgIndex() As Integer
        Get
            Return m_nImgIndex
        End Get
        Set(ByVal Value As Integer)
            m_nImgIndex = Value
        End Set
    End Property

    Public Property Bitmap() As Bitmap
        Get
            Return m_bmpImage
        End Get
        Set(ByVal Value As Bitmap)
            m_bmpImage = Value
        End Set
    End Property
End Class
