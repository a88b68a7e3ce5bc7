' Installs or uninstalls one control assembly, given as a desktop build, a compact framework build
' and a designer DLL. It copies these files into the framework folders read from the registry. It
' also adds or removes toolbox entries in a Visual Studio instance started through COM automation.
' Arguments give the command, a path prefix that may be split over several arguments, and the
' assembly name. Install copies files, opens the readme, then edits the toolbox; uninstall edits
' the toolbox first, then deletes the files. Each stage catches its own exceptions, so later
' stages still run.
Imports Microsoft.Win32
Imports System.IO
Imports System.Reflection
Imports System.Runtime.InteropServices

Module _Module

    Sub Main(ByVal params() As String)
        Dim assemblyPathPrefix As String = ""
        Dim assemblyName As String = ""
        Dim command As String

        ' Fewer than three arguments leave the command unset, so neither install nor uninstall
        ' runs.
        If params.Length > 2 Then
            ' if assembly have direcotry in install folder, it can be given as parameter "[path]assemblyname"
            For i As Integer = 1 To params.Length - 3
                ' Arguments between the command and the last two are joined with single spaces,
                ' rebuilding a path split at its spaces: "-i C:\My Tools\ Ctl" gives "C:\My " here
                ' and "C:\My Tools\" after the next append.
                assemblyPathPrefix += params(i) + " "
            Next
            ' get command line
            command = params(0)
            ' With exactly three arguments the loop runs from 1 to 0, so the prefix is just
            ' params(1); it is joined directly to "desktop\" and "cf\", so it must be empty or end
            ' with a backslash.
            assemblyPathPrefix += params(params.Length - 2)

            ' get assebly name
            assemblyName = params(params.Length - 1)

        End If

        ' get compact framework path
        Dim keyname As String = "SOFTWARE\Microsoft\.NETCompactFramework"
        ' OpenSubKey returns Nothing for an absent key, and this check runs even when no command
        ' was given, so a missing framework still shows a message.
        Dim regkey As Microsoft.Win32.RegistryKey = Registry.LocalMachine.OpenSubKey(keyname)

        If regkey Is Nothing Then
            MsgBox("Cannot find .NET Compact Framework. You must copy control assembly and designer assembly manualy.", MsgBoxStyle.Information)
            Exit Sub
        End If

        ' get compact framework install path
        Dim compactFrameworkPath As String = CType(regkey.GetValue("sdkInstallRoot"), String)

        ' get framework path
        keyname = "SOFTWARE\Microsoft\.NETFramework"
        ' The InstallRoot value is joined directly to version folder names below, so it is
        ' expected to end with a separator.
        regkey = Registry.LocalMachine.OpenSubKey(keyname)

        If regkey Is Nothing Then
            MsgBox("Cannot find .NET Framework. You must copy control assembly manualy.", MsgBoxStyle.Information)
            Exit Sub
        End If

        ' get framework install path
        Dim frameworkPath As String = CType(regkey.GetValue("InstallRoot"), String)

        ' if install command
        If command = "-i" Then
            ' One flag covers both copy blocks, so at most one error message is shown; within a
            ' block, the first failed copy skips the rest of that block.
            Dim errorMessage As Boolean = False
            Dim vs As Object

            ' copy control assemblies to framework and compact framework path
            Try
                ' Overwrite is True so running install again replaces earlier files.
                File.Copy(assemblyPathPrefix + "desktop\" + assemblyName + ".dll", frameworkPath + "v1.1.4322\" + assemblyName + ".dll", True)
                File.Copy(assemblyPathPrefix + "desktop\" + assemblyName + ".xml", frameworkPath + "v1.1.4322\" + assemblyName + ".xml", True)
            Catch ex As Exception
                errorMessage = True
            End Try

            Try
                File.Copy(assemblyPathPrefix + "cf\" + assemblyName + ".dll", compactFrameworkPath + "v1.0.5000\Windows CE\" + assemblyName + ".dll", True)
                File.Copy(assemblyPathPrefix + "cf\" + assemblyName + ".xml", compactFrameworkPath + "v1.0.5000\Windows CE\" + assemblyName + ".xml", True)
                ' This designer DLL path is the one later added to the Device Controls tab.
                File.Copy(assemblyPathPrefix + "cf\" + assemblyName + "Designer.dll", compactFrameworkPath + "v1.0.5000\Windows CE\Designer\" + assemblyName + "Designer.dll", True)
            Catch ex As Exception
                errorMessage = True
            End Try

            If errorMessage Then
                MsgBox("Error while copying assebly files!", MsgBoxStyle.Critical)
            End If

            ' open readme.txt
            Try
                ' Opening the readme is best effort; any failure is ignored.
                System.Diagnostics.Process.Start(assemblyPathPrefix + "install\readme.txt")
            Catch ex As Exception
            End Try

            ' add toolbox items
            Try
                ' get visual studio type
                Dim typoVS As Type
                ' If the ProgID is not registered this yields Nothing, CreateInstance then throws,
                ' and the outer Catch skips all toolbox work without a message.
                typoVS = Type.GetTypeFromProgID("VisualStudio.DTE.7.1")
                vs = Activator.CreateInstance(typoVS, True)

                vs.SuppressUI = True

                Dim windows As Object = vs.Windows
                Dim VSToolBoxService As Object
                ' The window found by this GUID is used as the toolbox; its Object exposes
                ' ToolBoxTabs.
                VSToolBoxService = windows("{B1E99781-AB81-11D0-B683-00AA00A3EE26}").Object

                Dim tab As Object

                ' remove items from device components tab
                tab = VSToolBoxService.ToolBoxTabs.Item("Device Controls")

                tab.Activate()

                Try
                    ' Deleting any item with the same name first avoids a duplicate entry on
                    ' reinstall; the inner Catch covers the item not existing yet.
                    tab.ToolBoxItems.Item(assemblyName).Delete()
                Catch ex As Exception
                End Try

                ' add control to device components toolbox
                tab.ToolBoxItems.Add(assemblyName, compactFrameworkPath + "v1.0.5000\Windows CE\Designer\" + assemblyName + "Designer.dll", 8)

                ' remove items from windows forms tab
                tab = VSToolBoxService.ToolBoxTabs.Item("Windows Forms")

                tab.Activate()

                Try
                    tab.ToolBoxItems.Item(assemblyName).Delete()
                Catch ex As Exception
                End Try

                ' add control to windows forms toolbox
                tab.ToolBoxItems.Add(assemblyName, frameworkPath + "v1.1.4322\" + assemblyName + ".dll", 8)

            Catch ex As Exception
            Finally
                ' The Visual Studio instance is quit and released whether the toolbox steps
                ' succeeded or not; vs stays Nothing if creation failed, hence the check.
                Try
                    If Not vs Is Nothing Then
                        vs.Quit()
                        Marshal.ReleaseComObject(vs)
                        vs = Nothing
                    End If
                Catch ex As Exception
                End Try
            End Try
        End If

        ' uninstall command
        If command = "-u" Then
            ' Toolbox entries are removed before the files they point to are deleted.
            Dim errorMessage As Boolean = False
            Dim vs As Object

            ' remove items from toolbox
            Try
                ' get visual studio type
                Dim typoVS As Type
                typoVS = Type.GetTypeFromProgID("VisualStudio.DTE.7.1")
                vs = Activator.CreateInstance(typoVS, True)

                vs.SuppressUI = True

                Dim windows As Object = vs.Windows
                Dim VSToolBoxService As Object
                VSToolBoxService = windows("{B1E99781-AB81-11D0-B683-00AA00A3EE26}").Object

                Dim tab As Object

                ' remove items from device components tab
                tab = VSToolBoxService.ToolBoxTabs.Item("Device Controls")

                tab.Activate()

                Try
                    ' Missing items are ignored, so uninstall also works after a partial install.
                    tab.ToolBoxItems.Item(assemblyName).Delete()
                Catch ex As Exception
                End Try

                ' remove items from windows forms tab
                tab = VSToolBoxService.ToolBoxTabs.Item("Windows Forms")

                tab.Activate()

                Try
                    tab.ToolBoxItems.Item(assemblyName).Delete()
                Catch ex As Exception
                End Try

            Catch ex As Exception
            Finally
                Try
                    If Not vs Is Nothing Then
                        vs.Quit()
                        Marshal.ReleaseComObject(vs)
                        vs = Nothing
                    End If
                Catch ex As Exception
                End Try
            End Try

            ' remove the control assemblies
            Try
                ' File.Delete does not throw for a file that is already gone, so errors here come
                ' from missing folders, locked files or permissions.
                File.Delete(frameworkPath + "v1.1.4322\" + assemblyName + ".dll")
                File.Delete(frameworkPath + "v1.1.4322\" + assemblyName + ".xml")
            Catch ex As Exception
                errorMessage = True
            End Try

            Try
                ' A separate block, so a desktop delete failure does not stop the compact
                ' framework deletes.
                File.Delete(compactFrameworkPath + "v1.0.5000\Windows CE\" + assemblyName + ".dll")
                File.Delete(compactFrameworkPath + "v1.0.5000\Windows CE\" + assemblyName + ".xml")
                File.Delete(compactFrameworkPath + "v1.0.5000\Windows CE\Designer\" + assemblyName + "Designer.dll")

            Catch ex As Exception
                errorMessage = True
            End Try

            If errorMessage Then
                MsgBox("Error while removing assebly files!", MsgBoxStyle.Critical)
            End If

        End If

    End Sub

End Module
