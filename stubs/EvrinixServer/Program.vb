' Stand-in for the Evrinix server, which cannot be had here. It answers PelleLia's Server_Comms and
' UpdateManager from the data files in data\ beside it:
'   accounts/<account id>            the numeric id from accounts.txt ("<account id><Tab><numeric id>" lines)
'   updates/<package>/latest         the newest version, by version number, of the folders in updates\<package>
'   any other path                   the file at that path under data\, e.g. products/<numeric id>, addins/Excel.vsto
' Anything else is answered 404. Start: EvrinixServer.exe [prefix], by default http://localhost:8125/.
Module Program
    Private ReadOnly DataFolder As String = IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "data")

    Sub Main(args As String())
        Dim listener As New Net.HttpListener()
        listener.Prefixes.Add(If(args.Length > 0, args(0), "http://localhost:8125/"))
        listener.Start()
        Console.WriteLine("Evrinix server stand-in listening on " & listener.Prefixes.First())

        While True
            Dim context As Net.HttpListenerContext = listener.GetContext()
            Dim answer As String = Nothing
            Try
                answer = Respond(context.Request.Url.AbsolutePath.Trim("/"c).Split("/"c).Select(AddressOf Uri.UnescapeDataString).ToArray())
            Catch ex As Exception
                Console.WriteLine(ex.Message)
            End Try

            If answer Is Nothing Then
                context.Response.StatusCode = 404
            Else
                Dim body As Byte() = Text.Encoding.UTF8.GetBytes(answer)
                context.Response.OutputStream.Write(body, 0, body.Length)
            End If
            context.Response.Close()
        End While
    End Sub

    Private Function Respond(path As String()) As String
        If path.Length = 2 AndAlso path(0) = "accounts" Then
            Return IO.File.ReadAllLines(IO.Path.Combine(DataFolder, "accounts.txt")).
                Select(Function(line) line.Split(ControlChars.Tab)).
                Where(Function(fields) fields(0) = path(1)).
                Select(Function(fields) fields(1)).FirstOrDefault()
        ElseIf path.Length = 3 AndAlso path(0) = "updates" AndAlso path(2) = "latest" Then
            Return IO.Directory.GetDirectories(IO.Path.Combine(DataFolder, "updates", path(1))).
                Select(Function(folder) New Version(IO.Path.GetFileName(folder))).Max().ToString()
        End If

        Dim dataFile As String = IO.Path.Combine(DataFolder, IO.Path.Combine(path))
        Return If(IO.File.Exists(dataFile), IO.File.ReadAllText(dataFile), Nothing)
    End Function
End Module
