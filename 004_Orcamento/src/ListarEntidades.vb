' Exports the parts and modules of the active AutoCAD drawing to text files and tags a selection
' of entities as a named module. NMV writes the typed module name into the selected solids' DOMUS
' XData, block attributes and MText, groups them, and then runs LNV. LNV writes one line per
' listed solid or block to listaelementos.txt and the drawing's file name to projetoatual.txt,
' then runs LNM. LNM writes the module blocks, with their group names, to listamodulado.txt, and
' LTP opens the parts list. Skipping countertop ("tampo") pieces depends on a "Tampos" row read
' from SQL Server through the shared connection. Largura, Altura and Profundidade are class
' fields, so each entity reuses them as scratch values.
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.DatabaseServices
Imports Exception = Autodesk.AutoCAD.Runtime.Exception
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.ApplicationServices.Core
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.Colors
Imports Autodesk.AutoCAD.GraphicsInterface
Imports System.IO

Public Class ListarEntidades
    ''' <summary>
    ''' Set by Entidades to the drawing's file name, written to projetoatual.txt, then cleared by
    ''' both list commands.
    ''' </summary>
    Public nomeproj As String = Nothing
    Public nome As String = Nothing
    ''' <summary>
    ''' These fields hold text in every path. The solid path assigns doubles that VB converts to
    ''' strings, and the block paths store attribute text. Both read the values back with CDbl when
    ''' building an output line.
    ''' </summary>
    Public Largura As String = Nothing
    Public Profundidade As String = Nothing
    Public Altura As String = Nothing
    ''' <summary>
    ''' Entidades, NomearMovel and TabelasModulos each declare a local named registro that hides
    ''' this field, so none of them writes to it.
    ''' </summary>
    Public registro As String = Nothing
    ''' <summary>
    ''' Integrated Security connects with the current Windows account rather than a SQL login.
    ''' </summary>
    Public ConnString As String = "Data Source=(local); Initial Catalog=c:\Orcamento\Orcamento.mdf;Integrated Security=True"
    ''' <summary>
    ''' ConfigDescontos and ExisteMovel share this one connection object. The data adapter opens and
    ''' closes it on its own, and ExisteMovel opens and closes it explicitly.
    ''' </summary>
    Public conexão As New SqlClient.SqlConnection(ConnString)

    <CommandMethod("LTP")> _
    Private Sub Lista()
        ' The list opens in the system's file opener, xdg-open (Mono opens no document by itself).
        ' Nothing happens until LNV has written it.
        If File.Exists(My.Application.Info.DirectoryPath & "\listaelementos.txt") Then
            ' The path is wrapped in double quotes so that a directory containing spaces reaches
            ' the opener as a single argument.
            Process.Start("xdg-open", """" & My.Application.Info.DirectoryPath & "\listaelementos.txt""")
        End If
    End Sub

    <CommandMethod("LNV")> _
    Public Sub Entidades()
        Dim nome, AttNome, Command, Handle, Layer, Codigo, CodigoBloco, NomeBloco As String
        Dim projeto, layerxd, handlexd, nomexd, registro, tipomov, itemtampo As String
        ' These flags are declared once for the whole drawing rather than per entity. The code
        ' resets them at the Proximo label, and tampo is also reset after the block XData loop.
        Dim descontar, tampo, cancelar As Boolean
        Dim itemcodigo, dados As String()
        Dim linha As String = Nothing
        nome = Nothing
        descontar = False
        tampo = False
        cancelar = False
        dados = Nothing
        CodigoBloco = Nothing
        NomeBloco = Nothing
        Command = Nothing
        registro = Nothing
        tipomov = Nothing
        Handle = Nothing
        Layer = Nothing
        Dim X1 As Double = 0
        Dim y1 As Double = 0
        Dim z1 As Double = 0
        Dim PontoMax As New Point3d()
        Dim PtMin As Point3d = Nothing
        Dim X2 As Double = 0
        Dim Y2 As Double = 0
        Dim Z2 As Double = 0
        Dim itembloco As String = Nothing
        Dim tpi As String = Nothing

        ' The parts list is rebuilt from scratch on every run, so it only reflects the entities
        ' present now.
        If File.Exists(My.Application.Info.DirectoryPath & "\listaelementos.txt") Then
            File.Delete(My.Application.Info.DirectoryPath & "\listaelementos.txt")
        End If
        ' The writer stays open for the whole scan. Each listed entity adds one comma-separated
        ' line with fifteen columns.
        Dim Writer As New System.IO.StreamWriter(My.Application.Info.DirectoryPath & "\listaelementos.txt")

        Dim doc As Document = Core.Application.DocumentManager.MdiActiveDocument
        Dim ed As Editor = Core.Application.DocumentManager.MdiActiveDocument.Editor
        Dim db As Database = Core.Application.DocumentManager.MdiActiveDocument.Database
        ' GetFileName keeps the extension, so projetoatual.txt receives a value such as
        ' "cozinha.dwg".
        Me.nomeproj = IO.Path.GetFileName(db.Filename).ToString()

        If File.Exists(My.Application.Info.DirectoryPath & "\projetoatual.txt") Then
            File.Delete(My.Application.Info.DirectoryPath & "\projetoatual.txt")
        End If

        ' projetoatual.txt receives a single line, the drawing file name, after the scan finishes.
        Dim Writer2 As New System.IO.StreamWriter(My.Application.Info.DirectoryPath & "\projetoatual.txt")
        Using trx As Transaction = db.TransactionManager.StartTransaction()
            ' CurrentSpaceId is whichever space is active, model or paper, so only entities in
            ' that space are listed.
            Dim btr As BlockTableRecord = trx.GetObject(db.CurrentSpaceId, OpenMode.ForWrite)
            For Each OID As ObjectId In btr
                Dim ent As Entity = trx.GetObject(OID, OpenMode.ForRead)
                Dim bloco As String = ""
                Dim dados2D() As String
                Dim solido As Solid3d
                Dim resbuf2d As ResultBuffer
                Dim tv2d As TypedValue
                Dim tv1 As TypedValue
                Dim conta As Integer

                ' The solid's size comes from its bounding box, and its other columns come from
                ' the DOMUS string in its XData.
                If TypeOf ent Is Solid3d Then
                    Handle = ent.Handle.ToString()
                    Layer = ent.Layer.ToString()
                    solido = ent
                    resbuf2d = solido.XData
                    conta = 0
                    bloco = ""
                    dados2D = Nothing
                    ReDim dados2D(3)
                    tpi = Nothing
                    tipomov = Nothing
                    Largura = Nothing
                    Altura = Nothing
                    Profundidade = Nothing
                    Codigo = Nothing
                    projeto = Nothing
                    layerxd = Nothing
                    handlexd = Nothing
                    nomexd = Nothing
                    AttNome = Nothing
                    itembloco = Nothing
                    ' The string "1" is the registro default when the XData string has fewer than
                    ' ten fields.
                    registro = 1

                    ' This first pass only decides whether to skip the solid. A string starting
                    ' with "tampo" (any case) that follows a DOMUS_ORCA_NOME or DOMUS application
                    ' name jumps to Proximo, so nothing is written for it.
                    If Not IsNothing(resbuf2d) Then
                        For Each tv1 In resbuf2d
                            ' The Tampos setting is read from the database again for every typed
                            ' value. Only a stored value of 1 turns the countertop skip on.
                            If ConfigDescontos("Tampos") = 1 Then
                                'verirficação de definição de tampo
                                itemtampo = Nothing
                                itemcodigo = Nothing
                                If TypeOf tv1.Value Is String Then
                                    ' In XData, group code 1001 holds a registered application
                                    ' name and 1000 holds a string. The strings that follow an
                                    ' application name belong to it.
                                    If tv1.TypeCode = 1001 And tv1.Value = "DOMUS_ORCA_NOME" Then
                                        cancelar = True
                                    End If
                                    If tv1.TypeCode = 1000 And cancelar = True Then
                                        itemtampo = Trim(CStr(tv1.Value))
                                        ' For example, "Tampo;600;..." splits so that field 0
                                        ' lowercases to "tampo", which matches and skips the
                                        ' solid.
                                        itemcodigo = itemtampo.Split(";")
                                        If LCase(itemcodigo(0)) = "tampo" Then
                                            cancelar = False
                                            GoTo Proximo
                                        End If
                                    End If

                                    ' DOMUS sets the same cancelar flag, so a following string
                                    ' starting with "tampo" is caught by the check above, which
                                    ' tests cancelar.
                                    If tv1.TypeCode = 1001 And tv1.Value = "DOMUS" Then
                                        cancelar = True
                                    End If
                                    If tv1.TypeCode = 1000 And descontar = True Then
                                        itemtampo = Trim(CStr(tv1.Value))
                                        itemcodigo = itemtampo.Split(";")
                                        If LCase(itemcodigo(0)) = "tampo" Then
                                            cancelar = False
                                            GoTo Proximo
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    End If
                    'fim da definição de tampos

                    If Not IsNothing(resbuf2d) Then
                        ' This second pass parses the DOMUS string into columns. It only runs when
                        ' the first pass did not skip the solid.
                        For Each tv2d In resbuf2d
                            If TypeOf tv2d.Value Is String Then
                                If tv2d.TypeCode = 1001 And tv2d.Value = "DOMUS" Then
                                    ' descontar is a method-level flag. It is cleared after a listed
                                    ' type is handled and at the end of each entity, so it can stay
                                    ' set into later values of the same entity only.
                                    descontar = True
                                End If
                                ' Fields are separated by ";". Field 0 is the piece type and field
                                ' 1 is tpi, which NomearMovel overwrites with the module name.
                                If tv2d.TypeCode = 1000 And descontar = True Then
                                    dados2D = Split(CStr(tv2d.Value), ";")
                                    tipomov = dados2D(0)
                                    conta = dados2D.Count
                                    ' One field gives only the type, and two fields add tpi. More
                                    ' than two fields are read up to index 9, so such a string is
                                    ' expected to carry ten fields.
                                    If conta > 1 Then
                                        tpi = dados2D(1)
                                        If conta > 2 Then
                                            Codigo = dados2D(2)
                                            itembloco = dados2D(3)
                                            AttNome = dados2D(4)
                                            projeto = dados2D(5)
                                            layerxd = dados2D(6)
                                            handlexd = dados2D(7)
                                            nomexd = dados2D(8)
                                            registro = dados2D(9)
                                        End If
                                        ' A tpi field equal to "tpi" after trimming becomes
                                        ' "IRREGtpi" in the first output column.
                                        If Trim(tpi) = "tpi" Then
                                            tpi = "IRREG" & tpi
                                        End If
                                    End If
                                    ' Select Case compares strings exactly, so "Tampo" or "Porta"
                                    ' are not listed. Only these spellings are listed, and both
                                    ' "PAINEL" and "painel" are accepted.
                                    Select Case tipomov
                                        Case "TAMPO"
                                            bloco = tipomov
                                        Case "lateral"
                                            bloco = tipomov
                                        Case "PORTA"
                                            bloco = tipomov
                                        Case "GAVETA"
                                            bloco = tipomov
                                        Case "prateleira"
                                            bloco = tipomov
                                        Case "FUNDO"
                                            bloco = tipomov
                                        Case "topo"
                                            bloco = tipomov
                                        Case "BASE"
                                            bloco = tipomov
                                        Case "BOLEADO"
                                            bloco = tipomov
                                        Case "VIDRO"
                                            bloco = tipomov
                                        Case "PAINEL"
                                            bloco = tipomov
                                        Case "cc"
                                            bloco = tipomov
                                        Case "painel"
                                            bloco = tipomov
                                        Case Else
                                            bloco = ""
                                    End Select
                                    ' A solid with no bounding box gets no line. Its descontar
                                    ' flag is still cleared below.
                                    If bloco <> "" Then
                                        If solido.Bounds.HasValue Then
                                            PontoMax = solido.Bounds.Value.MaxPoint
                                            X1 = PontoMax.X
                                            y1 = PontoMax.Y
                                            z1 = PontoMax.Z
                                            PtMin = solido.Bounds.Value.MinPoint
                                            X2 = PtMin.X
                                            Y2 = PtMin.Y
                                            Z2 = PtMin.Z
                                            ' Width is the X extent, depth the Y extent and height
                                            ' the Z extent. For example, a max point of
                                            ' (600,550,720) and a min point of (0,0,0) give 600,
                                            ' 550 and 720.
                                            Largura = X1 - X2
                                            Profundidade = y1 - Y2
                                            Altura = z1 - Z2
                                            ' Columns: tpi, width, height, depth (in that order,
                                            ' two decimals), type, layer, handle, then the eight
                                            ' DOMUS fields from Codigo to registro.
                                            linha = tpi & "," & CDbl(Largura).ToString("0.00") & "," & CDbl(Altura).ToString("0.00") & "," & CDbl(Profundidade).ToString("0.00") & "," & tipomov & "," & Layer & "," & Handle & "," & Codigo & "," & itembloco & "," & AttNome & "," & projeto & "," & layerxd & "," & handlexd & "," & nomexd & "," & registro
                                            Writer.WriteLine(linha)
                                        End If
                                        ' Clearing here means only the first listed string after a
                                        ' DOMUS name is written. An unlisted type leaves the flag
                                        ' set, so the next string of the same solid is parsed too.
                                        descontar = False
                                    End If

                                End If
                            End If
                        Next tv2d
                    End If

                ElseIf LCase(ent.ToString) = LCase("Autodesk.AutoCAD.DatabaseServices.BlockReference") Then

                    ' A block reference takes its size and names from attributes rather than from
                    ' geometry, plus an optional DOMUS_ORCA_NOME XData string.
                    Handle = ent.Handle.ToString()
                    Layer = ent.Layer.ToString()

                    Dim blkRef As BlockReference = ent
                    Dim resbuf As ResultBuffer = blkRef.XData
                    Dim attColl As AttributeCollection = blkRef.AttributeCollection
                    Dim acGrpDict As DBDictionary = trx.GetObject(db.GroupDictionaryId, _
                                                                OpenMode.ForRead)
                    NomeBloco = Nothing
                    CodigoBloco = Nothing
                    tipomov = Nothing
                    Largura = Nothing
                    Altura = Nothing
                    Profundidade = Nothing
                    Codigo = Nothing
                    projeto = Nothing
                    layerxd = Nothing
                    handlexd = Nothing
                    nomexd = Nothing
                    AttNome = Nothing
                    itembloco = Nothing
                    registro = 1

                    nome = blkRef.Name

                    ' Blank attribute values are ignored, so an empty LARGURA keeps the value
                    ' Nothing from the reset above.
                    For Each objID As ObjectId In attColl
                        Dim attRef As AttributeReference = _
                                    CType(trx.GetObject(objID, _
                                        OpenMode.ForRead), AttributeReference)

                        If LTrim(RTrim(attRef.TextString)) <> "" Then
                            ' Tags match only in all-upper or all-lower case. A tag such as "Nome"
                            ' is not read.
                            If attRef.Tag = "NOME" Or attRef.Tag = "nome" Then
                                NomeBloco = attRef.TextString
                                ' A NOME of 2 to 5 characters that does not start with "np" or
                                ' "xx" marks a module. Module blocks skip this list and are
                                ' written by TabelasModulos instead. For example, "M01" is
                                ' skipped, while "np01" and "MODULO1" stay.
                                If NomeBloco.Length > 1 And NomeBloco.Length < 6 Then
                                    If LCase(NomeBloco.Substring(0, 2)) <> "np" And LCase(NomeBloco.Substring(0, 2)) <> "xx" Then
                                        GoTo Proximo
                                    End If
                                End If
                            ElseIf attRef.Tag = "CODIGO" Or attRef.Tag = "codigo" Then
                                CodigoBloco = attRef.TextString
                            ElseIf attRef.Tag = "LARGURA" Or attRef.Tag = "largura" Then
                                Largura = attRef.TextString
                            ElseIf attRef.Tag = "ALTURA" Or attRef.Tag = "altura" Then
                                Altura = attRef.TextString
                            ElseIf attRef.Tag = "PROFUNDIDADE" Or attRef.Tag = "profundidade" Then
                                Profundidade = attRef.TextString
                            End If
                        End If
                    Next objID
                    ' VB treats Nothing as equal to "" in this comparison, so blocks without a
                    ' non-blank CODIGO attribute are neither checked nor written.
                    If CodigoBloco <> "" Then
                        If ConfigDescontos("Tampos") = 1 Then
                            ' 'verirficação de definição de tampo
                            If Not IsNothing(resbuf) Then
                                itemtampo = Nothing
                                itemcodigo = Nothing
                                For Each tv1 In resbuf
                                    ' This block check mirrors the solid one: a "tampo" string
                                    ' after either application name skips the block.
                                    If ConfigDescontos("Tampos") = 1 Then
                                        If TypeOf tv1.Value Is String Then
                                            If tv1.TypeCode = 1001 And tv1.Value = "DOMUS_ORCA_NOME" Then
                                                cancelar = True
                                            End If
                                            If tv1.TypeCode = 1000 And cancelar = True Then
                                                itemtampo = Trim(CStr(tv1.Value))
                                                itemcodigo = itemtampo.Split(";")
                                                If LCase(itemcodigo(0)) = "tampo" Then
                                                    cancelar = False
                                                    GoTo Proximo
                                                End If
                                            End If

                                            If tv1.TypeCode = 1001 And tv1.Value = "DOMUS" Then
                                                cancelar = True
                                            End If
                                            If tv1.TypeCode = 1000 And descontar = True Then
                                                itemtampo = Trim(CStr(tv1.Value))
                                                itemcodigo = itemtampo.Split(";")
                                                If LCase(itemcodigo(0)) = "tampo" Then
                                                    cancelar = False
                                                    GoTo Proximo
                                                End If
                                            End If
                                        End If
                                    End If
                                Next tv1
                            End If
                        End If
                        'fim da definição de tampos
                    End If

                    ' This loop fills the XData columns from every string that follows
                    ' DOMUS_ORCA_NOME, so a later string overwrites an earlier one.
                    If CodigoBloco <> "" Then
                        If Not IsNothing(resbuf) Then
                            For Each tv2 As TypedValue In resbuf
                                If TypeOf tv2.Value Is String Then
                                    If tv2.TypeCode = 1001 And tv2.Value = "DOMUS_ORCA_NOME" Then
                                        tampo = True
                                    End If
                                    If tv2.TypeCode = 1000 And tampo = True Then
                                        dados = Split(CStr(tv2.Value), ";")
                                        tipomov = dados(0)
                                        ' More than one field is read up to index 8, so such a
                                        ' string is expected to carry nine fields. A single field
                                        ' sets only tipomov.
                                        If dados.Count > 1 Then
                                            Codigo = dados(1)
                                            itembloco = dados(2)
                                            AttNome = dados(3)
                                            projeto = dados(4)
                                            layerxd = dados(5)
                                            handlexd = dados(6)
                                            nomexd = dados(7)
                                            registro = dados(8)
                                        End If
                                    End If
                                End If
                            Next tv2
                            ' Resetting here keeps the DOMUS_ORCA_NOME flag from carrying over to
                            ' the next block, since Proximo does not clear it.
                            tampo = False
                        End If
                        ' Block lines use the NOME value in the first column and CODIGO in the
                        ' type column. The size attributes must parse as numbers for CDbl.
                        linha = NomeBloco & "," & CDbl(Largura).ToString("0.00") & "," & CDbl(Altura).ToString("0.00") & "," & CDbl(Profundidade).ToString("0.00") & "," & CodigoBloco & "," & Layer & "," & Handle & "," & Codigo & "," & itembloco & "," & AttNome & "," & projeto & "," & layerxd & "," & handlexd & "," & nomexd & "," & registro
                        Writer.WriteLine(linha)
                    End If

                End If
' Both skip paths land here. Only cancelar, descontar, Handle and Layer are reset per entity. tampo
' keeps its value.
Proximo:
                cancelar = False
                descontar = False
                Handle = Nothing
                Layer = Nothing
            Next

            ' The project name is written after the scan, and both files are closed before the
            ' transaction commits.
            Writer2.WriteLine(Me.nomeproj)
            Writer.Close()
            Writer2.Close()
            ' Clearing the name means the next run of NMV or LNV starts without the previous
            ' drawing's name.
            Me.nomeproj = vbNullString
            trx.Commit()
        End Using
        Writer2.Dispose()
        Writer.Dispose()
        ' Every LNV run, including the one started by NMV, also rebuilds listamodulado.txt.
        TabelasModulos()
    End Sub

    <CommandMethod("NMV")> _
    Public Sub NomearMovel()
        ' Exception is aliased at the top of the file to Autodesk.AutoCAD.Runtime.Exception, so
        ' only that type is caught and shown here.
        Try
            Dim FRM As New FrmNomeMod
            Dim Nomemovel As String = Nothing
            Dim opt As Integer = 0
            Dim desenho As String = Nothing
            Dim registro As String = Nothing
            Dim dominus As Boolean = False
            Dim nome, tampo, itembloco, Larg, prof, alt As String
            Dim doc As Document = Core.Application.DocumentManager.MdiActiveDocument
            Dim ed As Editor = Core.Application.DocumentManager.MdiActiveDocument.Editor
            Dim db As Database = Core.Application.DocumentManager.MdiActiveDocument.Database
            Dim ID1, ID2 As ObjectId
            Dim cont As String = ""
            Dim bloco As Boolean = False

            Using trs As Transaction = db.TransactionManager.StartTransaction
                ' The message asks the user to select the items that make up the irregular module
                ' before picking.
                MsgBox("Selecione os itens que compõem o módulo irreglar!", MsgBoxStyle.Information)
                Dim promptSelResult As PromptSelectionResult = _
                    ed.GetSelection()

                If promptSelResult.Status = PromptStatus.OK Then
                    ' FrmNomeMod is shown modally, and its first text box supplies the module
                    ' name.
                    FRM.ShowDialog()
                    Nomemovel = FRM.TextBox1.Text
                    ' Leaving here ends the Using block without Commit, so the transaction is
                    ' discarded and nothing changes.
                    If Nomemovel = "" Or Nomemovel = vbNullString Then
                        Exit Sub
                    End If

                    Dim selected As SelectionSet = promptSelResult.Value
                    Dim acBlkTb As BlockTable = _
                        trs.GetObject(db.BlockTableId, OpenMode.ForRead)
                    Dim acBlkTblRec As BlockTableRecord = _
                        trs.GetObject(acBlkTb(BlockTableRecord.ModelSpace), _
                                    OpenMode.ForRead)
                    Dim acGrpDict As DBDictionary = _
                        trs.GetObject(db.GroupDictionaryId, OpenMode.ForRead)
                    ' The module name becomes a selectable group, which TabelasModulos later reads
                    ' back through FindGroup.
                    Dim acRecGroup As Group = _
                        New Group(Nomemovel, True)
                    ' The dictionary was opened for read, so it must be upgraded before SetAt can
                    ' add the entry.
                    acGrpDict.UpgradeOpen()
                    ' The group is stored under the module name as its dictionary key.
                    ID1 = acGrpDict.SetAt(Nomemovel, acRecGroup)
                    trs.AddNewlyCreatedDBObject(acRecGroup, True)
                    ' Every selected object is opened for write, because its XData, attributes or
                    ' text may be rewritten.
                    For Each id As SelectedObject In selected
                        If Not IsDBNull(id) Then
                            Dim ent As Entity = CType( _
                                trs.GetObject(id.ObjectId, _
                                    OpenMode.ForWrite), Entity)
                            If Not IsDBNull(ent) Then


                                If TypeOf ent Is Solid3d Then
                                    Dim solido As Solid3d = ent
                                    Dim resbuf As ResultBuffer = solido.XData
                                    Dim resbuf2 As New ResultBuffer
                                    Dim conta As Integer = 0
                                    Dim tipomov As String = ""
                                    Dim MyString() As String
                                    ReDim MyString(3)
                                    Dim info As String = Nothing
                                    Dim fim1 As String = Nothing
                                    desenho = Nothing
                                    Larg = Nothing
                                    prof = Nothing
                                    alt = Nothing
                                    nome = Nothing
                                    itembloco = Nothing
                                    tampo = Nothing
                                    registro = 1

                                    If Not IsNothing(resbuf) Then
                                        For Each tv2d As TypedValue In resbuf
                                            ' Group codes are compared as text here, so "1001" is
                                            ' the application-name code and "1000" is a string
                                            ' value.
                                            If Trim(tv2d.TypeCode.ToString) = "1001" And Trim(CStr(tv2d.Value)) = "DOMUS" Then
                                                ' dominus is declared once for the whole selection.
                                                ' It is cleared only after a string with more than
                                                ' one field, so otherwise it carries over to the
                                                ' next solid.
                                                dominus = True
                                            End If
                                            If Trim(tv2d.TypeCode.ToString) = "1000" And dominus = True Then
                                                MyString = Split(CStr(tv2d.Value), ";")
                                                tipomov = MyString(0)
                                                conta = MyString.Count
                                                ' More than two fields are read up to index 9, so
                                                ' such a string is expected to have ten fields.
                                                ' Their positions are kept when rewritten.
                                                If conta > 1 Then
                                                    info = MyString(1)
                                                    If conta > 2 Then
                                                        desenho = MyString(2)
                                                        tampo = MyString(3)
                                                        itembloco = MyString(4)
                                                        Larg = MyString(5)
                                                        prof = MyString(6)
                                                        alt = MyString(7)
                                                        nome = MyString(8)
                                                        registro = MyString(9)
                                                    End If
                                                    dominus = False
                                                End If
                                                ' Field 1 is replaced by the module name whatever it
                                                ' held before. This is the value LNV later writes as
                                                ' the tpi column.
                                                info = Nomemovel
                                                ' For example, "PORTA;x;a;b;c;d;e;f;g;1" with the
                                                ' module "ARMARIO" becomes
                                                ' "PORTA;ARMARIO;a;b;c;d;e;f;g;1".
                                                fim1 = tipomov & ";" & info & ";" & desenho & ";" & tampo & ";" & itembloco & ";" & Larg & ";" & prof & ";" & alt & ";" & nome & ";" & registro
                                                Dim itens(1) As TypedValue
                                                itens(0) = New TypedValue(1001, "DOMUS")
                                                itens(1) = New TypedValue(1000, fim1)
                                                resbuf2 = New ResultBuffer(itens)
                                            End If

                                        Next tv2d
                                        ' The solid's XData is replaced by a buffer holding the
                                        ' DOMUS name and the single rebuilt string. If no DOMUS
                                        ' string was found, the buffer assigned is empty.
                                        solido.XData = resbuf2
                                    End If

                                ElseIf LCase(ent.ToString) = LCase("Autodesk.AutoCAD.DatabaseServices.BlockReference") Then
                                    ' For blocks, NOME takes the module name unless it marks a
                                    ' part. For parts, CODIGO gets the name instead.
                                    Dim blkRef As BlockReference = ent
                                    Dim attColl As AttributeCollection = blkRef.AttributeCollection
                                    Dim itemNome() As String
                                    itemNome = Nothing
                                    bloco = False

                                    For Each objID As ObjectId In attColl
                                        Dim attRef As AttributeReference = _
                                                CType(trs.GetObject(objID, _
                                                    OpenMode.ForWrite), AttributeReference)

                                        If attRef.Tag = "NOME" Or attRef.Tag = "nome" Then
                                            cont = attRef.TextString
                                            ' This check is case-sensitive, unlike the "np" test
                                            ' in LNV and LNM. A NOME of two or fewer characters,
                                            ' or one starting with "np", keeps its text and sets
                                            ' bloco.
                                            If cont.Length > 2 AndAlso Not cont.Substring(0, 2) = "np" Then
                                                attRef.TextString = Nomemovel
                                                bloco = False
                                            Else
                                                bloco = True
                                            End If
                                        End If
                                        ' CODIGO is only rewritten when it comes after a NOME that
                                        ' set bloco in the attribute collection's order.
                                        If bloco Then
                                            If attRef.Tag = "CODIGO" Or attRef.Tag = "codigo" Then
                                                itemNome = (attRef.TextString).Split(";")
                                                If itemNome.Count > 1 Then
                                                    ' The last ";" field is replaced. For example,
                                                    ' "ABC;X" becomes "ABC;ARMARIO", while a code with
                                                    ' no ";" becomes "IRREGULAR".
                                                    attRef.TextString = attRef.TextString.Substring(0, attRef.TextString.LastIndexOf(";")) & ";" & Nomemovel
                                                Else
                                                    attRef.TextString = "IRREGULAR"
                                                End If
                                            End If
                                        End If
                                    Next objID
                                    ' Resetting here keeps one block's NOME result from affecting
                                    ' the next block's CODIGO.
                                    bloco = False
                                ElseIf TypeOf ent Is MText Then

                                    Dim mtexto As MText = ent
                                    ' A selected MText takes the module name as its whole content.
                                    ' It is already in the drawing, so only a new one is appended.
                                    mtexto.Contents = Nomemovel
                                    If mtexto.ObjectId.IsNull Then
                                        acBlkTblRec.AppendEntity(mtexto)
                                        trs.AddNewlyCreatedDBObject(mtexto, True)
                                    End If
                                End If
                            End If
                            opt = opt + 1
                            ID2 = ent.ObjectId
                            ' Inserting at index 0 puts each entity at the front, so the group
                            ' lists them in reverse selection order.
                            acRecGroup.InsertAt(0, ID2)
                        End If
                    Next
                End If
                trs.Commit()
            End Using
            ' The lists are rebuilt after the commit, so they read the renamed XData and
            ' attributes.
            Entidades()
        Catch ex As Exception
            MsgBox(ex.Message & vbCrLf & ex.StackTrace)
        End Try
    End Sub

    <CommandMethod("LNM")> _
    Public Sub TabelasModulos()
        Dim nome, Codigo, itembloco, AttNome, registro, Command, Handle, Layer As String
        Dim modulo As String = Nothing
        Dim doc As Document = Core.Application.DocumentManager.MdiActiveDocument
        Dim ed As Editor = Core.Application.DocumentManager.MdiActiveDocument.Editor
        Dim db As Database = Core.Application.DocumentManager.MdiActiveDocument.Database
        nome = Nothing
        Codigo = Nothing
        itembloco = Nothing
        AttNome = Nothing
        registro = Nothing
        Command = Nothing
        Handle = Nothing
        Layer = Nothing
        ' StreamWriter overwrites listamodulado.txt, so each run replaces the previous module
        ' list.
        Dim Writer As New System.IO.StreamWriter(My.Application.Info.DirectoryPath & "\listamodulado.txt")
        Using trx As Transaction = db.TransactionManager.StartTransaction
            ' Only the current space is scanned, the same space Entidades lists.
            Dim btr As Autodesk.AutoCAD.DatabaseServices.BlockTableRecord _
            = CType(trx.GetObject(db.CurrentSpaceId, OpenMode.ForWrite),  _
            Autodesk.AutoCAD.DatabaseServices.BlockTableRecord)

            For Each OID As ObjectId In btr
                Dim ent As Entity = CType(trx.GetObject(OID, OpenMode.ForRead), Entity)

                ' Solids are ignored here, and only block references can be modules.
                If TypeOf ent Is Solid3d Then

                ElseIf TypeOf ent Is BlockReference Then

                    Dim blkRef As BlockReference = CType(ent, BlockReference)
                    Dim attColl As AttributeCollection = blkRef.AttributeCollection
                    itembloco = Nothing
                    Codigo = Nothing
                    Command = Nothing
                    Largura = Nothing
                    Altura = Nothing
                    Profundidade = Nothing
                    registro = 1
                    nome = blkRef.Name

                    For Each objID As ObjectId In attColl
                        ' DoEvents lets AutoCAD process pending window messages while long
                        ' attribute lists are read.
                        System.Windows.Forms.Application.DoEvents()
                        Dim attRef As AttributeReference = _
                            CType(trx.GetObject(objID, OpenMode.ForRead), _
                            AttributeReference)
                        If LTrim(RTrim(attRef.TextString)) <> "" Then
                            If attRef.Tag = "NOME" Or attRef.Tag = "nome" Then
                                ' Here NOME goes into itembloco, which feeds the module filter
                                ' below, rather than being written out.
                                itembloco = attRef.TextString
                            ElseIf attRef.Tag = "CODIGO" Or attRef.Tag = "codigo" Then
                                Codigo = attRef.TextString
                            ElseIf attRef.Tag = "LARGURA" Or attRef.Tag = "largura" Then
                                Largura = attRef.TextString
                            ElseIf attRef.Tag = "ALTURA" Or attRef.Tag = "altura" Then
                                Altura = attRef.TextString
                            ElseIf attRef.Tag = "PROFUNDIDADE" Or attRef.Tag = "profundidade" Then
                                Profundidade = attRef.TextString
                            End If

                        End If
                    Next objID


                    If Codigo <> "" Then
                        ' This is the complement of LNV's skip rule. Only a NOME of 2 to 5
                        ' characters not starting with "np" or "xx" (any case) is written, and
                        ' only when CODIGO is non-blank.
                        If Not IsNothing(itembloco) AndAlso itembloco.Length > 1 AndAlso itembloco.Length < 6 AndAlso LCase(itembloco.Substring(0, 2)) <> "np" AndAlso LCase(itembloco.Substring(0, 2)) <> "xx" Then
                            ' For example, NOME "M01", CODIGO "ARM1" and sizes 600/720/550 in
                            ' group "COZINHA" give "COZINHA,600.00,720.00,550.00,ARM1". With no
                            ' group, the first column is empty.
                            modulo = FindGroup(ent, db) & "," & CDbl(Largura).ToString("0.00") & "," & CDbl(Altura).ToString("0.00") & "," & CDbl(Profundidade).ToString("0.00") & "," & Codigo
                            Writer.WriteLine(modulo)
                        End If
                    End If
                End If

                Handle = Nothing
                Layer = Nothing

            Next
            Writer.Close()

            ' Clears the drawing name set by Entidades when LNM runs as part of LNV.
            Me.nomeproj = vbNullString
            trx.Commit()
        End Using
        Writer.Dispose()
    End Sub

    ''' <summary>
    ''' Looks up a setting by name in dbo.Parametros. It returns the integer in the third column of
    ''' the first row whose trimmed first column equals codigo. If no row matches, or after a caught
    ''' error reported by a message, it returns 0.
    ''' </summary>
    Public Function ConfigDescontos(ByVal codigo As String) As Integer
        Dim config As Integer = 0
        Dim query As String = "SELECT * FROM dbo.Parametros"
        Try
            Dim command As New SqlClient.SqlCommand(query, Me.conexão)
            Dim adapter As New SqlClient.SqlDataAdapter(command)
            Dim ds As New DataSet()
            ' Fill opens the connection if it is closed and closes it again afterwards, so no
            ' explicit Open is needed.
            adapter.Fill(ds, "Parametros")
            For Each linha As DataRow In ds.Tables("Parametros").Rows
                ' The name match is exact and case-sensitive, after trimming only the stored
                ' value.
                If LTrim(RTrim((linha(0)).ToString)) = codigo Then
                    config = CInt(linha(2).ToString)
                    Return config
                End If
            Next
        Catch ex As Exception
            MsgBox(ex.Message & ": Não existeo parâmetro " & codigo)
        End Try

        config = 0
        Return config
    End Function

    ''' <summary>
    ''' Returns the name of the first group that contains the entity, or "" if there is none or a
    ''' caught error occurs.
    ''' </summary>
    Public Function FindGroup(ByVal ent As Entity, ByVal db As Database) As String

        Dim strGroupName As String = ""

        Try
            ' A separate transaction is started inside the caller's one. It only reads, so
            ' disposing it without Commit changes nothing.
            Using tm As Transaction = db.TransactionManager.StartTransaction()

                ' A group registers itself as a persistent reactor on each of its entities, so the
                ' group is found among these IDs.
                Dim ids As ObjectIdCollection = ent.GetPersistentReactorIds()

                Dim isAGroup As Boolean = False
                For Each id As ObjectId In ids

                    Dim dbo As DBObject = tm.GetObject(id, OpenMode.ForRead)
                    If TypeOf dbo Is Group Then
                        Dim grp As Group = TryCast(dbo, Group)
                        isAGroup = True
                        strGroupName = grp.Name
                        ' Only the first group found is used, so an entity in several groups
                        ' reports just one name.
                        Exit For
                    End If
                Next

            End Using
        Catch ex As Exception

        End Try

        Return strGroupName

    End Function
    ''' <summary>
    ''' Reports whether nome matches any value in the Codigo column of dbo.CodigoTipo, ignoring case
    ''' and surrounding spaces in the stored value.
    ''' </summary>
    Public Function ExisteMovel(ByVal nome As String) As Boolean
        Dim Existe As Boolean = False
        Dim query As String = "SELECT Codigo,Tipo FROM dbo.CodigoTipo"
        ' Closing first lets Open succeed even if the shared connection was left open. Close on a
        ' closed connection does nothing.
        Me.conexão.Close()
        Me.conexão.Open()
        Dim command As SqlClient.SqlCommand = Me.conexão.CreateCommand
        Dim reader As SqlClient.SqlDataReader
        command.CommandText = query
        reader = command.ExecuteReader
        If reader.HasRows Then
            Do While reader.Read
                ' Only the stored code is trimmed, so a nome with leading or trailing spaces never
                ' matches.
                If LCase(LTrim(RTrim(reader(0).ToString))) = LCase(nome) Then
                    Existe = True
                    Exit Do
                End If
            Loop
        End If
        ' Closing the connection also ends the open data reader.
        Me.conexão.Close()
        Return Existe
    End Function
End Class
