Namespace Global.Evrinix_Shared
    ''' <summary>A product of an Evrinix account, as Server_Comms.GetProductsForAccount returns it.</summary>
    Public Class Product
        Public Property Name As String
        Public Property IsEvrinixProduct As Boolean
    End Class
End Namespace
