Imports System.Data.SqlClient
Imports System.Diagnostics
Imports System.IO
Imports System.Threading
Imports Orcamento
Imports Xunit

Public Class SqlFixture
    Inherits SqlServerFixture
    Public Shared ReadOnly Ex As String = Path.Combine(Root, "001_Orcamento", "example")
    ''' <summary>
    ''' Every call of the Sql helper opens a new connection with this string and signs in with
    ''' integrated Windows security.
    ''' </summary>
    Public Const Conn = "Data Source=(local); Initial Catalog=C:\ORCAMENTO\Orcamento.mdf;Integrated Security=True"

    ''' <summary>
    ''' xUnit builds this fixture once for every test class marked Collection("sql"), before the
    ''' first of their tests runs.
    ''' </summary>
    Public Sub New()
        MyBase.New("001_Orcamento")
        ' Relative paths now resolve against Root, which the base class sets.
        Environment.CurrentDirectory = Root
        ' The overwrite flag lets a second run copy the file over the one from the last run
        ' without an error.
        File.Copy(Path.Combine(Ex, "cynevextemp.txt"), Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "cynevextemp.txt"), True)
    End Sub
End Class

''' <summary>
''' xUnit shares one SqlFixture among the classes of this collection and runs those classes one
''' after another, never in parallel, so they never reseed the tables at the same moment.
''' </summary>
<CollectionDefinition("sql")> Public Class SqlCollection
    Implements ICollectionFixture(Of SqlFixture)
End Class

''' <summary>
''' xUnit makes a new instance for each test, so the constructor reseeds the tables and Dispose
''' tears down before and after every single test.
''' </summary>
<Collection("sql")> Public Class EditaTabelaTests
    Implements IDisposable
    ''' <summary>
    ''' rc starts at -1, so Ended's check for 0 fails if the host thread never got as far as storing
    ''' a return code.
    ''' </summary>
    Private host As Thread, rc As Integer = -1
    ''' <summary>
    ''' GetTempFileName creates an empty file with a unique name, so each test instance has its own
    ''' drawing file, and Dispose deletes it.
    ''' </summary>
    Private ReadOnly drawing As String = Path.GetTempFileName()

    ''' <summary>
    ''' The DELETE statements come first so that the inserts in the script don't pile up on rows
    ''' left by earlier tests or by the extra insert in the first test.
    ''' </summary>
    Public Sub New()
        ' Each test starts from the example data.
        Sql("DELETE FROM Pecas; DELETE FROM Chapas; DELETE FROM Fitas; DELETE FROM Revestimento; DELETE FROM Outros; DELETE FROM OutrosEscolhidosTabelas; DELETE FROM TabelasAjusteTipoPeca")
        Sql(File.ReadAllText(Path.Combine(SqlFixture.Ex, "dados.sql")))
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' The forms are copied to a list first, because closing a form changes
        ' Application.OpenForms during the loop. Reverse closes the newest forms first, so a
        ' dialog closes before the form under it.
        For Each f In Application.OpenForms.Cast(Of Form).Reverse().ToList()
            ' The forms belong to the host thread, so Close has to run there through Invoke, and
            ' only on forms still showing.
            If f.Visible Then f.Invoke(New MethodInvoker(AddressOf f.Close))
        Next
        ' host stays Nothing in tests that never call Run. Here the result of the join goes
        ' unchecked; Ended is where a test asserts that the thread finished.
        If host IsNot Nothing Then host.Join(10000)
        File.Delete(drawing)
    End Sub

    Private Shared Function Sql(text As String, ParamArray args As Object()) As DataTable
        Using c As New SqlConnection(SqlFixture.Conn), a As New SqlDataAdapter(text, c)
            For i = 0 To args.Length - 1
                a.SelectCommand.Parameters.AddWithValue("@p" & i, args(i))
            Next
            Dim t As New DataTable
            a.Fill(t)
            Return t
        End Using
    End Function

    ' Runs EditaTabela through the AutoCAD stand-in host for a drawing with these LISP symbols.
    Private Sub Run(ntela As String, Optional espessura As String = "1.8")
        ' The drawing has two lines separated by LF, "setq ntela <ntela>" and "setq espessura
        ' <espessura>", and espessura defaults to "1.8".
        File.WriteAllText(drawing, "setq ntela " & ntela & vbLf & "setq espessura " & espessura & vbLf)
        Dim dll = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Orcamento.dll")
        ' The host gets its own thread so the test thread stays free to wait for the forms and
        ' work them; rc takes Host.Run's return value when that thread ends.
        host = New Thread(Sub() rc = AutoCADHost.Host.Run({drawing, dll, "EditaTabela"}))
        ' Windows Forms needs a single-threaded apartment on the thread that runs its message loop
        ' and dialogs.
        host.SetApartmentState(ApartmentState.STA)
        host.Start()
    End Sub

    ''' <summary>
    ''' The loop tries up to 100 times with 100 ms between tries, about 10 seconds, until the first
    ''' row of DtvChapas has a value in its first cell. The form is returned even on timeout, so the
    ''' later asserts report what went wrong.
    ''' </summary>
    Private Function Editor() As Form
        ' Mono shows the form while its Load still runs; Prepara ends with the Preview images.
        Dim f = UI.WaitForm("Editor de Material")
        Assert.NotNull(f)
        For i = 1 To 100
            ' Each check goes through Get, so the grid is read on the thread that owns it.
            If [Get](f, Function() Ctl(f, "DtvChapas").Rows.Count > 0 AndAlso Ctl(f, "DtvChapas").Rows(0).Cells(0).Value IsNot Nothing) Then Return f
            Thread.Sleep(100)
        Next
        Return f
    End Function

    ''' <summary>
    ''' Find with searchAllChildren True also looks inside nested containers such as tab pages.
    ''' Index 0 throws when no control has the name. The result is typed Object, so callers use
    ''' .Rows or .Checked through late binding, with no casts.
    ''' </summary>
    Private Shared Function Ctl(f As Form, name As String) As Object
        Return f.Controls.Find(name, True)(0)
    End Function

    ''' <summary>
    ''' Invoke runs fn on the form's own thread, waits for it and returns its value, because
    ''' controls may only be touched from the thread that made them.
    ''' </summary>
    Private Shared Function [Get](f As Form, fn As Func(Of Object)) As Object
        Return f.Invoke(fn)
    End Function

    ''' <summary>
    ''' A test counts as finished only when the host thread ends within 10 seconds and returns 0.
    ''' </summary>
    Private Sub Ended()
        Assert.True(host.Join(10000))
        Assert.Equal(0, rc)
    End Sub

    Private Shared Function Piece(tipo As String, peca As String) As DataRow
        ' Rows(0) throws when no piece matches. When several rows match, the first one returned is
        ' used.
        Return Sql("SELECT * FROM Pecas WHERE Tipo = @p0 AND Peça = @p1", tipo, peca).Rows(0)
    End Function
    ' Job EditaTabela: the editor opens on the drawing's piece with its stored materials.
    <Fact> Sub EditaTabelaOpensThePieceWithItsMaterials()
        ' A second extra item without fixing type or distances.
        Sql("INSERT INTO OutrosEscolhidosTabelas (NomeTabela, Codigo, TipoMovel, Descricao, Peca, Valor, Quantidade) VALUES ('COZINHA1', ' O2', 'INF', 'Puxador', 'lateral', 20, 1)")
        Run("1")
        Dim f = Editor(), g = Ctl(f, "DtvChapas")
        ' With the default espessura "1.8", the thickness box is expected to show "18".
        Assert.Equal("COZINHA1|INF|Lateral|18", [Get](f, Function() String.Join("|", {"txtTabela", "txtTipo", "txtPeca", "txtEspessura"}.Select(Function(n) Ctl(f, n).Text))))
        Assert.Equal("C18C", [Get](f, Function() g.CurrentRow.Cells(1).Value))
        ' Only the three C18 boards are expected as visible rows; any other rows in the grid must
        ' be hidden.
        Assert.Equal("C18B,C18C,C18P", [Get](f, Function() String.Join(",", CType(g.Rows, IEnumerable).Cast(Of DataGridViewRow).Where(Function(r) r.Visible).Select(Function(r) r.Cells(1).Value))))
        ' Column 0 holds objects with a Width, the preview images, and rows 0 and 1 are told apart
        ' by their widths, 1 and 4.
        Assert.Equal("1,4", [Get](f, Function() g.Rows(0).Cells(0).Value.Width & "," & g.Rows(1).Cells(0).Value.Width))
        ' The expected state: outer coating checked with R3; inner coating unchecked; left edge
        ' checked with F3; top edge checked with F1; right and bottom edges unchecked.
        Assert.Equal("True R3|False|True F3|True F1|False|False", [Get](f, Function() Ctl(f, "chkExterno").Checked & " " & Ctl(f, "ListBox1").SelectedValue & "|" & Ctl(f, "chkInterno").Checked & "|" &
            Ctl(f, "chkEsquerda").Checked & " " & Ctl(f, "Cbf3").SelectedValue & "|" & Ctl(f, "chkAcima").Checked & " " & Ctl(f, "Cbf1").SelectedValue & "|" & Ctl(f, "chkDireita").Checked & "|" & Ctl(f, "chkAbaixo").Checked))
        ' Columns 0, 3, 4, 5 and 6 of each extra-item row are read. O1 comes from the seed data.
        ' The O2 row inserted above shows quantity 1, an empty fourth column and zeros.
        Assert.Equal("True 2: O1 2 NENHUM 0 0| O2 1  0 0", [Get](f, Function() Ctl(f, "chkOutros").Checked & " " & Ctl(f, "DtvOutros").Rows.Count & ":" & String.Join("|", CType(Ctl(f, "DtvOutros").Rows, IEnumerable).Cast(Of DataGridViewRow).Select(Function(r) String.Join(" ", {0, 3, 4, 5, 6}.Select(Function(c) r.Cells(c).Value))))))
        UI.Click(f, "Sair")
        Ended()
    End Sub

    ' Each code of TabelasAjusteTipoPeca shows its picker, and the piece picked is the one loaded.
    <Theory>
    <InlineData("2", "Tipo da Porta", "Porta Basculante", "", "TOT", "Porta Basculante")>
    <InlineData("3", "Peça da Caixa Moldura", "Prateleiras", "", "INF", "Prateleira")>
    <InlineData("4", "Peça do Interno", "Laterais", "", "INT", "Lateral Interna")>
    <InlineData("5", "Peça da Gaveta", "Traseira", "", "INF", "Traseira da Gaveta")>
    <InlineData("6", "Tipo da Gaveta", "Gaveta Interna", "Frente da Gaveta", "INT", "Frente da Gaveta Interna")>
    <InlineData("7", "Peça da Base", "Espelho", "", "INF", "Espelho")>
    <InlineData("8", "Tipo do Fundo da Gaveta", "Fundo da Gaveta Interna", "", "INT", "Fundo da Gaveta Interna")>
    Sub EachPickerLoadsThePiecePicked(ntela As String, picker As String, button As String, button2 As String, tipo As String, peca As String)
        ' ntela 2 to 8 each open the picker titled picker. ntela 6 then asks a second question,
        ' "Peça da Gaveta", which gets button2.
        Run(ntela)
        Assert.NotNull(UI.Answer(picker, button))
        If button2 <> "" Then Assert.NotNull(UI.Answer("Peça da Gaveta", button2))
        Dim f = Editor()
        Assert.Equal(tipo & "|" & peca, [Get](f, Function() Ctl(f, "txtTipo").Text & "|" & Ctl(f, "txtPeca").Text))
        UI.Click(f, "Sair")
        Ended()
    End Sub

    ''' <summary>
    ''' Cancelling either picker ends the host with return code 0 and no editor shown.
    ''' </summary>
    <Theory, InlineData("4", "Peça do Interno"), InlineData("5", "Peça da Gaveta")>
    Sub CancellingThePickerClosesTheEditor(ntela As String, picker As String)
        Run(ntela)
        Assert.NotNull(UI.Answer(picker, "Cancelar"))
        Ended()
    End Sub

    ''' <summary>
    ''' The two InlineData values are the ends of the range named in the method.
    ''' </summary>
    <Theory, InlineData("52"), InlineData("56")>
    Sub Ntela52To56ShowsTheNoticeAndCloses(ntela As String)
        Run(ntela)
        Assert.NotNull(UI.Answer("Em breve disponibilizaremos esta peça", "OK"))
        Ended()
    End Sub

    <Fact> Sub TableWithoutPecasRowSaysSoAndCloses()
        ' For ntela 10, the notice appears and the host ends.
        Run("10")
        Assert.NotNull(UI.Answer("Essa tabela não tem materiais alocados!", "OK"))
        Ended()
    End Sub

    ' Job Grave Alteração: board, coatings, edge bands and extra items go back to the database.
    <Fact> Sub GraveAlteracaoStoresTheChoices()
        Run("1")
        Dim f = Editor(), g = Ctl(f, "DtvChapas")
        f.Invoke(Sub()
                     ' Column 1 of row 0 is the C18B board, so this makes C18B the chosen board.
                     g.CurrentCell = g(1, 0)
                     Ctl(f, "chkInterno").Checked = True : Ctl(f, "ListBox2").SelectedValue = "R3"
                     Ctl(f, "chkAbaixo").Checked = True : Ctl(f, "Cbf2").SelectedValue = "F3"
                 End Sub)
        UI.Click(f, "Grave Alteração")
        Ended()
        Dim r = Piece("INF", "lateral")
        ' The stored values are compared with their padding as read back, for example " C18B " and
        ' "R3 ". FitaDir is expected empty because chkDireita stays unchecked.
        Assert.Equal(" C18B |R3 |R3 |F3|F1||F3|1", String.Join("|", {"Material", "RevestimentoExt", "RevestimentoInt", "FitaEsq", "FitaAcima", "FitaDir", "FitaAbaixo", "Outros"}.Select(Function(c) r(c))))
        ' Only O1 is expected to remain, with quantity 2 and ValorTotal 25. The constructor
        ' reseeds, so the O2 row inserted by the first test is gone.
        Dim o = Sql("SELECT Codigo, Quantidade, ValorTotal FROM OutrosEscolhidosTabelas").Rows
        Assert.Equal(" O1 2 25", o(0)(0) & " " & o(0)(1) & " " & o(0)(2))
        Assert.Equal(1, o.Count)
    End Sub

    ' INF fundo also saves the INT fundo row; INT prateleira also saves basei and topo.
    <Theory, InlineData("9", "", "INF fundo,INT fundo"), InlineData("4", "Prateleiras", "INT prateleira,INT basei,INT topo")>
    Sub GraveAlteracaoSpecialPieces(ntela As String, button As String, saved As String)
        Run(ntela)
        If button <> "" Then Assert.NotNull(UI.Answer("Peça do Interno", button))
        Dim f = Editor(), g = Ctl(f, "DtvChapas")
        ' Row 3 of the board grid holds C18P.
        f.Invoke(Sub() g.CurrentCell = g(1, 3))
        UI.Click(f, "Grave Alteração")
        Ended()
        ' Each entry in saved is "Tipo Peça"; "INT basei" is split into Tipo INT and Peça basei.
        For Each p In saved.Split(","c)
            Assert.Equal(" C18P ", Piece(p.Split(" "c)(0), p.Split(" "c)(1))("Material"))
        Next
        ' INT lateral keeps C18B, so the save changes only the rows listed in saved.
        Assert.Equal(" C18B ", Piece("INT", "lateral")("Material"))
    End Sub

    <Fact> Sub GraveWithoutABoardAsksForOneAndStaysOpen()
        ' With espessura "1.5", no row of the board grid is expected to be current.
        Run("1", "1.5")
        Dim f = Editor()
        Assert.Null([Get](f, Function() Ctl(f, "DtvChapas").CurrentRow))
        UI.Click(f, "Grave Alteração")
        Assert.NotNull(UI.Answer("Não há chapa selecionada para esta peça!", "OK"))
        ' The host thread still running shows the command did not end after the message.
        Assert.True(host.IsAlive)
        Assert.True(f.Visible)
        UI.Click(f, "Sair")
        Ended()
    End Sub

    ' Job extra items: Adicionar with a quantity, its messages for bad quantities, Deletar.
    <Fact> Sub AdicionarAndDeletarExtraItems()
        Run("1")
        Dim f = Editor(), g = Ctl(f, "DtvOutros")
        f.Invoke(Sub()
                     ' Tab 1 holds the extra items. O2 is chosen with a quantity of 3.
                     Ctl(f, "TabControl1").SelectedIndex = 1 : Ctl(f, "CbOutros").SelectedValue = "O2" : Ctl(f, "TextBox1").Text = "3"
                 End Sub)
        UI.Click(f, "Adicionar")
        ' The new row is index 1, after the seeded O1; its first four cells are code, description,
        ' value and quantity.
        Assert.Equal("O2 Puxador 20 3", [Get](f, Function() String.Join(" ", CType(g.Rows(1).Cells, IEnumerable).Cast(Of DataGridViewCell).Take(4).Select(Function(c) c.Value))))
        ' On this second click no new quantity has been typed, and the VAZIO message is expected.
        UI.Click(f, "Adicionar")
        Assert.NotNull(UI.Answer("Valor VAZIO Não é um valor inteiro válido!", "OK"))
        f.Invoke(Sub() Ctl(f, "TextBox1").Text = "x1")
        UI.Click(f, "Adicionar")
        Assert.NotNull(UI.Answer("x1 Não é um valor inteiro válido!", "OK"))
        ' Making row 0 current marks O1 for Deletar, which leaves O2 as the only row.
        f.Invoke(Sub() g.CurrentCell = g(0, 0))
        UI.Click(f, "Deletar")
        Assert.Equal("1 O2", [Get](f, Function() g.Rows.Count & " " & g.Rows(0).Cells(0).Value))
        ' Deletar on the emptied grid does nothing (Invoke lets the click's exception out).
        UI.Click(f, "Deletar")
        ' If the handler raised, Invoke would rethrow the exception on the test thread and the
        ' test would fail before the next assert.
        f.Invoke(Sub() Ctl(f, "Button2").PerformClick())
        Assert.Equal(0, [Get](f, Function() g.Rows.Count))
        UI.Click(f, "Sair")
        Ended()
    End Sub

    ' Job board pick: the four edge combos take the board's edge code when Fitas has it.
    <Theory, InlineData(1, "F2,F2,F2,F2"), InlineData(3, "F1,F1,F3,F1")>
    Sub ClickingABoardSetsTheEdgeCombos(row As Integer, edges As String)
        Run("1")
        Dim f = Editor(), g = Ctl(f, "DtvChapas")
        f.Invoke(Sub()
                     ' The current cell is set first so the handler sees this row as selected.
                     g.CurrentCell = g(2, row)
                     ' DataGridView has no public way to raise CellClick, so the protected
                     ' OnCellClick is called through reflection. That raises the event and runs
                     ' the form's handler, just as a real click would.
                     GetType(DataGridView).GetMethod("OnCellClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(g, {New DataGridViewCellEventArgs(2, row)})
                 End Sub)
        ' Row 1 sets all four combos to F2. Row 3 sets F3 only in Cbf3 and F1 in the others.
        Assert.Equal(edges, [Get](f, Function() String.Join(",", {"Cbf1", "Cbf2", "Cbf3", "Cbf4"}.Select(Function(n) Ctl(f, n).SelectedValue))))
        UI.Click(f, "Sair")
        Ended()
    End Sub

    <Fact> Sub AbreConexaoAndTestaTabela()
        Using m As New EditaMaterial
            ' conexão is shared across the class. It is closed first so AbreConexao is tested from
            ' a closed state; closing an already closed SqlConnection does not throw.
            EditaMaterial.conexão.Close()
            m.AbreConexao()
            Assert.Equal(ConnectionState.Open, EditaMaterial.conexão.State)
            Assert.True(m.testaTabela("Pecas"))
            ' Closing again leaves the shared connection closed for other tests.
            EditaMaterial.conexão.Close()
        End Using
    End Sub
End Class
