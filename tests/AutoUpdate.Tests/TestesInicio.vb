''' <summary>
''' These tests check the mode the form chooses when it opens. With no site registered, it opens in
''' installation mode "I" with one tab and no config button. When the SITEIIS from config.ini is
''' listed in the applicationHost.config that RegistrarSite points to, it opens in update mode "A".
''' </summary>
Public Class TestesInicio

    <Fact>
    Public Sub SemSiteNoIIS_AbreEmModoInstalacao()
        Using amb As New Ambiente()
            Dim f As frmPrincipal = amb.Abrir()
            Assert.Equal("Iniciar instalação", f.btnEtapa1.Text)
            Assert.Equal("I", f.Acao)
            Assert.False(f.btnConfDB.Visible)
            Assert.Same(f.tabPageInicio, f.tbPrin.SelectedTab)
            Assert.Equal(1, f.tbPrin.TabPages.Count)
        End Using
    End Sub

    <Fact>
    Public Sub ComOSiteDoConfigNoIIS_AbreEmModoAtualizacao()
        Using amb As New Ambiente()
            Ambiente.GravarConfig("[Conexao]", "SITEIIS=Portal_SIS_Teste", "DataBase=localhost/3050:" & Ambiente.Banco)
            amb.RegistrarSite("Portal_SIS_Teste")
            Dim f As frmPrincipal = amb.Abrir()
            Assert.Equal("Iniciar atualização", f.btnEtapa1.Text)
            Assert.Equal("A", f.Acao)
            Assert.True(f.btnConfDB.Visible)
            Assert.Same(f.picNET.InitialImage, f.picNET.Image)
        End Using
    End Sub
End Class
