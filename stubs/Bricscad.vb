' Plain stand-in for BricsCAD's .NET API (the Bricscad namespaces), not BricsCAD: one document,
' a table of system variables, and an editor that reads its answers from standard input.
Namespace Bricscad.ApplicationServices
Public Class Application
    Private Shared ReadOnly _variables As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase) From {{"ACADVER", "24.1"}}
    Public Shared ReadOnly Property DocumentManager As New DocumentCollection
    Public Shared Function GetSystemVariable(name As String) As Object
        Dim value As Object = Nothing
        _variables.TryGetValue(name, value)
        Return value
    End Function
    Public Shared Sub SetSystemVariable(name As String, value As Object)
        _variables(name) = value
    End Sub
End Class

Public Class DocumentCollection
    Public Property MdiActiveDocument As New Document
End Class

Public Class Document
    Public ReadOnly Property Database As New Database
    Public ReadOnly Property Editor As Bricscad.EditorInput.Editor
    Public Sub New()
        Editor = New Bricscad.EditorInput.Editor(Database)
    End Sub
    Public Function LockDocument() As DocumentLock
        Return New DocumentLock(Me)
    End Function
End Class

Public Class DocumentLock
    Implements IDisposable
    Private ReadOnly _document As Document
    Friend Sub New(doc As Document)
        _document = doc
        Threading.Monitor.Enter(doc)
    End Sub
    Public Sub Dispose() Implements IDisposable.Dispose
        Threading.Monitor.Exit(_document)
    End Sub
End Class
End Namespace

Namespace Bricscad.EditorInput
Public Enum PromptStatus
    [Error] = -5001
    Cancel = -5002
    None = 5000
    OK = 5100
End Enum

Public Class PromptPointOptions
    Public ReadOnly Message As String
    Public Property AllowNone As Boolean
    Public Property UseBasePoint As Boolean
    Public Property BasePoint As Point3d
    Public Sub New(message As String)
        Me.Message = message
    End Sub
End Class

Public Class PromptCornerOptions
    Inherits PromptPointOptions
    Public Sub New(message As String, basePoint As Point3d)
        MyBase.New(message)
        Me.BasePoint = basePoint
    End Sub
End Class

Public Class PromptPointResult
    Public Property Status As PromptStatus
    Public Property Value As Point3d
End Class

Public Class SelectionSet
    Private ReadOnly _ids As ObjectId()
    Friend Sub New(ids As ObjectId())
        _ids = ids
    End Sub
    Public Function GetObjectIds() As ObjectId()
        Return _ids
    End Function
End Class

Public Class PromptSelectionResult
    Public Property Status As PromptStatus
    Public Property Value As SelectionSet
End Class

Public Class Editor
    Private ReadOnly _database As Database
    Private _impliedSelection As ObjectId()
    Public Property CurrentUserCoordinateSystem As Matrix3d = Matrix3d.Identity
    Friend Sub New(db As Database)
        _database = db
    End Sub
    Public Sub WriteMessage(message As String)
        ' A line break is added after each message here, while BricsCAD's WriteMessage prints the
        ' text as given.
        Console.WriteLine(message)
    End Sub
    ' "x,y" or "x,y,z" is OK, an empty line None, the end of input Cancel.
    Public Function GetPoint(options As PromptPointOptions) As PromptPointResult
        Console.Write(options.Message)
        Dim line = Console.ReadLine()
        If line Is Nothing Then Return New PromptPointResult With {.Status = PromptStatus.Cancel}
        If line.Trim() = "" Then Return New PromptPointResult With {.Status = PromptStatus.None}
        Dim c = line.Split(","c).Select(Function(s) Double.Parse(s, Globalization.CultureInfo.InvariantCulture)).Concat({0.0}).ToArray()
        Return New PromptPointResult With {.Status = PromptStatus.OK, .Value = New Point3d(c(0), c(1), c(2))}
    End Function
    Public Function GetCorner(options As PromptCornerOptions) As PromptPointResult
        Return GetPoint(options)
    End Function
    Public Sub SetImpliedSelection(ids As ObjectId())
        _impliedSelection = ids
    End Sub
    ' Picks the current space's entities whose bounding box meets the polygon's, given in UCS.
    Public Function SelectCrossingPolygon(polygon As Point3dCollection) As PromptSelectionResult
        ' Only axis-aligned bounding boxes are compared here. An entity whose box meets the
        ' polygon's box is picked even when its geometry misses the polygon, while BricsCAD's
        ' crossing selection tests the real outline.
        Dim w = Entity.Bounds(polygon.Select(Function(p) p.TransformBy(CurrentUserCoordinateSystem)), 0)
        Dim space = CType(_database.GetObject(_database.CurrentSpaceId), BlockTableRecord)
        Dim ids = space.Cast(Of ObjectId)().Where(
            Function(id)
                Dim b = CType(_database.GetObject(id), Entity).Box()
                Return b(0) <= w(2) AndAlso b(2) >= w(0) AndAlso b(1) <= w(3) AndAlso b(3) >= w(1)
            End Function).ToArray()
        Return New PromptSelectionResult With {.Status = If(ids.Length > 0, PromptStatus.OK, PromptStatus.Error), .Value = New SelectionSet(ids)}
    End Function
End Class
End Namespace
