Imports System.IO
Imports System.Xml

''' <summary>
''' Collection of loaded menus (clsMenuSub). It also owns the thumbnail image lists; index 0 of
''' each list is always the built-in menu.png thumbnail.
''' </summary>
Public Class clsMenuData
  Inherits CollectionBase

  Private m_imgSmallThumb As New ImageList    '내부적으로 사용하는 Thumb용 ImageList
  Private m_imgLargeThumb As New ImageList    '내부 사용 ImageList

  Private m_listMenu As ListView

  Private m_nHeightL As Integer
  Private m_nWidthL As Integer
  Private m_nHeightS As Integer
  Private m_nWidthS As Integer

  Public Sub New()
    Dim nScreenWidth, nScreenHeight As Integer
    Dim CtrlThumb As clsImageData
    Dim imageMenuBack As Bitmap

    nScreenWidth = Screen.PrimaryScreen.Bounds.Width
    nScreenHeight = Screen.PrimaryScreen.Bounds.Height

    CtrlThumb = New clsImageData
    imageMenuBack = New Bitmap(System.Reflection.Assembly.GetExecutingAssembly.GetManifestResourceStream("SenseConfig.menu.png"))

    ' Swap so that the width is always the shorter side. A landscape screen then gets the same
    ' thumbnail sizes as portrait.
    If nScreenWidth > nScreenHeight Then
      nScreenWidth = Screen.PrimaryScreen.Bounds.Height
      nScreenHeight = Screen.PrimaryScreen.Bounds.Width
    End If

    ' For example, 240x320 or 320x240 gives 105/195 thumbnails, and 480x800 gives 126/390.
    If nScreenWidth < 480 Then
      m_nHeightS = 105
      m_nWidthS = 105
      m_nHeightL = 195
      m_nWidthL = 195
    Else
      m_nHeightS = 126
      m_nWidthS = 126
      m_nHeightL = 390
      m_nWidthL = 390
    End If

    m_imgSmallThumb.ImageSize = New Size(m_nWidthS, m_nHeightS)
    m_imgLargeThumb.ImageSize = New Size(m_nWidthL, m_nHeightL)

    ' These first images sit at index 0, the fallback that Add(FileName) uses for menus without a
    ' preview.png.
    m_imgSmallThumb.Images.Add(CtrlThumb.getThumb(imageMenuBack, m_nWidthS, m_nHeightS))
    m_imgLargeThumb.Images.Add(CtrlThumb.getThumb(imageMenuBack, m_nWidthL, m_nHeightL))

  End Sub

  Public ReadOnly Property SmallHeight As Integer
    Get
      Return m_nHeightS
    End Get
  End Property

  Public ReadOnly Property SmallWidth As Integer
    Get
      Return m_nWidthS
    End Get
  End Property

  Public ReadOnly Property LargeHeight As Integer
    Get
      Return m_nHeightL
    End Get
  End Property

  Public ReadOnly Property LargeWidth As Integer
    Get
      Return m_nWidthL
    End Get
  End Property


  ''' <summary>
  ''' Returns Nothing and adds nothing when a menu with the same Name exists. The match is
  ''' case-sensitive, unlike the string indexer. The ListView is not touched.
  ''' </summary>
  Public Function Add(ByVal Value As clsMenuSub) As clsMenuSub

    For Each item As clsMenuSub In InnerList
      If item.Name = Value.Name Then
        Return Nothing
      End If
    Next

    Me.InnerList.Add(Value)
    Return Value

  End Function

  ''' <summary>
  ''' Loads one menu from its data.xml file. Returns Nothing if the file is missing, or if it
  ''' fails to parse, which also shows a message box. Unlike the other overload, no duplicate-name
  ''' check is made.
  ''' </summary>
  Public Function Add(ByVal FileName As String) As clsMenuSub
    Dim newItem As New clsMenuSub
    Dim CtrlXML As New XmlDocument
    Dim fiFile As FileInfo
    Dim xPath As String
    Dim xGroupPath As String
    Dim xNodeList As XmlNodeList
    Dim xNode As XmlNode
    Dim CtrlThumb As New clsImageData
    Dim strThumbFile As String

    xPath = "/Settings/Config/Set"
    xGroupPath = "/Settings/Panels/Panel"

    If File.Exists(FileName) = True Then
      Try
        CtrlXML.Load(FileName)
      Catch ex As Exception
        MsgBox(FileName & " 파일의 XML 형식이 잘못되었습니다." & Chr(13) & Chr(13) & ex.Message)
        Return Nothing
      End Try
    Else
      Return Nothing
    End If


    xNodeList = CtrlXML.SelectNodes(xPath)

    If xNodeList.Count <> 0 Then
      For Each xNode In xNodeList
        ' Set nodes lacking either attribute are skipped. Value must be numeric, or CInt throws.
        If Not (xNode.Attributes("Name") Is Nothing Or xNode.Attributes("Value") Is Nothing) Then
          Select Case xNode.Attributes("Name").Value
            Case "PortHeight"
              ' Stores screen size minus offset. For example, PortHeight 50 gives 270 for 240x320
              ' and 350 for 240x400.
              newItem.Resolution.H240x320 = 320 - CInt(xNode.Attributes("Value").Value)
              newItem.Resolution.H240x400 = 400 - CInt(xNode.Attributes("Value").Value)
            Case "LandWidth"
              newItem.Resolution.W320x240 = 320 - CInt(xNode.Attributes("Value").Value)
              newItem.Resolution.W400x240 = 400 - CInt(xNode.Attributes("Value").Value)
          End Select
        End If
      Next
    End If

    xNodeList = CtrlXML.SelectNodes(xGroupPath)
    If xNodeList.Count <> 0 Then
      For Each xNode In xNodeList
        ' Panels missing either attribute are skipped. The others keep their file order.
        If Not (xNode.Attributes("FileName") Is Nothing Or _
           xNode.Attributes("MenuScript") Is Nothing) Then
          newItem.MenuData.Add(xNode.Attributes("FileName").Value, xNode.Attributes("MenuScript").Value)
        End If
      Next
    End If


    fiFile = New FileInfo(FileName)
    ' The name is the last folder of the path. For example, "\Menus\Blue\data.xml" gives "Blue".
    newItem.Name = Path.GetFileName(fiFile.DirectoryName)


    ' Only menus added after ListView is set appear in it. Earlier ones are not back-filled.
    If Not (m_listMenu Is Nothing) Then
      m_listMenu.Items.Add(New ListViewItem(newItem.Name))

      strThumbFile = fiFile.DirectoryName + "\preview.png"

      If File.Exists(strThumbFile) = True Then
        Try
          ' The new thumbnail is always the last image, so its index is Count - 1. This holds only
          ' if the ListView shows m_imgLargeThumb.
          m_imgLargeThumb.Images.Add(CtrlThumb.getThumb(New Bitmap(Path.GetFullPath(strThumbFile)), m_nWidthL, m_nHeightL))
          m_listMenu.Items(m_listMenu.Items.Count - 1).ImageIndex = m_imgLargeThumb.Images.Count - 1
        Catch ex As Exception
          ' On failure the item keeps no assigned image index. The menu is still added below.
          MsgBox("Failed to load '" + strThumbFile + "' file" & vbCrLf & vbCrLf & ex.Message)
        End Try
      Else
        m_listMenu.Items(m_listMenu.Items.Count - 1).ImageIndex = 0
      End If
    End If
    Me.InnerList.Add(newItem)

    Return newItem


  End Function

  Public Property LargeImageList As ImageList
    Get
      Return m_imgLargeThumb
    End Get
    Set(ByVal value As ImageList)
      m_imgLargeThumb = value
    End Set
  End Property

  Public Property SmallImageList As ImageList
    Get
      Return m_imgSmallThumb
    End Get
    Set(ByVal value As ImageList)
      m_imgSmallThumb = value
    End Set
  End Property

  Public Property ListView As ListView
    Get
      Return m_listMenu
    End Get
    Set(ByVal value As ListView)
      m_listMenu = value
    End Set
  End Property

  Default Public Property Items(ByVal Index As Integer) As clsMenuSub
    Get
      Return DirectCast(Me.InnerList(Index), clsMenuSub)
    End Get
    Set(ByVal Value As clsMenuSub)
      Me.InnerList(Index) = Value
    End Set
  End Property

  ''' <summary>
  ''' Lookup is case-insensitive. Returns Nothing when no menu matches.
  ''' </summary>
  Default Public Property Items(ByVal Name As String) As clsMenuSub
    Get
      For Each item As clsMenuSub In Me.InnerList
        If item.Name.ToLower = Name.ToLower Then
          Return item
        End If
      Next

      Return Nothing
    End Get
    Set(ByVal Value As clsMenuSub)

      ' Replaces every menu whose name matches. Does nothing when none match.
      For nIndex As Integer = 0 To Me.InnerList.Count - 1
        If DirectCast(Me.InnerList(nIndex), clsMenuSub).Name.ToLower = Name.ToLower Then
          Me.InnerList(nIndex) = Value
        End If
      Next

    End Set
  End Property


End Class
