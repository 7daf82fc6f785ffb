Imports System.IO
Imports System.Text.RegularExpressions
Imports FirebirdSql.Data.FirebirdClient

Partial Public Class frmPrincipal
    Inherits System.Windows.Forms.Form

#Region "Procedimentos"
    ''' <summary>
    ''' Validates the configuration tab, tests the Firebird connection and checks the repository
    ''' path. It then rewrites config.ini and moves the wizard on. Each failed check shows a
    ''' message, focuses the field and exits before anything is written.
    ''' </summary>
    Private Sub btnProxInst_Click(sender As Object, e As EventArgs) Handles btnProxInst.Click
        Dim pathInst As String = Application.StartupPath
        Dim ret As String = ""

        ' Colors are reset first, so a field flagged red by an earlier attempt looks normal again
        ' unless it fails this time.
        txtBase.BackColor = Color.White
        txtRepositorio.BackColor = Color.White

        txtBase.ForeColor = Color.Black
        txtRepositorio.ForeColor = Color.Black

        ' Here the base path is only checked for being non-blank. Whether it actually opens is
        ' tested by TestaConn below.
        If txtBase.Text.Trim = "" Then
            MessageBox.Show("O caminho da base de dados deve ser informado.", "Erro", MessageBoxButtons.OK, MessageBoxIcon.Error)
            txtBase.Focus()
            Exit Sub
        End If

        ' The server field must read "host/port". The split below cuts at the "/".
        If txtFB.Text.Trim = "" Or Not txtFB.Text.Contains("/") Then
            MessageBox.Show("A porta do firebird deve ser informada, porta padrão (localhost/3050).", "Erro", MessageBoxButtons.OK, MessageBoxIcon.Error)
            txtFB.Focus()
            Exit Sub
        End If

        ' This follows the same rule as chkRemoto_Click: any text containing LOCALHOST, in any
        ' case, unchecks the remote option.
        If chkRemoto.Checked = True Then
            If txtFB.Text.ToUpper.Contains("LOCALHOST") Then
                MessageBox.Show("Para IP (LOCALHOST) a opção será desmarcada.", "Atenção", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                chkRemoto.Checked = False
            End If
        End If

        ' A blank timeout is filled with 30 before it is validated.
        If tTimeOut.Text.Trim = "" Then
            tTimeOut.Text = "30"
        End If

        If Not IsNumeric(tTimeOut.Text) Then
            MessageBox.Show("Informe um intervalo de tempo em 3 a 59 minutos.", "Erro", MessageBoxButtons.OK, MessageBoxIcon.Error)
            tTimeOut.Focus()
            Exit Sub
        End If

        ' The text is compared as a number, so only 4 through 59 pass: "30" passes and "60" does
        ' not.
        If tTimeOut.Text < 4 Or tTimeOut.Text > 59 Then
            MessageBox.Show("Informe um intervalo de tempo em 3 a 59 minutos.", "Erro", MessageBoxButtons.OK, MessageBoxIcon.Error)
            tTimeOut.Focus()
            Exit Sub
        End If

        Cursor = Cursors.AppStarting

        ' The split is at the first "/". For "localhost/3050", IndexOf is 9, so ip is "localhost"
        ' and porta has length 14 - 9 - 1 = 4, giving "3050".
        Dim ip As String = txtFB.Text.Substring(0, txtFB.Text.IndexOf("/"))
        Dim porta As String = txtFB.Text.Substring(txtFB.Text.IndexOf("/") + 1, txtFB.TextLength - txtFB.Text.IndexOf("/") - 1)
        Dim base As String = txtBase.Text.Trim

        ' Backslashes become forward slashes only when the path already contains a "/". A plain
        ' Windows path such as "C:\Dados\SSA.FDB" is left alone.
        If base.Contains("/") Then
            base = base.Replace("\", "/")
        End If

        ' TestaConn expects "host/port:path" and returns "" on success, or the exception message
        ' otherwise.
        ret = TestaConn(ip & "/" & porta & ":" & base)
        If ret = "" Then
            pgconfdb.SelectedTab = tbSCIM
            txtBase.ForeColor = Color.Black
            txtBase.BackColor = Color.White
            btnBD.Image = My.Resources.pasta_ok
        Else
            ' On failure the base field is flagged red and the method stops, so config.ini is not
            ' touched.
            Cursor = Cursors.Default
            MessageBox.Show("Não foi possivél conectar na base de dados. ERRO:" & ret, "Erro", MessageBoxButtons.OK, MessageBoxIcon.Error)
            pgconfdb.SelectedTab = tbSCIM
            txtBase.Focus()
            txtBase.ForeColor = Color.White
            txtBase.BackColor = Color.Red
            btnBD.Image = My.Resources.pasta_erro
            Exit Sub
        End If

        If chkRepositorio.Checked = True Then
            ' An empty repository path silently unchecks the option instead of raising an error. A
            ' non-empty path must contain "\\", as a network path such as "\\servidor\repo" does.
            chkRepositorio.Checked = txtRepositorio.Text.Trim <> ""
            If chkRepositorio.Checked = True And Not txtRepositorio.Text.Trim.Contains("\\") Then
                Cursor = Cursors.Default
                MessageBox.Show("O diretório do repositório deve ser um diretório de rede.", "Erro", MessageBoxButtons.OK, MessageBoxIcon.Error)
                pgconfdb.SelectedTab = tbReplica
                txtRepositorio.ForeColor = Color.White
                txtRepositorio.BackColor = Color.Red
                txtRepositorio.Focus()
                Exit Sub
            End If
        End If

        ' In install mode the config goes under <install folder>\SIS; otherwise it goes next to
        ' this program.
        If Acao = "I" Then
            pathInst = Path.Combine(txtCamInst.Text.Trim, "SIS")
        End If

        ' The files folder is created if needed before config.ini is written into it.
        Dim dir = New System.IO.DirectoryInfo(Path.Combine(pathInst, "files"))
        If Not dir.Exists Then
            dir.Create()
        End If

        ' A fresh IniFile is used and the old file is deleted before saving, so config.ini ends up
        ' holding only the keys set below.
        INI = New IniFile
        INI.SetKeyValue("Conexao", "Banco", cbBanco.Text.Trim)
        If Acao = "I" Then
            INI.SetKeyValue("Conexao", "PORTAIIS", txtPortaInst.Text.Trim)
            ' The site name joins the complement with "_": "sis" and "filial" give "sis_filial",
            ' and a blank complement leaves "sis". CarregaINI splits this back apart.
            INI.SetKeyValue("Conexao", "SITEIIS", txtSite.Text.Trim + IIf(txtSiteComp.Text.Trim <> "", "_" & txtSiteComp.Text.Trim, ""))

        Else
            ' Outside install mode, blank port and site fields fall back to PortaIIS and SiteIIS.
            If txtPortaIIS.Text.Trim = "" Then
                INI.SetKeyValue("Conexao", "PORTAIIS", PortaIIS)
            Else
                INI.SetKeyValue("Conexao", "PORTAIIS", txtPortaIIS.Text.Trim)
            End If
            If txtSite.Text.Trim = "" Then
                INI.SetKeyValue("Conexao", "SITEIIS", SiteIIS)
            Else
                INI.SetKeyValue("Conexao", "SITEIIS", txtSite.Text.Trim + IIf(txtSiteComp.Text.Trim <> "", "_" & txtSiteComp.Text.Trim, ""))
            End If
        End If
        Dim caminhoBase As String = txtBase.Text.Trim
        If caminhoBase.Substring(caminhoBase.Length - 1, 1).Trim = "" Then
            If caminhoBase.Contains("/") Then
                txtBase.Text = txtBase.Text.Trim & "/"
            Else
                txtBase.Text = txtBase.Text.Trim & "\"
            End If

        End If
        ' DataBase is stored as "<host/port>:<path>", for example
        ' "localhost/3050:C:\Sydavia\SIS\Dados\SSA.FDB". CarregaINI splits it at the first ":" to
        ' refill the two fields.
        INI.SetKeyValue("Conexao", "DataBase", txtFB.Text.Trim & ":" & txtBase.Text.Trim)
        INI.SetKeyValue("Conexao", "TIMEOUT", tTimeOut.Text)
        INI.SetKeyValue("Conexao", "DLL", txtDLL.Text.Trim)
        INI.SetKeyValue("Conexao", "PAINEL", txtPainel.Text.Trim)
        ' Flags are stored as "S" or "N", and CarregaINI checks a box only for "S".
        INI.SetKeyValue("REPOSITORIO", "Ativo", IIf(chkRepositorio.Checked, "S", "N"))
        INI.SetKeyValue("REPOSITORIO", "Caminho", txtRepositorio.Text.Trim)
        INI.SetKeyValue("SCIM", "INTEGRADO", IIf(chkCI.Checked, "S", "N"))
        ' WS is written only while integration is on. If it is unchecked, the address is absent
        ' from the new file and reloads as "".
        If chkCI.Checked = True Then
            INI.SetKeyValue("SCIM", "WS", txtWSSCIM.Text.Trim)
        End If
        If File.Exists(Path.Combine(dir.FullName, "config.ini")) Then
            File.Delete(Path.Combine(dir.FullName, "config.ini"))
        End If
        INI.Save(Path.Combine(dir.FullName, "config.ini"))
        INI = Nothing

        tbPrin.TabPages.Remove(tabconfig)

        ' The "Confirma" label is set by btnConfDB_Click. With it the wizard returns to the start
        ' tab; otherwise it goes on to the final tab.
        If btnProxInst.Text <> "Confirma" Then
            btnExecTD_Click(sender, e)
            tbPrin.TabPages.Add(tabPageFinaliza)
            If Not tbPrin.TabPages.Contains(tabPageFinaliza) Then
                tbPrin.TabPages.Add(tabPageFinaliza)
            End If
        Else
            btnExecTD_Click(sender, e)
            tbPrin.TabPages.Add(tabPageInicio)
            If Not tbPrin.TabPages.Contains(tabPageInicio) Then
                tbPrin.TabPages.Add(tabPageInicio)
            End If
        End If

        ' The user is offered the link test after every successful save.
        If MessageBox.Show("Deseja testar os links ?", "Links", MessageBoxButtons.YesNo) = Windows.Forms.DialogResult.Yes Then
            btnAbrirSites_Click(sender, e)
        End If
    End Sub

    ''' <summary>
    ''' Goes back from the config tab to step 3, with the step-1 back button disabled and
    ''' identification enabled.
    ''' </summary>
    Private Sub btnAntInst_Click(sender As Object, e As EventArgs) Handles btnAntInst.Click
        tbPrin.TabPages.Remove(tabconfig)
        tbPrin.TabPages.Add(tabPageEtapa3)

        btnVoltarEtapa1.Enabled = False
        btnIdentificarApp.Enabled = True
    End Sub

    ''' <summary>
    ''' Fills the configuration tab from config.ini, or from built-in defaults when no file exists.
    ''' In install mode (Acao "I") the file is looked for in &lt;install folder&gt;\SIS\files;
    ''' otherwise it is looked for in the files folder next to this program.
    ''' </summary>
    Private Sub CarregaINI()
        Dim pathInst As String = Application.StartupPath
        Dim iniPath As String
        If Acao = "I" Then
            pathInst = Path.Combine(txtCamInst.Text.Trim, "SIS")
            Dim dir = New System.IO.DirectoryInfo(Path.Combine(pathInst, "files"))
            ' The folder is created here, so the later save in btnProxInst_Click has a
            ' destination.
            If Not dir.Exists Then
                dir.Create()
            End If
            ' When no file exists, defaults are used. The timeout and repository fields keep
            ' whatever they already held, and btnProxInst_Click later fills a blank timeout with
            ' 30.
            If Not File.Exists(Path.Combine(dir.FullName, "config.ini")) Then
                txtPortaIIS.Text = PortaIIS
                txtSiteIIS.Text = SiteIIS
                txtFB.Text = "localhost/3050"
                txtBase.Text = "C:\Sydavia\SIS\Dados\SSA.FDB"
                txtDLL.Text = "C:\Sydavia\SIS\fbclient.dll"
                txtPainel.Text = ""
                chkCI.Checked = False
                txtWSSCIM.Text = ""
                chkRemoto.Checked = False
            Else
                INI = New IniFile
                INI.Load(Path.Combine(dir.FullName, "config.ini"), False)
                txtPortaIIS.Text = INI.GetKeyValue("Conexao", "PORTAIIS")
                If txtPortaIIS.Text.Trim = "" Then
                    txtPortaIIS.Text = PortaIIS
                End If
                txtSiteIIS.Text = INI.GetKeyValue("Conexao", "SITEIIS")
                If txtSiteIIS.Text.Trim = "" Then
                    txtSiteIIS.Text = SiteIIS
                End If
                Dim db As String = INI.GetKeyValue("Conexao", "DataBase")
                ' The value is split at the first ":", matching how btnProxInst_Click writes it.
                ' "localhost/3050:C:\Dados\SSA.FDB" yields "localhost/3050" and
                ' "C:\Dados\SSA.FDB", and the drive colon stays in the path.
                Dim d = db.IndexOf(":")
                txtFB.Text = db.Substring(0, d)
                txtBase.Text = db.Substring(d + 1, db.Length - (d + 1))
                tTimeOut.Text = INI.GetKeyValue("Conexao", "TIMEOUT")
                If tTimeOut.Text.Trim = "" Then
                    tTimeOut.Text = "30"
                End If
                txtDLL.Text = INI.GetKeyValue("Conexao", "DLL")
                txtPainel.Text = INI.GetKeyValue("Conexao", "PAINEL")
                ' Only the value "S" checks the box; any other stored value leaves it unchecked.
                chkRepositorio.Checked = INI.GetKeyValue("REPOSITORIO", "Ativo") = "S"
                txtRepositorio.Text = INI.GetKeyValue("REPOSITORIO", "Caminho")
                chkCI.Checked = INI.GetKeyValue("SCIM", "INTEGRADO") = "S"
                txtWSSCIM.Text = INI.GetKeyValue("SCIM", "WS")
                INI = Nothing
            End If
            ' In install mode, the port and site typed on the install steps replace whatever was
            ' loaded. For example, port "8080", site "sis" and complement "filial" give "8080" and
            ' "sis_filial".
            txtPortaIIS.Text = txtPortaInst.Text
            txtSiteIIS.Text = txtSite.Text & IIf(txtSiteComp.Text.Trim <> "", "_" & txtSiteComp.Text, "")
        Else
            ' Outside install mode, the file is read from files\config.ini under this program's
            ' folder.
            If File.Exists(Path.Combine(pathInst, "files\config.ini")) Then
                iniPath = Path.Combine(pathInst, "files\config.ini")

                INI = New IniFile
                INI.Load(iniPath, False)
                txtPortaIIS.Text = INI.GetKeyValue("Conexao", "PORTAIIS")
                If txtPortaIIS.Text.Trim = "" Then
                    txtPortaIIS.Text = PortaIIS
                End If
                txtSiteIIS.Text = INI.GetKeyValue("Conexao", "SITEIIS")
                If txtSiteIIS.Text.Trim = "" Then
                    txtSiteIIS.Text = SiteIIS
                    txtSite.Text = SiteIIS
                    txtSiteComp.Text = ""
                Else
                    txtSite.Text = SiteIIS
                    ' The complement is recovered by removing the SiteIIS prefix. With SiteIIS
                    ' "sis", "sis_filial" becomes "filial" and "sis" becomes "". In both branches
                    ' txtSite is reset to SiteIIS.
                    txtSiteComp.Text = txtSiteIIS.Text.Replace(SiteIIS & "_", "").Replace(SiteIIS, "")
                End If
                Dim db As String = INI.GetKeyValue("Conexao", "DataBase")
                Dim d = db.IndexOf(":")
                txtFB.Text = db.Substring(0, d)
                txtBase.Text = db.Substring(d + 1, db.Length - (d + 1))
                tTimeOut.Text = INI.GetKeyValue("Conexao", "TIMEOUT")
                If tTimeOut.Text.Trim = "" Then
                    tTimeOut.Text = "30"
                End If
                txtDLL.Text = INI.GetKeyValue("Conexao", "DLL")
                txtPainel.Text = INI.GetKeyValue("Conexao", "PAINEL")
                chkRepositorio.Checked = INI.GetKeyValue("REPOSITORIO", "Ativo") = "S"
                txtRepositorio.Text = INI.GetKeyValue("REPOSITORIO", "Caminho")
                chkCI.Checked = INI.GetKeyValue("SCIM", "INTEGRADO") = "S"
                txtWSSCIM.Text = INI.GetKeyValue("SCIM", "WS")
                INI = Nothing
            Else
                txtPortaIIS.Text = PortaIIS
                txtSiteIIS.Text = SiteIIS
                txtFB.Text = "localhost/3050"
                txtBase.Text = "C:\Sydavia\SIS\Dados\SSA.FDB"
                txtDLL.Text = "C:\Sydavia\SIS\fbclient.dll"
                txtPainel.Text = ""
                chkCI.Checked = False
                txtWSSCIM.Text = ""
                chkRemoto.Checked = False
            End If
        End If
    End Sub

    ''' <summary>
    ''' btnConfDB_Click also calls this handler to load the file when the config tab opens.
    ''' </summary>
    Private Sub btnINI_Click(sender As Object, e As EventArgs) Handles btnINI.Click
        CarregaINI()
    End Sub

    Private Sub btnBD_Click(sender As Object, e As EventArgs) Handles btnBD.Click
        btnBD.Image = My.Resources.pasta
        caminho.Description = "Selecione a pasta do banco de dados"
        ' The folder dialog starts at c:\sydavia\, and the chosen folder path goes into txtBase as
        ' it is.
        caminho.SelectedPath = "c:\sydavia\"

        If caminho.ShowDialog = Windows.Forms.DialogResult.OK Then
            txtBase.Text = caminho.SelectedPath
        End If
    End Sub

    Private Sub btnDLL_Click(sender As Object, e As EventArgs) Handles btnDLL.Click
        btnDLL.Image = My.Resources.pasta
        arquivo.Title = "Biblioteca de conexão do firebird"

        ' Cancelling the dialog keeps the previous library path.
        If arquivo.ShowDialog = Windows.Forms.DialogResult.OK Then
            txtDLL.Text = arquivo.FileName
        End If
    End Sub

    Private Sub btnCamInst_Click(sender As Object, e As EventArgs) Handles btnCamInst.Click
        btnCamInst.Image = My.Resources.pasta
        caminho.Description = "Selecione a pasta de instalação."

        If caminho.ShowDialog = Windows.Forms.DialogResult.OK Then
            txtCamInst.Text = caminho.SelectedPath
        End If
    End Sub

    Private Sub btnPacote_Click(sender As Object, e As EventArgs) Handles btnPacote.Click
        btnPacote.Image = My.Resources.pasta
        arquivo.Title = "Selecione o pacote de instalação."
        arquivo.InitialDirectory = Application.StartupPath

        ' Choosing a package enables the step-1 next button; cancelling leaves that button as it
        ' was.
        If arquivo.ShowDialog = Windows.Forms.DialogResult.OK Then
            txtPacote.Text = arquivo.FileName
            btnProximoEtapa1.Enabled = True
        End If
    End Sub

    ''' <summary>
    ''' Opens the configuration tab on its own for editing an existing setup. Every wizard tab is
    ''' removed, the back button is hidden and the next button is relabelled "Confirma", which
    ''' btnProxInst_Click checks. The stored file is then loaded and the web service check is run.
    ''' </summary>
    Private Sub btnConfDB_Click(sender As Object, e As EventArgs) Handles btnConfDB.Click
        tbPrin.TabPages.Remove(tabPageInicio)
        tbPrin.TabPages.Remove(tabPageEtapa1)
        tbPrin.TabPages.Remove(tabPageEtapa2)
        tbPrin.TabPages.Remove(tabPageEtapa3)
        tbPrin.TabPages.Remove(tabPageFinaliza)
        tbPrin.TabPages.Remove(tabconfig)
        btnAntInst.Visible = False
        btnProxInst.Text = "Confirma"
        tbPrin.TabPages.Add(tabconfig)

        btnINI_Click(sender, e)
        btnWSCI_Click(sender, e)
    End Sub

    ''' <summary>
    ''' When TemAtualizacaoAtualizador is set, the updater is started as the form closes, without
    ''' waiting for it. It is taken from the ZIP folder under the install folder in install mode, or
    ''' next to this program otherwise.
    ''' </summary>
    Private Sub frmPrincipal_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
        If TemAtualizacaoAtualizador = True Then
            Dim pathZip As String = Path.Combine(Application.StartupPath, "ZIP")

            If Acao = "I" Then
                pathZip = Path.Combine(Path.Combine(txtCamInst.Text.Trim, "SIS"), "ZIP")
            End If

            If File.Exists(Path.Combine(pathZip, "sisweb_atualizador.exe")) Then
                ExecFile(Path.Combine(pathZip, "sisweb_atualizador.exe"), "", False)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Runs the 32-bit Firebird installer and waits for it to finish. If the installer is not next
    ''' to this program, the zipped installer is downloaded into the ZIP folder with progress UI, a
    ''' 1000 ms timeout and overwrite on. It is then unpacked beside the program and run.
    ''' </summary>
    Private Sub btnFB32_Click(sender As Object, e As EventArgs) Handles btnFB32.Click
        Dim pathApp As String = Application.StartupPath
        Dim pathZip As String = Path.Combine(pathApp, "ZIP")

        If File.Exists(Path.Combine(pathApp, "Firebird_2.1_win32.exe")) Then
            ExecFile(Path.Combine(pathApp, "Firebird_2.1_win32.exe"), "", True)
        Else
            My.Computer.Network.DownloadFile(strFirebird32, Path.Combine(pathZip, "Firebird_2.1_win32.exe.zip"), "", "", True, 1000, True)
            If File.Exists(Path.Combine(pathZip, "Firebird_2.1_win32.exe.zip")) Then
                UnZip(Path.Combine(pathZip, "Firebird_2.1_win32.exe.zip"), pathApp, False)
                ExecFile(Path.Combine(pathApp, "Firebird_2.1_win32.exe"), "", True)
            End If
        End If
    End Sub

    ''' <summary>
    ''' This is the same flow as btnFB32_Click, for the x64 installer and strFirebird64.
    ''' </summary>
    Private Sub btnFB64_Click(sender As Object, e As EventArgs) Handles btnFB64.Click
        Dim pathApp As String = Application.StartupPath
        Dim pathZip As String = Path.Combine(pathApp, "ZIP")

        If File.Exists(Path.Combine(pathApp, "Firebird_2.1_x64.exe")) Then
            ExecFile(Path.Combine(pathApp, "Firebird_2.1_x64.exe"), "", True)
        Else
            My.Computer.Network.DownloadFile(strFirebird64, Path.Combine(pathZip, "Firebird_2.1_x64.exe.zip"), "", "", True, 1000, True)
            If File.Exists(Path.Combine(pathZip, "Firebird_2.1_x64.exe.zip")) Then
                UnZip(Path.Combine(pathZip, "Firebird_2.1_x64.exe.zip"), pathApp, False)
                ExecFile(Path.Combine(pathApp, "Firebird_2.1_x64.exe"), "", True)
            End If
        End If
    End Sub

    Private Sub btnAbrirSites_Click(sender As Object, e As EventArgs) Handles btnAbrirSites.Click
        Dim portaCliente As String = IIf(txtPortaIIS.Text.Trim <> "80" And txtPortaIIS.Text.Trim <> "", ":" & txtPortaIIS.Text.Trim, "")
        Try
            Cursor = Cursors.AppStarting
            Process.Start("http://localhost" & portaCliente & "/sis")

        Catch
            Cursor = Cursors.Default
        Finally
            Cursor = Cursors.Default
        End Try

    End Sub

    ''BANCO DE DADOS
    Private Function VerCodTabelas(Tabela As String, Campo As String, Valor As String) As Integer
        ' Returns COUNT(*) of the rows in Tabela where Campo equals Valor, using the same
        ' host/port/path fields as the connection test. Valor is placed into the SQL as written,
        ' so a text value must carry its own quotes, as in "'ABC'".
        Try
            Dim ip As String = txtFB.Text.Substring(0, txtFB.Text.IndexOf("/"))
            Dim porta As String = txtFB.Text.Substring(txtFB.Text.IndexOf("/") + 1, txtFB.TextLength - txtFB.Text.IndexOf("/") - 1)
            Dim base As String = txtBase.Text.Trim

            Dim comm As New FbCommand
            Dim strConsql As New FbConnectionStringBuilder

            Dim ret As Integer = 0

            If base.Contains("/") Then
                base = base.Replace("\", "/")
            End If
            strConsql.Database = base
            strConsql.Port = porta
            strConsql.DataSource = ip
            strConsql.ServerType = FbServerType.Default
            strConsql.UserID = "FSCSCPI8"
            strConsql.Password = "CHANGE_ME"

            Dim cn As New FbConnection(strConsql.ToString)

            Try

                cn.Open()
                comm.CommandText = "select COUNT(*) as COD from " & Tabela & " where " & Campo & " = " & Valor
                comm.CommandType = CommandType.Text
                comm.Connection = cn

                Dim rdr As FbDataReader = comm.ExecuteReader()

                If rdr.HasRows Then
                    Do While rdr.Read()
                        ' The value read is converted to Integer. COUNT returns one row, so the
                        ' loop sets ret once.
                        ret = rdr.GetString(0)
                    Loop
                End If
                cn.Close()

                Return ret
            Catch ex As Exception
                MessageBox.Show("Não foi possivél conectar na base de dados. ERRO:" & ex.Message, "Erro", MessageBoxButtons.OK, MessageBoxIcon.Error)
                pgconfdb.SelectedTab = tbSCIM
                txtBase.Focus()
                txtBase.ForeColor = Color.White
                txtBase.BackColor = Color.Red
                btnBD.Image = My.Resources.pasta_erro
                cn.Close()
                cn.Dispose()
                tbPrin.TabPages.Remove(tabTabDef)
                tbPrin.TabPages.Add(tabconfig)

                Return ret
            End Try

        Catch ex As Exception
            MessageBox.Show("Não foi possivél conectar na base de dados. ERRO:" & ex.Message, "Erro", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return 0
        End Try
    End Function

    Private Sub btnTabelas_Click(sender As Object, e As EventArgs) Handles btnTabelas.Click
        Cursor = Cursors.Default

    End Sub

    ''' <summary>
    ''' Returns True for Firebird error texts saying the change is already in place or the object to
    ''' drop is absent. These are "already exists", a duplicate store, "attempt to define a second",
    ''' or "not exist"/"not found" together with "DROP". The match ignores case, so "DROP TABLE X
    ''' failed, Table X not found" gives True.
    ''' </summary>
    Public Function IgnorarTAGS(erro As String) As Boolean
        If erro.Trim.ToUpper.Contains("ALREADY EXISTS") Or erro.Trim.ToUpper.Contains("ATTEMPT TO STORE DUPLICATE") Or
                erro.Trim.ToUpper.Contains("ATTEMPT TO DEFINE A SECOND") Or (erro.Trim.ToUpper.Contains("NOT EXIST") And erro.Trim.ToUpper.Contains("DROP")) Or (erro.Trim.ToUpper.Contains("NOT FOUND") And erro.Trim.ToUpper.Contains("DROP")) Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Parses "host/port:path" as built in btnProxInst_Click. For "localhost/3050:C:\D\SSA.FDB",
    ''' DataSource is the text before the first "/", Port the text up to the first ":" and Database
    ''' the rest. The connection is disposed on success and on failure.
    ''' </summary>
    Private Function TestaConn(ByVal Conexao As String) As String
        Dim cn As FbConnection = Nothing
        Try
            Dim strConsql As New FbConnectionStringBuilder
            strConsql.DataSource = Conexao.Substring(0, Conexao.IndexOf("/"))
            strConsql.Port = Conexao.Substring(Conexao.IndexOf("/") + 1, Conexao.IndexOf(":") - Conexao.IndexOf("/") - 1)
            strConsql.Database = Conexao.Substring(Conexao.IndexOf(":") + 1)
            strConsql.ServerType = FbServerType.Default
            strConsql.UserID = "FSCSCPI8"
            strConsql.Password = "CHANGE_ME"

            cn = New FbConnection(strConsql.ToString)
            cn.Open()
            cn.Close()
            Return ""
        Catch ex As Exception
            Return ex.Message
        Finally
            If cn IsNot Nothing Then cn.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Runs one statement or script in a single transaction, committing on success and rolling back
    ''' on a database error. It returns "" or the error message instead of throwing.
    ''' </summary>
    Public Function ExecSQL(consulta As String) As String
        If Not txtFB.Text.Contains("/") Then Return "A porta do firebird deve ser informada, porta padrão (localhost/3050)."
        Dim ip As String = txtFB.Text.Substring(0, txtFB.Text.IndexOf("/"))
        Dim porta As String = txtFB.Text.Substring(txtFB.Text.IndexOf("/") + 1, txtFB.TextLength - txtFB.Text.IndexOf("/") - 1)
        Dim base As String = txtBase.Text.Trim

        Dim comm As New FbCommand

        If base.Contains("/") Then
            base = base.Replace("\", "/")
        End If

        ' Only text mentioning SET TERM is rewritten. Group 1 matches quoted strings and comments
        ' first, and "$1" puts them back unchanged, so 'a^b' survives. Outside them, SET TERM
        ' directives, "^" not followed by "=", and COMMIT; or COMMIT WORK; are removed. For
        ' example, "SET TERM ^ ;CREATE PROCEDURE P AS BEGIN END^SET TERM ; ^" becomes "CREATE
        ' PROCEDURE P AS BEGIN END".
        If consulta.ToUpper.Contains("SET TERM") Then
            consulta = Regex.Replace(consulta, "('[^']*'|/\*[\s\S]*?\*/|--[^\n]*)|SET TERM ?\^ ?;|SET TERM ?; ?\^|\^(?!=)|COMMIT( WORK)?;", "$1", RegexOptions.IgnoreCase)
            consulta = consulta.Trim
        End If

        Dim trans As FbTransaction = Nothing
        Dim strConsql As New FbConnectionStringBuilder
        strConsql.Database = base
        strConsql.Port = porta
        strConsql.DataSource = ip
        strConsql.ServerType = FbServerType.Default
        strConsql.UserID = "FSCSCPI8"
        strConsql.Password = "CHANGE_ME"

        Dim cn As New FbConnection(strConsql.ToString)

        Try

            cn.Open()

            trans = cn.BeginTransaction()

            comm.CommandText = consulta
            comm.CommandType = CommandType.Text
            comm.Connection = cn
            comm.Transaction = trans
            comm.ExecuteNonQuery()

            trans.Commit()
            comm.Dispose()
            cn.Close()
            cn.Dispose()

            Return ""
        Catch ex As Exception
            ' trans is still Nothing when Open itself failed, so in that case there is nothing to
            ' roll back.
            If trans IsNot Nothing Then
                trans.Rollback()
            End If
            cn.Close()
            cn.Dispose()
            comm.Dispose()
            Return ex.Message
        End Try

    End Function

    ''' <summary>
    ''' With Aguardar False, the call returns as soon as the process has started.
    ''' </summary>
    Private Sub ExecFile(ByVal Arquivo As String, ByVal Argumentos As String, ByVal Aguardar As Boolean)
        Dim processo As Process = Process.Start(Arquivo, Argumentos)
        If Aguardar Then processo.WaitForExit()
    End Sub

    ''' <summary>
    ''' Runs sisweb_scripts.exe from this program's folder, keeping the form minimized until it
    ''' exits, then returns [SCRIPT] ERRO from logscript.ini in the same folder. An empty result
    ''' means no error text was recorded or no log exists. A missing executable returns a message
    ''' instead.
    ''' </summary>
    Public Function ExecScript() As String
        Dim pathExecSCR As String = Path.Combine(Application.StartupPath, "sisweb_scripts.exe")

        If File.Exists(pathExecSCR) Then
            WindowState = FormWindowState.Minimized
            ExecFile(pathExecSCR, "", True)
            WindowState = FormWindowState.Normal

            Dim diretorio As String = Path.Combine(Application.StartupPath, "logscript.ini")

            If File.Exists(diretorio) Then
                ' The loaded log stays in the shared INI field after this returns, unlike the
                ' other readers, which set it to Nothing.
                INI = New IniFile
                INI.Load(diretorio, False)
                Return INI.GetKeyValue("SCRIPT", "ERRO").Trim
            Else
                Return ""
            End If
        Else
            Return "O sisweb_scripts.exe não foi localizado em " & Application.StartupPath
        End If
    End Function

    ''' <summary>
    ''' Moves from the table tab to the final tab. The sites are opened automatically only in
    ''' install mode.
    ''' </summary>
    Private Sub btnproxTD_Click(sender As Object, e As EventArgs) Handles btnproxTD.Click
        tbPrin.TabPages.Remove(tabTabDef)
        tbPrin.TabPages.Add(tabPageFinaliza)
        If Acao = "I" Then
            btnAbrirSites_Click(sender, e)
        End If
    End Sub

#End Region

End Class
