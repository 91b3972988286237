Namespace JTBW_AutoCAD
''' <summary>The active document, its editor and database, new transactions, and points through the UCS.</summary>
Public Module Commons
    Public Function ThisDocument() As Document
        Return Bricscad.ApplicationServices.Application.DocumentManager.MdiActiveDocument
    End Function
    Public Function ThisEditor() As Editor
        Return ThisDocument().Editor
    End Function
    Public Function ThisDatabase() As Database
        Return ThisDocument().Database
    End Function
    ''' <summary>A new transaction on db, or on the active database when db is Nothing.</summary>
    Public Function NewTrans(db As Database) As Transaction
        Return If(db, ThisDatabase()).TransactionManager.StartTransaction()
    End Function
    Public Function ToWCS(pt As Point3d) As Point3d
        Return pt.TransformBy(ThisEditor().CurrentUserCoordinateSystem)
    End Function
    Public Function ToUCS(pt As Point3d) As Point3d
        Return pt.TransformBy(ThisEditor().CurrentUserCoordinateSystem.Inverse())
    End Function
End Module

''' <summary>A database and the transaction that works on it.</summary>
Public Class AcadDrawing
    Public ReadOnly Property Database As Database
    Public ReadOnly Property Transaction As Transaction
    Public Sub New(db As Database, trans As Transaction)
        Database = db
        Transaction = trans
    End Sub
End Class
End Namespace
