' AutoCAD stand-in: the drawing (documents, database, entities) that the plug-ins read and change.
' Placeholder: the host calls Core.Application.OpenDrawing with the drawing file's path after it
' has set the file's LISP symbols.

Namespace Autodesk.AutoCAD.ApplicationServices
    Public NotInheritable Class Application
    End Class
End Namespace

Namespace Autodesk.AutoCAD.ApplicationServices.Core
    Public NotInheritable Class Application
        Public Shared Sub OpenDrawing(ByVal path As String)
        End Sub
    End Class
End Namespace

Namespace Autodesk.AutoCAD.Geometry
End Namespace
