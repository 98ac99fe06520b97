''' <summary>
''' Entry point. With no arguments it runs the interactive main form. With arguments it applies a
''' menu without showing that UI: it reads two install folders from the registry, loads images,
''' settings and menus into the processing object, and applies the menu named by the arguments. A
''' small floating form shows progress while this runs, and the temporary folder is deleted at the
''' end.
''' </summary>
Module modMain
    Sub Main(ByVal sParam() As String)
        If sParam.Length = 0 Then
            Application.Run(My.Forms.frmMain)
        Else
            Dim cImage As clsImageData
            Dim cMain As clsMainProcess
            Dim cMenuPort As clsMenuData
            Dim cPanelLand As clsPanelData
            Dim cPanelPort As clsPanelData
            Dim cTheme As clsThemeData
            Dim ofrmFloating As New frmFloating()
            Dim nX As Integer, nY As Integer

            cImage = New clsImageData()
            cTheme = New clsThemeData()
            cPanelPort = New clsPanelData()
            cMenuPort = New clsMenuData()
            cPanelLand = New clsPanelData()

            Dim sMenu As String = ""
            Dim strMobileSensePath As String
            Dim strMobileShellPath As String

            ' The arguments are joined with single spaces, so a menu name split by the shell comes
            ' back together, for example "My" and "Menu" become "My Menu".
            For Each strParam As String In sParam
                If sMenu = "" Then
                    sMenu = strParam
                Else
                    sMenu = sMenu & " " & strParam
                End If
            Next

            ' The floating form's progress bar and status label are passed in so that the
            ' processing object can report its progress there.
            cMain = New clsMainProcess(cImage, cTheme, cPanelPort, cMenuPort, _
                  cPanelLand, _
                  ofrmFloating.progressMain, ofrmFloating.labelStatus)

            strMobileShellPath = GetMobileShellPath()
            strMobileSensePath = GetMobileSensePath()

            ' In VB a string compared with Nothing is also equal when it is empty, so a missing or
            ' blank install folder stops the run before any work starts.
            If strMobileShellPath = Nothing Then
                MsgBox("Spb mobile shell path not found in registry" & ControlChars.CrLf & _
                  ControlChars.CrLf & _
                  "Reinstall spb mobile shell and try again", MsgBoxStyle.Critical, "Error")
                Return
            End If

            cMain.MobileShellPath = strMobileShellPath

            If strMobileSensePath = Nothing Then
                MsgBox("MobileSense path not found in registry" & ControlChars.CrLf & _
                  ControlChars.CrLf & _
                  "Reinstall MobileSense and try again", MsgBoxStyle.Critical, "Error")
                Return
            End If

            cMain.MobileSensePath = strMobileSensePath

            ' Both install paths are assigned before ImagePath is read here.
            cImage.ImageFolder = cMain.ImagePath

            nX = Screen.PrimaryScreen.Bounds.Width
            nY = Screen.PrimaryScreen.Bounds.Height
            ' Places the form at seven twelfths of the screen height. For example, a height of 320
            ' gives 320 - 80 - 53.3 = 186.7, which rounds to 187. With a width of 240 and a form
            ' width of 200, Left comes out as 20.
            ofrmFloating.Top = CInt(nY - (nY / 4) - (nY / 6))
            ofrmFloating.Left = CInt((nX - ofrmFloating.Width) / 2)

            ofrmFloating.Show()
            ' Lets the floating form paint before the long synchronous calls below block the
            ' message loop.
            Application.DoEvents()

            cMain.GetImages()
            cMain.GetSettings()
            cMain.LoadMenus()

            cMain.MenuName = sMenu
            cMain.ApplySettings(True, sMenu)

            ' The temporary folder is removed recursively once the settings have been applied.
            If System.IO.Directory.Exists(cMain.TempPath) Then _
                IO.Directory.Delete(cMain.TempPath, True)

        End If
    End Sub

    ''' <summary>
    ''' Returns the InstallDir value, or Nothing when the key or the value is missing. The Using
    ''' block disposes the key even though the Return is inside it.
    ''' </summary>
    Public Function GetMobileShellPath() As String
        Dim rkey As Microsoft.Win32.RegistryKey

        rkey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey("Software\Spb Software House 2\Spb Mobile Shell")

        If Not rkey Is Nothing Then

            Using rkey
                Return CStr(rkey.GetValue("InstallDir", Nothing))
            End Using

        End If
        Return Nothing
    End Function

    Public Function GetMobileSensePath() As String
        Dim rkey As Microsoft.Win32.RegistryKey

        rkey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey("Software\Apps\milevio MobileSense")

        If Not rkey Is Nothing Then

            Using rkey
                Return CStr(rkey.GetValue("InstallDir", Nothing))
            End Using

        End If
        Return Nothing
    End Function

End Module
