' Holds five string values as read/write properties, each backed by a private field, with no
' validation, so Nothing or empty strings are stored and returned unchanged. When the form closes,
' it also clears the form's myIIS reference.
Partial Public Class frmPrincipal
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' All five backing fields start as Nothing until their setter runs, so code reading these
    ''' properties must handle Nothing.
    ''' </summary>
    Private _strFirebird32 As String
    Private _strFirebird64 As String
    Private _strBancoVazio As String
    Private _strHTTP1 As String
    Private _strHTTP2 As String

    Public Property strFirebird32() As String
        Get
            Return _strFirebird32
        End Get
        Set(ByVal Value As String)
            _strFirebird32 = Value
        End Set
    End Property

    Public Property strFirebird64() As String
        Get
            Return _strFirebird64
        End Get
        Set(ByVal Value As String)
            _strFirebird64 = Value
        End Set
    End Property

    Public Property strBancoVazio() As String
        Get
            Return _strBancoVazio
        End Get
        Set(ByVal Value As String)
            _strBancoVazio = Value
        End Set
    End Property

    Public Property strHTTP1() As String
        Get
            Return _strHTTP1
        End Get
        Set(ByVal Value As String)
            _strHTTP1 = Value
        End Set
    End Property

    Public Property strHTTP2() As String
        Get
            Return _strHTTP2
        End Get
        Set(ByVal Value As String)
            _strHTTP2 = Value
        End Set
    End Property


    Private Sub frmPrincipal_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        ' This runs as soon as closing starts, so myIIS is cleared even if the close is later
        ' cancelled.
        myIIS = Nothing
    End Sub

End Class
