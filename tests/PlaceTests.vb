''' <summary>
''' Checks result placement and the move prompt, each test on a fresh active document so that model
''' space starts empty. The first test calls TrimWindow_CollectResult twice in one transaction.
''' Loose entities shift by basePoint minus centre, while in block mode the entity keeps its spot
''' inside the block and only the reference moves. The second test commits a line, feeds one point
''' through Console input and calls JIGMove twice, the second time with the input used up.
''' </summary>
Public Class PlaceTests
    Private Shared Function ModelSpace(trans As Transaction) As BlockTableRecord
        Return CType(trans.GetObject(ThisDatabase().CurrentSpaceId, Teigha.DatabaseServices.OpenMode.ForRead), BlockTableRecord)
    End Function
    <Fact>
    Public Sub CollectResult_MovesPartsToBasePoint_OrInsertsOneBlock()
        Application.DocumentManager.MdiActiveDocument = New Document
        Using trans = NewTrans(Nothing)
            Dim drawing As New AcadDrawing(ThisDatabase(), trans)
            Dim center As New Point3d(5, 5, 0)
            Dim ids = GeoTrimWindow.TrimWindow_CollectResult(New List(Of Entity) From {New Line(New Point3d(4, 4, 0), New Point3d(6, 4, 0))}, center, drawing, New Point3d, False, True, Nothing)
            ' The move vector is (0,0,0) minus (5,5,0), which is (-5,-5,0), so the start (4,4)
            ' lands at (-1,-1).
            Assert.Equal(New Point3d(-1, -1, 0), CType(trans.GetObject(ids.Single(), Teigha.DatabaseServices.OpenMode.ForRead), Line).StartPoint)
            ids = GeoTrimWindow.TrimWindow_CollectResult(New List(Of Entity) From {New Line(center, New Point3d(6, 6, 0))}, center, drawing, New Point3d(1, 2, 0), True, False, Nothing)
            Dim insert = CType(trans.GetObject(ids.Single(), Teigha.DatabaseServices.OpenMode.ForRead), BlockReference)
            Assert.Equal(New Point3d(1, 2, 0), insert.Position)
            Dim block = CType(trans.GetObject(insert.BlockTableRecord, Teigha.DatabaseServices.OpenMode.ForRead), BlockTableRecord)
            Assert.Equal(center, block.Origin)
            Assert.Equal(center, CType(trans.GetObject(block.Cast(Of ObjectId)().Single(), Teigha.DatabaseServices.OpenMode.ForRead), Line).StartPoint)
            ' Model space holds the line from the first call and the block reference. The block's
            ' own line lives in the block record.
            Assert.Equal(2, ModelSpace(trans).Cast(Of ObjectId)().Count())
        End Using
    End Sub
    <Fact>
    Public Sub JIGMove_MovesByPickedPoint_NotAtEndOfInput()
        Application.DocumentManager.MdiActiveDocument = New Document
        Dim line As New Line(New Point3d(5, 5, 0), New Point3d(6, 5, 0))
        Using trans = NewTrans(Nothing)
            ModelSpace(trans).AppendEntity(line)
            trans.Commit()
        End Using
        Console.SetIn(New IO.StringReader("8,9" & vbLf))
        Assert.True(JigMoveRorationScale.JIGMove({line.ObjectId}, New Point3d(5, 5, 0)))
        Assert.Equal(New Point3d(8, 9, 0), line.StartPoint)
        ' The input is now at its end, so GetPoint gives Cancel and the line stays where it is.
        Assert.False(JigMoveRorationScale.JIGMove({line.ObjectId}, New Point3d(5, 5, 0)))
        Assert.Equal(New Point3d(8, 9, 0), line.StartPoint)
    End Sub
End Class
