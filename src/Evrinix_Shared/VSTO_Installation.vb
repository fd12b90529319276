Namespace Global.Evrinix_Shared
    ''' <summary>Installs the add-ins' VSTO manifests with the Office VSTO installer (setting VSTOInstaller_Path).
    ''' A manifest of Nothing is the add-in's default one: in LocalInstall_Folder when that is set, else
    ''' on the Evrinix server.</summary>
    Public Module VSTO_Installation
        Public Sub Install_Excel(manifest As String, silent As Boolean)
            Install(If(manifest, DefaultManifest("Excel.vsto")), silent)
        End Sub

        Public Sub Install_Word(manifest As String, silent As Boolean)
            Install(If(manifest, DefaultManifest("Word.vsto")), silent)
        End Sub

        Public Sub Install_ShellFpc(manifest As String, silent As Boolean)
            Install(If(manifest, DefaultManifest("ShellFpc.vsto")), silent)
        End Sub

        Private Function DefaultManifest(fileName As String) As String
            Dim localFolder As String = Global.PelleLia.My.Settings.LocalInstall_Folder

            If String.IsNullOrWhiteSpace(localFolder) Then
                Return New Uri(New Uri(Global.PelleLia.My.Settings.Server_Url), "addins/" & fileName).ToString()
            End If
            Return IO.Path.Combine(localFolder, fileName)
        End Function

        ''' <summary>Throws when the installer cannot start or refuses the manifest.</summary>
        Private Sub Install(manifest As String, silent As Boolean)
            Dim startInfo As New ProcessStartInfo() With {
                .FileName = Environment.ExpandEnvironmentVariables(Global.PelleLia.My.Settings.VSTOInstaller_Path),
                .Arguments = "/Install """ & manifest & """" & If(silent, " /Silent", ""),
                .UseShellExecute = False
            }

            Using installer As Process = Process.Start(startInfo)
                installer.WaitForExit()
                If installer.ExitCode <> 0 Then
                    Throw New Exception("The VSTO installer refused " & manifest)
                End If
            End Using
        End Sub
    End Module
End Namespace
