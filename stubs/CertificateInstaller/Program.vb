' Stand-in for Evrinix_Certificate_Installer.exe, the certificate helper that PelleLia starts elevated.
' It imports EvrinixPublisher.cer, beside it, into the local machine's TrustedPublisher store, then writes
' "CertificateInstalled", or "CertificateInstallFailed" when the import fails, to the pipe "docmopipe".
Module Program
    Sub Main()
        Dim result As String = "CertificateInstalled"
        Try
            Dim store As New Security.Cryptography.X509Certificates.X509Store(
                Security.Cryptography.X509Certificates.StoreName.TrustedPublisher, Security.Cryptography.X509Certificates.StoreLocation.LocalMachine)
            store.Open(Security.Cryptography.X509Certificates.OpenFlags.ReadWrite)
            store.Add(New Security.Cryptography.X509Certificates.X509Certificate2(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "EvrinixPublisher.cer")))
            store.Close()
        Catch ex As Exception
            result = "CertificateInstallFailed"
        End Try

        Using pipe As New IO.Pipes.NamedPipeClientStream(".", "docmopipe", IO.Pipes.PipeDirection.Out)
            pipe.Connect()
            Using writer As New IO.StreamWriter(pipe)
                writer.WriteLine(result)
            End Using
        End Using
    End Sub
End Module
