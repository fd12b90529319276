Namespace Global.Evrinix_Shared
    ''' <summary>Self-update: the newest add-in manifests from the Evrinix server (setting Server_Url).</summary>
    Public Module UpdateManager
        Public ReadOnly Property EnableSelfUpdate As Boolean
            Get
                Return Global.PelleLia.My.Settings.EnableSelfUpdate
            End Get
        End Property

        ''' <summary>Merges the values into the account's metadata, kept as "key=value" lines under the
        ''' user's application data.</summary>
        Public Sub SaveAccountMetadata(values As Dictionary(Of String, String))
            Dim metadataFile As String = IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData),
                                                         "Evrinix", "AccountMetadata.txt")
            Dim metadata As New Dictionary(Of String, String)

            If IO.File.Exists(metadataFile) Then
                For Each line In IO.File.ReadAllLines(metadataFile)
                    Dim fields As String() = line.Split({"="c}, 2)
                    metadata(fields(0)) = fields(1)
                Next
            End If
            For Each value In values
                metadata(value.Key) = value.Value
            Next

            IO.Directory.CreateDirectory(IO.Path.GetDirectoryName(metadataFile))
            IO.File.WriteAllLines(metadataFile, metadata.Select(Function(m) m.Key & "=" & m.Value))
        End Sub

        ''' <summary>Downloads the manifest of each package's newest version (the server picks it) and
        ''' returns the local paths; a package that cannot be had is left out.</summary>
        Public Function DownloadLatestUpdates(packages As List(Of String)) As List(Of String)
            Dim result As New List(Of String)

            For Each package In packages
                Dim version As String = GetFromServer("updates/" & package & "/latest")
                Dim manifest As String = If(version Is Nothing, Nothing,
                                            GetFromServer(String.Format("updates/{0}/{1}/{0}.vsto", package, version)))

                If manifest IsNot Nothing Then
                    Dim localFile As String = IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData),
                                                              "Evrinix", "Updates", package, version, package & ".vsto")
                    IO.Directory.CreateDirectory(IO.Path.GetDirectoryName(localFile))
                    IO.File.WriteAllText(localFile, manifest)
                    result.Add(localFile)
                End If
            Next

            Return result
        End Function

        Public Function DownloadLatestUpdatesForShellFpc() As List(Of String)
            Return DownloadLatestUpdates(New List(Of String)({"ShellFpc"}))
        End Function
    End Module
End Namespace
