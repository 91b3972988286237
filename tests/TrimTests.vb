''' <summary>
''' Tests window trimming by adding lines, circles, arcs and polylines to a fresh in-memory drawing
''' and passing their ids, with a 10-by-10 square window, to GeoTrimWindow.TrimWindow. The returned
''' pieces are checked for type, geometry, layer and order. Pieces that cross an edge are cut at it,
''' entities wholly inside come back whole, and those wholly outside give nothing.
''' </summary>
Public Class TrimTests
    ' Adds the entities to a new drawing and trims them with the window (0,0)-(10,10).
    Private Shared Function Trim(ParamArray ents As Entity()) As List(Of Entity)
        Dim db As New Database
        Using trans = db.TransactionManager.StartTransaction()
            Dim space = CType(trans.GetObject(db.CurrentSpaceId, Teigha.DatabaseServices.OpenMode.ForWrite), BlockTableRecord)
            Dim ids = ents.Select(Function(e) space.AppendEntity(e)).ToArray()
            Dim pts As New List(Of Point3d) From {New Point3d(0, 0, 0), New Point3d(10, 0, 0), New Point3d(10, 10, 0), New Point3d(0, 10, 0)}
            ' The window corners go counterclockwise from the origin, and TrimWindow reads the
            ' entities through this same transaction.
            Return GeoTrimWindow.TrimWindow(pts, ids, New AcadDrawing(db, trans))
        End Using
    End Function
    <Fact>
    Public Sub Line_CrossingOneEdge_KeepsInsidePart()
        Dim source As New Line(New Point3d(5, 5, 0), New Point3d(15, 5, 0)) With {.Layer = "Walls"}
        Dim part = Assert.IsType(Of Line)(Trim(source).Single())
        Assert.Equal(New Point3d(5, 5, 0), part.StartPoint)
        Assert.Equal(New Point3d(10, 5, 0), part.EndPoint)
        Assert.Equal("Walls", part.Layer)
        ' The source line still ends at x = 15, so the inside part is a new entity and the
        ' original is left untouched.
        Assert.Equal(15, source.EndPoint.X)
    End Sub
    <Fact>
    Public Sub Circles_CrossingWindowGiveArcs_WhollyInsideStaysCircle()
        Dim parts = Trim(New Circle With {.Center = New Point3d(10, 5, 0), .Radius = 2},
                         New Circle With {.Center = New Point3d(0, 5, 0), .Radius = 2},
                         New Circle With {.Center = New Point3d(5, 5, 0), .Radius = 2})
        ' The results follow the input order: the east circle, then the west one, then the inner
        ' one.
        Assert.Equal(3, parts.Count)
        Dim east = Assert.IsType(Of Arc)(parts(0)), west = Assert.IsType(Of Arc)(parts(1))
        ' The circle centred on the edge x = 10 keeps its left half, running counterclockwise from
        ' (10,7) at π/2 to (10,3) at 3π/2.
        Assert.Equal(Math.PI / 2, east.StartAngle, 9)
        Assert.Equal(3 * Math.PI / 2, east.EndAngle, 9)
        ' The circle on x = 0 keeps its right half, so its arc runs from 3π/2 through angle 0 to
        ' π/2.
        Assert.Equal(3 * Math.PI / 2, west.StartAngle, 9)
        Assert.Equal(Math.PI / 2, west.EndAngle, 9)
        Assert.Equal(2, Assert.IsType(Of Circle)(parts(2)).Radius, 9)
    End Sub
    <Fact>
    Public Sub Polylines_KeepRunsWithClippedBulges_WhollyInsideStaysClosed()
        ' (5,5) straight to (15,5), then a half circle about (10,5) back to (5,5) over (10,10).
        Dim open As New Polyline
        ' A bulge of 1 on the middle vertex makes a half-circle segment.
        open.AddVertexAt(0, New Point2d(5, 5), 0, 0, 0)
        open.AddVertexAt(1, New Point2d(15, 5), 1, 0, 0)
        open.AddVertexAt(2, New Point2d(5, 5), 0, 0, 0)
        Dim square As New Polyline With {.Closed = True}
        For Each p In {New Point2d(1, 1), New Point2d(2, 1), New Point2d(2, 2), New Point2d(1, 2)}
            square.AddVertexAt(square.NumberOfVertices, p, 0, 0, 0)
        Next
        Dim parts = Trim(open, square).Cast(Of Polyline)().ToList()
        Assert.Equal(3, parts.Count)
        ' The straight segment is cut where it meets x = 10 and has no bulge.
        Assert.Equal(New Point2d(10, 5), parts(0).GetPoint2dAt(1))
        Assert.Equal(0, parts(0).GetBulgeAt(0))
        Assert.Equal(10, parts(1).GetPoint2dAt(0).X, 9)
        Assert.Equal(10, parts(1).GetPoint2dAt(0).Y, 9)
        ' Only the quarter arc from the window corner (10,10) to (5,5) stays inside, so its bulge
        ' is tan(π/2 / 4) = tan(π/8).
        Assert.Equal(Math.Tan(Math.PI / 8), parts(1).GetBulgeAt(0), 9)
        Assert.Equal(5, parts(1).GetPoint2dAt(1).X, 9)
        Assert.False(parts(1).Closed)
        Assert.True(parts(2).Closed)
        Assert.Equal(4, parts(2).NumberOfVertices)
    End Sub
    <Fact>
    Public Sub EntitiesWhollyOutside_GiveNothing()
        ' Every point of the radius-20 arc lies 20 from (5,5), while the window corners lie within
        ' about 7.1 of it, so the arc never enters the window.
        Assert.Empty(Trim(New Line(New Point3d(20, 0, 0), New Point3d(30, 30, 0)),
                          New Arc With {.Center = New Point3d(5, 5, 0), .Radius = 20, .StartAngle = 0, .EndAngle = Math.PI}))
    End Sub
End Class
