' Sends one e-mail using SMTP settings and addresses read from the configs table through a new
' Dados instance. Enviar attaches files given as path strings and in-memory streams, then sends,
' and disposes the message and the client whether or not the send succeeds.
Option Strict On
Option Explicit On

Imports System.IO
Imports System.Net.Mail

Friend Class Emails

    ''' <summary>
    ''' Names of the rows in the configs table that Enviar reads.
    ''' </summary>
    Public Const CONFIG_Email_Endereco_Origem As String = "Email_Endereco_Origem"
    Public Const CONFIG_Email_Endereco_Destino As String = "Email_Endereco_Destino"
    Public Const CONFIG_Email_Servidor_SMTP As String = "Email_Servidor_SMTP"
    Public Const CONFIG_Email_Credencial_Usuario As String = "Email_Credencial_Usuario"
    Public Const CONFIG_Email_Credencial_Senha As String = "Email_Credencial_Senha"

    Public Sub Enviar(ByVal Assunto As String, ByVal Texto As String, ByVal ArquivosAnexos() As Object)
        Dim dados As New Dados()
        Dim enderecoOrigem As String = dados.LerConfig(CONFIG_Email_Endereco_Origem)
        Dim enderecoDestino As String = dados.LerConfig(CONFIG_Email_Endereco_Destino)
        Dim servidor As String = dados.LerConfig(CONFIG_Email_Servidor_SMTP)
        Dim credencialUsuario As String = dados.LerConfig(CONFIG_Email_Credencial_Usuario)
        Dim credencialSenha As String = dados.LerConfig(CONFIG_Email_Credencial_Senha)
        ' LerConfig returns empty origin or destination values when a row is missing, and
        ' MailMessage then throws here.
        Dim Email As New MailMessage(enderecoOrigem, enderecoDestino)
        Dim Servidor_SMTP As New SmtpClient(servidor)
        If ArquivosAnexos IsNot Nothing Then
            For iPos As Integer = 0 To ArquivosAnexos.Length - 1
                If TypeOf (ArquivosAnexos(iPos)) Is String Then
                    Dim caminhoArquivo As String = CStr(ArquivosAnexos(iPos))
                    ' Paths to missing files are skipped without notice.
                    If Not System.IO.File.Exists(caminhoArquivo) Then Continue For
                    Email.Attachments.Add(New System.Net.Mail.Attachment(caminhoArquivo))
                Else
                    ' Any entry that is not a string must be a MemoryStream, or CType throws.
                    ' Disposing the message also disposes its attachments, so these streams cannot
                    ' be reused after Enviar.
                    Dim dadosAnexo As MemoryStream = CType(ArquivosAnexos(iPos), MemoryStream)
                    Dim Anexo As New Attachment(dadosAnexo, String.Empty)
                    Email.Attachments.Add(Anexo)
                End If
            Next
        End If
        Email.Subject = Assunto
        Email.Body = Texto
        Servidor_SMTP.Credentials = New Net.NetworkCredential(credencialUsuario, credencialSenha)
        Try
            Servidor_SMTP.Send(Email)
        Finally
            Email.Dispose()
            Servidor_SMTP.Dispose()
        End Try
    End Sub

End Class
