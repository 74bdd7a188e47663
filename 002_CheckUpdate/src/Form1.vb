Imports System.Net
Imports System.IO
Imports System.Diagnostics

''' <summary>
''' Runs a hidden update check for the installed CyneVex edition and, if the user agrees, downloads
''' the new updater. Form1_Load calls CheckUpdate. CheckUpdate uses GetVersion to choose the edition
''' from the install folder name and sends an FTP MDTM request to get the server file's date.
''' GetVersionDate compares that date with the one stored in CheckUpdate.txt. If there is an update,
''' CheckUpdate closes any AutoCAD processes and hands the download path to FrmDownload. The fields
''' DateFile, updateServer and appName are set during CheckUpdate and read later in the same call.
''' </summary>
Public Class Form1

    'CONFIGURACOES DO SERVIDOR DE ATUALIZACAO
    Dim updateServer As String = My.Settings.updateServer
    Dim updateFileName As String = My.Settings.updateFileName
    Dim updateUserName As String = My.Settings.updateUserName
    Dim updatePassword As String = My.Settings.updatePassword

    Dim msgboxTitle As String = "Atualização do CyneVex"
    Dim connTimeout As Integer = 8000

    Dim MyWebClient As New System.Net.WebClient

    Dim MyRequest As System.Net.WebRequest
    Dim appFullName As String
    Dim appDirectory As String
    Dim appName As String
    ''' <summary>
    ''' Holds the server date of the last completed download. If the file is missing, any server
    ''' date counts as new.
    ''' </summary>
    Dim LocalDateFile As String = My.Application.Info.DirectoryPath & "\CheckUpdate.txt"

    Dim DateFile As DateTime



    'GRAVA A DATA SÓ QUANDO Grava (DEPOIS DE UM DOWNLOAD COMPLETO)
    Private Function GetVersionDate(ByVal Version As DateTime, Optional ByVal Grava As Boolean = False) As Boolean
        Dim haveversion As Boolean = False
        Try
            If File.Exists(LocalDateFile) Then
                Dim ServerDate As DateTime = Version
                Dim sr As New StreamReader(LocalDateFile)
                ' The text is converted to a date using the current culture, which matches how
                ' WriteLine stores it. If the conversion fails, the Catch runs and the result
                ' stays False.
                Dim LocalDate As DateTime = sr.ReadToEnd
                sr.Close()
                ' Example: stored 01/03/2016, server 10/04/2016 gives True. Equal dates give
                ' False, so the same file is never offered twice.
                If ServerDate > LocalDate Then
                    haveversion = True
                    If Grava Then
                        Dim sw As New StreamWriter(LocalDateFile)
                        sw.WriteLine(ServerDate)
                        sw.Close()
                    End If
                End If
            Else
                haveversion = True
                If Grava Then
                    Dim sw As New StreamWriter(LocalDateFile)
                    sw.WriteLine(Version)
                    sw.Close()
                End If
            End If
        Catch ex As Exception
            ' Returns whatever haveversion held when the error happened, so an error while writing
            ' can still return True.
            MsgBox("Erro ao ler data do arquivo!", MsgBoxStyle.Critical)
        End Try

        Return haveversion
    End Function

    ' 'RECUPERA A VERSAO DO PROGRAMA LOCAL
    Private Function GetVersion() As String
        'VERIFICA SE O CYNEVEX ESTÁ INSTALADO MARCENEIRO, DESIGN OU LIGHT 
        Dim Version As String = "none"
        Dim DiretorioProg As String = My.Application.Info.DirectoryPath & "\"
        Dim strNomePastaCAD As String
        ' Example: directory C:\Prog\CyneVex16M gives "\cynevex16m\" (12 characters). Cutting the
        ' last two leaves "\cynevex16", which passes the test below.
        strNomePastaCAD = LCase(DiretorioProg.Substring(DiretorioProg.Length - 12))

        Dim NomePasta As String
        ' Drops the trailing "\" so the last path segment below is the edition folder, such as
        ' "\cynevex16m".
        NomePasta = DiretorioProg.Substring(0, DiretorioProg.LastIndexOf("\"))
        'RECUPERA APENAS O NOME DA PASTA CONTENDO A VERSAO INSTALADA
        If LCase(strNomePastaCAD.Substring(0, strNomePastaCAD.Length - 2)) = "\cynevex16" Then
            If LCase(NomePasta.Substring(NomePasta.LastIndexOf("\"))) = "\cynevex16m" Then
                Version = "marceneiro"
            ElseIf LCase(NomePasta.Substring(NomePasta.LastIndexOf("\"))) = "\cynevex16d" Then
                Version = "design"
            ElseIf LCase(NomePasta.Substring(NomePasta.LastIndexOf("\"))) = "\cynevex16l" Then
                Version = "light"
            End If
        End If
        ' "none" makes CheckUpdate leave through Case Else without contacting the server.
        Return Version
    End Function


    '    'VERIFICA SE HÁ ATUALIZAÇÃO NO SERVIDOR
    Public Sub CheckUpdate()
        Dim MyRequest As FtpWebRequest
        Try
            If My.Computer.Network.IsAvailable Then
                Select Case GetVersion()
                    Case "marceneiro"
                        ' updateFileName is the FTP address used only to read the date, while
                        ' updateServer plus "arquivos/" is the path given to FrmDownload. Both are
                        ' extended in place, and Form1_Load calls this once per form.
                        updateFileName = updateFileName & "cynevex2016/marceneiro/atualizacynevexm.exe"
                        MyRequest = WebRequest.Create(updateFileName)
                        updateServer = updateServer & "arquivos/cynevex2016/marceneiro/atualizacynevexm.exe"
                        appName = "atualizacynevexm.exe"
                    Case "design"
                        updateFileName = updateFileName & "cynevex2016/design/atualizacynevexd.exe"
                        MyRequest = WebRequest.Create(updateFileName)
                        updateServer = updateServer & "arquivos/cynevex2016/design/atualizacynevexd.exe"
                        appName = "atualizacynevexd.exe"
                    Case "light"
                        updateFileName = updateFileName & "cynevex2016/light/atualizacynevexl.exe"
                        MyRequest = WebRequest.Create(updateFileName)
                        updateServer = updateServer & "arquivos/cynevex2016/light/atualizacynevexl.exe"
                        appName = "atualizacynevexl.exe"
                    Case Else
                        Exit Sub
                End Select

                'CONFIGURA CONEXÃO CO SERVIDOR

                MyRequest.Method = "MDTM"

                MyRequest.Credentials = New NetworkCredential(updateUserName, updatePassword)
                MyRequest.UsePassive = True
                MyRequest.UseBinary = True
                MyRequest.KeepAlive = True

                'OBTEM A DATA DO ARQUIVO DO SERVIDOR
                Dim response As FtpWebResponse = MyRequest.GetResponse()
                Using response
                    DateFile = response.LastModified

                End Using

                'COMPARA DATA COM O ARQUIVO DE LOG DE DATA LOCAL
                Dim haveUpdate As Boolean = GetVersionDate(DateFile)

                'SE EXISTIR ATUALIZAÇÃO
                If haveUpdate Then
                    Dim resDialog As DialogResult
                    Dim Msg As String
                    Msg = "Existe uma nova atualização do programa." & vbCrLf & vbCrLf & _
                        "Deseja efetuar a atualização agora ?"
                    resDialog = MessageBox.Show(Msg, msgboxTitle, _
                                    MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation)
                    If resDialog <> Windows.Forms.DialogResult.Yes Then
                        Exit Sub

                    End If


                    ' Lets the closed dialog repaint away before processes are searched and
                    ' killed.
                    Application.DoEvents()
                    Dim procs As Process()
                    ' If no "acad" processes exist, the warning is skipped and the loop below does
                    ' nothing. Cancel exits before anything is killed.
                    procs = Process.GetProcessesByName("acad")
                    'O AUTOCAD ABERTO SÓ É FECHADO DEPOIS DO AVISO PARA SALVAR OS DESENHOS
                    If procs.Length > 0 AndAlso MessageBox.Show("O AutoCAD será fechado para a atualização." & vbCrLf & vbCrLf & _
                        "Salve seus desenhos antes de continuar.", msgboxTitle, _
                        MessageBoxButtons.OKCancel, MessageBoxIcon.Exclamation) <> Windows.Forms.DialogResult.OK Then
                        Exit Sub
                    End If
                    Dim proc As Process
                    For Each proc In procs
                        ' Kill ends AutoCAD immediately without its own save prompt, which is why
                        ' the warning above comes first.
                        proc.Kill()
                    Next


                    Dim FrmDownload As New FrmDownload


                    FrmDownload.NomeArquivo = updateServer

                    ' Saves the updater next to this program under the edition's file name.
                    FrmDownload.LocalSave = My.Application.Info.DirectoryPath & "\" & appName


                    FrmDownload.Download()
                    ' Records the server date only when FrmDownload reports OK, so a cancelled or
                    ' failed download is offered again next time.
                    If FrmDownload.DialogResult = Windows.Forms.DialogResult.OK Then
                        GetVersionDate(DateFile, True)
                    End If


                End If
            End If
        Catch ex As Exception
        End Try
    End Sub


    
    Private Sub Form1_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' Stays hidden while the check runs synchronously inside Load, then the form is disposed
        ' once CheckUpdate returns.
        Me.Hide()
        Call CheckUpdate()
        Me.Dispose()

    End Sub
End Class
