''' <summary>Instalação online (job 8) e offline (9), e a navegação entre as etapas (17).</summary>
Public Class TestesInstalacao

    ''' <summary>Abre em modo de instalação (nenhum site no IIS) e passa da tela inicial à Etapa 1.</summary>
    Private Shared Function IniciarInstalacao(ByVal amb As Ambiente, Optional ByVal ServidoresNoAr As Boolean = True) As frmPrincipal
        ' Abrir is called without RegistrarSite, so the form is in installation mode.
        amb.PublicarVersao(("sis.dll", "2.0.0.0"), ("sisweb.dll", "3.1.0.0"))
        Dim f As frmPrincipal = amb.Abrir(ServidoresNoAr)
        Ambiente.Clicar(f.btnEtapa1)
        ' The install path is under Temp, so Dispose deletes everything the installer creates.
        f.txtCamInst.Text = Path.Combine(amb.Temp, "inst")
        Return f
    End Function

    <Fact>
    Public Sub Online_CriaAsPastasBaixaEInstalaEmSISEChegaAEtapa4()
        Using amb As New Ambiente()
            Dim f As frmPrincipal = IniciarInstalacao(amb)
            Ambiente.Clicar(f.btnProximoEtapa1)
            Ambiente.Clicar(f.btnProximoEtapa2)
            Ambiente.Clicar(f.btnProximoEtapa3)

            ' The installer is expected to create a SIS subfolder under the chosen path and place
            ' files, ZIP and the extracted packages inside it.
            Dim sis As String = Path.Combine(amb.Temp, "inst", "SIS")
            Assert.True(Directory.Exists(Path.Combine(sis, "files")))
            Assert.True(File.Exists(Path.Combine(sis, "ZIP", "sisweb.zip")))
            Assert.Equal("conteúdo 2.0.0.0", File.ReadAllText(Path.Combine(sis, "sis.dll")))
            Assert.Equal("3.1.0.0", File.ReadAllText(Path.Combine(sis, "web", "sisweb.dll.html")))
            Assert.Same(f.tabconfig, f.tbPrin.SelectedTab)
            Assert.Equal("Portal_SIS", f.txtSiteIIS.Text)
        End Using
    End Sub

    <Fact>
    Public Sub Online_SemAPastaDeInstalacao_AvisaENaoAvanca()
        Using amb As New Ambiente()
            Dim f As frmPrincipal = IniciarInstalacao(amb)
            ' A blank-only path is expected to be rejected like an empty one.
            f.txtCamInst.Text = " "
            Ambiente.Clicar(f.btnProximoEtapa1)

            Assert.Equal({"A pasta de instalação deve ser informada."}, amb.Mensagens)
            Assert.Same(f.tabPageEtapa1, f.tbPrin.SelectedTab)
        End Using
    End Sub

    ''' <summary>Sem rede, a instalação vai pelo pacote que o seletor informa (e que habilita o Próximo).</summary>
    Private Shared Function IniciarOffline(ByVal amb As Ambiente, ParamArray arquivos As String()) As frmPrincipal
        Ambiente.CriarZip(Path.Combine(amb.Temp, "versao_sisweb.zip"), ("versao_sisweb.xml", Ambiente.VersaoXml(("sis.dll", "2.0.0.0"))))
        Ambiente.CriarZip(Path.Combine(amb.Temp, "sis.zip"), ("sis.dll", "pacote offline"))
        ' pacote.zip holds the listed zip files as raw bytes read from Temp. The callers choose
        ' whether sis.zip is included.
        Ambiente.CriarZip(Path.Combine(amb.Temp, "pacote.zip"), arquivos.Select(Function(a) (a, CObj(File.ReadAllBytes(Path.Combine(amb.Temp, a))))).ToArray())
        Dim f As frmPrincipal = IniciarInstalacao(amb, ServidoresNoAr:=False)
        ' With the servers down, the form is expected to show a single warning that only the
        ' package can be used.
        Assert.StartsWith("A instalação somente poderá ser feita pelo pacote de instalação", amb.Mensagens.Single())
        f.txtPacote.Text = Path.Combine(amb.Temp, "pacote.zip")
        ' Next is enabled directly, standing in for the file selector, which the summary says
        ' enables it.
        f.btnProximoEtapa1.Enabled = True
        Return f
    End Function

    <Fact>
    Public Sub Offline_InstalaOPacoteEChegaAEtapa4()
        Using amb As New Ambiente()
            Dim f As frmPrincipal = IniciarOffline(amb, "sis.zip", "versao_sisweb.zip")
            Ambiente.Clicar(f.btnProximoEtapa1)
            ' The offline path is expected to skip the download step and go from Etapa1 straight
            ' to Etapa3.
            Assert.Same(f.tabPageEtapa3, f.tbPrin.SelectedTab)
            Ambiente.Clicar(f.btnProximoEtapa3)

            Assert.Equal("pacote offline", File.ReadAllText(Path.Combine(amb.Temp, "inst", "SIS", "sis.dll")))
            Assert.Same(f.tabconfig, f.tbPrin.SelectedTab)
        End Using
    End Sub

    <Fact>
    Public Sub Offline_PacoteInexistenteOuSemSis_ERecusado()
        Using amb As New Ambiente()
            ' This package lacks sis.zip, so it exists but is invalid.
            Dim f As frmPrincipal = IniciarOffline(amb, "versao_sisweb.zip")
            Dim pacote As String = f.txtPacote.Text
            f.txtPacote.Text = Path.Combine(amb.Temp, "nada.zip")
            Ambiente.Clicar(f.btnProximoEtapa1)
            f.txtPacote.Text = pacote
            Ambiente.Clicar(f.btnProximoEtapa1)

            ' Skip(1) drops the offline warning from IniciarOffline. The two expected messages
            ' come from the missing file and then from the package without sis.zip.
            Assert.Equal({"O arquivo de pacote de instalação informado não existe.", "O arquivo de pacote de instalação informado não é válido."}, amb.Mensagens.Skip(1))
            Assert.Equal("Pacote inválido.", f.lValidaPacote.Text)
            Assert.Equal(18, f.btnPacote.Image.Width)
            Assert.Same(f.tabPageEtapa1, f.tbPrin.SelectedTab)
        End Using
    End Sub

    <Fact>
    Public Sub Voltar_VaiAEtapaAnteriorESairFechaOPrograma()
        Using amb As New Ambiente()
            Dim f As frmPrincipal = IniciarInstalacao(amb)
            ' Back from Etapa1 returns to the start tab, so btnEtapa1 must be clicked again and
            ' the path re-entered.
            Ambiente.Clicar(f.btnVoltarEtapa1)
            Assert.Same(f.tabPageInicio, f.tbPrin.SelectedTab)

            Ambiente.Clicar(f.btnEtapa1)
            f.txtCamInst.Text = Path.Combine(amb.Temp, "inst")
            Ambiente.Clicar(f.btnProximoEtapa1)
            Ambiente.Clicar(f.btnVoltarEtapa2)
            Assert.Same(f.tabPageEtapa1, f.tbPrin.SelectedTab)

            Ambiente.Clicar(f.btnProximoEtapa1)
            Ambiente.Clicar(f.btnProximoEtapa2)
            Ambiente.Clicar(f.btnProximoEtapa3)
            Ambiente.Clicar(f.btnAntInst)
            Assert.Same(f.tabPageEtapa3, f.tbPrin.SelectedTab)

            ' Exit is expected to close and dispose of the form.
            Ambiente.Clicar(f.btnSair)
            Assert.True(f.IsDisposed)
        End Using
    End Sub
End Class
