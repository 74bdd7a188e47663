Imports System.ComponentModel
Imports System.Net
Imports System.IO
Public Class FrmDownload
    Public NomeArquivo As String
    ' Variável local para salvar 
    ' Onde será a esta variável que usaremos para 
    ' salvar o arquivo no disco rígido 
    Public LocalSave As String
    ' Fazendo a chamada do Download 
    Public Sub Download()
        ' Exibe a janela; o download começa no Load 
        Me.ShowDialog()

    End Sub

    ' Um delegate para fazer a chamada do nosso DownloadComplete 
    Public Delegate Sub DownloadCompletoSafe(ByVal cancelled As Boolean)

    ' O método é chamado quando o download termina ou é cancelado 
    Public Sub DownloadComplete(ByVal cancelled As Boolean)
        ' Verificando se o download foi completado ou cancelado 
        If cancelled Then
            ' Download foi abortado 
            MessageBox.Show("Download Cancelado !", "Abortado", _
            MessageBoxButtons.OK, MessageBoxIcon.Information)
            Me.Hide()
        Else
            ' Foi completado com sucesso 
            MessageBox.Show("Download feito com sucesso !", _
            "Download de Atualização", _
            MessageBoxButtons.OK, MessageBoxIcon.Information)
            Me.DialogResult = Windows.Forms.DialogResult.OK
            Me.Hide()

            ' Executa o arquivo baixado 
            System.Diagnostics.Process.Start(LocalSave)
        End If
        ProgressBar1.Value = 0
        Me.Dispose()


    End Sub

    ' Um delegate para fazer a chamada de nosso AlterarTextos 
    Public Delegate Sub AlterarTextosSafe(ByVal length As Long, _
    ByVal position As Integer, ByVal percent As Integer, _
    ByVal speed As Double)

    ' O método atualizará nosso Label e ProgressBar quando 
    ' for disparado quando o download demonstrar progresso 
    Public Sub AlterarTextos(ByVal length As Long, _
    ByVal position As Integer, ByVal percent As Integer, _
    ByVal speed As Double)
        ' Exibe na Label 
        lblpercent.Text = ProgressBar1.Value & " %"
        ' Exibe na ProgressBar 
        ProgressBar1.Value = percent
    End Sub

    ' Nosso manipulador do DoWork 
    Private Sub BackgroundWorker1_DoWork(ByVal sender As Object,
                  ByVal e As System.ComponentModel.DoWorkEventArgs) _
              Handles BackgroundWorker1.DoWork
        ' Lembrando... nada de código direto a nosso form 
        ' aqui ou sofreremos com exceções de Cross-Threading 

        ' Primeiramente criamos uma requisição (WebRequest) 
        ' usando o WebRequest.Create 
        Dim request As HttpWebRequest
        Dim response As HttpWebResponse

        Try
            request = WebRequest.Create(NomeArquivo)
            ' Enviando a requisição e pegando a resposta 
            response = request.GetResponse()

        Catch ex As Exception
            ' CASO OCORRA ALGUM PROBLEMA COM O DOWNLOAD
            System.Windows.Forms.MessageBox.Show( _
                "Um erro ocorreu durante o download do arquivo. " & _
                "Possíveis causas :" & vbCrLf & _
                "1) Arquivo não existe" & vbCrLf & _
                "2) Erro no sevidor remoto ", _
                "Error", _
                System.Windows.Forms.MessageBoxButtons.OK, _
                System.Windows.Forms.MessageBoxIcon.Error)
            Dim dcallback As New DownloadCompletoSafe(AddressOf DownloadComplete)
            Me.Invoke(dcallback, True)
            Exit Sub
        End Try

        ' Pegando o tamanho do arquivo 
        Dim filesize As Long = response.ContentLength

        ' Não devemos nos esquecer também de resetar nossa 
        ' barra 
        Dim altercallback As New AlterarTextosSafe(AddressOf AlterarTextos)
        Me.Invoke(altercallback, filesize, 0, 0, 0)

        ' Criando um fluxo de saída para 
        ' escrevermos o arquivo 
        Dim writestream As New FileStream(LocalSave, FileMode.Create)

        Dim bytesread As Integer ' Bytes lidos 
        Dim totalread As Integer = 0 ' Total de bytes lidos 
        Dim percent As Short ' Percentual (Pode ser arrendondado) 
        ' Guarda o tempo 
        Dim watch As New Stopwatch()
        Dim speed As Double = -1
        ' Contará os blocos de 0 a 5 
        ' Então calculará a velocidade 
        Dim cursecnt As Integer = 0
        Dim falhou As Boolean = False

        Do
            ' Se o download foi cancelado saímos 
            If BackgroundWorker1.CancellationPending Then
                Exit Do
            End If

            ' Inicia 
            watch.Start()

            ' Prepara o buffer do próximo bloco 
            Dim bytes As Byte() = New Byte(4095) {}

            ' Lê até 4096 bytes do fluxo; uma falha na leitura cancela o download 
            Try
                bytesread = response.GetResponseStream.Read(bytes, _
                    0, 4096)
            Catch ex As Exception
                falhou = True
                Exit Do
            End Try

            ' Agora vamos computar os bytes 
            totalread += bytesread

            ' E a percentagem (sem tamanho conhecido fica em 0) 
            If filesize > 0 Then percent = Math.Round(totalread _
                          / filesize * 100)

            ' Chamada pelo delegate 
            Me.Invoke(altercallback, filesize, totalread, percent, speed)

            ' Se não houver nenhum mais 
            ' então saímos 
            If bytesread = 0 Then
                Exit Do
            End If

            ' Escrevendo o pedaço de arquivo no arquivo final 
            writestream.Write(bytes, 0, bytesread)

            watch.Stop()

            cursecnt += 1

            If cursecnt >= 5 Then
                ' Bytes divididos pelos segundos 
                speed = (1024 * 20) / (watch.ElapsedMilliseconds _
                        / 1000)

                ' Resetando o relógio 
                watch.Reset()
                ' Resetando a contagem 
                cursecnt = 0
            End If
        Loop
        ' Um fluxo que termina antes do tamanho informado também é uma falha 
        If filesize > 0 AndAlso totalread < filesize Then falhou = True


        ' Fecha os fluxos 
        response.GetResponseStream().Close()
        writestream.Close()

        ' Faz a chamada do callback 
        ' se foi cancelado ou não 
        If falhou OrElse BackgroundWorker1.CancellationPending Then
            ' Se falhou ou foi cancelado removemos o arquivo 
            File.Delete(LocalSave)
            Dim callback As New DownloadCompletoSafe(AddressOf DownloadComplete)
            Me.Invoke(callback, True)
        Else

            Dim callback As New DownloadCompletoSafe(AddressOf DownloadComplete)
            Me.Invoke(callback, False)
        End If

    End Sub

    Private Sub FrmDownload_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Me.Label1.Text = "Fazendo download da atualização..."
        BackgroundWorker1.RunWorkerAsync()

    End Sub

End Class
