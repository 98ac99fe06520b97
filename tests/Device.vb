Imports System.Diagnostics
Imports System.Reflection
Imports System.Threading
Imports System.Xml
Imports Ionic.Zip
Imports Microsoft.Win32
Imports SenseConfig

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' A phone stand-in made by stubs/setup-device.sh in a temp folder, with the registry keys that
''' the program reads pointed at it. Disposing stops the stand-in shell and removes the folder.
''' </summary>
Friend Class Device
    Implements IDisposable

    Public ReadOnly Folder As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
    Public ReadOnly ShellPath As String = Path.Combine(Folder, "MobileShell")
    Public ReadOnly SensePath As String = Path.Combine(Folder, "MobileSense")

    Public Sub New()
        Dim sDir As String = AppDomain.CurrentDomain.BaseDirectory
        Do Until File.Exists(Path.Combine(sDir, "stubs", "setup-device.sh"))
            sDir = Path.GetDirectoryName(sDir.TrimEnd("/"c))
        Loop
        Run("bash", """" & Path.Combine(sDir, "stubs", "setup-device.sh") & """ """ & Folder & """")
        Registry.LocalMachine.CreateSubKey("Software\Spb Software House 2\Spb Mobile Shell").SetValue("InstallDir", ShellPath)
        Dim rKey As RegistryKey = Registry.LocalMachine.CreateSubKey("Software\Apps\milevio MobileSense")
        rKey.SetValue("InstallDir", SensePath)
        rKey.DeleteValue("Menu", False)
    End Sub

    Public Function Config(ByVal ParamArray asPart() As String) As String
        Return Path.Combine(SensePath, "Config", Path.Combine(asPart))
    End Function

    Public Shared Sub Run(ByVal sFile As String, ByVal sArgs As String)
        Dim oProcess As Process = Process.Start(New ProcessStartInfo(sFile, sArgs) With {.UseShellExecute = False})
        oProcess.WaitForExit()
        Assert.Equal(0, oProcess.ExitCode)
    End Sub

    ''' <summary>Shows frmMain and waits until its loading thread has finished.</summary>
    Public Shared Function OpenMain() As frmMain
        Dim frm As New frmMain()
        frm.Show()
        Dim fiThread As FieldInfo = GetType(frmMain).GetField("bThread", BindingFlags.NonPublic Or BindingFlags.Instance)
        Pump(Function() Not CBool(fiThread.GetValue(frm)))
        Return frm
    End Function

    ''' <summary>The texts of a list's Items or CheckedItems.</summary>
    Public Shared Function Names(ByVal oItems As IEnumerable) As String()
        Return oItems.Cast(Of ListViewItem).Select(Function(item) item.Text).ToArray()
    End Function

    Public Shared Function Item(ByVal lst As ListView, ByVal sText As String) As ListViewItem
        Return lst.Items.Cast(Of ListViewItem).First(Function(i) i.Text = sText)
    End Function

    ''' <summary>The PIDs of the processes named MobileShell.exe.</summary>
    Public Shared Function ShellPids() As List(Of String)
        Dim lst As New List(Of String)
        For Each sDir As String In Directory.GetDirectories("/proc")
            Try
                If File.ReadAllText(Path.Combine(sDir, "comm")).Trim() = "MobileShell.exe" Then lst.Add(Path.GetFileName(sDir))
            Catch ex As IOException
            End Try
        Next
        Return lst
    End Function

    ''' <summary>The text of one file in the shell's layout archive.</summary>
    Public Function Layout(ByVal sName As String) As String
        Using zip As ZipFile = ZipFile.Read(Path.Combine(ShellPath, "qa_layouts.dat"))
            zip.Password = "b0fm18zq"
            Dim oStream As New MemoryStream
            zip(sName).Extract(oStream)
            Return Text.Encoding.UTF8.GetString(oStream.ToArray())
        End Using
    End Function

    Public Function LayoutValue(ByVal sName As String, ByVal sXPath As String) As String
        Dim xmlDoc As New XmlDocument
        xmlDoc.LoadXml(Layout(sName).TrimStart(ChrW(&HFEFF)))
        Return xmlDoc.SelectSingleNode(sXPath).Value
    End Function

    Public Function ZipNames(ByVal sFile As String) As List(Of String)
        Using zip As ZipFile = ZipFile.Read(sFile)
            Return zip.EntryFileNames.ToList()
        End Using
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        Run(Path.Combine(ShellPath, "MenuLauncher.exe"), "-stop")
        Directory.Delete(Folder, True)
    End Sub

    ''' <summary>Lets the forms of this thread work until bDone holds, at most 30 seconds.</summary>
    Public Shared Sub Pump(ByVal bDone As Func(Of Boolean))
        Dim dtEnd As Date = Date.Now.AddSeconds(30)
        Do Until bDone()
            Assert.True(Date.Now < dtEnd, "timed out")
            Application.DoEvents()
            Thread.Sleep(10)
        Loop
    End Sub

    ''' <summary>
    ''' Runs aAction; the modal forms it opens (a message box, frmSelect, an input box) are handed
    ''' in turn to aAnswer and then to aThen, each of which must close its form.
    ''' </summary>
    Public Shared Sub Answering(ByVal aAnswer As Action(Of Form), ByVal aAction As Action, ByVal ParamArray aThen() As Action(Of Form))
        Dim qAnswers As New Queue(Of Action(Of Form))({aAnswer}.Concat(aThen))
        Dim lstDone As New List(Of Form), exFailed As Exception = Nothing
        Dim tmr As New System.Windows.Forms.Timer With {.Interval = 100}
        AddHandler tmr.Tick, Sub()
                                 Dim frm As Form = Application.OpenForms.Cast(Of Form).FirstOrDefault(Function(f) f.Modal AndAlso f.Visible AndAlso Not lstDone.Contains(f))
                                 If frm Is Nothing OrElse qAnswers.Count = 0 Then Exit Sub
                                 lstDone.Add(frm)
                                 ' Xvfb has no window manager to activate the dialog, which frmSelect fills on
                                 ' activation: do what one would.
                                 If Form.ActiveForm IsNot frm Then Activate(frm)
                                 Try
                                     qAnswers.Dequeue()(frm)
                                 Catch ex As Exception
                                     ' Closed, so that a failed answer fails the test instead of hanging it.
                                     exFailed = ex
                                     frm.Close()
                                 End Try
                             End Sub
        tmr.Start()
        aAction()
        tmr.Stop()
        If exFailed IsNot Nothing Then Throw New Exception("answer failed", exFailed)
        Assert.Empty(qAnswers)
    End Sub

    ''' <summary>Raises the form's Activated event, as a window manager does when it comes to the front.</summary>
    Public Shared Sub Activate(ByVal frm As Form)
        GetType(Form).GetMethod("OnActivated", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(frm, {EventArgs.Empty})
    End Sub

    ''' <summary>An answer that types sText into the form's text field and presses sButton.</summary>
    Public Shared Function Typing(ByVal sText As String, ByVal sButton As String) As Action(Of Form)
        Return Sub(frm)
                   frm.Controls.Cast(Of Control).First(Function(c) TypeOf c Is TextBox OrElse (TypeOf c Is ComboBox AndAlso DirectCast(c, ComboBox).DropDownStyle = ComboBoxStyle.DropDown)).Text = sText
                   frm.Controls.OfType(Of Button).First(Function(b) b.Text = sButton).PerformClick()
               End Sub
    End Function

    ''' <summary>An answer for frmSelect that checks the item named sName and presses Select.</summary>
    Public Shared Function Choosing(ByVal sName As String) As Action(Of Form)
        Return Sub(frm)
                   Dim frmSel As frmSelect = DirectCast(frm, frmSelect)
                   frmSel.listSelection.Items.Cast(Of ListViewItem).First(Function(item) item.Text = sName).Checked = True
                   frmSel.mnuMainOk.PerformClick()
               End Sub
    End Function

    Public Shared ReadOnly Yes As Action(Of Form) = Sub(frm) frm.DialogResult = DialogResult.Yes
End Class
