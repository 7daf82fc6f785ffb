' Stand-in for IIS's Microsoft.Web.Administration (NuGet does not serve it and IIS does not run here).
' It holds only the members that myIIS_Server calls: ServerManager, its Sites, a site looked up by
' name (Nothing when absent) and Site.Name. The sites are read from the IIS applicationHost.config
' named by the environment variable APPHOST_CONFIG; no variable or no file means no sites.

Public Class ServerManager
    Public ReadOnly Property Sites As New SiteCollection(Environment.GetEnvironmentVariable("APPHOST_CONFIG"))
End Class

Public Class SiteCollection
    Private ReadOnly lista As New List(Of Site)

    Friend Sub New(ByVal arquivoConfig As String)
        If String.IsNullOrEmpty(arquivoConfig) OrElse Not IO.File.Exists(arquivoConfig) Then Exit Sub
        Dim sites = XDocument.Load(arquivoConfig).Root.Element("system.applicationHost")?.Element("sites")
        If sites Is Nothing Then Exit Sub
        For Each elemento In sites.Elements("site")
            lista.Add(New Site With {.Name = CStr(elemento.Attribute("name"))})
        Next
    End Sub

    Default Public ReadOnly Property Item(ByVal nome As String) As Site
        Get
            Return lista.Find(Function(s) String.Equals(s.Name, nome, StringComparison.OrdinalIgnoreCase))
        End Get
    End Property
End Class

Public Class Site
    Public Property Name As String
End Class
