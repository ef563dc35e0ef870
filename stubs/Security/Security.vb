' Stand-in for the maker's security assembly (Security.com.security.*), which can't be had here.
' It holds only the members the handlers call: they construct an AuthorizationManager and record
' the class and method they are in through SecurityInfo. No check is made here.
Namespace Security.com.security.arch
    Public Class AuthorizationManager
    End Class
End Namespace

Namespace Security.com.security.util
    Public Class SecurityInfo
        <ThreadStatic> Private Shared s_ClsName As String
        <ThreadStatic> Private Shared s_MethodName As String

        Public Shared Sub setClsName(ByVal strClsName As String)
            s_ClsName = strClsName
        End Sub

        Public Shared Sub setMethodName(ByVal strMethodName As String)
            s_MethodName = strMethodName
        End Sub
    End Class
End Namespace
