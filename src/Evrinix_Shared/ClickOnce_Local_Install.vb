Namespace Global.Evrinix_Shared
    ''' <summary>Installing the add-ins from a local folder that holds their ClickOnce deployment
    ''' (setting LocalInstall_Folder) instead of from the server.</summary>
    Public Module ClickOnce_Local_Install
        Public Sub Configure()
            Dim folder As String = InputBox("Folder that holds the add-ins' ClickOnce deployment (leave blank to install from the server):",
                                            "Local installation", Global.PelleLia.My.Settings.LocalInstall_Folder)
            Global.PelleLia.My.Settings.LocalInstall_Folder = folder.Trim()
            General.SaveSettings()
        End Sub

        ''' <summary>Reinstalls, silently from the local folder, each add-in recorded as installed.</summary>
        Public Sub Update_IfLocalInstall()
            If String.IsNullOrWhiteSpace(Global.PelleLia.My.Settings.LocalInstall_Folder) Then
                Return
            End If

            Try
                If Global.PelleLia.My.Settings.Installed_Excel Then
                    VSTO_Installation.Install_Excel(Nothing, True)
                End If
                If Global.PelleLia.My.Settings.Installed_Word Then
                    VSTO_Installation.Install_Word(Nothing, True)
                End If
            Catch ex As Exception
                MsgBox("Installation failed from " & Global.PelleLia.My.Settings.LocalInstall_Folder)
            End Try
        End Sub
    End Module
End Namespace
