Imports Microsoft.Web.Administration

'Consulta ao IIS pelo Microsoft.Web.Administration.
Public Class myIIS_Server
    Public Function checkDefaultSite(ByVal Site As String) As Boolean
        Return New ServerManager().Sites(Site) IsNot Nothing
    End Function
End Class
