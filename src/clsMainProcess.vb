' Rebuilds and applies the background and layout configuration of a shell install from panel,
' theme, image and menu data that the caller shares with this class. The two path setters derive
' every working folder and archive path, so they have to be set before any other member is used.
' ApplySettings drives the main path: it stops the shell, rebuilds the background archive only
' when the image set differs, then runs CreateLayoutDat. That method extracts the layout archive
' into a temp folder, writes background layouts, copies menu scripts, patches each panel's XML and
' re-zips the folder. Settings go to an XML file, and the menu choice goes to the registry.
' Progress is reported throughout via cInvoke.
Imports System.IO
Imports System.Xml
Imports Microsoft.Win32
Imports Ionic.Zip

Public Class clsMainProcess
    ''' <summary>
    ''' Set only through MobileShellPath, after one trailing backslash has been removed.
    ''' </summary>
    Private m_sMobileShellPath As String
    ''' <summary>
    ''' Base folder for every path below; all of them are rebuilt each time MobileSensePath is
    ''' assigned.
    ''' </summary>
    Private m_sMobileSensePath As String
    Private m_sConfigPath As String
    Private m_sImagePath As String
    Private m_sTempPath As String
    Private m_sTempBackgroundPath As String
    Private m_sTempLayoutPath As String
    Private m_sSettingFile As String
    Private m_sLayoutFile As String
    Private m_sBackgroundFile As String
    Private m_sMenuPath As String
    ''' <summary>
    ''' Wraps the progress bar and label passed to the constructor; every progress and status update
    ''' in this class goes through it.
    ''' </summary>
    Private cInvoke As clsInvoke
    Private m_ctlProgress As ProgressBar
    Private m_ctlLabel As Label
    ''' <summary>
    ''' The shared data objects are held by reference, so changes made here, such as each panel's
    ''' MenuSense set in ApplyMenu, are seen by the caller.
    ''' </summary>
    Private m_cImageData As clsImageData
    Private m_cThemeData As clsThemeData
    Private m_cPanelData As clsPanelData
    Private m_cMenuData As clsMenuData
    ''' <summary>
    ''' Only passed on to clsXML when settings are loaded or saved.
    ''' </summary>
    Private m_cOldPanelData As clsPanelData
    ''' <summary>
    ''' Defaults to a new frmFloating; InitForm can swap in another form before ShowInitForm
    ''' positions it.
    ''' </summary>
    Private m_frmProgress As New frmFloating
    ''' <summary>
    ''' Read by GetMenuName only when the menu data has no ListView, which lets the menu be chosen
    ''' without a UI list.
    ''' </summary>
    Private m_sMenuName As String

    ''' <summary>
    ''' Stores the collaborators and builds cInvoke from the same progress bar and label that are
    ''' later handed to every clsXML instance.
    ''' </summary>
    Public Sub New(ByRef clsImage As clsImageData, ByRef clsTheme As clsThemeData, ByRef clsPanel As clsPanelData, ByRef clsMenu As clsMenuData, ByRef clsOldPanel As clsPanelData, _
                   ByRef ctlProgress As ProgressBar, ByRef ctlLabel As Label)
        m_cImageData = clsImage
        m_cThemeData = clsTheme
        m_cPanelData = clsPanel
        m_cMenuData = clsMenu
        m_cOldPanelData = clsOldPanel
        m_ctlProgress = ctlProgress
        m_ctlLabel = ctlLabel

        cInvoke = New clsInvoke(ctlProgress, ctlLabel)
    End Sub
#Region "Properties"
    Public Property MobileShellPath() As String
        Get
            Return m_sMobileShellPath
        End Get
        Set(ByVal value As String)
            ' Only one trailing backslash is removed, so "C:\Shell\" becomes "C:\Shell" and the
            ' layout file becomes "C:\Shell\qa_layouts.dat".
            If Right(value, 1) = "\" Then value = value.Substring(0, value.Length - 1)
            m_sMobileShellPath = value
            m_sLayoutFile = m_sMobileShellPath & "\qa_layouts.dat"
        End Set
    End Property

    Public Property MobileSensePath() As String
        Get
            Return m_sMobileSensePath
        End Get
        Set(ByVal value As String)
            ' The value is used as given, with no trailing-separator trimming, so it should be set
            ' without a closing backslash to avoid doubled separators in the derived paths.
            m_sMobileSensePath = value
            m_sConfigPath = m_sMobileSensePath & "\Config"
            m_sImagePath = m_sConfigPath & "\Images"
            m_sTempPath = m_sConfigPath & "\Temp"
            m_sTempBackgroundPath = m_sTempPath & "\mobilesense_backgrounds"
            m_sTempLayoutPath = m_sTempPath & "\qa_layouts"
            m_sSettingFile = m_sConfigPath & "\Settings.xml"
            m_sBackgroundFile = m_sMobileSensePath & "\mobilesense_backgrounds.zip"
            m_sMenuPath = m_sConfigPath & "\Menus"
        End Set
    End Property

    Public ReadOnly Property ConfigPath() As String
        Get
            Return m_sConfigPath
        End Get
    End Property

    Public ReadOnly Property ImagePath() As String
        Get
            Return m_sImagePath
        End Get
    End Property

    Public ReadOnly Property TempPath() As String
        Get
            Return m_sTempPath
        End Get
    End Property

    Public ReadOnly Property TempBackgroundPath() As String
        Get
            Return m_sTempBackgroundPath
        End Get
    End Property

    Public ReadOnly Property TempLayoutPath() As String
        Get
            Return m_sTempLayoutPath
        End Get
    End Property

    Public ReadOnly Property SettingFile() As String
        Get
            Return m_sSettingFile
        End Get
    End Property

    Public ReadOnly Property LayoutFile() As String
        Get
            Return m_sLayoutFile
        End Get
    End Property

    Public ReadOnly Property BackgroundFile() As String
        Get
            Return m_sBackgroundFile
        End Get
    End Property

    Public ReadOnly Property MenuPath() As String
        Get
            Return m_sMenuPath
        End Get
    End Property

    Public Property MenuName() As String
        Get
            Return m_sMenuName
        End Get
        Set(ByVal value As String)
            m_sMenuName = value
        End Set
    End Property

    ''' <summary>
    ''' Lets the caller replace the floating form; ShowInitForm shows whatever form is stored here.
    ''' </summary>
    Public Property InitForm() As Form
        Get
            Return m_frmProgress
        End Get
        Set(ByVal value As Form)
            m_frmProgress = value
        End Set
    End Property
#End Region

#Region "Subs and Functions"
    Public Sub ShowInitForm()
        Dim nScreenWidth As Integer
        Dim nScreenHeight As Integer
        nScreenWidth = Screen.PrimaryScreen.Bounds.Width
        nScreenHeight = Screen.PrimaryScreen.Bounds.Height
        ' Puts the form's top edge at the vertical middle of the primary screen; on a
        ' 1080-pixel-high screen, 1080 - 540 = 540.
        m_frmProgress.Top = nScreenHeight - (nScreenHeight / 2)
        ' Centres horizontally; with a 1920-pixel screen and a 400-pixel form, Left is (1920 -
        ' 400) / 2 = 760.
        m_frmProgress.Left = (nScreenWidth - m_frmProgress.Width) / 2
        m_frmProgress.Show()
    End Sub

    ''' <summary>
    ''' Fills m_cImageData with every file in ImagePath whose extension is in the accepted list; a
    ''' missing folder is created, and nothing is loaded in that case.
    ''' </summary>
    Public Sub GetImages()
        'getting images files from Image directory
        Dim sExt As String
        Dim asImage() As String
        Dim sImageFile As String
        Dim asImageExt(), sImageExt As String
        Dim lpCtr As Integer

        If Not Directory.Exists(ImagePath) Then
            Directory.CreateDirectory(ImagePath)
        Else
            asImage = Directory.GetFiles(ImagePath)

            ' UBound is the last index, so the progress maximum equals the final counter value
            ' reached in the loop below.
            cInvoke.ProgressMaxInvoke(UBound(asImage))
            cInvoke.LabelTextInvoke("Getting images")

            lpCtr = 0
            ReDim asImageExt(3)
            asImageExt(0) = "png"
            asImageExt(1) = "jpg"
            asImageExt(2) = "bmp"
            asImageExt(3) = "png"

            For Each sImageFile In asImage
                sExt = Path.GetExtension(sImageFile).ToLower
                ' Removes the leading dot, so ".PNG" becomes "png" after the ToLower above.
                sExt = Mid(sExt, 2)
                For Each sImageExt In asImageExt
                    If sExt.ToLower = sImageExt.ToLower Then
                        m_cImageData.Add(sImageFile)
                        ' Stops at the first matching extension so a file is added only once, even
                        ' though "png" is listed twice.
                        Exit For
                    End If
                Next
                cInvoke.ProgressValueInvoke(lpCtr)
                lpCtr = lpCtr + 1
                ' Pumps the message queue so the progress bar repaints during the loop, which runs
                ' on the caller's thread.
                System.Windows.Forms.Application.DoEvents()
            Next
        End If
        ' Both branches end by resetting the progress bar and setting the label to "Ready".
        cInvoke.ProgressValueInvoke(0)
        cInvoke.LabelTextInvoke("Ready")
    End Sub

    ''' <summary>
    ''' Copies the background working files into the layout working folder.
    ''' </summary>
    Public Sub CopyBackGrdXML()
        CopyDir(New System.IO.DirectoryInfo(TempBackgroundPath), TempLayoutPath)
    End Sub

    ''' <summary>
    ''' Subfolders are recursed with the same destination, so their files are flattened into it; a
    ''' file sub\a.xml ends up as dest\a.xml and overwrites any earlier a.xml because CopyTo is
    ''' called with overwrite set.
    ''' </summary>
    Sub CopyDir(ByVal objSrcDir As System.IO.DirectoryInfo, ByVal sDestFolder As String)
        ' don't copies subfolders, just files.

        Dim objFile As System.IO.FileInfo
        Dim objSubDir As System.IO.DirectoryInfo
        Dim lpCtr As Integer

        ' A missing source folder is a silent no-op rather than an error.
        If Not objSrcDir.Exists Then Exit Sub
        ' The destination is normalised to end in a backslash so the file name can be appended
        ' directly.
        If Right(sDestFolder, 1) <> "\" Then
            sDestFolder = sDestFolder & "\"
        End If

        If Not Directory.Exists(sDestFolder) Then
            Directory.CreateDirectory(sDestFolder)
        End If

        cInvoke.ProgressMaxInvoke(UBound(objSrcDir.GetFiles))
        cInvoke.LabelTextInvoke("Copying files")

        lpCtr = 0
        For Each objFile In objSrcDir.GetFiles
            objFile.CopyTo(sDestFolder & objFile.Name, True)
            cInvoke.ProgressValueInvoke(lpCtr)
            lpCtr = lpCtr + 1
            System.Windows.Forms.Application.DoEvents()
        Next

        ' Each recursive call resets the progress bar and label for its own folder, so the bar
        ' restarts for each subfolder.
        For Each objSubDir In objSrcDir.GetDirectories
            CopyDir(objSubDir, sDestFolder)
        Next

        cInvoke.ProgressValueInvoke(0)
        cInvoke.LabelTextInvoke("Ready")
    End Sub

    ''' <summary>
    ''' Loads Settings.xml into the shared data objects, or, on first run, writes a fresh default
    ''' document so the file exists for later saves.
    ''' </summary>
    Public Sub GetSettings()
        Dim clsXML As New clsXML(m_cImageData, m_cThemeData, m_cPanelData, m_cOldPanelData, m_ctlProgress, m_ctlLabel)
        If File.Exists(SettingFile) Then
            clsXML.LoadSettings(SettingFile)
        Else
            clsXML.CreateSettingDocument()
            clsXML.Save(SettingFile)
        End If
        cInvoke.ProgressValueInvoke(0)
        cInvoke.LabelTextInvoke("Ready")
    End Sub

    ''' <summary>
    ''' Deletes the old file first so clsXML always writes a new document; bThemeOnly is passed
    ''' through unchanged.
    ''' </summary>
    Public Sub SaveSettings(Optional ByVal bThemeOnly As Boolean = False)
        Dim clsXML As New clsXML(m_cImageData, m_cThemeData, m_cPanelData, m_cOldPanelData, m_ctlProgress, m_ctlLabel)
        If File.Exists(SettingFile) Then
            File.Delete(SettingFile)
        End If
        clsXML.SaveSettings(SettingFile, bThemeOnly)
    End Sub

    ''' <summary>
    ''' Only resets the Background folder under MobileSensePath to an empty directory, removing
    ''' anything inside it.
    ''' </summary>
    Public Sub CreateBackgroundXML()
        Dim sBackSetPath As String = MobileSensePath & "\Background"

        If Directory.Exists(sBackSetPath) Then
            Directory.Delete(sBackSetPath, True)
        End If
        Directory.CreateDirectory(sBackSetPath)
    End Sub

    ''' <summary>
    ''' Writes one layout document per theme into the temp layout folder, named with the same prefix
    ''' that MakeBackgroundLayouts later deletes and that ModifyLayouts points each panel's
    ''' Background dialog at.
    ''' </summary>
    Private Sub CreateBackgroundXMLFiles(ByVal sName As String, ByVal sPort As String, ByVal sLand As String)
        Dim xmlDoc As New XmlDocument
        Dim xmlDec As XmlNode

        Dim xmlLayouts As XmlElement
        Dim xmlGeneral As XmlElement
        Dim xmlGenRules As XmlElement
        Dim xmlLayer As XmlNode
        Dim xmlLayerAttr As XmlAttribute
        Dim xmlLayout As XmlElement
        Dim xmlLayoutAttr As XmlAttribute
        Dim xmlPlugins As XmlElement
        Dim xmlPlugin As XmlElement
        Dim xmlPluginAttr As XmlAttribute
        Dim xmlPluginClass As XmlAttribute
        Dim aScreenDimensions() As String
        Dim sDimension As String, sFileName As String

        xmlDec = xmlDoc.CreateXmlDeclaration("1.0", "utf-8", String.Empty)
        xmlDoc.AppendChild(xmlDec)

        xmlLayouts = xmlDoc.CreateElement("Layouts")
        xmlDoc.AppendChild(xmlLayouts)

        xmlGenRules = xmlDoc.CreateElement("Rules")
        xmlLayouts.AppendChild(xmlGenRules)

        'Create Screen Rules
        aScreenDimensions = {"240x320", "320x240", "240x400", "400x240", "240x240"}
        ' One ScreenCondition per size; Left and Right take three characters each, so "240x400"
        ' yields Width "240" and Height "400", and the rule selects the layout of the same name.
        For Each sDimension In aScreenDimensions
            Dim xmlgenElement As XmlElement
            Dim xmlgenWidth As XmlAttribute
            Dim xmlgenHeight As XmlAttribute

            xmlgenElement = xmlDoc.CreateElement("ScreenCondition")
            xmlgenWidth = xmlDoc.CreateAttribute("Width")
            xmlgenWidth.Value = Left(sDimension, 3)
            xmlgenElement.Attributes.Append(xmlgenWidth)
            xmlgenHeight = xmlDoc.CreateAttribute("Height")
            xmlgenHeight.Value = Right(sDimension, 3)
            xmlgenElement.Attributes.Append(xmlgenHeight)

            '[USE LAYOUT]
            Dim xmlgenUseLayout As XmlNode
            Dim xmlgenUseName As XmlAttribute

            xmlgenUseLayout = xmlDoc.CreateElement("UseLayout")
            xmlgenUseName = xmlDoc.CreateAttribute("Name")
            xmlgenUseName.Value = sDimension
            xmlgenUseLayout.Attributes.Append(xmlgenUseName)

            xmlgenElement.AppendChild(xmlgenUseLayout)
            xmlGenRules.AppendChild(xmlgenElement)
        Next

        'Create General Layer Info
        xmlGeneral = xmlDoc.CreateElement("General")
        xmlLayouts.AppendChild(xmlGeneral)

        xmlLayer = xmlDoc.CreateElement("LayerAlign")
        xmlLayerAttr = xmlDoc.CreateAttribute("Value")
        xmlLayerAttr.Value = "Screen"
        xmlLayer.Attributes.Append(xmlLayerAttr)
        xmlGeneral.AppendChild(xmlLayer)

        '[LAYOUT]
        Dim xmlgenLayout As XmlNode
        Dim xmlgenPlugins As XmlElement
        Dim xmlgenPlugin As XmlElement
        Dim xmlgenClass As XmlAttribute
        Dim xmlgenName As XmlAttribute
        Dim xmlgenSkin As XmlAttribute
        Dim xmlgenAttr As XmlAttribute

        ' The shared "Default" layout declares the background plugin once; each per-size layout
        ' below extends it and sets only the image and bounds.
        xmlgenLayout = xmlDoc.CreateElement("Layout")
        xmlgenPlugins = xmlDoc.CreateElement("Plugins")
        xmlgenPlugin = xmlDoc.CreateElement("Plugin")
        xmlgenClass = xmlDoc.CreateAttribute("Class")
        xmlgenName = xmlDoc.CreateAttribute("Name")
        xmlgenSkin = xmlDoc.CreateAttribute("Skin")
        xmlgenAttr = xmlDoc.CreateAttribute("Name")
        xmlgenAttr.Value = "Default"
        xmlgenLayout.Attributes.Append(xmlgenAttr)
        xmlgenLayout.AppendChild(xmlgenPlugins)
        xmlgenPlugins.AppendChild(xmlgenPlugin)
        xmlgenClass.Value = "Spb.LSP.SimpleBackgrd"
        xmlgenName.Value = "Background"
        xmlgenSkin.Value = "$MobileSense.Backgrounds"
        xmlgenPlugin.Attributes.Append(xmlgenClass)
        xmlgenPlugin.Attributes.Append(xmlgenName)
        xmlgenPlugin.Attributes.Append(xmlgenSkin)
        xmlLayouts.AppendChild(xmlgenLayout)

        'Create Orientation Based Layouts
        For Each sDimension In aScreenDimensions
            xmlLayout = xmlDoc.CreateElement("Layout")
            xmlLayoutAttr = xmlDoc.CreateAttribute("Name")
            xmlPlugins = xmlDoc.CreateElement("Plugins")
            xmlPluginAttr = xmlDoc.CreateAttribute("Extends")
            xmlPlugin = xmlDoc.CreateElement("Plugin")
            xmlPluginClass = xmlDoc.CreateAttribute("Name")

            Dim xmlString As XmlElement
            Dim xmlStringAttr As XmlAttribute
            Dim xmlStringAtt2 As XmlAttribute
            Dim xmlBounds As XmlElement
            Dim xmlBoundAttrX As XmlAttribute
            Dim xmlBoundAttrY As XmlAttribute
            Dim xmlBoundAttrW As XmlAttribute
            Dim xmlBoundAttrH As XmlAttribute
            xmlString = xmlDoc.CreateElement("String")
            xmlStringAttr = xmlDoc.CreateAttribute("Name")
            xmlStringAtt2 = xmlDoc.CreateAttribute("Value")
            xmlBounds = xmlDoc.CreateElement("BoundRect")
            xmlBoundAttrX = xmlDoc.CreateAttribute("X")
            xmlBoundAttrY = xmlDoc.CreateAttribute("Y")
            xmlBoundAttrW = xmlDoc.CreateAttribute("Width")
            xmlBoundAttrH = xmlDoc.CreateAttribute("Height")

            xmlLayout.AppendChild(xmlPlugins)
            xmlPlugins.AppendChild(xmlPlugin)
            xmlPlugin.AppendChild(xmlString)
            xmlPlugin.AppendChild(xmlBounds)

            xmlLayoutAttr.Value = sDimension
            xmlPluginAttr.Value = "Default"
            xmlPluginClass.Value = "Background"
            xmlStringAttr.Value = "ImageName"

            ' A size counts as portrait only when the width is "240" and the height is not;
            ' 240x320 and 240x400 get sPort, while 320x240, 400x240 and the square 240x240 get
            ' sLand.
            If Left(sDimension, 3) = "240" And Right(sDimension, 3) <> "240" Then
                xmlStringAtt2.Value = sPort
            Else
                xmlStringAtt2.Value = sLand
            End If

            ' The background always fills the whole screen of that size, from 0,0 to width by
            ' height.
            xmlBoundAttrX.Value = "0"
            xmlBoundAttrY.Value = "0"
            xmlBoundAttrW.Value = Left(sDimension, 3)
            xmlBoundAttrH.Value = Right(sDimension, 3)

            xmlLayout.Attributes.Append(xmlLayoutAttr)
            xmlPlugins.Attributes.Append(xmlPluginAttr)
            xmlPlugin.Attributes.Append(xmlPluginClass)
            xmlString.Attributes.Append(xmlStringAttr)
            xmlString.Attributes.Append(xmlStringAtt2)
            xmlBounds.Attributes.Append(xmlBoundAttrX)
            xmlBounds.Attributes.Append(xmlBoundAttrY)
            xmlBounds.Attributes.Append(xmlBoundAttrW)
            xmlBounds.Attributes.Append(xmlBoundAttrH)

            xmlLayouts.AppendChild(xmlLayout)
        Next

        ' Spaces become underscores, so theme "Blue Sky" is saved as
        ' MobileSense_Background_Blue_Sky.xml, matching the Dialog value ModifyLayouts builds from
        ' the theme name.
        sFileName = sName.Replace(" ", "_") & ".xml"
        xmlDoc.Save(m_sTempLayoutPath & "\MobileSense_Background_" & sFileName)
    End Sub

    ''' <summary>
    ''' Full apply sequence; the order matters because the shell is stopped before the archives are
    ''' rewritten and only restarted after the layouts, registry value and settings are all written.
    ''' bInit suppresses the restart.
    ''' </summary>
    Public Sub ApplySettings(Optional ByVal bInit As Boolean = False, Optional ByVal sMenu As String = "")
        ' Without the layout archive there is nothing to extract and rebuild, so the whole apply
        ' is abandoned before the shell is touched.
        If Not File.Exists(LayoutFile) Then
            MsgBox("qa_layouts.dat file not found." & vbNewLine & vbNewLine & _
                   "Apply failed.", MsgBoxStyle.Critical, "Error")
            Exit Sub
        End If

        KillMobileShell()

        ' The background archive is rebuilt only when the sorted set of image names no longer
        ' matches the bitmaps already stored in it.
        If IsImgChanged() Then
            CreateBackgroundZIP()
        End If

        CreateLayoutDat()

        If GetMenuName() <> "" Then
            SetMenuReg(GetMenuName())
        End If

        SaveSettings()

        If bInit = False Then
            RunMobileShell()
        End If

        cInvoke.ProgressValueInvoke(0)
        cInvoke.LabelTextInvoke("Ready")
    End Sub

    ''' <summary>
    ''' Returns True when the image names used by the panel themes differ from the .bmp entries in
    ''' the current background archive, comparing both as sorted lists.
    ''' </summary>
    Private Function IsImgChanged() As Boolean
        Dim sImage As String
        Dim clsPanel As clsPanelSub
        Dim aImgList As ArrayList
        Dim aZipList As ArrayList
        Dim bPort As Boolean, bLand As Boolean

        aImgList = New ArrayList

        For Each clsPanel In m_cPanelData
            If Not clsPanel.Theme Is Nothing Then
                bPort = False
                bLand = False

                ' Looks for each name among those already collected, so an image shared by several
                ' panels is listed once.
                For Each sImage In aImgList
                    If sImage = clsPanel.Theme.PortImage.Name Then
                        bPort = True
                    End If
                    If sImage = clsPanel.Theme.LandImage.Name Then
                        bLand = True
                    End If
                Next

                If bPort = False Then
                    aImgList.Add(clsPanel.Theme.PortImage.Name)
                End If

                ' A theme that uses the same image for both orientations adds only one name.
                If bLand = False And clsPanel.Theme.PortImage.Name <> clsPanel.Theme.LandImage.Name Then
                    aImgList.Add(clsPanel.Theme.LandImage.Name)
                End If
            End If
        Next

        aImgList.Sort()

        'aZipList
        Dim myZipEntry As ZipEntry

        aZipList = New ArrayList

        Using myZip As ZipFile = New ZipFile(BackgroundFile)
            For Each myZipEntry In myZip.Entries
                ' Names of three characters or fewer are skipped; otherwise the text after the
                ' first dot decides, so "sunset.bmp" gives "sunset" while "index.xml" is ignored.
                If myZipEntry.FileName.Length > 3 Then
                    If myZipEntry.FileName.Substring(myZipEntry.FileName.IndexOf(".") + 1).ToLower = "bmp" Then
                        aZipList.Add(myZipEntry.FileName.Substring(0, myZipEntry.FileName.IndexOf(".")))
                    End If
                End If
            Next
            aZipList.Sort()
        End Using

        'Compare
        Dim lpCtr As Integer

        ' A count mismatch means changed; equal counts are compared element by element, which
        ' works because both lists were sorted the same way.
        If aZipList.Count = aImgList.Count Then
            For lpCtr = 0 To aZipList.Count - 1
                If Not aZipList.Item(lpCtr) = aImgList.Item(lpCtr) Then
                    Return True
                End If
            Next
        Else
            Return True
        End If

        Return False
    End Function

    ''' <summary>
    ''' Writes index.xml listing each distinct theme image as a Bitmap with Name and Name.bmp; it
    ''' uses the same de-duplication as IsImgChanged, so the index matches what that check reads
    ''' back from the archive.
    ''' </summary>
    Private Sub MakeBackgroundIndex()
        Dim clsPanel As clsPanelSub
        Dim aImgList As New ArrayList
        Dim sImage As String

        For Each clsPanel In m_cPanelData
            If Not clsPanel.Theme Is Nothing Then
                Dim bPort As Boolean = False
                Dim bLand As Boolean = False

                For Each sImage In aImgList
                    If sImage = clsPanel.Theme.PortImage.Name Then
                        bPort = True
                    End If
                    If sImage = clsPanel.Theme.LandImage.Name Then
                        bLand = True
                    End If
                Next

                If bPort = False Then
                    aImgList.Add(clsPanel.Theme.PortImage.Name)
                End If

                If bLand = False And clsPanel.Theme.PortImage.Name <> clsPanel.Theme.LandImage.Name Then
                    aImgList.Add(clsPanel.Theme.LandImage.Name)
                End If
            End If
        Next

        aImgList.Sort()

        cInvoke.LabelTextInvoke("Creating index file")
        cInvoke.ProgressMaxInvoke(m_cPanelData.Count)

        Dim lpCtr As Integer
        Dim xmlMain As XmlDocument
        Dim xmlDec As XmlNode

        Dim xmlSkin As XmlElement
        Dim xmlSkinAttr As XmlAttribute
        Dim xmlSkinItems As XmlElement
        Dim xmlSkinItem As XmlElement
        Dim xmlSkinItemAttr As XmlAttribute

        lpCtr = 0

        xmlMain = New XmlDocument

        'Create Declaration
        xmlDec = xmlMain.CreateXmlDeclaration("1.0", "utf-8", String.Empty)
        xmlMain.AppendChild(xmlDec)

        xmlSkin = xmlMain.CreateElement("skin")
        xmlMain.AppendChild(xmlSkin)
        xmlSkinAttr = xmlMain.CreateAttribute("name")
        xmlSkinAttr.Value = "MobileSense.Background"
        xmlSkin.Attributes.Append(xmlSkinAttr)

        xmlSkinItems = xmlMain.CreateElement("items")
        xmlSkin.AppendChild(xmlSkinItems)

        xmlSkinItem = xmlMain.CreateElement("item")
        xmlSkinItemAttr = xmlMain.CreateAttribute("id")
        xmlSkinItemAttr.Value = "Backgrd"
        xmlSkinItem.Attributes.Append(xmlSkinItemAttr)

        xmlSkinItems.AppendChild(xmlSkinItem)

        Dim xmlTheme As XmlElement
        Dim xmlThemeName As XmlAttribute
        Dim xmlThemeImage As XmlAttribute

        ' All bitmaps hang under a single item whose id is "Backgrd".
        For Each sImage In aImgList
            xmlTheme = xmlMain.CreateElement("Bitmap")
            xmlThemeName = xmlMain.CreateAttribute("Name")
            xmlThemeName.Value = sImage
            xmlThemeImage = xmlMain.CreateAttribute("Image")
            xmlThemeImage.Value = sImage & ".bmp"
            xmlTheme.Attributes.Append(xmlThemeName)
            xmlTheme.Attributes.Append(xmlThemeImage)
            xmlSkinItem.AppendChild(xmlTheme)
        Next

        xmlMain.Save(TempBackgroundPath & "\index.xml")
    End Sub

    ''' <summary>
    ''' Writes one .bmp per portrait and landscape theme image into the background temp folder,
    ''' sized to the primary screen.
    ''' </summary>
    Private Sub MakeBackgroundBmp()
        Dim clsImgData As New clsImageData
        Dim clsImg As clsImageSub
        Dim clsPanel As clsPanelSub
        Dim lpCtr As Integer

        For Each clsPanel In m_cPanelData
            If Not clsPanel.Theme Is Nothing Then
                If Not clsPanel.Theme.PortImage Is Nothing Then
                    clsImgData.Add(clsPanel.Theme.PortImage)
                End If
                If Not clsPanel.Theme.LandImage Is Nothing Then
                    clsImgData.Add(clsPanel.Theme.LandImage)
                End If
            End If
        Next

        cInvoke.LabelTextInvoke("Converting images")
        cInvoke.ProgressMaxInvoke(clsImgData.Count)

        Dim sFile As String
        Dim bmpResized As System.Drawing.Bitmap

        lpCtr = 0
        For Each clsImg In clsImgData
            sFile = TempBackgroundPath & "\" & clsImg.Name & ".bmp"
            Dim nWidth, nHeight As Integer
            nWidth = Screen.PrimaryScreen.Bounds.Width
            nHeight = Screen.PrimaryScreen.Bounds.Height

            ' The screen size is normalised to portrait, so a 1920x1080 screen gives nWidth 1080
            ' and nHeight 1920.
            If nWidth > nHeight Then
                nWidth = Screen.PrimaryScreen.Bounds.Height
                nHeight = Screen.PrimaryScreen.Bounds.Width
            End If

            ' Landscape images are scaled to the swapped size (1920x1080 in that example) and all
            ' others to the portrait size (1080x1920); an image already at the portrait size is
            ' saved as is.
            If clsImg.Bitmap.Width > clsImg.Bitmap.Height Then
                If clsImg.Bitmap.Width = nWidth And clsImg.Bitmap.Height = nHeight Then
                    bmpResized = clsImg.Bitmap
                Else
                    bmpResized = ImageResize(clsImg.Bitmap, nHeight, nWidth)
                End If
            Else
                If clsImg.Bitmap.Width = nWidth And clsImg.Bitmap.Height = nHeight Then
                    bmpResized = clsImg.Bitmap
                Else
                    bmpResized = ImageResize(clsImg.Bitmap, nWidth, nHeight)
                End If
            End If
            ' The file name is the image's Name plus ".bmp", which is what the index entries and
            ' IsImgChanged expect.
            bmpResized.Save(Path.GetFullPath(sFile), Imaging.ImageFormat.Bmp)
            cInvoke.ProgressValueInvoke(lpCtr)
            lpCtr = lpCtr + 1
            System.Windows.Forms.Application.DoEvents()
        Next
    End Sub

    ''' <summary>
    ''' Stretches the whole source onto a new bitmap of exactly nWidth by nHeight without keeping
    ''' the aspect ratio; the Graphics object is disposed, and the new bitmap is returned to the
    ''' caller.
    ''' </summary>
    Private Function ImageResize(ByVal bmpSource As Bitmap, _
                                   ByVal nWidth As Integer, _
                                   ByVal nHeight As Integer) _
                                   As Bitmap
        Dim bmpTarget As Bitmap
        Dim g As Graphics

        ' 타겟 Bitmap 개체 생성
        bmpTarget = New Bitmap(nWidth, nHeight)
        ' Graphics 개체 생성
        g = Graphics.FromImage(bmpTarget)
        g.DrawImage(bmpSource, _
                      New Rectangle(0, 0, nWidth, nHeight), _
                      New Rectangle(0, 0, bmpSource.Width, _
                      bmpSource.Height), _
                      GraphicsUnit.Pixel)
        g.Dispose()
        Return bmpTarget
    End Function

    ''' <summary>
    ''' Zips the whole background temp folder to BackgroundFile, reporting progress through
    ''' CompressProgress and skipping entries that fail.
    ''' </summary>
    Private Sub CompressBackground()
        Using zip As ZipFile = New ZipFile(BackgroundFile)
            AddHandler zip.SaveProgress, AddressOf CompressProgress
            zip.TempFileFolder = TempPath
            zip.ZipErrorAction = ZipErrorAction.Skip
            ' The "\" directory-in-archive argument places the folder's files at the archive root.
            zip.AddDirectory(TempBackgroundPath, "\")
            cInvoke.LabelTextInvoke("Compressing images")
            zip.Save(BackgroundFile)
        End Using
    End Sub

    ''' <summary>
    ''' The temp folder and the old archive are cleared first, so the new archive holds only this
    ''' run's index and bitmaps.
    ''' </summary>
    Public Sub CreateBackgroundZIP()
        'make temp folder
        If Directory.Exists(TempBackgroundPath) Then
            Directory.Delete(TempBackgroundPath, True)
        End If
        Directory.CreateDirectory(TempBackgroundPath)

        'delete zip file
        If File.Exists(BackgroundFile) Then
            File.Delete(BackgroundFile)
        End If

        'Make Index.xml
        MakeBackgroundIndex()
        'Make bmp Image
        MakeBackgroundBmp()
        'Compress
        CompressBackground()
    End Sub

    ''' <summary>
    ''' Rebuild order: extract, write background layouts, apply the chosen menu, patch the panel
    ''' files, then re-zip. ApplyMenu must run before ModifyLayouts because it sets the MenuSense
    ''' values that ModifyLayouts writes.
    ''' </summary>
    Public Sub CreateLayoutDat()
        If Not File.Exists(LayoutFile) Then
            MsgBox("qa_layout.dat 파일이 존재하지 않습니다.", MsgBoxStyle.Critical, "오류")
            Exit Sub
        End If

        ' Starts from an empty temp folder so no files are left over from an earlier run.
        If Directory.Exists(TempLayoutPath) Then
            Directory.Delete(TempLayoutPath, True)
        End If
        Directory.CreateDirectory(TempLayoutPath)

        'Get Layouts from qa_layout.dat
        GetLayouts()

        'Make backgrounds.xml
        MakeBackgroundLayouts()

        'Make menu.xml
        MakeMenuLayouts()

        'Apply menu.xml
        ApplyMenu(GetMenuName)

        'Modify LockScreen.xml's dialog value based on User Settings
        ModifyLayouts()

        CompressLayouts()
    End Sub

    ''' <summary>
    ''' Replaces the menu script files in the temp layout folder with those of the chosen menu and
    ''' sets each panel's MenuSense; an empty name or the default menu name leaves everything as
    ''' extracted.
    ''' </summary>
    Private Sub ApplyMenu(ByVal sMenuName As String)
        If String.IsNullOrEmpty(sMenuName) Or sMenuName = "Spb Default" Then
            Exit Sub
        End If

        Dim sMenuPath As String
        Dim fInfo As FileInfo
        Dim myDirInfo As DirectoryInfo
        Dim aFiles As ArrayList
        Dim sMenuFile As String
        Dim sStatFile As String
        Dim clsPanel As clsPanelSub
        Dim lpCtr As Integer, bFound As Boolean

        myDirInfo = New DirectoryInfo(m_sTempLayoutPath)
        aFiles = New ArrayList(myDirInfo.GetFiles())

        'Remove Existing Menu layouts
        For Each fInfo In aFiles
            Dim sFile As String = fInfo.Name
            Dim sPrefix As String = "MobileSense_Menu_"

            ' The prefix match ignores case and requires the name to be longer than the prefix.
            If sFile.Length > sPrefix.Length Then
                If sFile.Substring(0, sPrefix.Length).ToLower = sPrefix.ToLower Then
                    fInfo.Delete()
                End If
            End If
        Next

        sMenuPath = MenuPath & "\" & sMenuName & "\Scripts"

        'Copy Menu Layout Files
        myDirInfo = New DirectoryInfo(sMenuPath)
        aFiles = New ArrayList(myDirInfo.GetFiles())
        For Each fInfo In aFiles
            ' CopyTo is called without overwrite, so it throws if a same-named file is still in
            ' the temp folder after the prefix cleanup above.
            fInfo.CopyTo(TempLayoutPath & "\" & fInfo.Name)
        Next

        'Copy Status menu info file
        sStatFile = MenuPath & "\" & sMenuName & "\mobilesense_menu.zip"
        ' Each of these optional files is copied into the MobileSense folder only when the menu
        ' folder has it, replacing any existing copy.
        If File.Exists(sStatFile) Then
            File.Copy(sStatFile, MobileSensePath & "\mobilesense_menu.zip", True)
        End If

        sMenuFile = MenuPath & "\" & sMenuName & "\va_bkg_now.dat"
        sStatFile = MenuPath & "\" & sMenuName & "\qa_bkg_now.dat"

        If File.Exists(sMenuFile) Then
            File.Copy(sMenuFile, MobileSensePath & "\va_bkg_now.dat", True)
        End If

        If File.Exists(sStatFile) Then
            File.Copy(sStatFile, MobileSensePath & "\qa_bkg_now.dat", True)
        End If

        'Apply menu data into clsPanels
        For Each clsPanel In m_cPanelData
            bFound = False
            ' Matches the panel's layout file name against the menu's entries; the first match
            ' supplies its script.
            For lpCtr = 0 To m_cMenuData(sMenuName).MenuData.Count - 1
                If clsPanel.File = m_cMenuData(sMenuName).MenuData.Item(lpCtr).FileName Then
                    clsPanel.MenuSense = m_cMenuData(sMenuName).MenuData.Item(lpCtr).MenuScript
                    bFound = True
                    Exit For
                End If
            Next

            ' Panels with no entry in this menu fall back to their MenuDefault, so a value from a
            ' previously applied menu does not remain.
            If bFound = False Then
                clsPanel.MenuSense = clsPanel.MenuDefault
            End If
        Next
    End Sub

    ''' <summary>
    ''' Collects the theme of every panel that has one and writes a fresh background layout per
    ''' theme after deleting any extracted ones.
    ''' </summary>
    Private Sub MakeBackgroundLayouts()
        Dim clsPanel As clsPanelSub
        Dim clsTheme As New clsThemeData
        Dim clsThemeTemp As clsThemeSub
        Dim aFiles As ArrayList
        Dim myDirInfo As DirectoryInfo
        Dim fInfo As FileInfo

        'Extract Theme Setting
        For Each clsPanel In m_cPanelData
            If Not clsPanel.Theme Is Nothing Then
                clsTheme.Add(clsPanel.Theme)
            End If
        Next

        'Delete duplicate setting
        myDirInfo = New DirectoryInfo(m_sTempLayoutPath)
        aFiles = New ArrayList(myDirInfo.GetFiles())

        'Remove Existing Background layouts
        For Each fInfo In aFiles
            Dim sFile As String = fInfo.Name
            Dim sPrefix As String = "MobileSense_Background_"

            If sFile.Length > sPrefix.Length Then
                If sFile.Substring(0, sPrefix.Length).ToLower = sPrefix.ToLower Then
                    fInfo.Delete()
                End If
            End If
        Next

        'Make New Layouts
        For Each clsThemeTemp In clsTheme
            ' A theme used by several panels writes the same file name each time, and the later
            ' write replaces the earlier one.
            CreateBackgroundXMLFiles(clsThemeTemp.Name, clsThemeTemp.PortImage.Name, clsThemeTemp.LandImage.Name)
        Next
    End Sub

    Private Sub MakeMenuLayouts()
    End Sub

    ''' <summary>
    ''' Extracts every entry of the password-protected layout archive into an empty temp layout
    ''' folder, overwriting silently and routing entry errors to ZipErrorHandler.
    ''' </summary>
    Private Sub GetLayouts()
        'Extract qa_layouts.dat
        Dim iEntries As Integer = 0

        If Directory.Exists(TempLayoutPath) Then
            Directory.Delete(TempLayoutPath, True)
        End If
        Directory.CreateDirectory(TempLayoutPath)

        Using zip As ZipFile = New ZipFile(LayoutFile)
            zip.Password = "b0fm18zq"
            zip.ExtractExistingFile = ExtractExistingFileAction.OverwriteSilently
            zip.TempFileFolder = TempPath
            AddHandler zip.ZipError, AddressOf ZipErrorHandler
            zip.ZipErrorAction = ZipErrorAction.InvokeErrorEvent
            iEntries = zip.Entries.Count
            cInvoke.LabelTextInvoke("Extracting layout files")
            cInvoke.ProgressMaxInvoke(iEntries)
            Dim iLpCtr As Integer = 0
            Dim e As ZipEntry

            For Each e In zip
                e.Extract(TempLayoutPath, ExtractExistingFileAction.OverwriteSilently)
                cInvoke.ProgressValueInvoke(iLpCtr)
                iLpCtr += 1
                System.Windows.Forms.Application.DoEvents()
            Next
        End Using
    End Sub

    ''' <summary>
    ''' Decides per failing entry whether to retry or skip; the static state is kept across calls
    ''' and even across archives.
    ''' </summary>
    Private Sub ZipErrorHandler(ByVal sender As Object, ByVal e As Ionic.Zip.ZipErrorEventArgs)
        Static sLastEntry As String
        Static nErrorCount As Integer

        ' The counter restarts at 0 for a new entry and grows for repeats, so one entry gets
        ' retries at counts 0 to 3 and is skipped with a message on its fifth error.
        If sLastEntry = e.CurrentEntry.FileName Then
            nErrorCount += 1
        Else
            sLastEntry = e.CurrentEntry.FileName
            nErrorCount = 0
        End If

        If nErrorCount <= 3 Then
            e.CurrentEntry.ZipErrorAction = Ionic.Zip.ZipErrorAction.Retry
        Else
            'Log or ignore the error as you please.
            MsgBox(e.CurrentEntry.FileName & " file extraction failed" & vbNewLine & vbNewLine & _
                   "Skip and continue.")
            'Declare we want to just skip on subsequent errors.
            e.CurrentEntry.ZipErrorAction = Ionic.Zip.ZipErrorAction.Skip
        End If
    End Sub

    ''' <summary>
    ''' Edits each panel's extracted XML file in place: background dialog and cache attributes from
    ''' panel and theme settings, then menu layer and LockScreen sizes from the chosen menu.
    ''' </summary>
    Private Sub ModifyLayouts()
        cInvoke.ProgressMaxInvoke(m_cPanelData.Count)
        Dim lpCtr As Integer = 0

        For Each clsPanel As clsPanelSub In m_cPanelData
            Dim xmlDoc As New XmlDocument
            Dim sPanelFile As String = TempLayoutPath & "\" & clsPanel.File
            Dim sDialog As String = "/Layouts/Layers/Layer[@Name = 'Background']/@Dialog"
            Dim sCache As String = "/Layouts/General/LayerAlign/@Cache"
            Dim sStatus As String = "/Layouts/Layers/Layer[@Name = 'Menu']/@Dialog"
            Dim s240x320 As String = "/Layouts/Layout[@Name = '240x320']/General/Rect/@Height"
            Dim s240x400 As String = "/Layouts/Layout[@Name = '240x400']/General/Rect/@Height"
            Dim s320x240 As String = "/Layouts/Layout[@Name = '320x240']/General/Rect/@Width"
            Dim s400x240 As String = "/Layouts/Layout[@Name = '400x240']/General/Rect/@Width"

            If File.Exists(sPanelFile) Then
                xmlDoc.Load(sPanelFile)

                ' Default panels get their stored defaults; each value is written only when it is
                ' non-empty and the attribute exists in the file.
                If clsPanel.IsDefault Then
                    If Not String.IsNullOrEmpty(clsPanel.DialogDefault) Then
                        If Not xmlDoc.SelectSingleNode(sDialog) Is Nothing Then
                            xmlDoc.SelectSingleNode(sDialog).Value = clsPanel.DialogDefault
                        End If
                    End If

                    If Not String.IsNullOrEmpty(clsPanel.CacheDefault) Then
                        If Not xmlDoc.SelectSingleNode(sCache) Is Nothing Then
                            xmlDoc.SelectSingleNode(sCache).Value = clsPanel.CacheDefault
                        End If
                    End If
                Else 'Default False
                    If Not String.IsNullOrEmpty(clsPanel.Dialog) Then
                        If Not xmlDoc.SelectSingleNode(sDialog) Is Nothing Then
                            ' Points the Background layer at the generated layout for the panel's
                            ' theme, the same name CreateBackgroundXMLFiles saved minus ".xml".
                            xmlDoc.SelectSingleNode(sDialog).Value = "MobileSense_Background_" & clsPanel.Theme.Name.Replace(" ", "_")
                        End If
                    End If
                    If Not String.IsNullOrEmpty(clsPanel.CacheDefault) Then
                        If Not xmlDoc.SelectSingleNode(sCache) Is Nothing Then
                            ' For non-default panels, a non-empty CacheDefault sets the Cache
                            ' attribute to "0" rather than to the default.
                            xmlDoc.SelectSingleNode(sCache).Value = "0"
                        End If
                    End If
                End If

                ' Menu edits happen only when a menu is selected; the default menu uses fixed
                ' sizes and MenuDefault, and any other menu uses its own sizes and the MenuSense
                ' set in ApplyMenu.
                If GetMenuName() <> "" Then
                    If GetMenuName() = "Spb Default" Then
                        'Adjust Default Menu Resolution for LockScreen.xml files.
                        If clsPanel.File.ToLower = ("LockScreen.xml").ToLower Or clsPanel.File.ToLower = ("LockScreen2.xml").ToLower Then
                            If Not xmlDoc.SelectSingleNode(s240x320) Is Nothing Then
                                ' Heights apply to the portrait layouts and widths to the
                                ' landscape ones.
                                xmlDoc.SelectSingleNode(s240x320).Value = 244
                            End If
                            If Not xmlDoc.SelectSingleNode(s240x400) Is Nothing Then
                                xmlDoc.SelectSingleNode(s240x400).Value = 324
                            End If
                            If Not xmlDoc.SelectSingleNode(s320x240) Is Nothing Then
                                xmlDoc.SelectSingleNode(s320x240).Value = 270
                            End If
                            If Not xmlDoc.SelectSingleNode(s400x240) Is Nothing Then
                                xmlDoc.SelectSingleNode(s400x240).Value = 350
                            End If
                        End If
                        If Not String.IsNullOrEmpty(clsPanel.MenuDefault) Then
                            If Not xmlDoc.SelectSingleNode(sStatus) Is Nothing Then
                                xmlDoc.SelectSingleNode(sStatus).Value = clsPanel.MenuDefault
                            End If
                        End If
                    Else
                        'Adjust Selected Menu Resolution for LockScreen.xml files.
                        If clsPanel.File.ToLower = ("LockScreen.xml").ToLower Or clsPanel.File.ToLower = ("LockScreen2.xml").ToLower Then
                            If Not xmlDoc.SelectSingleNode(s240x320) Is Nothing Then
                                xmlDoc.SelectSingleNode(s240x320).Value = m_cMenuData(GetMenuName).Resolution.H240x320
                            End If
                            If Not xmlDoc.SelectSingleNode(s240x400) Is Nothing Then
                                xmlDoc.SelectSingleNode(s240x400).Value = m_cMenuData(GetMenuName).Resolution.H240x400
                            End If
                            If Not xmlDoc.SelectSingleNode(s320x240) Is Nothing Then
                                xmlDoc.SelectSingleNode(s320x240).Value = m_cMenuData(GetMenuName).Resolution.W320x240
                            End If
                            If Not xmlDoc.SelectSingleNode(s400x240) Is Nothing Then
                                xmlDoc.SelectSingleNode(s400x240).Value = m_cMenuData(GetMenuName).Resolution.W400x240
                            End If
                        End If
                        If Not String.IsNullOrEmpty(clsPanel.MenuSense) Then
                            If Not xmlDoc.SelectSingleNode(sStatus) Is Nothing Then
                                xmlDoc.SelectSingleNode(sStatus).Value = clsPanel.MenuSense
                            End If
                        End If

                    End If
                End If

                ' Only files that exist are saved; a missing file is reported and skipped, and the
                ' loop continues.
                xmlDoc.Save(sPanelFile)
            Else
                MsgBox(sPanelFile & " file not found." & vbNewLine & vbNewLine & _
                       "Skip this file and continue", MsgBoxStyle.Critical, "Error")
            End If

            cInvoke.LabelTextInvoke("Modifing layout files")
            cInvoke.ProgressValueInvoke(lpCtr)
            lpCtr = lpCtr + 1
            System.Windows.Forms.Application.DoEvents()
        Next
    End Sub

    ''' <summary>
    ''' Deletes the old archive and re-zips the whole temp layout folder with the same password at
    ''' the archive root, so the shell gets back the same structure that GetLayouts extracted.
    ''' </summary>
    Private Sub CompressLayouts()
        If File.Exists(LayoutFile) Then
            File.Delete(LayoutFile)
        End If

        Using zip As ZipFile = New ZipFile(LayoutFile)
            AddHandler zip.SaveProgress, AddressOf CompressProgress
            zip.Password = "b0fm18zq"
            zip.TempFileFolder = TempPath
            zip.ZipErrorAction = ZipErrorAction.Skip
            zip.AddDirectory(TempLayoutPath, "\")
            cInvoke.LabelTextInvoke("Compressing layout files")
            zip.Save(LayoutFile)
            cInvoke.LabelTextInvoke("Ready")
        End Using
    End Sub

    ''' <summary>
    ''' Loads every menu subfolder that has a data.xml into m_cMenuData, then checks the list entry
    ''' named in the registry; if none matches, the first entry is checked.
    ''' </summary>
    Public Sub LoadMenus()
        'Get Menu List
        If Not Directory.Exists(MenuPath) Then
            Exit Sub
        End If

        Dim aMenuFolders As New ArrayList(Directory.GetDirectories(MenuPath))
        Dim iCount As Integer = aMenuFolders.Count

        cInvoke.LabelTextInvoke("Get Menus")
        cInvoke.ProgressMaxInvoke(iCount)

        Dim sMenuFolder As String, lpCtr As Integer = 0

        'Fill Menu data
        For Each sMenuFolder In aMenuFolders
            If File.Exists(sMenuFolder & "\data.xml") Then
                m_cMenuData.Add(sMenuFolder & "\data.xml")
            End If

            cInvoke.ProgressValueInvoke(lpCtr)
            lpCtr += 1
            System.Windows.Forms.Application.DoEvents()
        Next

        'Check registry current menu setting
        Dim lvwItem As ListViewItem
        If Not m_cMenuData.ListView Is Nothing Then
            Dim bChecked As Boolean = False

            For Each lvwItem In m_cMenuData.ListView.Items
                ' The registry is read again for each item; every item whose text matches gets
                ' checked.
                If lvwItem.Text = GetMenuReg() Then
                    lvwItem.Checked = True
                    bChecked = True
                End If
            Next
            If bChecked = False And m_cMenuData.ListView.Items.Count > 0 Then
                m_cMenuData.ListView.Items(0).Checked = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' Source of the chosen menu: MenuName when there is no ListView, otherwise the first checked
    ''' item's text, or "" when the list is empty or nothing is checked.
    ''' </summary>
    Public Function GetMenuName() As String
        If m_cMenuData.ListView Is Nothing Then
            Return MenuName
        End If
        If m_cMenuData.ListView.Items.Count = 0 Then Return ""
        Dim lvwItem As ListViewItem
        For Each lvwItem In m_cMenuData.ListView.Items
            If lvwItem.Checked Then
                Return lvwItem.Text
            End If
        Next
        Return ""
    End Function

    ''' <summary>
    ''' Runs the launcher with "-stop" only if the shell process is found and the launcher exists;
    ''' otherwise it does nothing.
    ''' </summary>
    Public Sub KillMobileShell()
        Dim sMenuLaunch As String
        Dim myProcess As ToolHelp.Process

        sMenuLaunch = MobileShellPath & "\MenuLauncher.exe"

        myProcess = ToolHelp.Process.GetProcessByName("MobileShell.exe")
        If myProcess Is Nothing Then
            Exit Sub
        End If

        If File.Exists(sMenuLaunch) Then
            Dim oProcess As New Process
            oProcess.StartInfo.FileName = sMenuLaunch
            oProcess.StartInfo.Arguments = "-stop"
            oProcess.Start()
        End If
    End Sub

    ''' <summary>
    ''' Starts the launcher with no arguments if it exists in the shell folder; a missing launcher
    ''' is silently skipped.
    ''' </summary>
    Public Sub RunMobileShell()
        Dim sMenuLaunch As String

        sMenuLaunch = MobileShellPath & "\MenuLauncher.exe"
        If File.Exists(sMenuLaunch) Then
            Dim oProcess As New Process
            oProcess.StartInfo.FileName = sMenuLaunch
            oProcess.Start()
        End If
    End Sub

    ''' <summary>
    ''' Opens the key for writing and stores the menu name; if the key does not exist, nothing is
    ''' created or written.
    ''' </summary>
    Public Sub SetMenuReg(ByVal sMenu As String)
        Dim rkeySoftware As RegistryKey

        rkeySoftware = Registry.LocalMachine.OpenSubKey("Software\Apps\milevio MobileSense", True)

        If Not rkeySoftware Is Nothing Then
            Using rkeySoftware
                rkeySoftware.SetValue("Menu", sMenu)
            End Using
        End If
    End Sub

    ''' <summary>
    ''' Returns the stored menu name, or Nothing if the key is missing; LoadMenus compares list item
    ''' texts against this value.
    ''' </summary>
    Public Function GetMenuReg() As String
        Dim rkeySoftware As RegistryKey

        rkeySoftware = Registry.LocalMachine.OpenSubKey("Software\Apps\milevio MobileSense")

        If Not rkeySoftware Is Nothing Then
            Using rkeySoftware
                Return rkeySoftware.GetValue("Menu")
            End Using
        End If

        Return Nothing
    End Function

    ''' <summary>
    ''' Same pattern as SetMenuReg, writing the StatusWidget value only into an existing key.
    ''' </summary>
    Public Sub SetStatusReg(ByVal sStatus As String)
        Dim rkeySoftware As RegistryKey

        rkeySoftware = Registry.LocalMachine.OpenSubKey("Software\Apps\milevio MobileSense", True)

        If Not rkeySoftware Is Nothing Then
            Using rkeySoftware
                rkeySoftware.SetValue("StatusWidget", sStatus)
            End Using
        End If
    End Sub

    Public Function GetStatusReg() As String
        Dim rkeySoftware As RegistryKey

        rkeySoftware = Registry.LocalMachine.OpenSubKey("Software\Apps\milevio MobileSense")

        If Not rkeySoftware Is Nothing Then
            Using rkeySoftware
                Return rkeySoftware.GetValue("StatusWidget")
            End Using
        End If

        Return Nothing
    End Function

    ''' <summary>
    ''' Shared save-progress handler for both archives: ignores start and completion, puts an entry
    ''' counter in the label before each entry, and rescales the bar to the bytes of the current
    ''' entry.
    ''' </summary>
    Private Sub CompressProgress(ByVal sender As Object, ByVal e As Ionic.Zip.SaveProgressEventArgs)
        If Not ((e.EventType = ZipProgressEventType.Saving_Started) OrElse _
                (e.EventType = ZipProgressEventType.Saving_Completed)) Then
            If e.EventType = ZipProgressEventType.Saving_BeforeWriteEntry Then
                cInvoke.LabelTextInvoke("Compressing(" & e.EntriesSaved & "/" & (e.EntriesTotal - 1) & ")")
            ElseIf e.EventType = ZipProgressEventType.Saving_EntryBytesRead Then
                ' The maximum is reset on every read event because it tracks the current entry's
                ' size, so the bar refills once per entry.
                cInvoke.ProgressMaxInvoke(e.TotalBytesToTransfer)
                cInvoke.ProgressValueInvoke(e.BytesTransferred)
                System.Windows.Forms.Application.DoEvents()
            End If
        End If
    End Sub
#End Region
End Class
