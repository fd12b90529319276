Namespace Global.Evrinix_Shared
    ''' <summary>Asks the Evrinix server (setting Server_Url) about accounts.</summary>
    Public Module Server_Comms
        ''' <summary>The server's numeric id for the account; -1 when the server does not know it or
        ''' cannot be reached.</summary>
        Public Function GetIdForAccount(accountId As String) As Int32
            Dim answer As String = GetFromServer("accounts/" & Uri.EscapeDataString(accountId))
            Return If(answer Is Nothing, -1, CInt(answer))
        End Function

        ''' <summary>The account's products, one a line as "name&lt;Tab&gt;Evrinix" or
        ''' "name&lt;Tab&gt;Custom"; empty when there are none or the server cannot be reached.</summary>
        Public Function GetProductsForAccount(accId As Int32) As List(Of Product)
            Dim result As New List(Of Product)
            Dim answer As String = GetFromServer("products/" & accId)

            If answer IsNot Nothing Then
                For Each line In answer.Split({vbCr, vbLf}, StringSplitOptions.RemoveEmptyEntries)
                    Dim fields As String() = line.Split(vbTab)
                    result.Add(New Product With {.Name = fields(0), .IsEvrinixProduct = fields(1) = "Evrinix"})
                Next
            End If

            Return result
        End Function
    End Module
End Namespace
