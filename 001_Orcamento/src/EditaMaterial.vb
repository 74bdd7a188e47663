' Lets an AutoCAD user review and change the board, coverings, edge tapes and extra items stored
' for one furniture piece in a SQL Server database. The EditaTabela command creates and shows the
' form, and its Load event runs Prepara. Prepara fills the pick lists, reads the LISP variable
' ntela to find the piece code and type, and reads the table name from a text file. It may open a
' sub-dialog to narrow the piece, then calls LerPeca to load the stored values into the controls.
' The Altera button rewrites the piece's extra-item rows and updates one or more dbo.Pecas rows,
' keyed by the trimmed txtTabela, txtTipo and PecaAtual values, before closing; all queries share
' one static connection that each method closes and reopens.
#Region "Imports"

Imports System
Imports System.Data
Imports System.Data.Common
Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Data.SqlClient
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry

#End Region

''' <summary>
''' A form whose state lives in public fields, so the sub-dialog choices and the loaded key survive
''' between Prepara, LerPeca and the button handlers. The connection is Shared, so every open
''' instance uses the same object, and a Close in one instance also closes it for the others.
''' </summary>
Public Class EditaMaterial

    'ENDEREÇO DO BANCO DE DADOS QUE É O SEM NOME
    Public Shared ConnString As String = "Data Source=(local); Initial Catalog=C:\ORCAMENTO\Orcamento.mdf;Integrated Security=True"
    'Propriedade de conexão criada
    Public Shared conexão As New SqlConnection(ConnString)

    'PROPRIEDADE DE INSTÂNCIA QUE RECEBERÁ A ROTA ALTERADA
    Public KK As Integer
    'PROPRIEDADE DE INSTÂNCIA QUE RECEBERÁ A ROTA ALTERADA
    Public jjj As Integer

    Public numLinhas As Integer = 0
    ''' <summary>
    ''' The folder of the running assembly; Prepara appends \cynevextemp.txt to it to find the file
    ''' that holds the table name.
    ''' </summary>
    Public Rota As String = My.Application.Info.DirectoryPath

    Public Dimensao As String
    Public NomePeca1 As String

    ''' <summary>
    ''' Peca and Tipo receive the trimmed piece and type columns of the dbo.Pecas row that LerPeca
    ''' matched.
    ''' </summary>
    Public Peca As String
    ''' <summary>
    ''' Holds the raw file text, line break included, before Prepara trims it into txtTabela.
    ''' </summary>
    Public NomeTabela As String
    Public DimensaoPeca1 As Integer
    Public Tipo As String
    Public rota2 As String

    ''' <summary>
    ''' Prepara does its database loading only while this is True; it starts True and the shown code
    ''' only ever sets it to True.
    ''' </summary>
    Public band As Boolean = True
    Public tabela As String = Nothing
    ''' <summary>
    ''' The board code from column 1 of the selected board row, written to the Material column on
    ''' save.
    ''' </summary>
    Public ltcCodigo As String = Nothing

    ''' <summary>
    ''' Column 2 of the TabelasAjusteTipoPeca row found for ntela; its trimmed value chooses which
    ''' sub-dialog Prepara opens.
    ''' </summary>
    Public CodigoPeca As String

    ''' <summary>
    ''' The LISP thickness times ten, set in LerPeca, used to filter the board grid and shown in
    ''' txtEspessura.
    ''' </summary>
    Public Shared Espessura As Double = 0

    ''' <summary>
    ''' porta, gaveta, GvTipo, FGvTipo and Tpp hold the numbers returned by the sub-dialogs that
    ''' Prepara opens; each number selects the piece name passed to LerPeca.
    ''' </summary>
    Public porta As Integer
    Public gaveta As Integer
    ''' <summary>
    ''' The piece name that forms the key of the delete, the inserts and the updates on save;
    ''' btnAltera reassigns it when one save must reach several rows.
    ''' </summary>
    Public PecaAtual As String
    Public GvTipo As Integer
    Public FGvTipo As Integer
    Public VisibFrm1 As Boolean
    Public Tpp As Integer

    ''' <summary>
    ''' Binds to acedGetSym in accore.dll, which writes a pointer to a result buffer holding the
    ''' value of the named LISP symbol; LerVar is its only caller here.
    ''' </summary>
    <DllImport("accore.dll", EntryPoint:="acedGetSym", CharSet:=CharSet.Unicode, CallingConvention:=CallingConvention.Cdecl)> _
    Private Shared Function acedGetSym(ByVal args As String, ByRef result As IntPtr) As Integer
    End Function

    'LÊ O VALOR (TEXTO) DE UMA VARIÁVEL DO LISP
    Public Function LerVar(ByVal nome As String) As String
        Dim rb As IntPtr = IntPtr.Zero
        ' Returns Nothing when the symbol has no value or its value holds no text entry.
        LerVar = Nothing
        acedGetSym(nome, rb)
        If rb = IntPtr.Zero Then Exit Function
        ' Passing True makes the managed ResultBuffer own and free the native buffer. The loop
        ' returns the first Text entry, so a symbol set to the string "7" returns "7", while one
        ' set to the number 7 returns Nothing.
        For Each tv As TypedValue In ResultBuffer.Create(rb, True)
            If tv.TypeCode = LispDataType.Text Then Return tv.Value
        Next
    End Function

    'COMANDO DE ATUALIZAÇÃO DOS MATERIAIS DA PEÇA
    Private Const SqlAtualizaPeca As String = "UPDATE dbo.Pecas SET Material= @Material, RevestimentoExt = @RevestimentoExt, RevestimentoInt = @RevestimentoInt, " _
                                            & "FitaEsq = @FitaEsq, FitaDir = @FitaDir, FitaAcima = @FitaAcima, FitaAbaixo = @FitaAbaixo, Outros = @Outros " _
                                            & "WHERE ((LTRIM(RTRIM(Peça)) = @Peca) and (RTRIM(LTRIM(NomeTabela)) = @NomeTabela) and (Ltrim(Rtrim(tipo)) = @Tipo))"

    'CHAMA PREPARA PARA INICIALIZAR O FORMULÁRIO
    <CommandMethod("EditaTabela")> _
    Public Shared Sub Editat()
        ' Each run of the command builds a new form instance.
        Dim frm = New EditaMaterial
        frm.Prepara_EditaMaterial()

    End Sub

    ''' <summary>
    ''' Runs SELECT * on the name inside brackets, with each ] doubled so a]b becomes [a]]b].
    ''' Returns True when the reader opens; if anything throws, including a closed connection, it
    ''' shows the error and a message and returns False. conexão must already be open.
    ''' </summary>
    Public Function testaTabela(ByVal nome As String) As Boolean
        ' Create the DbCommand.
        Dim cmd As DbCommand
        Dim dtr As DbDataReader = Nothing
        cmd = conexão.CreateCommand()
        Dim stCmd As String = "SELECT * FROM [" & Replace(nome, "]", "]]") & "]"
        cmd.CommandText = stCmd

        Try
            dtr = cmd.ExecuteReader()
            ' The Read result is ignored, so a table that exists but is empty still returns True.
            dtr.Read()
            testaTabela = True
        Catch ex As System.Exception
            MessageBox.Show(ex.Message)
            testaTabela = False
            MsgBox("Tabela não existe")

        End Try

        ' Clean up.
        If dtr IsNot Nothing Then dtr.Close()

    End Function
    ''' <summary>
    ''' ABRE A CONEXÃO
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub AbreConexao()
        ' SqlConnection.Open throws on a connection that is already open, which is why the other
        ' methods close it before opening.
        Try
            conexão.Open()
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            MessageBox.Show(ex.Message)
        End Try

    End Sub

    'PREENCHE OS PARÂMETROS DO COMANDO DE ATUALIZAÇÃO DA PEÇA
    Private Sub ParametrosPeca(ByVal cmd As SqlCommand, ByVal RevestimentoExt As String, ByVal RevestimentoInt As String, ByVal FitaEsq As String, _
                               ByVal FitaDir As String, ByVal FitaAcima As String, ByVal FitaAbaixo As String, ByVal iPecaPrincipal As Integer)
        ' Material gets a space on each side, so board code A1 is stored as " A1 "; the WHERE
        ' below trims only the key columns, not these values.
        cmd.Parameters.AddWithValue("@Material", " " & ltcCodigo & " ")
        ' An unchecked covering arrives as Nothing, and Nothing & " " gives " ". Coverings are
        ' therefore written as a single space, while an unchecked tape below is written as an
        ' empty string.
        cmd.Parameters.AddWithValue("@RevestimentoExt", RevestimentoExt & " ")
        cmd.Parameters.AddWithValue("@RevestimentoInt", RevestimentoInt & " ")
        cmd.Parameters.AddWithValue("@FitaEsq", If(FitaEsq, ""))
        cmd.Parameters.AddWithValue("@FitaDir", If(FitaDir, ""))
        cmd.Parameters.AddWithValue("@FitaAcima", If(FitaAcima, ""))
        cmd.Parameters.AddWithValue("@FitaAbaixo", If(FitaAbaixo, ""))
        ' Outros is written as the text "1" when chkOutros was checked at save time and "0"
        ' otherwise.
        cmd.Parameters.AddWithValue("@Outros", CStr(iPecaPrincipal))
        ' The key values are trimmed to match the trimmed columns in SqlAtualizaPeca's WHERE.
        ' txtTipo and PecaAtual are read when this runs, so btnAltera can change them between
        ' calls to send the same values to other rows.
        cmd.Parameters.AddWithValue("@Peca", RTrim(LTrim(PecaAtual)))
        cmd.Parameters.AddWithValue("@NomeTabela", RTrim(LTrim(txtTabela.Text)))
        cmd.Parameters.AddWithValue("@Tipo", RTrim(LTrim(txtTipo.Text)))
    End Sub

    ''' <summary>
    ''' Saves the edits. It takes the selected board, reads each checked covering and tape, and
    ''' replaces the piece's extra items. It then runs one or more updates on dbo.Pecas depending on
    ''' the type and piece, and finally closes the form.
    ''' </summary>
    Private Sub btnAltera_Click() Handles btnAltera.Click
        'Variáveis de texto e revestimento

        Dim RevestimentoExt As String = Nothing
        Dim RevestimentoInt As String = Nothing
        Dim FitaAcima As String = Nothing
        Dim FitaEsq As String = Nothing
        Dim codproduto As String = Nothing
        Dim nome As String = Nothing
        Dim preco As Double = 0
        Dim tippf As String = Nothing
        Dim distancia1 As Double = 0
        Dim distancia2 As Double = 0

        Dim quant As Integer = 0
        Dim valoroutro As Double = 0
        Dim Observ As String = Nothing

        Dim FitaAbaixo As String = Nothing
        Dim FitaDir As String = Nothing

        Try

            ' Closing first means the Open below never meets an already open connection, which
            ' would throw.
            conexão.Close()

            conexão.Open()

            ' A board must be selected. With no current row, the method closes the connection and
            ' returns before anything is written, leaving the form open so a board can be picked.
            If IsNothing(DtvChapas.CurrentRow) = False Then
                ltcCodigo = DtvChapas.CurrentRow.Cells(1).Value
            Else
                MsgBox("Não há chapa selecionada para esta peça! Selecione uma chapa.", MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly)
                conexão.Close()
                Exit Sub
            End If


            ' Only checked boxes contribute a value; unchecked ones leave their variable Nothing.
            ' Unchecking each box after reading it raises its CheckedChanged handler, which
            ' disables the matching list.
            If chkExterno.Checked Then
                RevestimentoExt = ListBox1.SelectedValue
                chkExterno.Checked = False
            End If

            If chkInterno.Checked Then
                RevestimentoInt = ListBox2.SelectedValue
                chkInterno.Checked = False
            End If

            ' Tape sides map to combos as left Cbf3, top Cbf1, right Cbf4 and bottom Cbf2, the
            ' same pairing LerPeca uses when it loads them.
            If chkEsquerda.Checked Then
                FitaEsq = Cbf3.SelectedValue
                chkEsquerda.Checked = False

            End If

            If chkAcima.Checked Then
                FitaAcima = Cbf1.SelectedValue
                chkAcima.Checked = False

            End If
            If chkDireita.Checked Then
                FitaDir = Cbf4.SelectedValue
                chkDireita.Checked = False
            End If

            If chkAbaixo.Checked Then
                FitaAbaixo = Cbf2.SelectedValue
                chkAbaixo.Checked = False
            End If

            ' Every extra-item row for this piece, table and type is deleted before the grid rows
            ' are inserted, so the table ends up holding exactly what the grid shows. With
            ' chkOutros unchecked, rows are deleted and nothing is inserted. Trimming the stored
            ' columns lets padded rows still match.
            Dim sqlDeleta As String = "DELETE FROM dbo.OutrosEscolhidosTabelas" _
                                            & " Where lTRIM(RTRIM(Peca)) = @Peca" _
                                            & " and  RTRIM(LTRIM(NomeTabela)) = @NomeTabela " _
                                            & "And  Ltrim(Rtrim(TipoMovel)) = @TipoMovel"
            Dim cmdd As SqlCommand = New SqlCommand(sqlDeleta, conexão)
            cmdd.Parameters.AddWithValue("@Peca", RTrim(LTrim(PecaAtual)))
            cmdd.Parameters.AddWithValue("@NomeTabela", LTrim(RTrim(txtTabela.Text)))
            cmdd.Parameters.AddWithValue("@TipoMovel", RTrim(LTrim(txtTipo.Text)))
            Dim ipas As Integer = cmdd.ExecuteNonQuery
            ' ExecuteNonQuery returns the number of rows deleted, zero when there were none, so
            ' this message appears only for a negative count.
            If ipas < 0 Then
                MsgBox("Nada foi deletado em outros")
            End If

            'INSERIR AS OBSERVAÇÕES
            Observ = Mid(CodigoPeca, 1, 20)
            Dim iPecaPrincipal As Integer = 0
            Dim i As Integer = 0
            Dim p As Integer = DtvOutros.RowCount

            ' iPecaPrincipal stays 0 unless chkOutros is checked; it becomes the Outros flag
            ' written to the Pecas row.
            If chkOutros.Checked = True Then
                iPecaPrincipal = 1

                While i < p
                    codproduto = Trim(DtvOutros.Rows(i).Cells(0).Value) 'CODIGO DO PRODUTO'
                    nome = Trim(DtvOutros.Rows(i).Cells(1).Value) 'DESCRIÇÃO DO PRODUTO
                    ' Cells 2 and 3 are converted from their text to Double and Integer, and the
                    ' line total is their product: a price of 12.5 with quantity 4 gives
                    ' ValorTotal 50.
                    preco = Trim(DtvOutros.Rows(i).Cells(2).Value.ToString()) 'VALOR UNITÁRIO DO PRODUTO
                    quant = Trim(DtvOutros.Rows(i).Cells(3).Value.ToString())
                    valoroutro = preco * quant
                    tippf = DtvOutros.Rows(i).Cells(4).Value
                    distancia1 = DtvOutros.Rows(i).Cells(5).Value
                    distancia2 = DtvOutros.Rows(i).Cells(6).Value
                    ' Grid rows with a blank code are skipped.
                    If LTrim(RTrim(LCase(codproduto))) <> "" Then

                        Try
                            Dim sql As String = "Insert Into dbo.OutrosEscolhidosTabelas" _
                                                & " (NomeTabela,Codigo,TipoMovel,Descricao,Peca,NomePeca,Valor,Quantidade, ValorTotal, TipoFix, Dist1, Dist2 )" _
                                                & " VALUES (@NomeTabela, @Codigo, @TipoMovel, @Descricao, @Peca, @NomePeca, @Valor, @Quantidade, @ValorTotal, @TipoFix, @Dist1, @Dist2)"

                            Dim cmd As SqlCommand = New SqlCommand(sql, conexão)
                            cmd.Parameters.AddWithValue("@NomeTabela", txtTabela.Text)
                            ' The code is stored with a leading space. LerPeca keeps it when
                            ' reloading, but the Trim applied when the grid cell is read removes
                            ' it again, so repeated saves do not pile up spaces.
                            cmd.Parameters.AddWithValue("@Codigo", " " & codproduto)
                            cmd.Parameters.AddWithValue("@TipoMovel", txtTipo.Text)
                            cmd.Parameters.AddWithValue("@Descricao", If(nome, ""))
                            cmd.Parameters.AddWithValue("@Peca", RTrim(LTrim(PecaAtual)))
                            cmd.Parameters.AddWithValue("@NomePeca", If(PecaAtual, ""))
                            ' Numbers are sent as text made by CStr, which formats them in the
                            ' current culture.
                            cmd.Parameters.AddWithValue("@Valor", CStr(preco))
                            cmd.Parameters.AddWithValue("@Quantidade", CStr(quant))
                            cmd.Parameters.AddWithValue("@ValorTotal", CStr(valoroutro))
                            cmd.Parameters.AddWithValue("@TipoFix", If(tippf, ""))
                            cmd.Parameters.AddWithValue("@Dist1", CStr(distancia1))
                            cmd.Parameters.AddWithValue("@Dist2", CStr(distancia2))
                            Dim results2 As Integer = cmd.ExecuteNonQuery()
                            ' A count that is not positive shows the message, and the loop goes on
                            ' to the next grid row.
                            If results2 <= 0 Then
                                MsgBox("Nada foi Inserido  em outros")
                            End If
                        Catch ex As Autodesk.AutoCAD.Runtime.Exception
                            MsgBox("Erro ao inserir itens na tabela: " & ex.Message)
                        End Try
                    End If
                    i += 1
                End While
            End If

            ' Closing and reopening gives the updates a freshly opened connection after the
            ' inserts.
            If conexão.State <> ConnectionState.Closed Then
                conexão.Close()
            End If

            conexão.Open()
            'Começando updates condicionais das peças especiais
            If LTrim(RTrim(txtTipo.Text)) = "INF" And (LTrim(RTrim(PecaAtual))) = "fundo" Then

                Dim cmdPeca As SqlCommand = New SqlCommand(SqlAtualizaPeca, conexão)
                ParametrosPeca(cmdPeca, RevestimentoExt, RevestimentoInt, FitaEsq, FitaDir, FitaAcima, FitaAbaixo, iPecaPrincipal)
                Dim resultsp As Integer = cmdPeca.ExecuteNonQuery()
                If resultsp <= 0 Then
                    MsgBox("Nada foi atualizado na peça")
                End If

                ' Changing the text box changes the key that ParametrosPeca reads for the next
                ' command, and the new type also shows on the form.
                txtTipo.Text = "INT"
                Dim cmdPecaG As SqlCommand = New SqlCommand(SqlAtualizaPeca, conexão)
                ParametrosPeca(cmdPecaG, RevestimentoExt, RevestimentoInt, FitaEsq, FitaDir, FitaAcima, FitaAbaixo, iPecaPrincipal)
                Dim resultspg As Integer = cmdPecaG.ExecuteNonQuery()
                If resultspg <= 0 Then
                    MsgBox("Nada foi atualizado na peça")
                End If

            End If

            ' The trimmed type INT selects per-piece rules; any other type gets one update of the
            ' current piece.
            If LTrim(RTrim(txtTipo.Text)) = "INT" Then

                If LTrim(RTrim(PecaAtual)) = "lateral" Then
                    Dim cmdPeca As SqlCommand = New SqlCommand(SqlAtualizaPeca, conexão)
                    ParametrosPeca(cmdPeca, RevestimentoExt, RevestimentoInt, FitaEsq, FitaDir, FitaAcima, FitaAbaixo, iPecaPrincipal)
                    Dim resultsp As Integer = cmdPeca.ExecuteNonQuery()
                    If resultsp <= 0 Then
                        MsgBox("Nada foi atualizado na peça")
                    End If
                ElseIf LTrim(RTrim(PecaAtual)) = "prateleira" Then

                    ' Saving a shelf also writes the same values to the basei and topo rows of the
                    ' same table and type. PecaAtual is changed before each command so
                    ' ParametrosPeca picks up the new name, and it ends as topo.
                    Dim cmdPeca As SqlCommand = New SqlCommand(SqlAtualizaPeca, conexão)
                    ParametrosPeca(cmdPeca, RevestimentoExt, RevestimentoInt, FitaEsq, FitaDir, FitaAcima, FitaAbaixo, iPecaPrincipal)
                    Dim resultsp As Integer = cmdPeca.ExecuteNonQuery()
                    If resultsp <= 0 Then
                        MsgBox("Nada foi atualizado na peça")
                    End If
                    PecaAtual = "basei"
                    Dim cmdPecaBasei As SqlCommand = New SqlCommand(SqlAtualizaPeca, conexão)
                    ParametrosPeca(cmdPecaBasei, RevestimentoExt, RevestimentoInt, FitaEsq, FitaDir, FitaAcima, FitaAbaixo, iPecaPrincipal)
                    Dim resultspBasei As Integer = cmdPecaBasei.ExecuteNonQuery()
                    If resultspBasei <= 0 Then
                        MsgBox("Nada foi atualizado na peça")
                    End If
                    PecaAtual = "topo"
                    Dim cmdPecaTopo As SqlCommand = New SqlCommand(SqlAtualizaPeca, conexão)
                    ParametrosPeca(cmdPecaTopo, RevestimentoExt, RevestimentoInt, FitaEsq, FitaDir, FitaAcima, FitaAbaixo, iPecaPrincipal)
                    Dim resultspTopo As Integer = cmdPecaTopo.ExecuteNonQuery()
                    If resultspTopo <= 0 Then
                        MsgBox("Nada foi atualizado na peça")
                    End If

                ElseIf LTrim(RTrim(PecaAtual)) = "fundo" Then

                    Dim cmdPeca As SqlCommand = New SqlCommand(SqlAtualizaPeca, conexão)
                    ParametrosPeca(cmdPeca, RevestimentoExt, RevestimentoInt, FitaEsq, FitaDir, FitaAcima, FitaAbaixo, iPecaPrincipal)
                    Dim resultsp As Integer = cmdPeca.ExecuteNonQuery()
                    If resultsp <= 0 Then
                        MsgBox("Nada foi atualizado na peça")
                    End If
                Else
                    Dim cmdPeca As SqlCommand = New SqlCommand(SqlAtualizaPeca, conexão)
                    ParametrosPeca(cmdPeca, RevestimentoExt, RevestimentoInt, FitaEsq, FitaDir, FitaAcima, FitaAbaixo, iPecaPrincipal)
                    Dim resultsp As Integer = cmdPeca.ExecuteNonQuery()
                    If resultsp <= 0 Then
                        MsgBox("Nada foi atualizado na peça")
                    End If
                End If
            Else 'Para todas as peças que não são do tipo INT
                Dim cmdPeca As SqlCommand = New SqlCommand(SqlAtualizaPeca, conexão)
                ParametrosPeca(cmdPeca, RevestimentoExt, RevestimentoInt, FitaEsq, FitaDir, FitaAcima, FitaAbaixo, iPecaPrincipal)
                Dim resultsp As Integer = cmdPeca.ExecuteNonQuery()
                If resultsp <= 0 Then
                    MsgBox("Nada foi atualizado na peça")
                End If

            End If
            conexão.Close()

        Catch ex As Autodesk.AutoCAD.Runtime.Exception

            ' Shows both the message and the full exception text.
            MsgBox(ex.Message & " --> " & ex.ToString)

        End Try
        ' Reached after a save or a caught error, so the form closes in both cases.
        Me.Close()
    End Sub


    ''' <summary>
    ''' Closes without writing anything.
    ''' </summary>
    Private Sub btnSair_Click(sender As Object, e As System.EventArgs) Handles btnSair.Click
        Me.Close()

    End Sub

    ''' <summary>
    ''' Shows the form modelessly; the Load event this raises runs Prepara.
    ''' </summary>
    Public Sub Prepara_EditaMaterial()

        Me.Show()

    End Sub

    ''' <summary>
    ''' Fills the pick lists, then works out which piece to edit and loads it. The order matters:
    ''' LerPeca needs the board grid, tape combos and covering lists already bound. It also needs
    ''' txtTabela and txtTipo set from the lookup and the file before it searches dbo.Pecas.
    ''' </summary>
    Public Sub Prepara()
        PreencherListas("Chapas", DtvChapas, Nothing, Nothing)
        ' Each Fitas call fills its own DataSet, so the four combos bind to separate tables.
        ' Binding them to one table would share a single CurrencyManager and make all four show
        ' the same selection.
        PreencherListas("Fitas", Nothing, Cbf1, Nothing)
        PreencherListas("Fitas", Nothing, Cbf2, Nothing)
        PreencherListas("Fitas", Nothing, Cbf3, Nothing)
        PreencherListas("Fitas", Nothing, Cbf4, Nothing)
        PreencherListas("Outros", Nothing, CbOutros, Nothing)
        PreencherListas("Revestimento", Nothing, Nothing, ListBox1)
        PreencherListas("Revestimento", Nothing, Nothing, ListBox2)

        Dim frm1 As New _C__Orcamento_Orcamento_mdfDataSet
        Dim Cmmd As System.Data.Common.DbCommand

        Dim ntela As String = Nothing

        ' Nothing when the LISP symbol is unset or not text.
        ntela = LerVar("ntela")

        ' For values 52 through 56, the form shows a message and closes before any database work.
        Select Case ntela
            Case "52"
                MsgBox("Em breve disponibilizaremos esta peça para o ajuste de materiais!" & vbCrLf & _
                                   "Por enquanto os materiais são definidos sobre o topo A.", MsgBoxStyle.Information)
                Me.Close()
                Exit Sub
            Case "53"
                MsgBox("Em breve disponibilizaremos esta peça para o ajuste de materiais!" & vbCrLf & _
                                  "Por enquanto os materiais são definidos sobre o topo A.", MsgBoxStyle.Information)
                Me.Close()
                Exit Sub
            Case "54"
                MsgBox("Em breve disponibilizaremos esta peça para o ajuste de materiais!" & vbCrLf & _
                                  "Por enquanto os materiais são definidos sobre o topo A.", MsgBoxStyle.Information)
                Me.Close()
                Exit Sub
            Case "55"
                MsgBox("Em breve disponibilizaremos esta peça para o ajuste de materiais!" & vbCrLf & _
                                  "Por enquanto os materiais são definidos sobre o topo A.", MsgBoxStyle.Information)
                Me.Close()
                Exit Sub
            Case "56"
                MsgBox("Em breve disponibilizaremos esta peça para o ajuste de materiais!" & vbCrLf & _
                 "Por enquanto os materiais são definidos sobre o topo A.", MsgBoxStyle.Information)
                Me.Close()
                Exit Sub
        End Select

        ' The connection is closed first when needed, because Open throws on an open connection.
        ' The form is hidden while the lookups run and the sub-dialogs are shown modally.
        If band Then
            Me.Hide()
            'ABRE CONEXÃO COM O BANCO DE DADOS
            If conexão.State <> ConnectionState.Closed Then
                conexão.Close()
            End If

            conexão.Open()

            'Pondo o nome da tabela de acordo com o que está no banco de dados
            Dim dtreader As DbDataReader = Nothing
            Cmmd = conexão.CreateCommand()
            ' The ntela text is converted with CInt and quoted into the WHERE, so ntela "7" yields
            ' WHERE '7' = dbo.TabelasAjusteTipoPeca.TabelaAjuste. Columns 1 and 2 of the first row
            ' returned give the type and the piece code.
            Dim stCmd As String = " Select * from dbo.TabelasAjusteTipoPeca WHERE " & "'" & CInt(ntela) & "'" & " = dbo.TabelasAjusteTipoPeca.TabelaAjuste"
            Cmmd.CommandText = stCmd
            dtreader = Cmmd.ExecuteReader()

            'Leio a peça de acordo com o número que está sendo enviado com o tipo da gaveta.
            Try
                ' Lets pending window messages run before the row is read.
                Application.DoEvents()
                dtreader.Read()
                ' The type read here becomes part of every later key unless a sub-dialog below
                ' changes it.
                txtTipo.Text = dtreader(1)

                CodigoPeca = dtreader(2)

                Me.Update()

                dtreader.Close()
            Catch ex As Autodesk.AutoCAD.Runtime.Exception
                MsgBox(ex.Message & ": " & CodigoPeca & " --> Peça não encontrada na tabela: 'AjusteTipoPeça'")

                band = True
            End Try

            Dim strRead As StreamReader
            Dim rota2 As String = Rota & "\cynevextemp.txt"
            Dim tam As Integer
            Dim tam1 As Integer
            Try
                Application.DoEvents()
                ' The table name comes from cynevextemp.txt in the add-in folder. The last two
                ' characters are dropped because they are taken as the trailing line break:
                ' "COZINHA1" plus CR LF has length 10, tam1 is 8, and the result is "COZINHA1".
                ' LTrim and RTrim remove only spaces, so a file without the line break loses the
                ' last two letters of the name.
                strRead = File.OpenText(rota2)
                NomeTabela = strRead.ReadToEnd()
                strRead.Close()
                tam = Len(NomeTabela.ToString)
                tam1 = tam - 2
                txtTabela.Text = Mid(LTrim(RTrim((NomeTabela.ToString))), 1, tam1)
                Me.Update()
            Catch ex As Autodesk.AutoCAD.Runtime.Exception
                MsgBox(ex.Message & ": Falha na leitura do arquivo: " & rota2)
            End Try

            Try
                ' The piece code picks a sub-dialog that narrows it to a concrete piece name; each
                ' branch loads that name and stores it in PecaAtual for the save. A dialog number
                ' outside the listed ones leaves PecaAtual unchanged and loads nothing.
                If String.Compare(Trim(CodigoPeca), "ptabrir") = 0 Then

                    Dim fr As FrmTipoPorta = New FrmTipoPorta
                    fr.ShowDialog()

                    ' ptt 0 selects ptabrir, 1 selects ptbasc and 2 selects gaveta.
                    porta = fr.ptt

                    If porta = 0 Then
                        LerPeca("ptabrir")
                        PecaAtual = "ptabrir"

                    ElseIf porta = 1 Then
                        LerPeca("ptbasc")
                        PecaAtual = "ptbasc"
                    ElseIf porta = 2 Then
                        LerPeca("gaveta")
                        PecaAtual = "gaveta"
                    End If


                ElseIf String.Compare(Trim(CodigoPeca), "cxmoldura") = 0 Then

                    Dim frm As FrmCXM = New FrmCXM
                    frm.ShowDialog()

                    ' peca 0 selects lateral and 1 selects prateleira.
                    If frm.peca = 0 Then
                        LerPeca("lateral")
                        PecaAtual = "lateral"
                    ElseIf frm.peca = 1 Then
                        LerPeca("prateleira")
                        PecaAtual = "prateleira"
                    End If

                ElseIf String.Compare(Trim(CodigoPeca), "totinternos") = 0 Then

                    Dim frm As FrmTipoInterno = New FrmTipoInterno
                    frm.ShowDialog()

                    ' Cancel closes this form and stops; intpeca 1, 2 and 3 select lateral,
                    ' prateleira and fundo.
                    If frm.DialogResult = Windows.Forms.DialogResult.Cancel Then
                        Me.Close()
                        Exit Sub

                    ElseIf frm.intpeca = 1 Then
                        LerPeca("lateral")
                        PecaAtual = "lateral"
                    ElseIf frm.intpeca = 2 Then
                        LerPeca("prateleira")
                        PecaAtual = "prateleira"
                    ElseIf frm.intpeca = 3 Then
                        LerPeca("fundo")
                        PecaAtual = "fundo"
                    End If

                ElseIf String.Compare(Trim(CodigoPeca), "infgavetas") = 0 Then

                    Dim frm As New FrmGaveta
                    ' The front button is hidden before the drawer dialog opens; gv 1 to 4 then
                    ' select gaveta, cont_fre, lat_gavi and tras_gav.
                    frm.btnFrenteGV.Visible = False
                    frm.ShowDialog()

                    gaveta = frm.gv

                    If frm.DialogResult = Windows.Forms.DialogResult.Cancel Then
                        Me.Close()
                        Exit Sub

                    ElseIf gaveta = 1 Then
                        LerPeca("gaveta")
                        PecaAtual = "gaveta"
                    ElseIf gaveta = 2 Then
                        LerPeca("cont_fre")
                        PecaAtual = "cont_fre"
                    ElseIf gaveta = 3 Then
                        LerPeca("lat_gavi")
                        PecaAtual = "lat_gavi"
                    ElseIf gaveta = 4 Then
                        LerPeca("tras_gav")
                        PecaAtual = "tras_gav"
                    ElseIf frm.DialogResult = Windows.Forms.DialogResult.Cancel Then
                        Me.Dispose(True)
                    End If

                ElseIf String.Compare(Trim(CodigoPeca), "totgavetas") = 0 Then

                    ' The drawer type chosen first rewrites txtTipo, TOT for 0 and INT for 1, so
                    ' LerPeca looks up the drawer part under that type. The front button of the
                    ' next dialog is hidden only for type 0.
                    Dim fr As New FrmTipoGv
                    fr.ShowDialog()
                    GvTipo = fr.tgv
                    VisibFrm1 = True
                    If VisibFrm1 Then
                        If GvTipo = 0 Then
                            txtTipo.Text = "TOT"
                        ElseIf GvTipo = 1 Then
                            txtTipo.Text = "INT"
                        End If
                        VisibFrm1 = False
                    End If

                    Dim frm As New FrmGaveta
                    If GvTipo = 0 Then
                        frm.btnFrenteGV.Visible = False
                    End If
                    frm.ShowDialog()

                    gaveta = frm.gv

                    ' On cancel this form's DialogResult is set to Abort before it closes.
                    If frm.DialogResult = Windows.Forms.DialogResult.Cancel Then
                        Me.DialogResult = Windows.Forms.DialogResult.Abort
                        Me.Close()
                        Exit Sub
                    End If

                    If gaveta = 1 Then
                        LerPeca("gaveta")
                        PecaAtual = "gaveta"
                    ElseIf gaveta = 2 Then
                        LerPeca("cont_fre")
                        PecaAtual = "cont_fre"
                    ElseIf gaveta = 3 Then
                        LerPeca("lat_gavi")
                        PecaAtual = "lat_gavi"
                    ElseIf gaveta = 4 Then
                        LerPeca("tras_gav")
                        PecaAtual = "tras_gav"
                    End If
                ElseIf (String.Compare(Trim(CodigoPeca), "bases") = 0) And (RTrim(LTrim(txtTipo.Text)) = "INF") Then

                    ' Reached only for code bases under type INF; bases under any other type falls
                    ' to the final Else and is loaded as bases itself. tp 0 selects tampo and 1
                    ' selects espelho.
                    Dim frm As FrmTampo = New FrmTampo
                    frm.ShowDialog()
                    Tpp = frm.tp
                    If Tpp = 0 Then
                        LerPeca("tampo")
                        PecaAtual = "tampo"
                    ElseIf Tpp = 1 Then
                        LerPeca("espelho")
                        PecaAtual = "espelho"
                    End If


                ElseIf String.Compare(Trim(CodigoPeca), "fundo_gv") = 0 And (RTrim(LTrim(txtTipo.Text)) = "TOT") Then

                    ' tfgv 0 keeps type TOT and 1 switches txtTipo to INT; both load fundo_gv
                    ' under the resulting type.
                    Dim frm As New FrmTipoFundo
                    frm.ShowDialog()
                    VisibFrm1 = frm.shfrm

                    If frm.tfgv = 0 Then
                        FGvTipo = 0
                        txtTipo.Text = "TOT"
                        PecaAtual = "fundo_gv"
                        LerPeca("fundo_gv")
                    ElseIf frm.tfgv = 1 Then
                        FGvTipo = 1
                        txtTipo.Text = "INT"
                        PecaAtual = "fundo_gv"
                        LerPeca("fundo_gv")
                    End If


                    Me.Update()


                Else

                    ' Any other code is loaded under its own name, untrimmed; LerPeca and the save
                    ' queries trim it.
                    LerPeca(CodigoPeca)
                    PecaAtual = CodigoPeca


                End If
                ' LerPeca leaves the connection open, so it is closed here.
                conexão.Close()
            Catch ex As Autodesk.AutoCAD.Runtime.Exception
                MsgBox(ex.Message)
            End Try

        End If

        ' Runs even when band is False: CheckBoxState aligns each control's enabled state with its
        ' check box, and ImgsChapas fills the board images.
        Me.CheckBoxState()

        Me.ImgsChapas()


    End Sub
    ''' <summary>
    ''' Loads one piece's stored values into the controls. It reads all of dbo.Pecas and stops at
    ''' the first row whose columns 0, 1 and 2, trimmed and ignoring case, equal the table name, the
    ''' type and nomeatual; if none matches, it tells the user and closes the form. It opens the
    ''' shared connection and leaves it open for the caller to close.
    ''' </summary>
    Public Sub LerPeca(ByVal nomeatual As String)

        Dim Adp As SqlDataAdapter
        Dim cmmd As SqlCommand
        Dim sqlQuery As String
        Dim DrMaterial As DataSet

        Dim Chapa As String = Nothing
        Dim Rev1 As String = Nothing
        Dim Rev2 As String = Nothing
        Dim Fit1 As String = Nothing
        Dim Fit2 As String = Nothing
        Dim Fit3 As String = Nothing
        Dim Fit4 As String = Nothing
        Dim CodigoChapa As String = Nothing

        Dim flag As Boolean = False

        If conexão.State <> ConnectionState.Closed Then
            conexão.Close()
        End If

        ' Closed first because Open throws on an open connection.
        conexão.Open()

        sqlQuery = "Select * FROM dbo.Pecas"
        cmmd = New SqlCommand(sqlQuery, conexão)
        Adp = New SqlDataAdapter(cmmd)
        DrMaterial = New DataSet
        Adp.Fill(DrMaterial, "Pecas")

        For Each RowMaterial As DataRow In DrMaterial.Tables("Pecas").Rows

            Application.DoEvents()

            If (LCase(LTrim(RTrim(RowMaterial(0).ToString))) = LCase(RTrim(LTrim(txtTabela.Text)))) And (LCase(LTrim(RTrim(RowMaterial(1).ToString))) = LCase(RTrim(LTrim(txtTipo.Text)))) And (LCase(LTrim(RTrim(RowMaterial(2).ToString))) = LCase(RTrim(LTrim(nomeatual)))) Then

                flag = True

                Tipo = RowMaterial(1).ToString.TrimStart().TrimEnd()
                Peca = RowMaterial(2).ToString().TrimStart().TrimEnd()
                NomePeca1 = RowMaterial(3).ToString.TrimStart().TrimEnd()

                ' The trimmed text of column 3 is shown in txtPeca.
                txtPeca.Text = NomePeca1

                ' Column 6 holds the board code. Columns 13 and 14 feed the outer and inner
                ' covering lists, and columns 15 to 18 the left, top, right and bottom tape
                ' combos.
                CodigoChapa = RowMaterial(6).ToString.TrimStart().TrimEnd()

                Rev1 = RowMaterial(13).ToString.TrimStart().TrimEnd()
                Rev2 = RowMaterial(14).ToString.TrimStart().TrimEnd()

                Fit1 = RowMaterial(15).ToString.TrimStart().TrimEnd()
                Fit2 = RowMaterial(16).ToString.TrimStart().TrimEnd()
                Fit3 = RowMaterial(17).ToString.TrimStart().TrimEnd()
                Fit4 = RowMaterial(18).ToString.TrimStart().TrimEnd()


                'TRATA ESPESSURA LIDA COM EDITOR DE ARQUIVOS
                Dimensao = LerVar("espessura").ToString
                ' The thickness comes from LISP symbol espessura as text; a zero only warns, and
                ' loading continues.
                If CDbl(Dimensao) = 0 Then
                    MsgBox(" Peça com dimensão não especificada no AJU, Coloque peça sem valor ou escolha uma chapa")
                End If
                ' Scaled by ten before filtering: a value CDbl reads as 1.8 gives 18, and
                ' FiltrarChapas then keeps boards whose column 5 converts to 18.
                Espessura = CDbl(Dimensao) * 10


                FiltrarChapas(Espessura)
                txtEspessura.Text = Espessura.ToString


                Dim j As Integer

                j = 0
                ' Looks for the stored board code in column 1. The row is made current only if it
                ' survived filtering, since a hidden cell cannot be made current; otherwise this
                ' loop selects no board.
                While j < DtvChapas.Rows.Count
                    Chapa = DtvChapas.Rows(j).Cells(1).Value.ToString()
                    If String.Compare(LTrim(RTrim(Chapa)), LTrim(RTrim(CodigoChapa))) = 0 Then
                        If DtvChapas(1, j).Visible = False Then
                            Exit While
                        Else
                            DtvChapas.CurrentCell = DtvChapas(1, j)
                            Exit While
                        End If

                    End If
                    j = j + 1
                End While


                '----------------------------SUB FUNÇÃO PREENCHE REVESTIMENTO EXTERNO-------------------------


                If String.Compare(LTrim(RTrim(Rev1)), "") = 0 Then
                    ' A blank stored covering leaves the box unchecked and the list disabled.
                    chkExterno.Checked = False
                    ListBox1.Enabled = False


                Else
                    ' Each item is selected in turn and its value compared with the stored one. If
                    ' none matches, the last item tried stays selected.
                    j = 0
                    chkExterno.Checked = True

                    While j < ListBox1.Items.Count

                        ListBox1.SetSelected(j, True)
                        Chapa = ListBox1.SelectedValue

                        If String.Compare(LTrim(RTrim(Chapa)), LTrim(RTrim(Rev1))) = 0 Then

                            ListBox1.SelectedIndex = j
                            Exit While

                        End If
                        j = j + 1
                    End While
                End If
                '----------------------------SUB FUNÇÃO PREENCHE REVESTIMENTO INTERNO-------------------------


                If String.Compare(LTrim(RTrim(Rev2)), "") = 0 Then
                    chkInterno.Checked = False
                    ListBox2.Enabled = False

                Else
                    j = 0
                    chkInterno.Checked = True
                    While j < ListBox2.Items.Count

                        ListBox2.SetSelected(j, True)
                        Chapa = ListBox2.SelectedValue

                        If String.Compare(LTrim(RTrim(Chapa)), LTrim(RTrim(Rev2))) = 0 Then

                            ListBox2.SelectedIndex = j
                            Exit While
                        End If

                        j = j + 1
                    End While
                End If

                '----------------------------SUB FUNÇÃO PREENCHE ESQUERDA-------------------------


                If String.Compare(LTrim(RTrim(Fit1)), "") = 0 Then
                    ' The tape blocks follow the covering pattern: a blank value unchecks and
                    ' disables, otherwise the combo steps through its items until the values match
                    ' and stays on the last item if none does.
                    chkEsquerda.Checked = False
                    Cbf3.Enabled = False


                Else
                    j = 0
                    chkEsquerda.Checked = True

                    While j < Cbf3.Items.Count

                        Cbf3.SelectedIndex = j
                        Chapa = Cbf3.SelectedValue

                        If String.Compare(LTrim(RTrim(Chapa)), LTrim(RTrim(Fit1))) = 0 Then

                            Cbf3.SelectedIndex = j
                            Exit While

                        End If
                        j = j + 1
                    End While
                End If


                '----------------------------SUB FUNÇÃO PREENCHE ACIMA-------------------------


                If String.Compare(LTrim(RTrim(Fit2)), "") = 0 Then

                    Cbf1.Enabled = False
                    chkAcima.Checked = False


                Else
                    j = 0
                    chkAcima.Checked = True

                    While j < Cbf1.Items.Count

                        Cbf1.SelectedIndex = j
                        Chapa = Cbf1.SelectedValue

                        If String.Compare(LTrim(RTrim(Chapa)), LTrim(RTrim(Fit2))) = 0 Then

                            Cbf1.SelectedIndex = j
                            Exit While

                        End If
                        j = j + 1

                    End While
                End If


                '---------------------------------SUB FUNÇÃO PREENCHE DIREITA------------------------

                If String.Compare(LTrim(RTrim(Fit3)), "") = 0 Then

                    Cbf4.Enabled = False
                    chkDireita.Checked = False


                Else
                    j = 0
                    chkDireita.Checked = True

                    While j < Cbf4.Items.Count

                        Cbf4.SelectedIndex = j
                        Chapa = Cbf4.SelectedValue

                        If String.Compare(LTrim(RTrim(Chapa)), LTrim(RTrim(Fit3))) = 0 Then

                            Cbf4.SelectedIndex = j
                            Exit While

                        End If
                        j = j + 1
                    End While
                End If

                '----------------------------SUB FUNÇÃO PREENCHE ABAIXO------------------------

                If String.Compare(LTrim(RTrim(Fit4)), "") = 0 Then

                    Cbf2.Enabled = False
                    chkAbaixo.Checked = False


                Else
                    j = 0
                    chkAbaixo.Checked = True

                    While j < Cbf2.Items.Count
                        Cbf2.SelectedIndex = j
                        Chapa = Cbf2.SelectedValue

                        If String.Compare(LTrim(RTrim(Chapa)), LTrim(RTrim(Fit4))) = 0 Then

                            Cbf2.SelectedIndex = j
                            Exit While

                        End If
                        j = j + 1
                    End While
                End If


                '-----------------------------------------------PREENCHE OUTROS

                Dim sql As String = "Select * FROM dbo.OutrosEscolhidosTabelas"
                Dim cmmdoutros As SqlCommand
                Dim adpoutros As SqlDataAdapter
                Dim dsOutros As DataSet
                cmmdoutros = New SqlCommand(sql, conexão)
                adpoutros = New SqlDataAdapter(cmmdoutros)
                dsOutros = New DataSet
                ' Reads the whole extra-items table and filters in memory; unlike the Pecas match
                ' above, these comparisons are case-sensitive.
                adpoutros.Fill(dsOutros, "OutrosEscolhidosTabelas")

                Dim tipofixacao As String = Nothing
                Dim distancia1 As Double = 0
                Dim distancia2 As Double = 0

                For Each row As DataRow In dsOutros.Tables("OutrosEscolhidosTabelas").Rows
                    ' Matches column 4 to the piece name, column 0 to the table and column 2 to
                    ' the type.
                    If (LTrim(RTrim(row(4).ToString)) = RTrim(LTrim(nomeatual))) And (LTrim(RTrim(row(0).ToString)) = Trim(txtTabela.Text)) And (LTrim(RTrim(row(2).ToString)) = RTrim(LTrim(txtTipo.Text))) Then
                        ' The check state follows the matching rows in order: a row with a code
                        ' checks the box and adds a grid row, and a row with a blank code unchecks
                        ' it.
                        If String.Compare(LTrim(RTrim(row(1).ToString)), "") <> 0 Then

                            chkOutros.Checked = True
                            DtvOutros.Enabled = True

                            ' In VB an empty string equals Nothing, so a DBNull cell leaves the
                            ' item without a fixing type and with zero distances.
                            tipofixacao = Nothing
                            distancia1 = 0
                            distancia2 = 0
                            If row(10).ToString <> Nothing Then
                                tipofixacao = row(10).ToString
                            End If

                            If row(11).ToString <> Nothing Then
                                distancia1 = row(11).ToString
                            End If

                            If row(12).ToString <> Nothing Then
                                distancia2 = row(12).ToString
                            End If


                            ' Only the code and description lose trailing spaces, so the code
                            ' keeps the leading space written on save.
                            DtvOutros.Rows.Add(row(1).ToString.TrimEnd(), row(3).ToString.TrimEnd(), row(7).ToString(), row(8).ToString(), tipofixacao, distancia1, distancia2)
                        Else
                            chkOutros.Checked = False
                            DtvOutros.Enabled = False
                        End If
                    End If
                Next row
                ' Leaves the Pecas scan after the first matching row, so later duplicates are
                ' ignored.
                Exit For

            End If
        Next RowMaterial

        ' No row matched the table, type and piece, so nothing was loaded.
        If flag = False Then
            MsgBox("Essa tabela não tem materiais alocados!" & vbCrLf & _
                   "Acesse o recurso 'Criar tabela' na tela do orçamento.", MsgBoxStyle.Information)
            Me.Close()
        End If
    End Sub

    ''' <summary>
    ''' Reads all of Outros and appends a grid row for each row whose column 0 equals the combo's
    ''' value, with code, name, column 2 and the typed quantity. The fixing type and distances stay
    ''' empty, and the same item can be added more than once, each copy being inserted on save.
    ''' </summary>
    Private Sub Button1_Click(sender As System.Object, e As System.EventArgs) Handles Button1.Click

        Dim select_query As String
        Dim dr As SqlDataAdapter
        Dim cmmd As SqlCommand
        Dim ds As DataSet
        Dim rows As DataRow
        Dim teste As String = TextBox1.Text

        select_query = "Select * from Outros"

        cmmd = New SqlCommand(select_query, conexão)
        dr = New SqlDataAdapter(cmmd)
        ds = New DataSet
        dr.Fill(ds, "Outros")

        ' Only whole numbers are accepted. The grid shows the quantity with N0, and the save
        ' converts it to Integer.
        If Integer.TryParse(teste, Nothing) Then

            For Each rows In ds.Tables("Outros").Rows
                If String.Compare(CStr(CbOutros.SelectedValue), rows(0).ToString()) = 0 Then
                    DtvOutros.Rows.Add(rows(0).ToString(), rows(1).ToString(), rows(2).ToString(), TextBox1.Text)
                    Me.Refresh()
                    Me.Update()
                    DtvOutros.ClearSelection()
                End If

            Next rows

        ElseIf teste = "" Then

            MsgBox("Valor VAZIO Não é um valor inteiro válido! corrija esta informação.")
        Else

            MsgBox(teste & " Não é um valor inteiro válido! corrija esta informação.")

        End If
        ' The box is cleared whether or not the value was accepted.
        TextBox1.Text = ""
    End Sub

    ''' <summary>
    ''' Each of these handlers ties one check box to the control it enables; they fire on user
    ''' clicks and on the Checked changes made by LerPeca and btnAltera.
    ''' </summary>
    Private Sub chkEsquerda_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkEsquerda.CheckedChanged
        If chkEsquerda.Checked Then
            Cbf3.Enabled = True
        Else
            Cbf3.Enabled = False
        End If
    End Sub

    Private Sub chkAcima_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkAcima.CheckedChanged
        If chkAcima.Checked Then
            Cbf1.Enabled = True
        Else
            Cbf1.Enabled = False
        End If
    End Sub

    Private Sub chkDireita_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkDireita.CheckedChanged
        If chkDireita.Checked Then

            Cbf4.Enabled = True
        Else
            Cbf4.Enabled = False
        End If
    End Sub

    Private Sub chkAbaixo_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkAbaixo.CheckedChanged
        If chkAbaixo.Checked Then
            Cbf2.Enabled = True
        Else
            Cbf2.Enabled = False
        End If
    End Sub

    Private Sub chkExterno_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkExterno.CheckedChanged
        If chkExterno.Checked Then
            ListBox1.Enabled = True
        Else
            ListBox1.Enabled = False
        End If
    End Sub

    Private Sub chkInterno_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkInterno.CheckedChanged
        If chkInterno.Checked Then
            ListBox2.Enabled = True
        Else
            ListBox2.Enabled = False
        End If
    End Sub


    Private Sub Button2_Click(sender As System.Object, e As System.EventArgs) Handles Button2.Click
        ' With no current row, nothing is removed.
        If DtvOutros.CurrentRow Is Nothing Then Exit Sub
        Dim select_rowindex As Integer = DtvOutros.CurrentRow.Index
        DtvOutros.Rows.RemoveAt(select_rowindex)
    End Sub

    Private Sub chkOutros_CheckedChanged(sender As Object, e As EventArgs) Handles chkOutros.CheckedChanged
        If chkOutros.Checked Then
            Button1.Enabled = True
            Button2.Enabled = True
            CbOutros.Enabled = True
            TextBox1.Enabled = True
            DtvOutros.Enabled = True
        Else
            Button1.Enabled = False
            Button2.Enabled = False
            CbOutros.Enabled = False
            TextBox1.Enabled = False
            DtvOutros.Enabled = False
        End If
    End Sub


    ''' <summary>
    ''' Loading happens here, so it runs when Show is called.
    ''' </summary>
    Private Sub EditaMaterial_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load
        Prepara()

    End Sub
    'HABILITA OU DESABILITA OS CAMPOS CONFORME AS CAIXAS DE SELEÇÃO
    Private Sub CheckBoxState()

        'CheckBox de Outros 
        If chkOutros.Checked Then
            ' Repeats the handlers' logic because CheckedChanged fires only on a change; a box
            ' that keeps its initial state never raises it, and its control would keep whatever
            ' enabled state it had.
            Button1.Enabled = True
            Button2.Enabled = True
            CbOutros.Enabled = True
            TextBox1.Enabled = True
            DtvOutros.Enabled = True
        Else
            Button1.Enabled = False
            Button2.Enabled = False
            CbOutros.Enabled = False
            TextBox1.Enabled = False
            DtvOutros.Enabled = False
        End If

        'CheckBox de Materiais 
        If chkEsquerda.Checked Then
            Cbf3.Enabled = True
        Else
            Cbf3.Enabled = False
        End If
        If chkAcima.Checked Then
            Cbf1.Enabled = True
        Else
            Cbf1.Enabled = False
        End If
        If chkDireita.Checked Then
            Cbf4.Enabled = True
        Else
            Cbf4.Enabled = False
        End If
        If chkAbaixo.Checked Then
            Cbf2.Enabled = True
        Else
            Cbf2.Enabled = False
        End If
        If chkExterno.Checked Then
            ListBox1.Enabled = True
        Else
            ListBox1.Enabled = False
        End If
        If chkInterno.Checked Then
            ListBox2.Enabled = True
        Else
            ListBox2.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' Binds one lookup table to whichever of the three controls is not Nothing; the table name is
    ''' concatenated into SELECT * FROM, and each call fills a new DataSet. Combo and list boxes
    ''' display column 1 and return column 0 as SelectedValue, the value btnAltera saves and LerPeca
    ''' compares.
    ''' </summary>
    Public Sub PreencherListas(ByVal nomeDaTabela As String, ByVal dtv As DataGridView, ByVal cbx As ComboBox, ByVal ltx As ListBox)
        Try

            Dim select_query As String = "SELECT * FROM " & nomeDaTabela & ""
            Dim cmmd As SqlCommand
            Dim Adp As SqlDataAdapter
            Dim Drch As DataSet

            cmmd = New SqlCommand(select_query, conexão)
            Adp = New SqlDataAdapter(cmmd)
            Drch = New DataSet
            Adp.Fill(Drch, nomeDaTabela)
            Application.DoEvents()

            If IsNothing(dtv) = False Then
                dtv.DataSource = Drch.Tables(nomeDaTabela)
                dtv.Columns(1).Width = 70
                dtv.Columns(2).Width = 230
            End If

            If IsNothing(cbx) = False Then
                cbx.DataSource = Drch.Tables(nomeDaTabela)
                'Aqui é definido qual coluna será utilizada para mostrar no ComboBox
                cbx.DisplayMember = Drch.Tables(nomeDaTabela).Columns(1).ColumnName
                'Aqui é definido qual coluna será utilizada para pegar o valor 'Chave'
                cbx.ValueMember = Drch.Tables(nomeDaTabela).Columns(0).ColumnName
            End If


            If IsNothing(ltx) = False Then
                ltx.DataSource = Drch.Tables(nomeDaTabela)
                ltx.DisplayMember = Drch.Tables(nomeDaTabela).Columns(1).ColumnName
                ltx.ValueMember = Drch.Tables(nomeDaTabela).Columns(0).ColumnName
            End If
        Catch ex As Autodesk.AutoCAD.Runtime.Exception

            MsgBox(ex.Message & " --> " & ex.ToString)

        End Try
    End Sub

    'Preencher imagens da tabela chapas
    Private Sub ImgsChapas()
        ' Column 12 of each board row is taken as an image path. If that file exists, its image
        ' goes into column 0; otherwise the built-in resource image does.
        Dim img As Bitmap
        For Each item As DataGridViewRow In DtvChapas.Rows
            img = My.Resources.image
            If System.IO.File.Exists(item.Cells(12).Value) Then
                img = Image.FromFile(item.Cells(12).Value)
            End If
            item.Cells(0).Value = img
        Next
    End Sub
    'FILTRAR CHAPAS
    Private Sub FiltrarChapas(Esp As Double)

        ' The grid will not hide the row holding the current cell, nor (under Mono) the row at the
        ' currency manager's position, so that position goes to a board of this thickness and the
        ' selection is cleared before the other rows are hidden.
        Dim cm As CurrencyManager = Me.BindingContext(DtvChapas.DataSource)
        ' The loop leaves the position on the last row of the requested thickness. If no row
        ' matches, the position stays where it was, and that row remains visible after filtering.
        For k As Integer = 0 To DtvChapas.Rows.Count - 1
            If CDbl(Replace(DtvChapas.Item(5, k).Value, ",", ".")) = Esp Then cm.Position = k
        Next
        DtvChapas.CurrentCell = Nothing
        Dim i As Integer
        Dim j As Integer
        'Substituindo a vírgula pelo ponto pra formatar valores decimais:

        Esp = Replace(Esp, ",", ".")
        Try
            ' Hides every row except the one at the currency position, going from the bottom up,
            ' then shows each row whose column 5, with commas replaced by dots, converts to Esp.
            ' For Esp 18 and boards of 15, 18 and 25, only the 18 row remains.
            For i = DtvChapas.Rows.Count - 1 To 0 Step -1
                If i <> cm.Position Then DtvChapas.Rows(i).Visible = False
            Next
            For j = 0 To DtvChapas.Rows.Count - 1
                If CDbl(Replace(DtvChapas.Item(5, j).Value, ",", ".")) = Esp Then
                    DtvChapas.Rows(j).Visible = True
                End If
            Next
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
        End Try

    End Sub

    ''' <summary>
    ''' Refills column 0 from each row's own path after the rows are reordered.
    ''' </summary>
    Private Sub DtvChapas_Sorted(ByVal sender As Object, ByVal e As EventArgs) Handles DtvChapas.Sorted
        ImgsChapas()
    End Sub

    'pega a chapa escolhida de acordo com a feita por ela.
    Private Sub DtvChapas_CellClick() Handles DtvChapas.CellClick
        Try
            ' Column 14 of the clicked board is compared with column 0 of Fitas, and each tape
            ' combo is set to the matching tape. This overrides tapes loaded by LerPeca, even on
            ' unchecked sides, though btnAltera saves only checked sides; with no match, the
            ' combos keep their selection.
            Dim i As Integer = DtvChapas.CurrentRow.Index
            Dim Chapa As String = LTrim(RTrim(DtvChapas.Item(14, i).Value))


            Dim sql As String = "SELECT * FROM dbo.Fitas"
            Dim cmd As SqlCommand
            Dim adp As SqlDataAdapter
            Dim ds As DataSet
            Dim row As DataRow

            cmd = New SqlCommand(sql, conexão)
            adp = New SqlDataAdapter(cmd)
            ds = New DataSet
            adp.Fill(ds, "Fitas")

            For Each row In ds.Tables("Fitas").Rows

                If Chapa = LTrim(RTrim(row(0).ToString)) Then
                    Cbf1.SelectedValue = row(0).ToString()
                    Exit For
                End If
            Next
            For Each row In ds.Tables("Fitas").Rows

                If Chapa = LTrim(RTrim(row(0).ToString)) Then
                    Cbf2.SelectedValue = row(0).ToString()
                    Exit For
                End If
            Next
            For Each row In ds.Tables("Fitas").Rows

                If Chapa = LTrim(RTrim(row(0).ToString)) Then
                    Cbf3.SelectedValue = row(0).ToString()
                    Exit For
                End If
            Next
            For Each row In ds.Tables("Fitas").Rows

                If Chapa = LTrim(RTrim(row(0).ToString)) Then
                    Cbf4.SelectedValue = row(0).ToString()
                    Exit For
                End If
            Next
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            MsgBox(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Having a DataError handler, even with an empty body, stops the grid from showing its default
    ''' error dialog when a cell value cannot be formatted or parsed.
    ''' </summary>
    Private Sub DtvOutros_DataError(sender As Object, e As DataGridViewDataErrorEventArgs) Handles DtvOutros.DataError
        If IsNothing(e) Then
        End If
    End Sub
End Class
