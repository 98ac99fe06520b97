' Builds, loads and saves an XML settings document whose Settings root holds Themes/Theme and
' Panels/Panel elements, and keeps it in step with the theme and panel collections handed to the
' constructor. CreateSettingDocument makes a fresh document from the class's parallel default
' arrays and adds one theme plus one panel per array index to the collections. LoadSettings reads
' an existing file back into those collections. SaveSettings rebuilds the whole document from the
' collections and writes it out. Each Panel stores its values as child Set elements with Name and
' Value attributes, and the writers and the reader share the same ten names. The long loops report
' to a progress bar and label through the invoker, and call DoEvents so the form keeps painting.
Imports System.Windows.Forms.Application
Imports System.Xml

Public Class clsXML
	''' <summary>
	''' The one document that every create, load and save method works on; CreateSettingDocument and
	''' SaveSettings empty it and rebuild it in place rather than replacing the object.
	''' </summary>
	Private m_xmlDoc As XmlDocument = New XmlDocument
	''' <summary>
	''' These cached element references are set only when CreateSettingDocument or SaveSettings
	''' rebuilds the document. The node builders append into them, so those builders must run after
	''' a rebuild, never before one.
	''' </summary>
	Private m_xmlSettingsNode As XmlElement
	Private m_xmlThemesNode As XmlElement
	Private m_xmlPanelsNode As XmlElement
	
	''' <summary>
	''' The collections are the same objects the caller passed in, so every Add below fills the
	''' caller's data. The image list is read by index 0 for defaults and by name when loading
	''' themes.
	''' </summary>
	Private m_cImage As clsImageData
	Private m_cTheme As clsThemeData
	Private m_cPanel As clsPanelData
	Private m_cOldPanel As clsPanelData

	''' <summary>
	''' LoadSettings uses these absolute XPath expressions, so they must match the element names
	''' that CreateSettingDocument and SaveSettings write.
	''' </summary>
	Private sThemeNode As String = "/Settings/Themes/Theme"
	Private sPanelNode As String = "/Settings/Panels/Panel"
	
	Private sPanelSetNode As String = "/Settings/Panels/Panel"

	''' <summary>
	''' Display names of the default panels. This array and the ones below are parallel: index i in
	''' each describes the same panel. CreatePanelNode walks 0 to UBound(sFile) and indexes all of
	''' them, so every array needs an entry at each of those indices or an IndexOutOfRangeException
	''' stops the build partway.
	''' </summary>
	Private sName() As String = { _
		"About", _
		"Alarms", _
		"Calendar", _
		"Call Log", _
		"Contact - Edit Picture", _
		"Contact - Select Picture", _
		"Contact - Set Ring Tone", _
		"Contact View", _
		"Contacts Carousel", _
		"Download", _
		"EditAlarm", _
		"Facebook - Select Contact", _
		"Facebook - Select Picture", _
		"Facebook - Sign In", _
		"FacebookMatch", _
		"Favorite Contacts", _
		"GLMails", _
		"HolidaysList", _
		"Launcher (Advanced mode)", _
		"Launcher (Simple mode)", _
		"LifeStyle", _
		"LinkSelect", _
		"List", _
		"List2", _
		"Options", _
		"Panel Carousel", _
		"Panel Carousel (accelerated)", _
		"Professional Home", _
		"Profile Editor", _
		"SelectLayout", _
		"SelectSkin", _
		"SimpleList", _
		"Slideshow", _
		"SlideshowFullscreen", _
		"Spb Contacts", _
		"Spb Menu", _
		"Spb Menu Items", _
		"Spb Menu Items 2", _
		"Spb Settings", _
		"Task Manager", _
		"Tiled Panel View", _
		"Weather", _
		"WeatherCond", _
		"WidgetSelect", _
		"World Clock" _
		}

	''' <summary>
	''' Written as the FileName Set of the panel at the same index, and passed to the panel
	''' collection as its file.
	''' </summary>
	Private sFile() As String = { _
		"About.xml", _
		"Alarms.xml", _
		"Agenda.xml", _
		"CallLog.xml", _
		"ContactPictureEdit.xml", _
		"ContactPictureSelect.xml", _
		"ContactChangeRingtone.xml", _
		"Contact.xml", _
		"ManageFavs.xml", _
		"download.xml", _
		"EditAlarm.xml", _
		"FacebookContactSelector.xml", _
		"FacebookPictureSelect.xml", _
		"FacebookSiginIn.xml", _
		"FacebookMatch.xml", _
		"FavContacts.xml", _
		"GlMails.xml", _
		"HolidaysList.xml", _
		"Mru2.xml", _
		"Mru.xml", _
		"LockScreen2.xml", _
		"LinkSelect.xml", _
		"list.xml", _
		"list2.xml", _
		"Options.xml", _
		"Panels3d.xml", _
		"GlCarousel.xml", _
		"LockScreen.xml", _
		"ProfileEditor.xml", _
		"SelectLayout.xml", _
		"SelectSkin.xml", _
		"SimpleList.xml", _
		"Slideshow.xml", _
		"SlideshowFullscreen.xml", _
		"SpbContacts.xml", _
		"Launcher.xml", _
		"SpbMenu_List.xml", _
		"SpbMenu.xml", _
		"Parameters.xml", _
		"TaskManager.xml", _
		"TiledPanels.xml", _
		"Weather.xml", _
		"WeatherCond.xml", _
		"WidgetSelect.xml", _
		"Time.xml" _
		}

	''' <summary>
	''' Written as the Dialog Set. An empty entry still produces a Set element whose Value is empty;
	''' it is not skipped.
	''' </summary>
	Private sDialog() As String = { _
		 "$MobileSense.Background.About", _
		 "$MobileSense.Background.Alarms", _
		 "$MobileSense.Background.Agenda", _
		 "$MobileSense.Background.CallLog", _
		 "$MobileSense.Background.ContactPictureEdit", _
		 "$MobileSense.Background.ContactPictureSelect", _
		 "$MobileSense.Background.ContactChangeRingtone", _
		 "$MobileSense.Background.Contact", _
		 "$MobileSense.Background.ManageFavs",  _
		 "$MobileSense.Background.Download", _
		 "$MobileSense.Background.EditAlarm", _
		 "$MobileSense.Background.FacebookContactSelector", _
		 "$MobileSense.Background.FacebookPictureSelect", _
		 "$MobileSense.Background.FacebookSiginIn", _
		 "$MobileSense.Background.FacebookMatch", _
		 "$MobileSense.Background.FavContacts", _
		 "$MobileSense.Background.GLMails", _
		 "$MobileSense.Background.HolidaysList", _
		 "$MobileSense.Background.MRU2", _
		 "$MobileSense.Background.MRU", _
		 "", _
		 "$MobileSense.Background.LinkSelect", _
		 "$MobileSense.Background.List", _
		 "$MobileSense.Background.List2", _
		 "$MobileSense.Background.Options", _
		 "$MobileSense.Background.Panels3D", _
		 "$MobileSense.Background.GLCarousel", _
		 "$MobileSense.Background.LockScreen", _
		 "$MobileSense.Background.ProfileEditor", _
		 "$MobileSense.Background.SelectLayout", _
		 "$MobileSense.Background.SelectSkin", _
		 "$MobileSense.Background.SimpleList", _
		 "$MobileSense.Background.Slideshow", _
		 "$MobileSense.Background.SlideshowFullscreen", _
		 "$MobileSense.Background.SpbContacts", _
		 "$MobileSense.Background.Launcher", _
		 "$MobileSense.Background.SpbMenu_List", _
		 "$MobileSense.Background.SpbMenu", _
		 "$MobileSense.Background.Parameters", _
		 "$MobileSense.Background.TaskManager", _
		 "$MobileSense.Background.TiledPanels", _
		 "$MobileSense.Background.Weather", _
		 "$MobileSense.Background.WeatherCond", _
		 "$MobileSense.Background.WidgetSelect", _
		 "$MobileSense.Background.Time" _
		}

	''' <summary>
	''' Written as the DialogDef Set, with one entry per panel index like the arrays above.
	''' </summary>
	Private sDialogDef() As String = { _
		"Background", _
		 "Background", _
		 "Background", _
		 "Background", _
		 "Background", _
		 "Background", _
		 "Background", _
		 "Background", _
		 "Background", _
		 "Background", _
		 "Background", _
		 "Background", _
		 "Background", _
		 "Background", _
		 "Background", _
		 "Background", _
		 "Background", _
		 "Background", _
		 "Background", _
		 "Background", _
		 "", _
		 "Background", _
		 "Background", _
		 "Background", _
		 "Background", _
		 "BackgroundDk", _
		 "Background", _
		 "Background", _
		 "Background", _
		 "Background", _
		 "Background", _
		 "Background", _
		 "Background", _
		 "Background", _
		 "Background", _
		 "Background", _
		 "Background", _
		 "Background", _
		 "Background", _
		 "Background", _
		 "BackgroundDk", _
		 "Background", _
		 "Background", _
		 "Background", _
		 "Background" _
	}

	''' <summary>
	''' Written as the CacheDef Set. Entries are "1", "0" or empty, and they are stored as text
	''' rather than converted.
	''' </summary>
	Private sCacheDef() As String = { _
		"", _
		 "", _
		 "1", _
		 "1", _
		 "", _
		 "", _
		 "", _
		 "", _
		 "", _
		 "", _
		 "", _
		 "", _
		 "", _
		 "", _
		 "1", _
		 "1", _
		 "", _
		 "", _
		 "1", _
		 "1", _
		 "", _
		 "1", _
		 "0", _
		 "1", _
		 "", _
		 "", _
		 "", _
		 "", _
		 "", _
		 "", _
		 "", _
		 "", _
		 "1", _
		 "1", _
		 "1", _
		 "", _
		 "1", _
		 "1", _
		 "", _
		 "1", _
		 "", _
		 "", _
		 "", _
		 "0", _
		 "" _
	}

	''' <summary>
	''' Written as the MenuDef Set; an empty entry gives an empty Value.
	''' </summary>
	Private sMenuDef() As String = { _
		"MenuBar2", _
		 "MenuBar2", _
		 "MenuBar2", _
		 "MenuBarContacts", _
		 "", _
		 "MenuBar2", _
		 "MenuBar2", _
		 "MenuBar2", _
		 "MenuBar2", _
		 "MenuBar2", _
		 "MenuBar2", _
		 "MenuBar2", _
		 "MenuBar2", _
		 "MenuBar2", _
		 "MenuBar2", _
		 "MenuBarContacts", _
		 "", _
		 "MenuBar2", _
		 "MenuBarPrograms", _
		 "MenuBarPrograms", _
		 "MenuBar", _
		 "MenuBar2", _
		 "", _
		 "MenuBar2", _
		 "MenuBar2", _
		 "MenuBar2", _
		 "", _
		 "MenuBar", _
		 "MenuBar2", _
		 "MenuBar2", _
		 "MenuBar2", _
		 "MenuBar2", _
		 "", _
		 "", _
		 "MenuBarContacts", _
		 "MenuBarPrograms", _
		 "MenuBar2", _
		 "MenuBar2", _
		 "MenuBar2", _
		 "MenuBar2", _
		 "MenuBar2", _
		 "", _
		 "", _
		 "", _
		 "MenuBar2" _
	}

	''' <summary>
	''' Written as the MenuSense Set, paired by index with sMenuDef above.
	''' </summary>
	Private sMenuSense() As String = { _
		"$MobileSense.Menu.Default", _
		 "$MobileSense.Menu.Default", _
		 "$MobileSense.Menu.Default", _
		 "$MobileSense.Menu.Contacts", _
		 "", _
		 "$MobileSense.Menu.Default", _
		 "$MobileSense.Menu.Default", _
		 "$MobileSense.Menu.Default", _
		 "$MobileSense.Menu.Default", _
		 "$MobileSense.Menu.Default", _
		 "$MobileSense.Menu.Default", _
		 "$MobileSense.Menu.Default", _
		 "$MobileSense.Menu.Default", _
		 "$MobileSense.Menu.Default", _
		 "$MobileSense.Menu.Default", _
		 "$MobileSense.Menu.Contacts", _
		 "", _
		 "$MobileSense.Menu.Default", _
		 "$MobileSense.Menu.Programs", _
		 "$MobileSense.Menu.Programs", _
		 "$MobileSense.Menu.Main", _
		 "$MobileSense.Menu.Default", _
		 "", _
		 "$MobileSense.Menu.Default", _
		 "$MobileSense.Menu.Default", _
		 "$MobileSense.Menu.Default", _
		 "", _
		 "$MobileSense.Menu.Main", _
		 "$MobileSense.Menu.Default", _
		 "$MobileSense.Menu.Default", _
		 "$MobileSense.Menu.Default", _
		 "$MobileSense.Menu.Default", _
		 "", _
		 "", _
		 "$MobileSense.Menu.Contacts", _
		 "$MobileSense.Menu.Programs", _
		 "$MobileSense.Menu.Default", _
		 "$MobileSense.Menu.Default", _
		 "$MobileSense.Menu.Default", _
		 "$MobileSense.Menu.Default", _
		 "$MobileSense.Menu.Default", _
		 "", _
		 "", _
		 "", _
		 "$MobileSense.Menu.Default" _
	}

	''' <summary>
	''' Written as the PortValue Set; sLand below supplies LandValue for the same index.
	''' </summary>
	Private sPort() As String = { _
		"About_Port", _
		 "Alarms_Port", _
		 "Agenda_Port", _
		 "CallLog_Port", _
		 "ContactPictureEdit_Port", _
		 "ContactPictureSelect_Port", _
		 "ContactChangeRingtone_Port", _
		 "Contact_Port", _
		 "ManageFavs_Port", _
		 "download_Port", _
		 "EditAlarm_Port", _
		 "FacebookContactSelector_Port", _
		 "FacebookPictureSelect_Port", _
		 "FacebookSiginIn_Port", _
		 "FacebookMatch_Port", _
		 "FavContacts_Port", _
		 "GlMails_Port", _
		 "HolidaysList_Port", _
		 "Mru2_Port", _
		 "Mru_Port", _
		 "", _
		 "LinkSelect_Port", _
		 "list_Port", _
		 "list2_Port", _
		 "Options_Port", _
		 "Panels3d_Port", _
		 "GlCarousel_Port", _
		 "LockScreen_Port", _
		 "ProfileEditor_Port", _
		 "SelectLayout_Port", _
		 "SelectSkin_Port", _
		 "SimpleList_Port", _
		 "Slideshow_Port", _
		 "SlideshowFullscreen_Port", _
		 "SpbContacts_Port", _
		 "Launcher_Port", _
		 "SpbMenu_List_Port", _
		 "SpbMenu_Port", _
		 "Parameters_Port", _
		 "TaskManager_Port", _
		 "TiledPanels_Port", _
		 "Weather_Port", _
		 "WeatherCond_Port", _
		 "WidgetSelect_Port", _
		 "Time_Port" _
		}

	Private sLand() As String = { _
		"About_Land", _
		 "Alarms_Land", _
		 "Agenda_Land", _
		 "CallLog_Land", _
		 "ContactPictureEdit_Land", _
		 "ContactPictureSelect_Land", _
		 "ContactChangeRingtone_Land", _
		 "Contact_Land", _
		 "ManageFavs_Land", _
		 "download_Land", _
		 "EditAlarm_Land", _
		 "FacebookContactSelector_Land", _
		 "FacebookPictureSelect_Land", _
		 "FacebookSiginIn_Land", _
		 "FacebookMatch_Land", _
		 "FavContacts_Land", _
		 "GlMails_Land", _
		 "HolidaysList_Land", _
		 "Mru2_Land", _
		 "Mru_Land", _
		 "", _
		 "LinkSelect_Land", _
		 "list_Land", _
		 "list2_Land", _
		 "Options_Land", _
		 "Panels3d_Land", _
		 "GlCarousel_Land", _
		 "LockScreen_Land", _
		 "ProfileEditor_Land", _
		 "SelectLayout_Land", _
		 "SelectSkin_Land", _
		 "SimpleList_Land", _
		 "Slideshow_Land", _
		 "SlideshowFullscreen_Land", _
		 "SpbContacts_Land", _
		 "Launcher_Land", _
		 "SpbMenu_List_Land", _
		 "SpbMenu_Land", _
		 "Parameters_Land", _
		 "TaskManager_Land", _
		 "TiledPanels_Land", _
		 "Weather_Land", _
		 "WeatherCond_Land", _
		 "WidgetSelect_Land", _
		 "Time_Land" _
		}

	''' <summary>
	''' Created once in the constructor; every label and progress-bar update in this class goes
	''' through it.
	''' </summary>
	Private cInvoke As clsInvoke
	
	'------------------------------------------------------------------------------
	'NAME : New
	'DESCRIPTION : Constructor for object
	'------------------------------------------------------------------------------
	Public Sub New (ByRef cImage As clsImageData, ByRef cTheme As clsThemeData, ByRef cPanel As clsPanelData, ByRef cOldPanel As clsPanelData, ByRef ctlProgress As ProgressBar, ByRef ctlLabel As Label)
		' The references are stored as given, not copied, so later changes the caller makes to
		' these collections show up here too.
		m_cImage = cImage
		m_cTheme = cTheme
		m_cPanel = cPanel
		m_cOldPanel = cOldPanel
		'create a thread invoker
		cInvoke = New clsInvoke(ctlProgress, ctlLabel)
	End Sub
	
	#Region "- PROPERTIES -"
	'------------------------------------------------------------------------------
	'NAME : XmlDoc
	'DESCRIPTION : Get or set the xml document
	'------------------------------------------------------------------------------		
	Public Property XmlDoc() As XmlDocument
		Get
			' The property returns the live document, so any edits made through it are what Save
			' writes.
			Return m_xmlDoc
		End Get
		Set(ByVal Value As XmlDocument)
			' Replacing the document leaves the cached Settings, Themes and Panels elements
			' pointing into the old one until CreateSettingDocument or SaveSettings rebuilds them.
			m_xmlDoc = Value
		End Set
	End Property
	#End Region
	
	#Region "CREATE XML NODE"
	'------------------------------------------------------------------------------
	'NAME : CreateSettingDocument
	'DESCRIPTION : create a xml document 
	'------------------------------------------------------------------------------
	Public Sub CreateSettingDocument()
		' XmlDocument allows only one document element, so a second Settings root would make
		' AppendChild throw. Clearing first also keeps the new declaration as the first child.
		m_xmlDoc.RemoveAll()
		
		' Passing an empty standalone argument leaves the standalone attribute out of the
		' declaration.
		m_xmlDoc.AppendChild(m_xmlDoc.CreateXmlDeclaration("1.0", "utf-8", String.Empty))
		
		m_xmlSettingsNode = m_xmlDoc.CreateElement("Settings")
		m_xmlDoc.AppendChild(m_xmlSettingsNode)
		
		m_xmlThemesNode = m_xmlDoc.CreateElement("Themes")
		m_xmlSettingsNode.AppendChild(m_xmlThemesNode)
		
		m_xmlPanelsNode = m_xmlDoc.CreateElement("Panels")
		m_xmlSettingsNode.AppendChild(m_xmlPanelsNode)
		
		' Order matters: CreatePanelNode reads m_cTheme.Item(0).Name, so the theme collection
		' needs at least one entry before it runs.
		Call CreateThemeNode()
		Call CreatePanelNode()
	End Sub
	'------------------------------------------------------------------------------
	'NAME : CreateThemeNode
	'DESCRIPTION : create a new theme node
	'------------------------------------------------------------------------------
	Private Sub CreateThemeNode()
		Dim xmlThemeNode As XmlNode
		Dim xmlAttributeName As XmlAttribute
		Dim xmlAttributePort As XmlAttribute
		Dim xmlAttributeLand As XmlAttribute
		
		xmlThemeNode = m_xmlDoc.CreateElement("Theme")
		
		xmlAttributeName = m_xmlDoc.CreateAttribute("Name")
		xmlAttributeName.Value = "Theme 1"
		xmlThemeNode.Attributes.Append(xmlAttributeName)
		
		xmlAttributePort = m_xmlDoc.CreateAttribute("PortImage")
		xmlAttributeLand = m_xmlDoc.CreateAttribute("LandImage")
		' With no image at index 0, both attributes stay empty and the theme is still added to the
		' collection with Nothing for both images.
		If m_cImage.Item(0) Is Nothing = True Then
			xmlAttributePort.Value = ""
			xmlAttributeLand.Value = ""
		Else
			xmlAttributePort.Value = m_cImage.Item(0).Name
			xmlAttributeLand.Value = m_cImage.Item(0).Name
		End If
		xmlThemeNode.Attributes.Append(xmlAttributePort)
		xmlThemeNode.Attributes.Append(xmlAttributeLand)
		
		
		' The collection entry uses the same image object for both portrait and landscape,
		' matching the two attributes written above.
		Call m_cTheme.Add("Theme 1", m_cImage.Item(0), m_cImage.Item(0))
		
		m_xmlThemesNode.AppendChild(xmlThemeNode)
	End Sub
	'------------------------------------------------------------------------------
	'NAME : CreatePanelNode
	'DESCRIPTION : create a new panel node
	'------------------------------------------------------------------------------
	Private Sub CreatePanelNode()
		Dim i As Integer = 0
		
		' Builds one Panel element and one collection entry per index. For example, i = 0 gives a
		' Panel named "About" with Sets FileName="About.xml", PortValue="About_Port",
		' LandValue="About_Land" and MenuDef="MenuBar2".
		For i = 0 To UBound(sFile)
			Dim xmlPanelNode As XmlNode
			Dim xmlPanelAttribute As XmlAttribute

			xmlPanelNode = m_xmlDoc.CreateElement("Panel")
			xmlPanelAttribute = m_xmlDoc.CreateAttribute("Name")
			xmlPanelAttribute.Value = sName(i)
			xmlPanelNode.Attributes.Append(xmlPanelAttribute)
			
			' These are the same ten names SavePanelNode writes. LoadSettings matches them by
			' name, so their order here does not affect reading.
			Dim sSetAttribute() As String = {"FileName", "Theme", "PortValue", "LandValue",  "Dialog", "DialogDef", "CacheDef", "MenuSense", "MenuDef", "IsDefault"}
			For Each sVal As String In sSetAttribute
				Dim xmlPanelSetNode As XmlNode
				Dim xmlSetAttributeName As XmlAttribute
				Dim xmlSetAttributeValue As XmlAttribute
				
				xmlPanelSetNode = m_xmlDoc.CreateElement("Set")
				xmlSetAttributeName = m_xmlDoc.CreateAttribute("Name")
				xmlSetAttributeValue = m_xmlDoc.CreateAttribute("Value")
				xmlSetAttributeName.Value = sVal
				Select Case sVal
					Case "FileName"
						xmlSetAttributeValue.Value = sFile(i)
						
					Case "Theme"
						' Item(0) is whatever theme is first in the collection; it is the one
						' CreateThemeNode just added only if the collection was empty beforehand.
						xmlSetAttributeValue.Value = m_cTheme.Item(0).Name
						
					Case "PortValue"
						xmlSetAttributeValue.Value = sPort(i)
						
					Case "LandValue"
						xmlSetAttributeValue.Value = sLand(i)
						
					Case "Dialog"
						xmlSetAttributeValue.Value = sDialog(i)
					
					Case "DialogDef"
						xmlSetAttributeValue.Value = sDialogDef(i)
					
					Case "CacheDef"
						xmlSetAttributeValue.Value = sCacheDef(i)
						
					Case "MenuSense"
						xmlSetAttributeValue.Value = sMenuSense(i)
						
					Case "MenuDef"
						xmlSetAttributeValue.Value = sMenuDef(i)
						
					Case "IsDefault"
						' CStr(False) gives "False", which CBool in LoadSettings turns back into
						' False.
						xmlSetAttributeValue.Value = CStr(False)
						
				End Select
				xmlPanelSetNode.Attributes.Append(xmlSetAttributeName)
				xmlPanelSetNode.Attributes.Append(xmlSetAttributeValue)
				
				xmlPanelNode.AppendChild(xmlPanelSetNode)
			Next
			' The Panel element is attached only after all ten Sets are built, and the collection
			' entry then receives the same values from the arrays.
			m_xmlPanelsNode.AppendChild(xmlPanelNode)
			'add to collection
			Call m_cPanel.Add(sName(i), sFile(i), m_cTheme.Item(0), sPort(i), sLand(i), sDialog(i), sDialogDef(i), sCacheDef(i),sMenuSense(i), sMenuDef(i), False)
		Next
	End Sub
	#End Region

	#Region "SAVE / LOAD XML NODE"
	'------------------------------------------------------------------------------
	'NAME : Save
	'DESCRIPTION : save the xml settings
	'PARAMETERS : File Path (String)
	'------------------------------------------------------------------------------
	Public Sub Save(ByVal sFilePath As String)
		' Writes the document as it stands now, without rebuilding it from the collections as
		' SaveSettings does.
		m_xmlDoc.Save(sFilePath)
	End Sub
	'------------------------------------------------------------------------------
	'NAME : LoadSettings
	'DESCRIPTION : load the xml settings to the collection
	'PARAMETERS : File Path (String)
	'------------------------------------------------------------------------------
	Public Sub LoadSettings(ByVal sFilePath As String)
		' i is reused as a progress counter, first for themes and then for panels.
		Dim i As Integer = 0
		
		' When the file does not exist, nothing happens: the document, the collections and the
		' progress display are all left unchanged.
		If System.IO.File.Exists(sFilePath) Then
			' A malformed file throws from Load before any collection is touched.
			m_xmlDoc.Load(sFilePath)
			
			' Get Theme Settings
			Dim xmlThemeNodes As XmlNodeList = m_xmlDoc.SelectNodes(sThemeNode)
			Dim xmlThemeNode As XmlNode
			' The progress bar is set up only when at least one Theme element exists, so an empty
			' Themes element leaves the display as it was.
			If xmlThemeNodes.Count <> 0 Then
				'initialize the progress bar
				Call cInvoke.LabelTextInvoke("Getting theme settings")
				Call cInvoke.ProgressMaxInvoke(xmlThemeNodes.Count)
				i = 0
				' Each Theme element is added to whatever m_cTheme already holds; nothing here
				' clears the collection first.
				For Each xmlThemeNode In xmlThemeNodes
					' The attribute indexer returns Nothing for a missing attribute, so .Value
					' then throws NullReferenceException. A theme element without Name, PortImage
					' or LandImage stops the load partway, and the themes read before it stay
					' added. An image that is gone (deleted while in use) gives way to the first one.
					Call m_cTheme.Add(xmlThemeNode.Attributes("Name").Value, If(m_cImage.Item(xmlThemeNode.Attributes("PortImage").Value), m_cImage.Item(0)), If(m_cImage.Item(xmlThemeNode.Attributes("LandImage").Value), m_cImage.Item(0)))
					'call delagate for changing progress bar value
					Call cInvoke.ProgressValueInvoke(i)
					' Counting starts at 0, so the last value reported is Count - 1. The bar is
					' reset to 0 only after the panels have been read.
					i+=1
				Next
			End If

			'Get Panel Node
			Dim xmlPanelNodes As XmlNodeList = m_xmlDoc.SelectNodes(sPanelNode)
			Dim xmlPanelNode As XmlNode
			' Panels are read after themes so that each panel's Theme Set can be looked up in the
			' themes just loaded.
			If xmlPanelNodes.Count <> 0 Then
				'initialize the progress bar
				Call cInvoke.LabelTextInvoke("Getting panel settings")
				Call cInvoke.ProgressMaxInvoke(xmlPanelNodes.Count)
				i = 0
				' Each Panel element becomes exactly one m_cPanel.Add, appended to the entries
				' already there.
				For Each xmlPanelNode In xmlPanelNodes
					'initialize values
					Dim sName As String = xmlPanelNode.Attributes("Name").Value
					Dim sFile As String = ""
					' These defaults remain for any Set that is absent. A panel with no Theme Set
					' keeps this fresh object instead of an entry from m_cTheme.
					Dim cTheme As New clsThemeSub
					Dim sPortValue As String = ""
					Dim sLandValue As String = ""
					Dim sDialog As String = ""
					Dim sDialogDef As String = ""
					Dim sCacheDefault As String = ""
					Dim sMenuSense As String = ""
					Dim sMenuDefault As String = ""
					Dim bDefault As Boolean = False
					
					'read the value
					Dim xmlSetNodes As XmlNodeList = xmlPanelNode.ChildNodes
					Dim xmlSetNode As XmlNode
					If xmlSetNodes.Count <> 0 then
						' Every child must carry Name and Value attributes. A child without them,
						' or a non-element child such as a comment whose Attributes is Nothing,
						' throws. A repeated Name overwrites the earlier value, and unknown names
						' are ignored.
						For Each xmlSetNode in xmlPanelNode.ChildNodes
							Dim sAttrName As String = xmlSetNode.Attributes("Name").Value
							Dim sAttrValue As String = xmlSetNode.Attributes("Value").Value
							Select Case sAttrName
								'assign the value
								Case "FileName"
									sFile = sAttrValue
								
								Case "Theme"
									' A theme that is gone (deleted while in use) gives way to the
									' first one, which every new panel gets.
									cTheme = If(m_cTheme.Item(sAttrValue), m_cTheme.Item(0))
									
								Case "PortValue"
									sPortValue = sAttrValue
									
								Case "LandValue"
									sLandValue = sAttrValue
								
								Case "Dialog"
									sDialog = sAttrValue
									
								Case "DialogDef"
									sDialogDef = sAttrValue
									
								Case "CacheDef"
									sCacheDefault = sAttrValue
								
								Case "MenuSense"
									sMenuSense = sAttrValue
									
								Case "MenuDef"
									sMenuDefault = sAttrValue
								
								Case "IsDefault"
									' CBool reads the "True" or "False" text the writers produce.
									' Numeric text converts to True when it is non-zero, and any
									' other text throws InvalidCastException.
									bDefault = CBool(sAttrValue)
							End Select
						Next
					End If
					'add the value to the panel collection
					Call m_cPanel.Add(sName, sFile, cTheme, sPortValue, sLandValue, sDialog, sDialogDef, sCacheDefault, sMenuSense, sMenuDefault, bDefault)
					
					'call delagate for changing progress bar value
					Call cInvoke.ProgressValueInvoke(i)
					i+=1
					' This lets the form repaint and handle messages between panels, so other
					' event handlers can run while the load is still partway through.
					DoEvents()
				Next
			End If
			'end the progress bar counting
			Call cInvoke.ProgressValueInvoke(0)
			Call cInvoke.LabelTextInvoke("Ready")
		End If
	End sub
	'------------------------------------------------------------------------------
	'NAME : SaveSettings
	'DESCRIPTION : save settings into the xml node
	'PARAMETERS : File Path (String), Only Save The Themes (Boolean)
	'------------------------------------------------------------------------------
	Public Sub SaveSettings(ByVal sPath As String, Optional bThemeOnly As Boolean = False)
		' The document is rebuilt entirely from the collections, so anything it held that is not
		' in them, such as unknown Set names from a loaded file, is dropped.
		m_xmlDoc.RemoveAll()
		
		m_xmlDoc.AppendChild(m_xmlDoc.CreateXmlDeclaration("1.0", "utf-8", String.Empty))
		
		'create root nodes
		m_xmlSettingsNode = m_xmlDoc.CreateElement("Settings")
		m_xmlDoc.AppendChild(m_xmlSettingsNode)
		
		'create theme node
		m_xmlThemesNode = m_xmlDoc.CreateElement("Themes")
		m_xmlSettingsNode.AppendChild(m_xmlThemesNode)
		
		'create panel node
		m_xmlPanelsNode = m_xmlDoc.CreateElement("Panels")
		m_xmlSettingsNode.AppendChild(m_xmlPanelsNode)
		
		'save themes into the node
		Call SaveThemeNode()
		
		' Both branches write every panel from m_cPanel; the flag only decides which argument
		' SavePanelNode receives.
		If bThemeOnly = False Then
			'save panels into the node
			Call SavePanelNode(False)
		Else
			Call SavePanelNode(True)
		End If
		' Save overwrites any existing file at sPath.
		m_xmlDoc.Save(sPath)
	End Sub
	'------------------------------------------------------------------------------
	'NAME : SaveThemeNode
	'DESCRIPTION : save themes into the xml node
	'------------------------------------------------------------------------------
	Private Sub SaveThemeNode()
		'initialize progress bar
		Call cInvoke.LabelTextInvoke("Saving theme settings")
		' The maximum is set to the count and values run from 0 to Count - 1, matching the pattern
		' used in LoadSettings.
		Call cInvoke.ProgressMaxInvoke(m_cTheme.Count)
		
		Dim cTheme As clsThemeSub
		Dim i As Integer = 0
		For Each cTheme In m_cTheme
			Dim xmlThemeNode As XmlNode
	
			xmlThemeNode = m_xmlDoc.CreateElement("Theme")
				
			Dim xmlAttributeName As XmlAttribute
			xmlAttributeName = m_xmlDoc.CreateAttribute("Name")
			xmlAttributeName.Value = cTheme.Name
			xmlThemeNode.Attributes.Append(xmlAttributeName)
		
			Dim xmlAttributePort As XmlAttribute
			Dim xmlAttributeLand As XmlAttribute
			xmlAttributePort = m_xmlDoc.CreateAttribute("PortImage")
			xmlAttributeLand = m_xmlDoc.CreateAttribute("LandImage")
			' Both attributes are always appended, left empty when the image is Nothing, because
			' LoadSettings reads each one's Value without checking for Nothing.
			If cTheme.PortImage Is Nothing = False Then xmlAttributePort.Value = cTheme.PortImage.Name
			If cTheme.LandImage Is Nothing = False Then xmlAttributeLand.Value = cTheme.LandImage.Name
			xmlThemeNode.Attributes.Append(xmlAttributePort)
			xmlThemeNode.Attributes.Append(xmlAttributeLand)
					
			m_xmlThemesNode.AppendChild(xmlThemeNode)
			'call delagate for changing progress bar value
			Call cInvoke.ProgressValueInvoke(i)
			i+=1
			' This keeps the UI responsive during long saves, at the cost of letting other events
			' run mid-save.
			DoEvents()
		Next
		
		'end the progress bar counting
		Call cInvoke.ProgressValueInvoke(0)
		Call cInvoke.LabelTextInvoke("Ready")
	End Sub
	'------------------------------------------------------------------------------
	'NAME : SavePanelNode
	'DESCRIPTION : save panels into the xml node
	'------------------------------------------------------------------------------
	Private Sub SavePanelNode(Optional bSaveOriginal As Boolean = False)
		'initialize progress bar
		Call cInvoke.LabelTextInvoke("Saving panel settings")
		Call cInvoke.ProgressMaxInvoke(m_cPanel.Count)
		
		Dim cPanelSub As clsPanelSub
		Dim i As Integer = 0
		' Panels are written in the collection's enumeration order, which becomes the order
		' LoadSettings reads them back.
		For Each cPanelSub In m_cPanel
			Dim xmlPanelNode As XmlNode
			Dim xmlPanelAttribute As XmlAttribute
			
			xmlPanelNode = m_xmlDoc.CreateElement("Panel")
			xmlPanelAttribute = m_xmlDoc.CreateAttribute("Name")
			xmlPanelAttribute.Value = cPanelSub.Name
			xmlPanelNode.Attributes.Append(xmlPanelAttribute)
			
			Dim sSetAttribute() As String = {"FileName", "Theme", "PortValue", "LandValue",  "Dialog", "DialogDef", "CacheDef", "MenuSense", "MenuDef", "IsDefault"}
			For Each sVal As String In sSetAttribute
				Dim xmlPanelSetNode As XmlNode
				Dim xmlSetAttributeName As XmlAttribute
				Dim xmlSetAttributeValue As XmlAttribute
				
				xmlPanelSetNode = m_xmlDoc.CreateElement("Set")
				xmlSetAttributeName = m_xmlDoc.CreateAttribute("Name")
				xmlSetAttributeValue = m_xmlDoc.CreateAttribute("Value")
				xmlSetAttributeName.Value = sVal
				Select Case sVal
					Case "FileName"
						xmlSetAttributeValue.Value = cPanelSub.File
						
					Case "Theme"
						' Each panel's Theme must not be Nothing, or reading its Name throws
						' NullReferenceException and the file is not written.
						xmlSetAttributeValue.Value = cPanelSub.Theme.Name
						
					Case "PortValue"
						xmlSetAttributeValue.Value = cPanelSub.PortValue
						
					Case "LandValue"
						xmlSetAttributeValue.Value = cPanelSub.LandValue
						
					Case "Dialog"
						xmlSetAttributeValue.Value = cPanelSub.Dialog
					
					Case "DialogDef"
						xmlSetAttributeValue.Value = cPanelSub.DialogDefault
					
					Case "CacheDef"
						xmlSetAttributeValue.Value = cPanelSub.CacheDefault
					
					Case "MenuSense"
						xmlSetAttributeValue.Value = cPanelSub.MenuSense
						
					Case "MenuDef"
						xmlSetAttributeValue.Value = cPanelSub.MenuDefault
						
					Case "IsDefault"
						' CStr of a Boolean gives "True" or "False", the only forms LoadSettings
						' is guaranteed to convert back.
						xmlSetAttributeValue.Value = CStr(cPanelSub.IsDefault)
						
				End Select
				xmlPanelSetNode.Attributes.Append(xmlSetAttributeName)
				xmlPanelSetNode.Attributes.Append(xmlSetAttributeValue)

				xmlPanelNode.AppendChild(xmlPanelSetNode)
			Next
			m_xmlPanelsNode.AppendChild(xmlPanelNode)
			'call delagate for changing progress bar value
			Call cInvoke.ProgressValueInvoke(i)
			i+=1
			DoEvents()
		Next
		
		'end the progress bar counting
		Call cInvoke.ProgressValueInvoke(0)
		' Restores the idle label once both themes and panels have been written into the document,
		' before SaveSettings writes the file.
		Call cInvoke.LabelTextInvoke("Ready")

	End Sub
	#End Region
End Class
