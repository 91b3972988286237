Namespace JTBW_AutoCAD.Geometry
''' <summary>
''' Trims entities to a window and places the result. Every kind is clipped as a chain of
''' segments, straight or bulged (arcs), as a polyline stores them.
''' </summary>
Public Class GeoTrimWindow
    Private Const TwoPi As Double = 2 * Math.PI
    ''' <summary>A segment from P to Q; a non-zero bulge B makes it an arc about C.</summary>
    Private Class Seg
        Public P, Q, C As Point2d
        Public B, R, A, Sweep As Double
        Public Sub New(p As Point2d, q As Point2d, b As Double)
            Me.P = p : Me.Q = q : Me.B = b
            If b = 0 Then Return
            Dim k = (1 - b * b) / (4 * b)
            C = New Point2d((p.X + q.X) / 2 - (q.Y - p.Y) * k, (p.Y + q.Y) / 2 + (q.X - p.X) * k)
            R = Math.Sqrt((p.X - C.X) ^ 2 + (p.Y - C.Y) ^ 2)
            A = Math.Atan2(p.Y - C.Y, p.X - C.X)
            Sweep = 4 * Math.Atan(b)
        End Sub
        Public Function At(t As Double) As Point2d
            If B = 0 Then Return New Point2d(P.X + t * (Q.X - P.X), P.Y + t * (Q.Y - P.Y))
            Return New Point2d(C.X + R * Math.Cos(A + Sweep * t), C.Y + R * Math.Sin(A + Sweep * t))
        End Function
        Public Function Part(t0 As Double, t1 As Double) As Seg
            Return New Seg(At(t0), At(t1), Math.Tan(Sweep * (t1 - t0) / 4))
        End Function
    End Class
    Private Shared Function Norm(angle As Double) As Double
        Return (angle Mod TwoPi + TwoPi) Mod TwoPi
    End Function
    Private Shared Function OnCircle(center As Point3d, radius As Double, angle As Double) As Point2d
        Return New Point2d(center.X + radius * Math.Cos(angle), center.Y + radius * Math.Sin(angle))
    End Function
    ''' <summary>The parameter intervals of s inside the window w = {x0, y0, x1, y1}.</summary>
    Private Shared Function Inside(s As Seg, w As Double()) As List(Of Double())
        Dim ts As New List(Of Double) From {0, 1}
        For k = 0 To 3
            Dim v = w(k), onX = k Mod 2 = 0
            If s.B = 0 Then
                Dim d = If(onX, s.Q.X - s.P.X, s.Q.Y - s.P.Y)
                If d <> 0 Then ts.Add((v - If(onX, s.P.X, s.P.Y)) / d)
            ElseIf Math.Abs(v - If(onX, s.C.X, s.C.Y)) <= s.R Then
                Dim f = If(onX, Math.Acos((v - s.C.X) / s.R), Math.Asin((v - s.C.Y) / s.R))
                For Each angle In {f, If(onX, -f, Math.PI - f)}
                    ts.Add(Norm((angle - s.A) * Math.Sign(s.Sweep)) / Math.Abs(s.Sweep))
                Next
            End If
        Next
        ts = ts.Where(Function(t) t >= 0 AndAlso t <= 1).Distinct().OrderBy(Function(t) t).ToList()
        Dim result As New List(Of Double())
        For i = 1 To ts.Count - 1
            Dim m = s.At((ts(i - 1) + ts(i)) / 2)
            If m.X < w(0) OrElse m.X > w(2) OrElse m.Y < w(1) OrElse m.Y > w(3) Then Continue For
            If result.Count > 0 AndAlso result.Last()(1) = ts(i - 1) Then result.Last()(1) = ts(i) Else result.Add({ts(i - 1), ts(i)})
        Next
        Return result
    End Function
    ''' <summary>
    ''' New entities, not in the database, holding the parts of the selected Lines, Arcs, Circles
    ''' and Polylines inside the window pts (x0,y0), (x1,y0), (x1,y1), (x0,y1), each with the
    ''' properties of its source. Each run of kept segments gives one entity.
    ''' </summary>
    Public Shared Function TrimWindow(pts As List(Of Point3d), ids As ObjectId(), drawing As AcadDrawing) As List(Of Entity)
        Dim w = {pts(0).X, pts(0).Y, pts(2).X, pts(2).Y}
        Dim result As New List(Of Entity)
        For Each id In ids
            Dim src = CType(drawing.Transaction.GetObject(id, Teigha.DatabaseServices.OpenMode.ForRead), Entity)
            Dim segs As New List(Of Seg), closed = False
            If TypeOf src Is Line Then
                Dim l As Line = src
                segs.Add(New Seg(New Point2d(l.StartPoint.X, l.StartPoint.Y), New Point2d(l.EndPoint.X, l.EndPoint.Y), 0))
            ElseIf TypeOf src Is Arc Then
                Dim a As Arc = src
                Dim sweep = Norm(a.EndAngle - a.StartAngle)
                segs.Add(New Seg(OnCircle(a.Center, a.Radius, a.StartAngle), OnCircle(a.Center, a.Radius, a.EndAngle), Math.Tan(sweep / 4)))
            ElseIf TypeOf src Is Circle Then
                Dim c As Circle = src
                segs.Add(New Seg(OnCircle(c.Center, c.Radius, 0), OnCircle(c.Center, c.Radius, Math.PI), 1))
                segs.Add(New Seg(segs(0).Q, segs(0).P, 1))
                closed = True
            ElseIf TypeOf src Is Polyline Then
                Dim pl As Polyline = src
                Dim n = pl.NumberOfVertices
                closed = pl.Closed
                For i = 0 To If(closed, n - 1, n - 2)
                    segs.Add(New Seg(pl.GetPoint2dAt(i), pl.GetPoint2dAt((i + 1) Mod n), pl.GetBulgeAt(i)))
                Next
            End If
            ' open: the last run reached the end of its segment; head: the first run starts the curve.
            Dim runs As New List(Of List(Of Seg)), open = False, head = False
            For Each s In segs
                Dim continues = open
                open = False
                For Each iv In Inside(s, w)
                    If Not (continues AndAlso iv(0) = 0) Then runs.Add(New List(Of Seg))
                    If s Is segs(0) AndAlso iv(0) = 0 Then head = True
                    runs.Last().Add(s.Part(iv(0), iv(1)))
                    open = iv(1) = 1
                Next
            Next
            ' On a closed curve the last run goes on into the first; one run alone is the whole.
            Dim whole = False
            If closed AndAlso open AndAlso head Then
                whole = runs.Count = 1
                If Not whole Then runs(0).InsertRange(0, runs.Last()) : runs.RemoveAt(runs.Count - 1)
            End If
            For Each run In runs
                Dim first = run(0), last = run.Last()
                Dim part As Entity
                If TypeOf src Is Polyline Then
                    Dim pl As New Polyline With {.Closed = whole}
                    For Each s In run
                        pl.AddVertexAt(pl.NumberOfVertices, s.P, s.B, 0, 0)
                    Next
                    If Not whole Then pl.AddVertexAt(pl.NumberOfVertices, last.Q, 0, 0, 0)
                    part = pl
                ElseIf TypeOf src Is Line Then
                    part = New Line(New Point3d(first.P.X, first.P.Y, 0), New Point3d(last.Q.X, last.Q.Y, 0))
                ElseIf whole Then
                    part = New Circle With {.Center = New Point3d(first.C.X, first.C.Y, 0), .Radius = first.R}
                Else
                    part = New Arc With {.Center = New Point3d(first.C.X, first.C.Y, 0), .Radius = first.R,
                        .StartAngle = Norm(Math.Atan2(first.P.Y - first.C.Y, first.P.X - first.C.X)),
                        .EndAngle = Norm(Math.Atan2(last.Q.Y - first.C.Y, last.Q.X - first.C.X))}
                End If
                part.SetPropertiesFrom(src)
                result.Add(part)
            Next
        Next
        Return result
    End Function
    ''' <summary>
    ''' Adds ents to the current space, moved by the vector from centerWCS to basePoint, and
    ''' returns their ids. With createBlock they go into one anonymous block based at centerWCS
    ''' instead, and the one reference to it lands at basePoint. Clipboard mode is left to the
    ''' caller, so copyToClipboard and extra change nothing here.
    ''' </summary>
    Public Shared Function TrimWindow_CollectResult(ents As List(Of Entity), centerWCS As Point3d, drawing As AcadDrawing, basePoint As Point3d, createBlock As Boolean, copyToClipboard As Boolean, extra As Object) As ObjectId()
        Dim trans = drawing.Transaction, db = drawing.Database
        If createBlock Then
            Dim block As New BlockTableRecord With {.Name = "*U", .Origin = centerWCS}
            CType(trans.GetObject(db.BlockTableId, Teigha.DatabaseServices.OpenMode.ForWrite), BlockTable).Add(block)
            trans.AddNewlyCreatedDBObject(block, True)
            For Each e In ents
                block.AppendEntity(e)
                trans.AddNewlyCreatedDBObject(e, True)
            Next
            ents = New List(Of Entity) From {New BlockReference(centerWCS, block.ObjectId)}
        End If
        Dim space = CType(trans.GetObject(db.CurrentSpaceId, Teigha.DatabaseServices.OpenMode.ForWrite), BlockTableRecord)
        Dim move = Matrix3d.Displacement(centerWCS.GetVectorTo(basePoint))
        Dim ids As New List(Of ObjectId)
        For Each e In ents
            e.TransformBy(move)
            ids.Add(space.AppendEntity(e))
            trans.AddNewlyCreatedDBObject(e, True)
        Next
        Return ids.ToArray()
    End Function
End Class
End Namespace
