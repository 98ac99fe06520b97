''' <summary>
''' One menu: its folder name, its panel list (MenuData) and its screen-size values (Resolution).
''' </summary>
Public Class clsMenuSub
  Inherits CollectionBase

  Private m_sName As String
  ''' <summary>
  ''' Created up front, so callers such as clsMenuData.Add can append panels through MenuData
  ''' without a Nothing check.
  ''' </summary>
  Private m_cMenuSubData As New clsMenuOption
  Private m_cResolution As New clsResolution

  Public Property Name As String
    Get
      Return m_sName
    End Get
    Set(ByVal value As String)
      m_sName = value
    End Set
  End Property

  Public Property MenuData As clsMenuOption
    Get
      Return m_cMenuSubData
    End Get
    Set(ByVal value As clsMenuOption)
      m_cMenuSubData = value
    End Set
  End Property

  ''' <summary>
  ''' Indexed form that reads or replaces one panel entry by position. An index outside 0 to Count -
  ''' 1 throws from the inner ArrayList.
  ''' </summary>
  Public Property MenuData(ByVal Index As Integer) As clsMenuOption.clsMenuOptionSub
    Get
      Return m_cMenuSubData.Item(Index)
    End Get
    Set(ByVal value As clsMenuOption.clsMenuOptionSub)
      m_cMenuSubData.Item(Index) = value
    End Set
  End Property

  Public Class clsMenuOption
    Inherits CollectionBase

    ''' <summary>
    ''' Appends in call order with no duplicate check, so panels keep the order of their Panel nodes
    ''' in data.xml.
    ''' </summary>
    Public Sub Add(ByVal FileName As String, ByVal MenuScript As String)

      Dim newItem As New clsMenuOptionSub

      newItem.FileName = FileName
      newItem.MenuScript = MenuScript
      Me.InnerList.Add(newItem)

    End Sub

    Default Public Property Item(ByVal Index As Integer) As clsMenuOptionSub
      Get
        Return DirectCast(Me.InnerList(Index), clsMenuOptionSub)
      End Get
      Set(ByVal Value As clsMenuOptionSub)
        Me.InnerList(Index) = Value
      End Set
    End Property

    Public Class clsMenuOptionSub

      Private m_sFileName As String
      Public Property FileName() As String
        Get
          Return m_sFileName
        End Get
        Set(ByVal value As String)
          m_sFileName = value
        End Set
      End Property

      Private m_sMenuScript As String
      Public Property MenuScript() As String
        Get
          Return m_sMenuScript
        End Get
        Set(ByVal value As String)
          m_sMenuScript = value
        End Set
      End Property
    End Class
  End Class

  ''' <summary>
  ''' Holds the heights left over in portrait and the widths left over in landscape. clsMenuData.Add
  ''' stores the screen size minus the configured value, so a PortHeight of 60 gives H240x320 = 260
  ''' and H240x400 = 340.
  ''' </summary>
  Public Class clsResolution

    Private m_n240x320H As Integer
    Private m_n240x400H As Integer
    Private m_n320x240W As Integer
    Private m_n400x240W As Integer


    Public Property H240x320() As Integer
      Get
        Return m_n240x320H
      End Get
      Set(ByVal value As Integer)
        m_n240x320H = value
      End Set
    End Property

    Public Property H240x400 As Integer
      Get
        Return m_n240x400H
      End Get
      Set(ByVal value As Integer)
        m_n240x400H = value
      End Set
    End Property

    Public Property W320x240 As Integer
      Get
        Return m_n320x240W
      End Get
      Set(ByVal value As Integer)
        m_n320x240W = value
      End Set
    End Property

    Public Property W400x240 As Integer
      Get
        Return m_n400x240W
      End Get
      Set(ByVal value As Integer)
        m_n400x240W = value
      End Set
    End Property

  End Class

  ''' <summary>
  ''' Setting this swaps the whole object. A reference taken earlier keeps the old values.
  ''' </summary>
  Public Property Resolution As clsResolution
    Get
      Return m_cResolution
    End Get
    Set(ByVal value As clsResolution)
      m_cResolution = value
    End Set
  End Property

End Class
