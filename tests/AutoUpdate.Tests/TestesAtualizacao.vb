''' <summary>Atualização: verificação (job 2), auto-atualização (3), download (4), repositório (5), aplicação (6) e fim (7).</summary>
Public Class TestesAtualizacao

    ''' <summary>
    ''' Tests here write into the program folder: servico.exe, modulo_srv.exe, modulo.cfg,
    ''' sisweb_scripts.exe and the ZIP folder. Ambiente.Dispose deletes every entry that was not
    ''' there when the Ambiente was built, so nothing carries over to the next test.
    ''' </summary>
    Private Shared ReadOnly Pasta As String = Ambiente.PastaPrograma

    ''' <summary>Põe ao lado do programa um servico.exe de versão 1.0.0.0 (uma cópia do AutoUpdate.exe).</summary>
    Private Shared Sub CriarServico()
        ' File.Copy without overwrite throws if servico.exe already exists, so each Ambiente may
        ' call CriarServico only once.
        File.Copy(Path.Combine(Ambiente.PastaTestes, "AutoUpdate.exe"), Path.Combine(Pasta, "servico.exe"))
    End Sub

    ''' <summary>sis.dll e sisweb.dll são novos; servico.exe tem a versão local. Com PrimeiroForaDoAr, strHTTP1 não responde.</summary>
    Private Shared Function IniciarAtualizacao(ByVal amb As Ambiente, Optional ByVal PrimeiroForaDoAr As Boolean = False) As frmPrincipal
        CriarServico()
        ' The published servico.exe has the same version as the local copy, so only sis.dll and
        ' sisweb.dll count as new. That gives "2 arquivos encontrados".
        amb.PublicarVersao(("sis.dll", "2.0.0.0"), ("servico.exe", "1.0.0.0"), ("sisweb.dll", "3.1.0.0"))
        Dim f As frmPrincipal = amb.AbrirEmAtualizacao()
        ' strHTTP1 is replaced after Abrir but before the check runs, so the check runs against a
        ' port where nothing listens (PortaLivre). strHTTP2 still points to the local server.
        If PrimeiroForaDoAr Then f.strHTTP1 = "http://127.0.0.1:" & Ambiente.PortaLivre() & "/sisweb/"
        Ambiente.Clicar(f.btnEtapa1)
        Return f
    End Function

    <Fact>
    Public Sub Verificacao_ListaAsVersoesLocalEWebEContaAsNovas()
        Using amb As New Ambiente()
            ' Módulo licenciado: a versão local é a do modulo_srv.exe, ao lado do modulo.cfg.
            CriarServico()
            File.Copy(Path.Combine(Pasta, "servico.exe"), Path.Combine(Pasta, "modulo_srv.exe"))
            File.WriteAllText(Path.Combine(Pasta, "modulo.cfg"), "")
            amb.PublicarVersao(("sis.dll", "2.0.0.0"), ("servico.exe", "1.0.0.0"), ("modulo.dll", "1.0.0.0"))
            Dim f As frmPrincipal = amb.AbrirEmAtualizacao()
            Ambiente.Clicar(f.btnEtapa1)

            ' Rows are keyed by the DLL column. ToDictionary throws on a duplicate name, so this
            ' also checks that each published file appears in only one row.
            Dim linhas = f.tabcompara.Rows.Cast(Of DataRow).ToDictionary(Function(r) CStr(r("DLL")))
            Assert.Equal({"0.0.0.0", "2.0.0.0", "x"}, {linhas("sis.dll")("Versao_Atual"), linhas("sis.dll")("Versao_Web"), linhas("sis.dll")("X")})
            Assert.Equal({"1.0.0.0", ""}, {linhas("servico.exe")("Versao_Atual"), linhas("servico.exe")("X")})
            Assert.Equal({"1.0.0.0", ""}, {linhas("modulo.dll")("Versao_Atual"), linhas("modulo.dll")("X")})
            Assert.Equal("1 arquivos encontrados.", f.lblApp.Text)
            Assert.Same(f.tabcompara, f.DataGridView1.DataSource)
            Assert.Same(f.tabPageEtapa1, f.tbPrin.SelectedTab)
            Assert.True(f.btnProximoEtapa1.Enabled)
        End Using
    End Sub

    <Fact>
    Public Sub Verificacao_SemNadaNovo_ExecutaOsScriptsEVaiAoFim()
        Using amb As New Ambiente()
            CriarServico()
            ' The only published file matches the local version, so nothing is marked. The form is
            ' expected to skip straight to the final tab and report that the scripts program is
            ' missing from Pasta.
            amb.PublicarVersao(("servico.exe", "1.0.0.0"))
            Dim f As frmPrincipal = amb.AbrirEmAtualizacao()
            Ambiente.Clicar(f.btnEtapa1)

            Assert.Equal("Nenhuma atualização foi encontrada.", f.lblApp.Text)
            Assert.Same(f.tabPageFinaliza, f.tbPrin.SelectedTab)
            Assert.Equal("O sisweb_scripts.exe não foi localizado em " & Pasta, f.txtERROR.Text)
        End Using
    End Sub

    <Fact>
    Public Sub Verificacao_SemRedeNemRepositorio_AvisaEPara()
        Using amb As New Ambiente()
            ' Both servers point to an unused port and no config.ini enables a repository. Exactly
            ' one message is expected, and the form stays on the start tab.
            Dim f As frmPrincipal = amb.AbrirEmAtualizacao(ServidoresNoAr:=False)
            Ambiente.Clicar(f.btnEtapa1)

            Assert.Equal({"Nenhuma conexão com a internet foi detectada, processo encerrado."}, amb.Mensagens)
            Assert.Same(f.tabPageInicio, f.tbPrin.SelectedTab)
        End Using
    End Sub

    <Fact>
    Public Sub AutoAtualizacao_BaixaONovoAtualizadorFechaEOExecuta()
        Using amb As New Ambiente()
            amb.PublicarVersao(("sisweb_atualizador.exe", "9.0.0.0"))
            ' PublicarVersao already wrote sisweb_atualizador.zip (the lowercased name with a .zip
            ' extension) with text content. File.Create truncates it, and the new archive holds
            ' the real test program, so the downloaded file can run.
            Ambiente.CriarZip(Path.Combine(amb.Web, "sisweb", "sisweb_atualizador.zip"), ("sisweb_atualizador.exe", Ambiente.Programa()))
            Dim f As frmPrincipal = amb.AbrirEmAtualizacao()
            Ambiente.Clicar(f.btnEtapa1)

            Assert.StartsWith("Foi detectado uma nova versão do atualizador", amb.Mensagens.Single())
            Assert.Equal(Ambiente.Programa(), File.ReadAllBytes(Path.Combine(Pasta, "sisweb_atualizador.exe")))
            Assert.True(f.IsDisposed)
            Dim log As String = Path.Combine(Pasta, "ZIP", "logscript.ini")
            ' The downloaded program runs in its own process after the form closes, so the log is
            ' polled for up to 30 seconds rather than read at once.
            Ambiente.Esperar(Function() File.Exists(log))
            Assert.Contains("ERRO=Executado sisweb_atualizador.exe", File.ReadAllText(log))
        End Using
    End Sub

    <Fact>
    Public Sub Download_PrimeiroServidorForaDoAr_VerificaEBaixaDoSegundo()
        Using amb As New Ambiente()
            Dim f As frmPrincipal = IniciarAtualizacao(amb, PrimeiroForaDoAr:=True)
            Assert.Equal("2 arquivos encontrados.", f.lblApp.Text)
            Ambiente.Clicar(f.btnProximoEtapa1)

            Assert.Equal({"Download concluído, clique em próximo."}, amb.Mensagens)
            Assert.Equal("Total baixados: 2 de 2", f.lblDownloadOK.Text)
            Assert.True(File.Exists(Path.Combine(Pasta, "ZIP", "sis.zip")))
            Assert.True(File.Exists(Path.Combine(Pasta, "ZIP", "sisweb.zip")))
            ' servico.zip is published but its version matches, so it must not be downloaded. This
            ' is how the test shows that only marked rows are fetched.
            Assert.False(File.Exists(Path.Combine(Pasta, "ZIP", "servico.zip")))
            Assert.True(f.btnProximoEtapa2.Enabled)
        End Using
    End Sub

    <Fact>
    Public Sub Download_ServidoresForaDoAr_AvisaENaoAvanca()
        Using amb As New Ambiente()
            Dim f As frmPrincipal = IniciarAtualizacao(amb)
            ' Both servers are redirected after the check succeeded, so only the download step
            ' meets servers that are down.
            f.strHTTP1 = "http://127.0.0.1:" & Ambiente.PortaLivre() & "/sisweb/"
            f.strHTTP2 = f.strHTTP1
            Ambiente.Clicar(f.btnProximoEtapa1)

            Assert.Equal({"Todos os servidores de download estão fora do ar no momento, tente atualizar mais tarde."}, amb.Mensagens)
            Assert.False(File.Exists(Path.Combine(Pasta, "ZIP", "sis.zip")))
            Assert.False(f.btnProximoEtapa2.Enabled)
        End Using
    End Sub

    <Fact>
    Public Sub Repositorio_CopiaAVersaoEOsArquivosDaPasta()
        Using amb As New Ambiente()
            CriarServico()
            amb.PublicarVersao(("sis.dll", "2.0.0.0"), ("servico.exe", "1.0.0.0"))
            ' The repository path is the same Web\sisweb folder that PublicarVersao fills. With
            ' the servers down, the check and the copy can only succeed through the repository.
            Ambiente.GravarConfig("[Conexao]", "DataBase=localhost/3050:" & Ambiente.Banco, "[REPOSITORIO]", "Ativo=S", "Caminho=" & Path.Combine(amb.Web, "sisweb"))
            Dim f As frmPrincipal = amb.AbrirEmAtualizacao(ServidoresNoAr:=False)
            Ambiente.Clicar(f.btnEtapa1)
            Assert.Equal("1 arquivos encontrados.", f.lblApp.Text)
            Ambiente.Clicar(f.btnProximoEtapa1)

            ' The label says "copiados" instead of "baixados", and the count is 1 because
            ' servico.exe is unchanged. versao_sisweb.zip is copied into ZIP along with the
            ' packages.
            Assert.Equal("Total copiados: 1 de 1", f.lblDownloadOK.Text)
            Assert.True(File.Exists(Path.Combine(Pasta, "ZIP", "versao_sisweb.zip")))
            Assert.True(File.Exists(Path.Combine(Pasta, "ZIP", "sis.zip")))
        End Using
    End Sub

    <Fact>
    Public Sub Repositorio_PastaInexistente_AvisaEAbreAConfiguracao()
        Using amb As New Ambiente()
            ' The folder under Temp is never created. The expected outcome is a warning, a switch
            ' to the config tab and a red repository box.
            Ambiente.GravarConfig("[Conexao]", "DataBase=localhost/3050:" & Ambiente.Banco, "[REPOSITORIO]", "Ativo=S", "Caminho=" & Path.Combine(amb.Temp, "nada"))
            Dim f As frmPrincipal = amb.AbrirEmAtualizacao(ServidoresNoAr:=False)
            Ambiente.Clicar(f.btnEtapa1)

            Assert.Equal({"O diretório do repositório informado não é válido."}, amb.Mensagens)
            Assert.Same(f.tabconfig, f.tbPrin.SelectedTab)
            Assert.Equal(Color.Red, f.txtRepositorio.BackColor)
        End Using
    End Sub

    <Fact>
    Public Sub Aplicacao_DescompactaOsPacotesNaPastaDoPrograma()
        Using amb As New Ambiente()
            Dim f As frmPrincipal = IniciarAtualizacao(amb)
            Ambiente.Clicar(f.btnProximoEtapa1)
            Ambiente.Clicar(f.btnProximoEtapa2)

            Assert.Same(f.tabPageEtapa3, f.tbPrin.SelectedTab)
            Assert.Equal("conteúdo 2.0.0.0", File.ReadAllText(Path.Combine(Pasta, "sis.dll")))
            Assert.Equal("3.1.0.0", File.ReadAllText(Path.Combine(Pasta, "web", "sisweb.dll.html")))
            Assert.Equal(100, f.pb.Value)
            Assert.True(f.btnProximoEtapa3.Enabled)
        End Using
    End Sub

    <Fact>
    Public Sub Fim_ExecutaOsScriptsEMostraOErroDoLogscript()
        Using amb As New Ambiente()
            ' sisweb_scripts.exe is written before the form opens, so the final step finds it
            ' instead of reporting it missing.
            File.WriteAllBytes(Path.Combine(Pasta, "sisweb_scripts.exe"), Ambiente.Programa())
            Dim f As frmPrincipal = IniciarAtualizacao(amb)
            Ambiente.Clicar(f.btnProximoEtapa1)
            Ambiente.Clicar(f.btnProximoEtapa2)
            Ambiente.Clicar(f.btnProximoEtapa3)

            ' txtERROR is expected to show the same text the external program leaves after ERRO=
            ' in logscript.ini, as the self-update test checks.
            Assert.Equal("Executado sisweb_scripts.exe", f.txtERROR.Text)
            Assert.Same(f.tabPageFinaliza, f.tbPrin.SelectedTab)
        End Using
    End Sub
End Class
