' Plain stand-in for BricsCAD's .NET API (the Teigha namespaces), not BricsCAD: only the members
' that the plug-in calls, holding and transforming their data for real.
Namespace Teigha.Runtime
Public Enum CommandFlags
    NoUndoMarker = 1
End Enum

Public Enum LispDataType
    Nil = 5019
    T_atom = 5021
End Enum

Public Interface IExtensionApplication
    Sub Initialize()
End Interface

Public Class CommandMethodAttribute
    Inherits Attribute
    Public ReadOnly GlobalName As String
    Public Sub New(group As String, name As String, flags As CommandFlags)
        ' The group and flags are dropped here, while Teigha's attribute keeps them as GroupName
        ' and Flags.
        GlobalName = name
    End Sub
End Class

Public Class LispFunctionAttribute
    Inherits Attribute
    Public ReadOnly GlobalName As String
    Public Sub New(name As String)
        GlobalName = name
    End Sub
End Class
End Namespace

Namespace Teigha.Geometry
Public Structure Point2d
    Public ReadOnly X, Y As Double
    Public Sub New(x As Double, y As Double)
        Me.X = x : Me.Y = y
    End Sub
End Structure

Public Structure Vector3d
    Public ReadOnly X, Y, Z As Double
    Public Sub New(x As Double, y As Double, z As Double)
        Me.X = x : Me.Y = y : Me.Z = z
    End Sub
End Structure

Public Structure Point3d
    Public ReadOnly X, Y, Z As Double
    Public Sub New(x As Double, y As Double, z As Double)
        Me.X = x : Me.Y = y : Me.Z = z
    End Sub
    Public Function GetVectorTo(p As Point3d) As Vector3d
        Return New Vector3d(p.X - X, p.Y - Y, p.Z - Z)
    End Function
    Public Function TransformBy(m As Matrix3d) As Point3d
        Dim c(2) As Double
        For i = 0 To 2
            c(i) = m.M(i, 0) * X + m.M(i, 1) * Y + m.M(i, 2) * Z + m.M(i, 3)
        Next
        Return New Point3d(c(0), c(1), c(2))
    End Function
End Structure

Public Class Point3dCollection
    Inherits List(Of Point3d)
End Class

''' <summary>A 4x4 matrix acting on points as columns.</summary>
Public Class Matrix3d
    Public ReadOnly M(3, 3) As Double
    Public Shared ReadOnly Property Identity As Matrix3d
        Get
            Return Displacement(New Vector3d)
        End Get
    End Property
    Public Shared Function Displacement(v As Vector3d) As Matrix3d
        Dim r As New Matrix3d
        For i = 0 To 3
            r.M(i, i) = 1
        Next
        r.M(0, 3) = v.X : r.M(1, 3) = v.Y : r.M(2, 3) = v.Z
        Return r
    End Function
    ' A UCS is a rotation and a shift: the inverse rotation is the transposed one.
    Public Function Inverse() As Matrix3d
        ' Teigha's Inverse inverts any non-singular matrix, but this one is right only for a
        ' rotation plus a shift.
        Dim r As New Matrix3d
        r.M(3, 3) = 1
        For i = 0 To 2
            For j = 0 To 2
                r.M(i, j) = M(j, i)
                r.M(i, 3) -= M(j, i) * M(j, 3)
            Next
        Next
        Return r
    End Function
End Class
End Namespace

Namespace Teigha.DatabaseServices
Public Enum OpenMode
    ForRead
    ForWrite
End Enum

Public Class ResultBuffer
End Class

Public Structure TypedValue
    Public ReadOnly TypeCode As LispDataType
    Public Sub New(typeCode As LispDataType)
        Me.TypeCode = typeCode
    End Sub
    Public Overrides Function ToString() As String
        Return TypeCode.ToString()
    End Function
End Structure

Public Structure ObjectId
    Friend ReadOnly Handle As Integer
    Friend Sub New(handle As Integer)
        Me.Handle = handle
    End Sub
End Structure

''' <summary>Holds its objects under ObjectIds: a block table with model space as current space.</summary>
Public Class Database
    Private ReadOnly _objects As New List(Of DBObject)
    Public ReadOnly Property TransactionManager As New TransactionManager(Me)
    Public ReadOnly Property BlockTableId As ObjectId
    Public ReadOnly Property CurrentSpaceId As ObjectId
    Public Sub New()
        Dim table As New BlockTable
        BlockTableId = Add(table)
        CurrentSpaceId = table.Add(New BlockTableRecord With {.Name = BlockTableRecord.ModelSpace})
    End Sub
    Friend Function Add(o As DBObject) As ObjectId
        _objects.Add(o)
        o.Database = Me
        o.ObjectId = New ObjectId(_objects.Count)
        Return o.ObjectId
    End Function
    Friend Function GetObject(id As ObjectId) As DBObject
        Return _objects(id.Handle - 1)
    End Function
End Class

Public Class TransactionManager
    Private ReadOnly _database As Database
    Friend Sub New(db As Database)
        _database = db
    End Sub
    Public Function StartTransaction() As Transaction
        Return New Transaction(_database)
    End Function
End Class

Public Class Transaction
    Implements IDisposable
    Private ReadOnly _database As Database
    Private ReadOnly _added As New List(Of DBObject)
    Private _committed As Boolean
    Friend Sub New(db As Database)
        _database = db
    End Sub
    Public Function GetObject(id As ObjectId, mode As OpenMode) As DBObject
        ' The mode is ignored, and an erased object is returned like any other. Teigha's GetObject
        ' opens by mode and fails on an erased id unless asked to open erased objects.
        Return _database.GetObject(id)
    End Function
    Public Sub AddNewlyCreatedDBObject(o As DBObject, add As Boolean)
        If add Then _added.Add(o) Else _added.Remove(o)
    End Sub
    Public Sub Commit()
        _committed = True
    End Sub
    ' Ending without Commit aborts: what the transaction added is erased again.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Only newly added objects are undone here, while an aborted Teigha transaction also rolls
        ' back changes to the objects it opened for write, such as a TransformBy.
        If Not _committed Then _added.ForEach(Sub(o) o.Erase())
    End Sub
End Class

Public MustInherit Class DBObject
    Public Property ObjectId As ObjectId
    Public Property Database As Database
    Public Property IsErased As Boolean
    Public Sub [Erase]()
        IsErased = True
    End Sub
End Class

Public Class BlockTable
    Inherits DBObject
    Private ReadOnly _records As New Dictionary(Of String, ObjectId)
    ' An anonymous block ("*U") gets a unique name.
    Public Function Add(r As BlockTableRecord) As ObjectId
        If r.Name = "*U" Then r.Name &= _records.Count
        _records.Add(r.Name, Database.Add(r))
        Return r.ObjectId
    End Function
End Class

''' <summary>Enumerates the ids of its entities that are not erased.</summary>
Public Class BlockTableRecord
    Inherits DBObject
    Implements IEnumerable
    Public Const ModelSpace As String = "*Model_Space"
    Private ReadOnly _ids As New List(Of ObjectId)
    Public Property Name As String
    Public Property Origin As Point3d
    Public Function AppendEntity(e As Entity) As ObjectId
        _ids.Add(Database.Add(e))
        Return e.ObjectId
    End Function
    Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
        Return _ids.Where(Function(id) Not Database.GetObject(id).IsErased).GetEnumerator()
    End Function
End Class

Public MustInherit Class Entity
    Inherits DBObject
    Public Property Layer As String = "0"
    Public Sub SetPropertiesFrom(e As Entity)
        ' Only the layer is copied here, while Teigha's SetPropertiesFrom also copies colour,
        ' linetype and the other common entity properties.
        Layer = e.Layer
    End Sub
    Public MustOverride Sub TransformBy(m As Matrix3d)
    ' {minX, minY, maxX, maxY}, which crossing selection tests.
    Friend MustOverride Function Box() As Double()
    Friend Shared Function Bounds(pts As IEnumerable(Of Point3d), pad As Double) As Double()
        Return {pts.Min(Function(p) p.X) - pad, pts.Min(Function(p) p.Y) - pad, pts.Max(Function(p) p.X) + pad, pts.Max(Function(p) p.Y) + pad}
    End Function
End Class

Public Class Line
    Inherits Entity
    Public Property StartPoint As Point3d
    Public Property EndPoint As Point3d
    Public Sub New(startPoint As Point3d, endPoint As Point3d)
        Me.StartPoint = startPoint : Me.EndPoint = endPoint
    End Sub
    Public Overrides Sub TransformBy(m As Matrix3d)
        StartPoint = StartPoint.TransformBy(m) : EndPoint = EndPoint.TransformBy(m)
    End Sub
    Friend Overrides Function Box() As Double()
        Return Bounds({StartPoint, EndPoint}, 0)
    End Function
End Class

''' <summary>Only a displacement is applied to centre and radius here.</summary>
Public Class Circle
    Inherits Entity
    Public Property Center As Point3d
    Public Property Radius As Double
    Public Overrides Sub TransformBy(m As Matrix3d)
        Center = Center.TransformBy(m)
    End Sub
    Friend Overrides Function Box() As Double()
        Return Bounds({Center}, Radius)
    End Function
End Class

''' <summary>Shares the circle's members here; angles run counter-clockwise in radians.</summary>
Public Class Arc
    Inherits Circle
    ''' <summary>
    ''' Arc derives from Circle here, so TypeOf x Is Circle holds for arcs. In Teigha both derive
    ''' from Curve, and an arc is not a Circle.
    ''' </summary>
    Public Property StartAngle As Double
    Public Property EndAngle As Double
End Class

Public Class Polyline
    Inherits Entity
    Private ReadOnly _points As List(Of Point2d), _bulges As List(Of Double)
    Public Property Closed As Boolean
    Public Sub New(Optional vertices As Integer = 0)
        _points = New List(Of Point2d)(vertices) : _bulges = New List(Of Double)(vertices)
    End Sub
    Public ReadOnly Property NumberOfVertices As Integer
        Get
            Return _points.Count
        End Get
    End Property
    Public Sub AddVertexAt(index As Integer, pt As Point2d, bulge As Double, startWidth As Double, endWidth As Double)
        ' The widths are ignored here, while Teigha's polyline stores them per vertex.
        _points.Insert(index, pt) : _bulges.Insert(index, bulge)
    End Sub
    Public Function GetPoint2dAt(index As Integer) As Point2d
        Return _points(index)
    End Function
    Public Function GetBulgeAt(index As Integer) As Double
        Return _bulges(index)
    End Function
    Public Overrides Sub TransformBy(m As Matrix3d)
        For i = 0 To _points.Count - 1
            Dim p = New Point3d(_points(i).X, _points(i).Y, 0).TransformBy(m)
            _points(i) = New Point2d(p.X, p.Y)
        Next
    End Sub
    ' An arc strays from its chord by at most |bulge| times the chord.
    Friend Overrides Function Box() As Double()
        Dim pts = _points.Select(Function(p) New Point3d(p.X, p.Y, 0)), b = Bounds(pts, 0)
        Return Bounds(pts, _bulges.Select(AddressOf Math.Abs).Max() * (b(2) - b(0) + b(3) - b(1)))
    End Function
End Class

''' <summary>Picked by its insertion point alone here.</summary>
Public Class BlockReference
    Inherits Entity
    Public Property Position As Point3d
    Public ReadOnly Property BlockTableRecord As ObjectId
    Public Sub New(position As Point3d, blockId As ObjectId)
        Me.Position = position : BlockTableRecord = blockId
    End Sub
    Public Overrides Sub TransformBy(m As Matrix3d)
        Position = Position.TransformBy(m)
    End Sub
    Friend Overrides Function Box() As Double()
        Return Bounds({Position}, 0)
    End Function
End Class
End Namespace
