Namespace JTBW_AutoCAD.Geometry
Public Class JigMoveRorationScale
    ''' <summary>
    ''' Asks where basePoint goes and moves the objects by that vector, in a transaction of its
    ''' own on the current database. False, with nothing moved, when no point is given.
    ''' </summary>
    Public Shared Function JIGMove(ids As ObjectId(), basePoint As Point3d) As Boolean
        Dim options As New PromptPointOptions("Destination point: ") With {.UseBasePoint = True, .BasePoint = Commons.ToUCS(basePoint)}
        Dim res = ThisEditor().GetPoint(options)
        If res.Status <> PromptStatus.OK Then Return False
        Dim move = Matrix3d.Displacement(basePoint.GetVectorTo(Commons.ToWCS(res.Value)))
        Using trans = NewTrans(Nothing)
            For Each id In ids
                CType(trans.GetObject(id, Teigha.DatabaseServices.OpenMode.ForWrite), Entity).TransformBy(move)
            Next
            trans.Commit()
        End Using
        Return True
    End Function
End Class
End Namespace
