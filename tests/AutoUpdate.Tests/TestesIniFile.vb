''' <summary>
''' These tests check how IniFile reads a file. Section and key lookups ignore case, blanks around
''' keys and values are trimmed, and a value is split only at its first "=". A missing section or
''' key yields an empty string, and a ";" line before any section is not read as a key.
''' </summary>
Public Class TestesIniFile

    <Fact>
    Public Sub Load_SemDistinguirMaiusculasComIgualNoValorEChaveAusenteVazia()
        Dim arquivo As String = Path.GetTempFileName()
        Try
            File.WriteAllLines(arquivo, {"; comentário=1", "[Conexao]", " DataBase = localhost/3050:C:\SSA.FDB ", "[SCIM]", "WS=http://ws/?a=b"})
            Dim ini As New IniFile
            ini.Load(arquivo, False)

            Assert.Equal("localhost/3050:C:\SSA.FDB", ini.GetKeyValue("CONEXAO", "database"))
            Assert.Equal("http://ws/?a=b", ini.GetKeyValue("scim", "ws"))
            Assert.Equal("", ini.GetKeyValue("Conexao", "PORTAIIS"))
            Assert.Equal("", ini.GetKeyValue("REPOSITORIO", "Ativo"))
            Assert.Equal("", ini.GetKeyValue("", "; comentário"))
        Finally
            File.Delete(arquivo)
        End Try
    End Sub
End Class
