''' <summary>Chamadas ao banco (job 18) e leitura de dataset compactado (19).</summary>
Public Class TestesBanco

    <Fact>
    Public Sub ExecSQL_ExecutaNaBaseConfiguradaEDevolveOErro()
        Using amb As New Ambiente()
            ' No REPOSITORIO section is written. Only the connection string matters here, and it
            ' points at the local Firebird database Banco.
            Ambiente.GravarConfig("[Conexao]", "DataBase=localhost/3050:" & Ambiente.Banco)
            Dim f As frmPrincipal = amb.AbrirEmAtualizacao()
            ' Object names get a random 20-character suffix because the test creates a table and a
            ' procedure in the shared database and drops neither.
            Dim sufixo As String = Guid.NewGuid.ToString("N").Substring(0, 20).ToUpper

            ' A CHECK só aceita o literal do bloco SET TERM intacto, com minúsculas e circunflexo.
            Assert.Equal("", f.ExecSQL("CREATE TABLE T" & sufixo & " (V VARCHAR(5) CHECK (V = 'Ok^'))"))
            ' The procedure body ends with ^ under SET TERM. The insert succeeds only if 'Ok^'
            ' reaches the server unchanged, since the CHECK rejects any other value; the EXECUTE
            ' on the next line proves it.
            Assert.Equal("", f.ExecSQL("SET TERM ^ ;" & vbLf & "CREATE PROCEDURE P" & sufixo & " AS BEGIN INSERT INTO T" & sufixo & " VALUES ('Ok^'); END^" & vbLf & "SET TERM ; ^"))
            Assert.Equal("", f.ExecSQL("EXECUTE PROCEDURE P" & sufixo))
            ' These three statements each fail: a duplicate table, a syntax error and a drop of a
            ' table that does not exist.
            Dim repetida As String = f.ExecSQL("CREATE TABLE T" & sufixo & " (ID INTEGER)")
            Dim invalida As String = f.ExecSQL("SELEC 1 FROM RDB$DATABASE")
            Dim semTabela As String = f.ExecSQL("DROP TABLE N" & sufixo)

            Assert.Contains("already exists", repetida)
            Assert.True(f.IgnorarTAGS(repetida))
            Assert.NotEqual("", invalida)
            Assert.False(f.IgnorarTAGS(invalida))
            Assert.True(f.IgnorarTAGS(semTabela))
            ' A bare "does not exist" message is expected not to be ignored, while the real error
            ' from dropping a missing table is ignored. So IgnorarTAGS must not match on that
            ' phrase alone.
            Assert.False(f.IgnorarTAGS("Table N" & sufixo & " does not exist"))
        End Using
    End Sub

    <Fact>
    Public Sub UnZipDataset_LeXmlCompactadoComEsquema()
        Dim origem As New DataSet("VERSAOXML")
        Dim tabela As DataTable = origem.Tables.Add("ARQUIVOS")
        tabela.Columns.Add("NOME", GetType(String))
        tabela.Columns.Add("TAMANHO", GetType(Integer))
        tabela.Rows.Add("sis.dll", 42)
        Dim dados As New MemoryStream()
        ' The GZipStream is disposed before ToArray so that all compressed bytes are flushed.
        ' MemoryStream.ToArray still works after the stream is closed.
        Using gz As New GZipStream(dados, CompressionMode.Compress)
            origem.WriteXml(gz, XmlWriteMode.WriteSchema)
        End Using

        Using f As New frmPrincipal()
            Dim lido As DataSet = f.UnZipDataset(dados.ToArray())
            ' TAMANHO staying Integer shows that UnZipDataset reads the embedded schema rather
            ' than inferring string columns.
            Assert.Equal(GetType(Integer), lido.Tables("ARQUIVOS").Columns("TAMANHO").DataType)
            Assert.Equal({"sis.dll", "42"}, lido.Tables("ARQUIVOS").Rows(0).ItemArray.Select(Function(v) v.ToString()))
        End Using
    End Sub
End Class
