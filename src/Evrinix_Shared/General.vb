Namespace Global.Evrinix_Shared
    Public Module General
        Public Sub SaveSettings()
            Global.PelleLia.My.Settings.Save()
        End Sub

        ''' <summary>The text that the Evrinix server (setting Server_Url) answers at relativeUrl;
        ''' Nothing when it refuses or cannot be reached.</summary>
        Friend Function GetFromServer(relativeUrl As String) As String
            Try
                Using client As New Net.Http.HttpClient()
                    Return client.GetStringAsync(New Uri(New Uri(Global.PelleLia.My.Settings.Server_Url), relativeUrl)).Result
                End Using
            Catch ex As Exception
                Return Nothing
            End Try
        End Function
    End Module
End Namespace
