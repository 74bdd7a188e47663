Imports System.Data.SqlClient
Imports System.Diagnostics
Imports System.IO
Imports System.Linq
Imports System.Threading
Imports Autodesk.AutoCAD.DatabaseServices
Imports Orcamento
Imports Xunit

Public Class SqlFixture
    Inherits SqlServerFixture
    ''' <summary>
    ''' Holds the example drawing and the dados.sql seed script.
    ''' </summary>
    Public Shared ReadOnly Ex As String = Path.Combine(Root, "004_Orcamento", "example")

    Public Sub New()
        MyBase.New("004_Orcamento")
    End Sub
End Class

''' <summary>
''' xUnit makes one SqlFixture for all classes in this collection and runs them one after another.
''' </summary>
<CollectionDefinition("sql")> Public Class SqlCollection
    Implements ICollectionFixture(Of SqlFixture)
End Class

<Collection("sql")> Public Class ListarTests
    ''' <summary>
    ''' The host runs the command from here, and the tests read its list files from the same folder.
    ''' </summary>
    Private Shared ReadOnly Dir As String = AppDomain.CurrentDomain.BaseDirectory
    ''' <summary>
    ''' A new instance comes with every test; Sql runs its statements on this instance's conexão.
    ''' </summary>
    Private ReadOnly L As New ListarEntidades

    Public Sub New()
        ' The tables are emptied before reseeding, so the rows of a previous test are not doubled.
        Sql("DELETE FROM Parametros; DELETE FROM CodigoTipo")
        Sql(File.ReadAllText(Path.Combine(SqlFixture.Ex, "dados.sql")))
        ' Output files are deleted so a test sees only what its own run wrote. Lines then returns
        ' Nothing for any file the command did not write.
        For Each f In {"listaelementos.txt", "listamodulado.txt", "projetoatual.txt", "opened"}
            File.Delete(Path.Combine(Dir, f))
        Next
    End Sub

    Private Sub Sql(text As String, ParamArray args As Object())
        ' The connection is opened just for this one statement and closed right after; parameters
        ' are bound as @p0, @p1 and so on.
        Using c As New SqlCommand(text, L.conexão)
            For i = 0 To args.Length - 1
                c.Parameters.AddWithValue("@p" & i, args(i))
            Next
            L.conexão.Open()
            c.ExecuteNonQuery()
            L.conexão.Close()
        End Using
    End Sub

    ' Runs the command as the AutoCAD stand-in host does, on the example drawing (or edit of it);
    ' answer runs on the test thread meanwhile, to answer the dialogs.
    Private Shared Function Run(cmd As String, Optional edit As Func(Of String, String) = Nothing, Optional answer As Action = Nothing) As Integer
        ' rc stays -1 until the host returns.
        Dim d = Path.Combine(Dir, "desenho.txt"), rc = -1
        Dim text = File.ReadAllText(Path.Combine(SqlFixture.Ex, "cozinha.txt"))
        ' edit gets the example drawing's text and returns the text to write, for example with an
        ' extra block line appended.
        File.WriteAllText(d, If(edit Is Nothing, text, edit(text)))
        ' The host thread needs a single-threaded apartment for its forms.
        Dim t As New Thread(Sub() rc = AutoCADHost.Host.Run({d, Path.Combine(Dir, "Orcamento.dll"), cmd}))
        t.SetApartmentState(ApartmentState.STA)
        t.Start()
        ' answer runs while the host thread is still working, so it can reply to the host's
        ' dialogs before the join.
        If answer IsNot Nothing Then answer()
        ' The command gets up to 60 seconds to finish.
        Assert.True(t.Join(60000))
        Return rc
    End Function

    Private Shared Function Lines(name As String) As String()
        Dim f = Path.Combine(Dir, name)
        ' Nothing, not an empty array, marks a file the command never wrote.
        Return If(File.Exists(f), File.ReadAllLines(f), Nothing)
    End Function

    Private Shared Function Db() As Database
        ' Returns the database of whichever drawing is active, which is the last one the host
        ' opened.
        Return Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.Database
    End Function

    Private Shared Function Ents() As List(Of Entity)
        Dim db = ListarTests.Db()
        Using tr = db.TransactionManager.StartTransaction()
            ' ToList reads every entity in the current space before the transaction is disposed.
            ' The transaction is never committed, so it is used only to read.
            Return CType(tr.GetObject(db.CurrentSpaceId, OpenMode.ForRead), BlockTableRecord).Select(Function(i) CType(tr.GetObject(i, OpenMode.ForRead), Entity)).ToList()
        End Using
    End Function

    <Theory, InlineData(1), InlineData(0)>
    Public Sub LNV_ListsSolidsAndAttributedBlocks_TopsOnlyWithTampos0(tampos As Integer)
        ' The parameter value is stored as text, "1" or "0".
        Sql("UPDATE Parametros SET Valor = @p0 WHERE Codigo = 'Tampos'", tampos.ToString())
        Assert.Equal(0, Run("LNV"))
        Dim expected As New List(Of String) From {
            "M01,18.00,720.00,550.00,lateral,MOVEIS,23,,,,,,,,1",
            "M01,564.00,700.00,18.00,PORTA,MOVEIS,24,P01,porta,NOME,cozinha,MOVEIS,2A,Porta 1,3",
            "np01,128.00,20.00,30.00,PUX;128,FERRAGENS,2C,PUX128,item,NOME,cozinha,FERRAGENS,3F,Puxador,1"}
        ' With Tampos 0, the tops are listed: a TAMPO solid at index 2 and a TMP block at the end.
        If tampos = 0 Then
            expected.Insert(2, "IRREGtpi,600.00,30.00,550.00,TAMPO,TAMPOS,25,,,,,,,,1")
            expected.Add("np02,600.00,30.00,550.00,TMP;1,TAMPOS,32,TMP1,tampo,NOME,cozinha,TAMPOS,4A,Tampo,1")
        End If
        Assert.Equal(expected, Lines("listaelementos.txt"))
        ' The project file holds the name of the drawing file.
        Assert.Equal({"cozinha.dwg"}, Lines("projetoatual.txt"))
        Assert.Equal({",600.00,720.00,350.00,AER;60;M01"}, Lines("listamodulado.txt"))
    End Sub

    <Fact> Public Sub LNM_ListsModuleBlocksWithGroupSizesAndCode()
        ' The appended block uses code BX, which ExisteMovel doesn't find, and the module list is
        ' expected unchanged.
        Assert.Equal(0, Run("LNM", Function(t) t & "block MOD_BAIXO|MOVEIS|NOME=xx1|CODIGO=BX;80" & vbLf))
        Assert.Equal({",600.00,720.00,350.00,AER;60;M01"}, Lines("listamodulado.txt"))
        ' LNM writes only the module list, so the element list stays absent.
        Assert.Null(Lines("listaelementos.txt"))
    End Sub

    Private Shared Sub NameModule(name As String, button As String)
        Assert.NotNull(UI.Answer("Selecione os itens", "OK"))
        Dim f = UI.WaitForm("Nome do M")
        ' Controls("TextBox1") searches only the form's direct children. The text is set on the
        ' form's thread.
        f.Invoke(New MethodInvoker(Sub() f.Controls("TextBox1").Text = name))
        UI.Click(f, button)
    End Sub

    <Fact> Public Sub NMV_GroupsPickedItemsUnderTheNameRewritesThemAndRelists()
        Assert.Equal(0, Run("NMV", answer:=Sub() NameModule("M02", "OK")))
        ' The picked lateral now belongs to M02 instead of M01.
        Assert.Equal("M02,18.00,720.00,550.00,lateral,MOVEIS,23,,,,,,,,1", Lines("listaelementos.txt")(0))
        ' The item's code is expected as PUX;M02; under LNV the same item shows PUX;128.
        Assert.Contains("np01,128.00,20.00,30.00,PUX;M02,FERRAGENS,2C,PUX128,item,NOME,cozinha,FERRAGENS,3F,Puxador,1", Lines("listaelementos.txt"))
        ' Only the module name column changes; the AER;60;M01 code is kept.
        Assert.Equal({"M02,600.00,720.00,350.00,AER;60;M01"}, Lines("listamodulado.txt"))
        Assert.Equal("M02", Ents().OfType(Of MText).Single().Contents)
    End Sub

    <Fact> Public Sub NMV_CancelledNameOrNoSelectionChangesNothingInTheDrawing()
        Assert.Equal(0, Run("NMV", answer:=Sub() NameModule("M02", "Cancelar")))
        ' The last XData value of the first entity still names M01.
        Assert.Equal("lateral;M01", Ents()(0).XData.Cast(Of TypedValue)().Last().Value)
        Assert.Equal("M01", Ents().OfType(Of MText).Single().Contents)
        Assert.Null(Lines("listaelementos.txt"))
        ' With nothing picked no name is asked; the lists are rewritten unchanged.
        Assert.Equal(0, Run("NMV", Function(t) t.Replace("*", ""), Sub()
                                                                      Assert.NotNull(UI.Answer("Selecione os itens", "OK"))
                                                                      Assert.Null(UI.WaitForm("Nome do M", 1000))
                                                                  End Sub))
        Assert.Equal("M01,18.00,720.00,550.00,lateral,MOVEIS,23,,,,,,,,1", Lines("listaelementos.txt")(0))
    End Sub

    <Fact> Public Sub LTP_OpensTheListThroughTheOpener_NothingWithoutIt()
        Dim bin = Path.Combine(Dir, "opener")
        Directory.CreateDirectory(bin)
        ' The script writes its first argument to the file "opened", so the test can see which
        ' path was passed to it.
        File.WriteAllText(Path.Combine(bin, "xdg-open"), "#!/bin/sh" & vbLf & "printf %s ""$1"" > """ & Path.Combine(Dir, "opened") & """" & vbLf)
        Process.Start("chmod", "+x " & Path.Combine(bin, "xdg-open")).WaitForExit()
        ' The folder goes at the front of PATH, so this xdg-open is found before any other. The
        ' separator is the colon.
        Environment.SetEnvironmentVariable("PATH", bin & ":" & Environment.GetEnvironmentVariable("PATH"))
        Assert.Equal(0, Run("LTP"))
        ' Without listaelementos.txt, no open is expected even after half a second.
        Thread.Sleep(500)
        Assert.False(File.Exists(Path.Combine(Dir, "opened")))
        File.WriteAllText(Path.Combine(Dir, "listaelementos.txt"), "x")
        Assert.Equal(0, Run("LTP"))
        ' The second run waits up to 5 seconds, 50 tries at 100 ms, for the script to write its
        ' file.
        For i = 1 To 50
            If File.Exists(Path.Combine(Dir, "opened")) Then Exit For
            Thread.Sleep(100)
        Next
        ' The expected argument is the folder without its trailing "/", followed by a backslash
        ' and the file name. For Dir "/t/bin/" that gives "/t/bin\listaelementos.txt".
        Assert.Equal(Dir.TrimEnd("/"c) & "\listaelementos.txt", File.ReadAllText(Path.Combine(Dir, "opened")))
    End Sub

    <Fact> Public Sub ExisteMovel_FindsCodeInAnyCase_NotMissingOne()
        ' "aer" matches the AER code, so the lookup ignores case.
        Assert.True(L.ExisteMovel("aer"))
        Assert.True(L.ExisteMovel("PUX"))
        Assert.False(L.ExisteMovel("BX"))
    End Sub

    <Fact> Public Sub ConfigDescontos_GivesTheValue_0ForMissing()
        ' Tampos comes from the seed as 1, and Descontos gives 0.
        Assert.Equal(1, L.ConfigDescontos("Tampos"))
        Assert.Equal(0, L.ConfigDescontos("Descontos"))
    End Sub

    <Fact> Public Sub FindGroup_GivesTheEntitysGroup_EmptyWhenNone()
        Autodesk.AutoCAD.ApplicationServices.Core.Application.OpenDrawing(Path.Combine(SqlFixture.Ex, "cozinha.txt"))
        Dim es = Ents(), db = ListarTests.Db()
        Using tr = db.TransactionManager.StartTransaction()
            ' The group itself is unnamed. FindGroup is expected to give back the dictionary key,
            ' "G1".
            Dim g As New Group("", True)
            CType(tr.GetObject(db.GroupDictionaryId, OpenMode.ForWrite), DBDictionary).SetAt("G1", g)
            g.InsertAt(0, es(1).ObjectId)
            ' The commit makes the group visible to FindGroup, which reads the database on its
            ' own.
            tr.Commit()
        End Using
        Assert.Equal("G1", L.FindGroup(es(1), db))
        Assert.Equal("", L.FindGroup(es(0), db))
    End Sub
End Class
