' Stand-in for the Office VSTO installer (VSTOInstaller.exe), a host program that cannot be had here.
' VSTOInstaller.exe /Install <manifest path or URL> [/Silent]: reads the manifest, refuses (exit code 1,
' with a message unless /Silent) one that is missing or is no deployment manifest, and otherwise records
' the add-in as installed, as a copy of its manifest in the folder Installed beside this program.
Module Program
    Function Main(args As String()) As Integer
        Try
            Dim source As String = args(Array.IndexOf(args, "/Install") + 1)
            Dim manifest As New Xml.XmlDocument()
            manifest.Load(source)
            If manifest.GetElementsByTagName("deployment", "urn:schemas-microsoft-com:asm.v2").Count = 0 Then
                Throw New InvalidOperationException(source & " is no deployment manifest.")
            End If

            Dim installedFolder As String = IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Installed")
            IO.Directory.CreateDirectory(installedFolder)
            manifest.Save(IO.Path.Combine(installedFolder, IO.Path.GetFileName(source)))
            Return 0
        Catch ex As Exception
            If Not args.Contains("/Silent") Then
                Console.Error.WriteLine("The add-in could not be installed: " & ex.Message)
            End If
            Return 1
        End Try
    End Function
End Module
