<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class frmPrincipal
    Inherits System.Windows.Forms.Form

    'Descartar substituições de formulário para limpar a lista de componentes.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' The Finally makes sure the base Form disposal still runs even if disposing the component
        ' container throws.
        Try
            ' When disposing is False the call comes from the finalizer, so the managed components
            ' container is left alone. It can also be Nothing if no component needed it.
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            ' The base call releases the form's window handle and its child controls, so it must
            ' run after the container is cleaned up.
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Exigido pelo Windows Form Designer
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' WithEvents lets handler methods attach to these controls with Handles clauses. Reassigning
    ''' one of these fields moves those handlers to the new instance.
    ''' </summary>
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents Panel3 As System.Windows.Forms.Panel
    Friend WithEvents lblTitulo As Label
    Friend WithEvents btnSair As Button
    Friend WithEvents Panel4 As Panel
    Friend WithEvents FlowLayoutPanel1 As FlowLayoutPanel
    Friend WithEvents tbPrin As TabControl
    Friend WithEvents tabPageInicio As TabPage
    Friend WithEvents tpInicio As Panel
    Friend WithEvents MemoEdit1 As RichTextBox
    Friend WithEvents LabelControl1 As Label
    Friend WithEvents tabPageEtapa2 As TabPage
    Friend WithEvents tpEtapa2 As Panel
    Friend WithEvents GroupControl2 As GroupBox
    Friend WithEvents btnDownload As Button
    Friend WithEvents lblDownloadProcess As Label
    Friend WithEvents lblEtapa2 As Label
    Friend WithEvents tabPageEtapa3 As TabPage
    Friend WithEvents tpEtapa3 As Panel
    Friend WithEvents GroupControl3 As GroupBox
    Friend WithEvents lAtualizando As Label
    Friend WithEvents LabelControl4 As Label
    Friend WithEvents tabPageEtapa1 As TabPage
    Friend WithEvents pnEtapa2 As Panel
    Friend WithEvents GroupControl1 As GroupBox
    Friend WithEvents lblApp As Label
    Friend WithEvents lblEtapa1 As Label
    Friend WithEvents btnIdentificarApp As Button
    Friend WithEvents Panel5 As Panel
    Friend WithEvents btnEtapa1 As Button
    Friend WithEvents Panel7 As Panel
    Friend WithEvents btnVoltarEtapa2 As Button
    Friend WithEvents btnProximoEtapa2 As Button
    Friend WithEvents Panel8 As Panel
    Friend WithEvents btnVoltarEtapa3 As Button
    Friend WithEvents btnAtualizar As Button
    Friend WithEvents btnProximoEtapa3 As Button
    Friend WithEvents Panel6 As Panel
    Friend WithEvents btnVoltarEtapa1 As Button
    Friend WithEvents btnProximoEtapa1 As Button
    Friend WithEvents lblApp2 As Label
    Friend WithEvents tabPageFinaliza As TabPage
    Friend WithEvents GroupBox1 As GroupBox
    Friend WithEvents Label3 As Label
    Friend WithEvents tabconfig As TabPage
    Friend WithEvents Panel9 As Panel
    Friend WithEvents Label9 As Label
    Friend WithEvents Label8 As Label
    Friend WithEvents Label7 As Label
    Friend WithEvents lblVersao As Label
    Friend WithEvents PictureBox1 As PictureBox
    Friend WithEvents DataGridView1 As DataGridView
    Friend WithEvents lblDownloadOK As Label
    Friend WithEvents picNET As PictureBox
    ''' <summary>
    ''' A Windows Forms timer raises Tick on the UI thread, so its handler can update controls such
    ''' as picNET and lNet directly.
    ''' </summary>
    Friend WithEvents tTestaNet As System.Windows.Forms.Timer
    Friend WithEvents lNet As Label
    Friend WithEvents pb As ProgressBar
    ''' <summary>
    ''' The folder dialog and the file dialog below are shared by the form's browse buttons, so
    ''' settings such as the selected path or filter carry over between uses.
    ''' </summary>
    Friend WithEvents caminho As FolderBrowserDialog
    Friend WithEvents arquivo As OpenFileDialog

    Friend WithEvents pIIS As Panel
    Friend WithEvents Label12 As Label
    ''' <summary>
    ''' Both this box and txtUserName sit inside pIIS, so hiding or disabling that panel affects the
    ''' credential inputs together.
    ''' </summary>
    Friend WithEvents txtPassword As TextBox
    Friend WithEvents Label11 As Label
    Friend WithEvents txtUserName As TextBox
    Friend WithEvents Label10 As Label
    Friend WithEvents pCamInst As Panel
    Friend WithEvents btnCamInst As Button
    Friend WithEvents txtCamInst As TextBox
    Friend WithEvents Label21 As Label
    Friend WithEvents txtPortaInst As TextBox
    Friend WithEvents Label19 As Label
    Friend WithEvents btnPacote As Button
    Friend WithEvents txtPacote As TextBox
    Friend WithEvents Label20 As Label
    Friend WithEvents lValidaPacote As Label
    Friend WithEvents btnConfDB As Button
    Friend WithEvents tabTabDef As TabPage
    Friend WithEvents GroupBox3 As GroupBox
    Friend WithEvents txtERROR As TextBox
    Friend WithEvents lblMensTD As Label
    Friend WithEvents Panel11 As Panel
    Friend WithEvents btnExecTD As Button
    Friend WithEvents btnproxTD As Button
    Friend WithEvents btnAbrirSites As Button
    Friend WithEvents txtSite As TextBox
    Friend WithEvents Label28 As Label
    Friend WithEvents Label29 As Label
    Friend WithEvents txtSiteComp As TextBox
    Friend WithEvents Panel10 As Panel
    Friend WithEvents btnAntInst As Button
    Friend WithEvents btnINI As Button
    Friend WithEvents btnProxInst As Button
    ''' <summary>
    ''' This TabControl is nested inside one of tbPrin's pages. Its pages tbSCIM, tbReplica and
    ''' tbIntegra are separate from the wizard steps in tbPrin.
    ''' </summary>
    Friend WithEvents pgconfdb As TabControl
    Friend WithEvents tbSCIM As TabPage
    Friend WithEvents GroupBox2 As GroupBox
    Friend WithEvents txtSiteIIS As TextBox
    Friend WithEvents chkRemoto As CheckBox
    Friend WithEvents btnFB32 As Button
    Friend WithEvents txtPortaIIS As TextBox
    Friend WithEvents Label22 As Label
    Friend WithEvents btnFB64 As Button
    Friend WithEvents btnDLL As Button
    Friend WithEvents btnBD As Button
    Friend WithEvents txtDLL As TextBox
    Friend WithEvents Label17 As Label
    Friend WithEvents txtFB As TextBox
    Friend WithEvents txtBase As TextBox
    Friend WithEvents Label13 As Label
    Friend WithEvents Label5 As Label
    Friend WithEvents tTimeOut As TextBox
    Friend WithEvents Label38 As Label
    Friend WithEvents Label40 As Label
    Friend WithEvents tbReplica As TabPage
    Friend WithEvents btnRepositorio As Button
    Friend WithEvents txtRepositorio As TextBox
    Friend WithEvents chkRepositorio As CheckBox
    Friend WithEvents Label42 As Label
    Friend WithEvents cbBanco As ComboBox
    Friend WithEvents Label1 As Label
    Friend WithEvents btnBcoVazio As Button
    Friend WithEvents btnTabelas As Button
    Friend WithEvents tbIntegra As TabPage
    Friend WithEvents btnWSCI As Button
    Friend WithEvents Label52 As Label
    Friend WithEvents txtWSSCIM As TextBox
    Friend WithEvents chkCI As CheckBox
    Friend WithEvents txtPainel As TextBox
    Friend WithEvents Label2 As Label

    ''' <summary>
    ''' Starts as an empty string rather than Nothing, so string comparisons on it never hit a null.
    ''' </summary>
    Public Sistema As String = ""
    ''' <summary>
    ''' The DataSet name "VERSAOXML" becomes the root element name when the set is written with
    ''' WriteXml, and it is compared with the root element when reading XML into this set.
    ''' </summary>
    Public dados As New DataSet("VERSAOXML")
    ''' <summary>
    ''' These three tables are not created here, so each stays Nothing until code assigns it.
    ''' Reading rows before that raises a NullReferenceException.
    ''' </summary>
    Public tabWS As System.Data.DataTable
    Public tabela As System.Data.DataTable
    Public tabcompara As System.Data.DataTable
    ''' <summary>
    ''' The counters below start at zero because Integer fields default to 0.
    ''' </summary>
    Public TotalDownload As Integer
    Public Tentativas As Integer
    ''' <summary>
    ''' The IIS helper and the IniFile object both remain Nothing until something creates them.
    ''' </summary>
    Public myIIS As myIIS_Server
    Public INI As IniFile
    Public Acao As String
    ''' <summary>
    ''' Defaults to the online installation mode until another mode is assigned.
    ''' </summary>
    Public TipoInstalacao As String = "ONLINE"
    Public TemAtualizacaoAtualizador As Boolean = False

    ''' <summary>
    ''' UltimoTD and UltimoBD are numeric counters starting at 0. UltimoAno holds the same starting
    ''' value as the string "0", so it must be compared as text.
    ''' </summary>
    Public UltimoTD As Integer = 0
    Public UltimoBD As Integer = 0
    Public UltimoAno As String = "0"
    ''' <summary>
    ''' With no initializer this Date holds Date.MinValue (1/1/0001) until it is set.
    ''' </summary>
    Public UltimoSinc As Date
    Public CNPJ As String = ""
    Public Entidade As String = ""

    ''' <summary>
    ''' The IIS port is kept as the string "8097" rather than an integer, next to the default site
    ''' name.
    ''' </summary>
    Public InstalouPortal As Boolean = False
    Public PortaIIS As String = "8097"
    Public SiteIIS As String = "Portal_SIS"

    ''' <summary>
    ''' VB runs the field initializers above before this constructor body, so all defaults are
    ''' already in place when the body starts.
    ''' </summary>
    Public Sub New()
        ' The download address strings are assigned before InitializeComponent, so they already
        ' hold their values while control setup runs and raises any events.
        strFirebird32 = "http://ftp.vendor.example/web/contabilidade/scpi9zip/Firebird_2.1_win32.exe.zip"
        strFirebird64 = "http://ftp.vendor.example/web/contabilidade/scpi9zip/Firebird_2.1_x64.exe.zip"
        strBancoVazio = "http://ftp.vendor.example/web/sisweb/BancoVazio.zip"
        strHTTP1 = "http://ftp.vendor.example/web/sisweb/"
        strHTTP2 = "http://www.vendor.example/sisweb/"
        InitializeComponent()
    End Sub

End Class
