' Plain stand-in for the security service DRARALIOSecure: the signed-in user, whom the host
' signs in, and the group level that the user's policy gives (the lower, the more rights).
Namespace DRARALIOSecure

    Public Class DRARALIOSecurityProvider
        Public Shared Property CurrentUser As DRARALIOUser

        ''' <summary>The policy for a secured name: here the signed-in user's group level for every name.</summary>
        Public Shared Function GetInheritedSecPolicy(name As String) As DRARALIOSecurityPolicy
            Return New DRARALIOSecurityPolicy With {.GroupLevel = CurrentUser.GroupLevel}
        End Function
    End Class

    Public Class DRARALIOUser
        Public Property ID As Integer
        Public Property GroupLevel As Integer
    End Class

    Public Class DRARALIOSecurityPolicy
        Public Property GroupLevel As Integer
    End Class

End Namespace
