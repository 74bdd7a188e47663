' AutoCAD stand-in: the drawing (document, database, entities, groups, selection) that the plug-ins read and change.
' Core.Application.OpenDrawing(path) reads the drawing file the host was given. Besides the host's lines
' (setq, defun, # comments) it takes these, fields split by "|"; a leading "*" marks an entity the user's
' selection picks (with none marked, GetSelection answers as a cancel):
'   file C:\Projetos\cozinha.dwg                        the drawing's file name (default Drawing1.dwg)
'   solid LAYER|minX,minY,minZ|maxX,maxY,maxZ|XDATA...   a 3D solid with its bounds
'   block NAME|LAYER|TAG=text...|XDATA...               a block reference with its attributes
'   mtext LAYER|contents
' XDATA is CODE=value: 1001=APPNAME starts an application's data, 1040-1042 are numbers, 1070/1071 integers,
' other codes text. Changes live while the host runs; the file is not written back.
Imports System.Collections.Generic
Imports System.Globalization
Imports System.Linq
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry

Namespace Autodesk.AutoCAD.ApplicationServices
    Public NotInheritable Class Application
    End Class

    Public Class Document
        Public ReadOnly Property Database As Database
        Public ReadOnly Property Editor As Editor
        Friend Sub New(db As Database)
            Database = db
            Editor = New Editor(db)
        End Sub
    End Class

    Public Class DocumentCollection
        Public Property MdiActiveDocument As Document
    End Class
End Namespace

Namespace Autodesk.AutoCAD.ApplicationServices.Core
    Public NotInheritable Class Application
        Public Shared ReadOnly Property DocumentManager As New DocumentCollection

        Public Shared Sub OpenDrawing(ByVal path As String)
            DocumentManager.MdiActiveDocument = New Document(New Database(path))
        End Sub
    End Class
End Namespace

Namespace Autodesk.AutoCAD.Geometry
    Public Structure Point3d
        Public Shared ReadOnly Origin As New Point3d(0, 0, 0)
        Public ReadOnly Property X As Double
        Public ReadOnly Property Y As Double
        Public ReadOnly Property Z As Double
        Public Sub New(x As Double, y As Double, z As Double)
            Me.X = x : Me.Y = y : Me.Z = z
        End Sub
    End Structure
End Namespace

Namespace Autodesk.AutoCAD.EditorInput
    Public Enum PromptStatus
        Cancel = -5002
        OK = 5100
    End Enum

    Public Class Editor
        Private ReadOnly db As Database
        Friend Sub New(db As Database)
            Me.db = db
        End Sub

        ' The user's pick is the drawing file's marked entities; none marked is a cancelled prompt.
        Public Function GetSelection() As PromptSelectionResult
            If db.Picked.Count = 0 Then Return New PromptSelectionResult(PromptStatus.Cancel, Nothing)
            Return New PromptSelectionResult(PromptStatus.OK, New SelectionSet(db.Picked.Select(Function(i) New SelectedObject(i)).ToList()))
        End Function
    End Class

    Public Class PromptSelectionResult
        Public ReadOnly Property Status As PromptStatus
        Public ReadOnly Property Value As SelectionSet
        Friend Sub New(s As PromptStatus, v As SelectionSet)
            Status = s : Value = v
        End Sub
    End Class

    Public Class SelectionSet
        Inherits ObjectModel.ReadOnlyCollection(Of SelectedObject)
        Friend Sub New(items As IList(Of SelectedObject))
            MyBase.New(items)
        End Sub
    End Class

    Public Class SelectedObject
        Public ReadOnly Property ObjectId As ObjectId
        Friend Sub New(id As ObjectId)
            ObjectId = id
        End Sub
    End Class
End Namespace

Namespace Autodesk.AutoCAD.DatabaseServices
    Public Enum OpenMode
        ForRead = 0
        ForWrite = 1
        ForNotify = 2
    End Enum

    Public Structure Handle
        Public ReadOnly Property Value As Long
        Friend Sub New(v As Long)
            Value = v
        End Sub
        Public Overrides Function ToString() As String
            Return Value.ToString("X")
        End Function
    End Structure

    Public Structure ObjectId
        Friend ReadOnly Obj As DBObject
        Friend Sub New(o As DBObject)
            Obj = o
        End Sub
        Public ReadOnly Property IsNull As Boolean
            Get
                Return Obj Is Nothing
            End Get
        End Property
    End Structure

    Public Class ObjectIdCollection
        Inherits ObjectModel.Collection(Of ObjectId)
    End Class

    Public Structure Extents3d
        Public ReadOnly Property MinPoint As Point3d
        Public ReadOnly Property MaxPoint As Point3d
        Public Sub New(min As Point3d, max As Point3d)
            MinPoint = min : MaxPoint = max
        End Sub
    End Structure

    Public Class Database
        Public ReadOnly Property Filename As String = "Drawing1.dwg"
        Public ReadOnly Property BlockTableId As ObjectId
        Public ReadOnly Property CurrentSpaceId As ObjectId
        Public ReadOnly Property GroupDictionaryId As ObjectId
        Public ReadOnly Property TransactionManager As New TransactionManager
        Friend ReadOnly Picked As New List(Of ObjectId)
        Private lastHandle As Long = &H1F

        Friend Sub New(path As String)
            Dim bt As New BlockTable, ms As New BlockTableRecord
            BlockTableId = Add(bt)
            CurrentSpaceId = Add(ms)
            GroupDictionaryId = Add(New DBDictionary)
            bt.Ids(BlockTableRecord.ModelSpace) = CurrentSpaceId
            ms.IsWriteEnabled = True
            For Each line In IO.File.ReadAllLines(path)
                Dim t = line.Trim(), pick = t.StartsWith("*")
                If pick Then t = t.Substring(1)
                Dim kind = t.Split(" "c)(0), f = t.Substring(kind.Length).Split("|"c).Select(Function(s) s.Trim()).ToList()
                Dim e As Entity = Nothing, n = 2
                Select Case kind
                    Case "file" : Filename = f(0)
                    Case "solid" : e = New Solid3d With {.Box = New Extents3d(Pt(f(1)), Pt(f(2)))} : n = 3
                    Case "block" : e = New BlockReference With {.Name = f(0)} : f.RemoveAt(0) : n = 1
                    Case "mtext" : e = New MText With {.Contents = f(1)}
                End Select
                If e Is Nothing Then Continue For
                e.Layer = f(0)
                Dim id = ms.AppendEntity(e)
                If pick Then Picked.Add(id)
                Dim xd As New List(Of TypedValue)
                For Each kv In f.Skip(n).Where(Function(s) s.Contains("="))
                    Dim k = kv.Substring(0, kv.IndexOf("=")), v = kv.Substring(k.Length + 1), code As Short
                    If Not Short.TryParse(k, code) Then
                        DirectCast(e, BlockReference).AttributeCollection.Add(Add(New AttributeReference With {.Tag = k, .TextString = v}))
                    ElseIf code >= 1040 AndAlso code <= 1042 Then
                        xd.Add(New TypedValue(code, Double.Parse(v, CultureInfo.InvariantCulture)))
                    ElseIf code = 1070 OrElse code = 1071 Then
                        xd.Add(New TypedValue(code, If(code = 1070, CObj(Short.Parse(v)), Integer.Parse(v))))
                    Else
                        xd.Add(New TypedValue(code, v))
                    End If
                Next
                If xd.Count > 0 Then e.XData = New ResultBuffer(xd.ToArray())
            Next
            ms.IsWriteEnabled = False
        End Sub

        Private Shared Function Pt(s As String) As Point3d
            Dim c = s.Split(","c).Select(Function(x) Double.Parse(x, CultureInfo.InvariantCulture)).ToArray()
            Return New Point3d(c(0), c(1), c(2))
        End Function

        ' Gives an object its handle and id the first time it joins the drawing.
        Friend Function Add(o As DBObject) As ObjectId
            If o.Db Is Nothing Then
                lastHandle += 1
                o.Db = Me
                o.Handle = New Handle(lastHandle)
                o.ObjectId = New ObjectId(o)
            End If
            Return o.ObjectId
        End Function
    End Class

    Public Class TransactionManager
        Public Function StartTransaction() As Transaction
            Return New Transaction
        End Function
    End Class

    ' Objects are changed in place; a transaction hands them out, and one opened for write (or upgraded)
    ' stays so until the transaction that opened it ends.
    Public Class Transaction
        Implements IDisposable
        Private ReadOnly opened As New List(Of KeyValuePair(Of DBObject, Boolean))
        Public Function GetObject(id As ObjectId, mode As OpenMode) As DBObject
            opened.Add(New KeyValuePair(Of DBObject, Boolean)(id.Obj, id.Obj.IsWriteEnabled))
            If mode = OpenMode.ForWrite Then id.Obj.IsWriteEnabled = True
            Return id.Obj
        End Function
        Public Sub AddNewlyCreatedDBObject(obj As DBObject, add As Boolean)
        End Sub
        Public Sub Commit()
        End Sub
        Public Sub Dispose() Implements IDisposable.Dispose
            For i = opened.Count - 1 To 0 Step -1
                opened(i).Key.IsWriteEnabled = opened(i).Value
            Next
        End Sub
    End Class

    Public MustInherit Class DBObject
        Friend Db As Database
        Friend ReadOnly Reactors As New ObjectIdCollection
        Private xd As New List(Of TypedValue)
        Public Property ObjectId As ObjectId
            Get
                Return _ObjectId
            End Get
            Friend Set(value As ObjectId)
                _ObjectId = value
            End Set
        End Property
        Private _ObjectId As ObjectId
        Public Property Handle As Handle
            Get
                Return _Handle
            End Get
            Friend Set(value As Handle)
                _Handle = value
            End Set
        End Property
        Private _Handle As Handle
        Public Property IsWriteEnabled As Boolean
            Get
                Return _IsWriteEnabled
            End Get
            Friend Set(value As Boolean)
                _IsWriteEnabled = value
            End Set
        End Property
        Private _IsWriteEnabled As Boolean

        ' Setting XData replaces the data of each application it names (1001) and keeps the others'.
        Public Property XData As ResultBuffer
            Get
                Return If(xd.Count = 0, Nothing, New ResultBuffer(xd.ToArray()))
            End Get
            Set(value As ResultBuffer)
                Dim apps = ByApp(value)
                xd = ByApp(xd).Where(Function(g) Not apps.Any(Function(a) a(0).Value.Equals(g(0).Value))) _
                    .Concat(apps.Where(Function(a) a.Count > 1)).SelectMany(Function(g) g).ToList()
            End Set
        End Property

        Private Shared Function ByApp(tvs As IEnumerable) As List(Of List(Of TypedValue))
            Dim r As New List(Of List(Of TypedValue))
            For Each tv As TypedValue In tvs
                If tv.TypeCode = 1001 Then r.Add(New List(Of TypedValue))
                If r.Count > 0 Then r(r.Count - 1).Add(tv)
            Next
            Return r
        End Function

        Public Function GetPersistentReactorIds() As ObjectIdCollection
            Return Reactors
        End Function

        ' As AutoCAD: an object already open for write can't be upgraded.
        Public Sub UpgradeOpen()
            If IsWriteEnabled Then Throw New Global.Autodesk.AutoCAD.Runtime.Exception("eWasOpenForWrite")
            IsWriteEnabled = True
        End Sub
    End Class

    Public MustInherit Class Entity
        Inherits DBObject
        Friend Box As Extents3d?
        Public Property Layer As String
        Public ReadOnly Property Bounds As Extents3d?
            Get
                Return Box
            End Get
        End Property
    End Class

    Public Class Solid3d
        Inherits Entity
    End Class

    Public Class MText
        Inherits Entity
        Public Property Contents As String
    End Class

    Public Class AttributeReference
        Inherits Entity
        Public Property Tag As String
        Public Property TextString As String
    End Class

    Public Class AttributeCollection
        Inherits ObjectModel.Collection(Of ObjectId)
    End Class

    Public Class BlockReference
        Inherits Entity
        Public Property Name As String
        Public ReadOnly Property AttributeCollection As New AttributeCollection
    End Class

    Public Class BlockTableRecord
        Inherits DBObject
        Implements IEnumerable(Of ObjectId)
        Public Const ModelSpace As String = "*Model_Space"
        Private ReadOnly ids As New List(Of ObjectId)

        ' As AutoCAD: the record must be open for write and the entity not yet in the drawing.
        Public Function AppendEntity(ent As Entity) As ObjectId
            If Not IsWriteEnabled Then Throw New Global.Autodesk.AutoCAD.Runtime.Exception("eNotOpenForWrite")
            If ent.Db IsNot Nothing Then Throw New Global.Autodesk.AutoCAD.Runtime.Exception("eAlreadyInDb")
            ids.Add(Db.Add(ent))
            Return ent.ObjectId
        End Function

        Public Function GetEnumerator() As IEnumerator(Of ObjectId) Implements IEnumerable(Of ObjectId).GetEnumerator
            Return ids.GetEnumerator()
        End Function
        Private Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
            Return ids.GetEnumerator()
        End Function
    End Class

    Public Class BlockTable
        Inherits DBObject
        Friend ReadOnly Ids As New Dictionary(Of String, ObjectId)(StringComparer.OrdinalIgnoreCase)
        Default Public ReadOnly Property Item(name As String) As ObjectId
            Get
                Return Ids(name)
            End Get
        End Property
    End Class

    Public Class DBDictionary
        Inherits DBObject
        Private ReadOnly entries As New Dictionary(Of String, ObjectId)(StringComparer.OrdinalIgnoreCase)

        ' A group takes the key as its name.
        Public Function SetAt(key As String, value As DBObject) As ObjectId
            If Not IsWriteEnabled Then Throw New Global.Autodesk.AutoCAD.Runtime.Exception("eNotOpenForWrite")
            entries(key) = Db.Add(value)
            If TypeOf value Is Group Then DirectCast(value, Group).Name = key
            Return value.ObjectId
        End Function
    End Class

    Public Class Group
        Inherits DBObject
        Private ReadOnly ids As New List(Of ObjectId)
        Public Property Name As String
        Public Sub New(description As String, selectable As Boolean)
        End Sub

        ' The entity gets the group among its persistent reactors, as AutoCAD does.
        Public Sub InsertAt(index As Integer, id As ObjectId)
            ids.Insert(index, id)
            id.Obj.Reactors.Add(ObjectId)
        End Sub
    End Class
End Namespace
