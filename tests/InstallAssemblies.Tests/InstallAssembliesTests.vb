Imports System.Reflection
Imports Microsoft.Win32
Imports Xunit

' Runs the module's Main on a registry of its own (MONO_REGISTRY_PATH) whose install roots are
' temp folders, with the control's files in a temp folder of their own.
Public Class InstallAssembliesTests
    Implements IDisposable

    ''' <summary>
    ''' Tmp gets a new GUID for each run and is shared by every test in the class. The registry,
    ''' both install roots and the control's files all live under it, so Dispose can remove
    ''' everything with one recursive delete.
    ''' </summary>
    Shared ReadOnly Tmp As String = Path.Combine(Path.GetTempPath(), "installasm-" & Guid.NewGuid().ToString("N"))
    ''' <summary>
    ''' The space in this folder name is the space that APathSplitAtItsSpaceIsJoinedAgain splits its
    ''' arguments at.
    ''' </summary>
    Shared ReadOnly Ctl As String = Tmp & "/my ctl/"
    ''' <summary>
    ''' The tests expect Main to copy into this subfolder of the InstallRoot registered in the
    ''' constructor. The trailing slash lets file names be appended by plain concatenation.
    ''' </summary>
    Shared ReadOnly Fw As String = Tmp & "/fw/v1.1.4322/"
    Shared ReadOnly Cf As String = Tmp & "/cf/v1.0.5000/Windows CE/"
    Const CfKey As String = "SOFTWARE\Microsoft\.NETCompactFramework"

    ''' <summary>
    ''' The shared constructor runs before any test touches Registry.LocalMachine, so every registry
    ''' read and write lands in the file under Tmp.
    ''' </summary>
    Shared Sub New()
        Environment.SetEnvironmentVariable("MONO_REGISTRY_PATH", Tmp & "/registry")
    End Sub

    Public Sub New()
        Directory.CreateDirectory(Fw)
        Directory.CreateDirectory(Cf & "Designer")
        ' Each file's content is its own relative path, so a copied file shows where it came from.
        ' For example, Fw & "MyCtl.dll" must read "desktop/MyCtl.dll", not "cf/MyCtl.dll".
        For Each f As String In New String() {"desktop/MyCtl.dll", "desktop/MyCtl.xml", "cf/MyCtl.dll", "cf/MyCtl.xml", "cf/MyCtlDesigner.dll"}
            Directory.CreateDirectory(Path.GetDirectoryName(Ctl & f))
            File.WriteAllText(Ctl & f, f)
        Next
        ' Main finds the Compact Framework root through this value.
        ' WithoutTheCompactFrameworkKeyNothingIsInstalled deletes the whole key.
        Registry.LocalMachine.CreateSubKey(CfKey).SetValue("sdkInstallRoot", Tmp & "/cf/")
        Registry.LocalMachine.CreateSubKey("SOFTWARE\Microsoft\.NETFramework").SetValue("InstallRoot", Tmp & "/fw/")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Passing False means a missing tree is not an error. Every test then starts with only the
        ' keys its constructor writes.
        Registry.LocalMachine.DeleteSubKeyTree("SOFTWARE", False)
        Directory.Delete(Tmp, True)
    End Sub

    ' Runs Main; closes each message box it shows and returns their texts.
    Private Shared Function Run(ParamArray args() As String) As List(Of String)
        Dim boxes As New List(Of String)
        ' A Windows Forms timer ticks only inside a message loop. A modal message box runs its own
        ' loop, so the handler fires while Main waits on a box.
        Dim t As New Timer()
        t.Interval = 100
        AddHandler t.Tick, Sub()
                               For Each f As Form In Application.OpenForms
                                   boxes.Add(CStr(f.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(f)))
                                   f.Close()
                                   ' Only one form is handled per tick, because Close changes the
                                   ' OpenForms collection being walked. msgbox_text is read by
                                   ' reflection before the box closes.
                                   Exit For
                               Next
                           End Sub
        t.Start()
        Try
            ' args is wrapped in an Object array so that Invoke passes it as Main's single
            ' String() parameter. The timer is disposed even if Main throws, so it cannot tick
            ' during later tests.
            Assembly.Load("InstallAssemblies").GetType("InstallAssemblies._Module").GetMethod("Main").Invoke(Nothing, New Object() {args})
        Finally
            t.Dispose()
        End Try
        Return boxes
    End Function

    Private Shared Function Installed() As String()
        Return New String() {Fw & "MyCtl.dll", Fw & "MyCtl.xml", Cf & "MyCtl.dll", Cf & "MyCtl.xml", Cf & "Designer/MyCtlDesigner.dll"}
    End Function

    <Fact>
    Public Sub InstallCopiesTheDesktopCfAndDesignerFiles()
        Assert.Empty(Run("-i", Ctl, "MyCtl"))
        Assert.Equal("desktop/MyCtl.dll", File.ReadAllText(Fw & "MyCtl.dll"))
        Assert.Equal("cf/MyCtl.dll", File.ReadAllText(Cf & "MyCtl.dll"))
        Assert.All(Installed(), Sub(f) Assert.True(File.Exists(f), f))
    End Sub

    <Fact>
    Public Sub UninstallDeletesThem()
        Run("-i", Ctl, "MyCtl")
        Assert.Empty(Run("-u", Ctl, "MyCtl"))
        Assert.All(Installed(), Sub(f) Assert.False(File.Exists(f), f))
    End Sub

    <Fact>
    Public Sub APathSplitAtItsSpaceIsJoinedAgain()
        ' The control folder arrives as two arguments, split at its space. The designer file
        ' appears only if Main joins them back into Ctl.
        Run("-i", Tmp & "/my", "ctl/", "MyCtl")
        Assert.True(File.Exists(Cf & "Designer/MyCtlDesigner.dll"))
    End Sub

    <Fact>
    Public Sub AMissingDesktopFileIsReportedAndTheCfFilesStillCopied()
        File.Delete(Ctl & "desktop/MyCtl.xml")
        ' A missing desktop xml yields exactly one error box. The following line shows that the CF
        ' files are still copied.
        Assert.Equal(New String() {"Error while copying assebly files!"}, Run("-i", Ctl, "MyCtl"))
        Assert.True(File.Exists(Cf & "Designer/MyCtlDesigner.dll"))
    End Sub

    <Fact>
    Public Sub WithoutTheCompactFrameworkKeyNothingIsInstalled()
        Registry.LocalMachine.DeleteSubKeyTree(CfKey)
        Assert.Equal(New String() {"Cannot find .NET Compact Framework. You must copy control assembly and designer assembly manualy."}, Run("-i", Ctl, "MyCtl"))
        ' Without the CF key, even the desktop files are left uncopied.
        Assert.False(File.Exists(Fw & "MyCtl.dll"))
    End Sub
End Class
