' Provides a BricsCAD LISP function that works on a rectangular window the user picks, plus a
' command that opens its settings dialog. lispTrimWindow checks the host version and a license,
' asks for two corners, turns them into an axis-aligned rectangle in world coordinates, selects
' what crosses it and hands the selected ids to GeoTrimWindow.TrimWindow. The returned entities,
' plus a boundary polyline, are then passed on in one of two ways depending on the CopyToClipboard
' setting: straight to TrimWindow_CollectResult, or to TrimWindow_DrawResult, which adds a move
' jig. The shared _drawing wraps the current database and transaction only while one call runs and
' is cleared afterwards.
Imports System.ComponentModel
Imports System.Drawing.Design
Imports System.Security.Cryptography
Imports Bricscad.ApplicationServices
Imports Bricscad.EditorInput
Imports Bricscad.PlottingServices
Imports Bricscad.Windows
Imports Teigha.DatabaseServices
Imports Teigha.Geometry
Imports FENROTOR_World
Imports JTBW_AutoCAD
Imports JTBW_AutoCAD.Commons
Imports JTBW_AutoCAD.Geometry
Imports EncodedStrings

Namespace EvviVel
Public Class md_Commands
    ''' <summary>
    ''' Set inside lispTrimWindow's transaction and read by TrimWindow_DrawResult, so that method
    ''' must only be called while it is set.
    ''' </summary>
    Private Shared _drawing As AcadDrawing
    ''' <summary>
    ''' A field initializer, so reading it triggers StringTable's shared constructor first; license
    ''' results are compared against this text.
    ''' </summary>
    Private Shared _unlockOk As String = StringTable.GetText28()
    ''' <summary>
    ''' Only written here, set to 1 when the implied selection is handed back.
    ''' </summary>
    Private Shared _selectionFlag As Byte = 0
    ''' <summary>
    ''' Takes the first four characters of the system variable's text and parses them; for example
    ''' "24.1.05" gives "24.1", which passes for maxversion 25. A text shorter than four characters
    ''' makes Substring throw, and an unparsable one yields False.
    ''' </summary>
    Public Shared Function ValidCadVersion(maxversion As Double) As Boolean
        Dim isValid As Boolean = False
        Dim versionValue As Object = Bricscad.ApplicationServices.Application.GetSystemVariable(StringTable.GetText29())
        Dim version As Double
        If versionValue IsNot Nothing AndAlso Double.TryParse(versionValue.ToString().Substring(0, 4), version) Then
            If version <= maxversion Then
                isValid = True
            End If
        End If
        Return isValid
    End Function
    <Teigha.Runtime.CommandMethod("JTBWPLUGINS", "TrimWindow_Settings", Teigha.Runtime.CommandFlags.NoUndoMarker)>
    Public Shared Sub TrimWindow_Settings()
        Dim settingsForm As New TrimWindowSettingsForm
        If ValidCadVersion(25) = False Then
            System.Windows.Forms.MessageBox.Show(StringTable.GetText30(), StringTable.GetText31(), System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Asterisk)
            Return
        End If
        settingsForm.ShowDialog()
    End Sub
    <Teigha.Runtime.LispFunction("l+TrimWindow")>
    Public Shared Function lispTrimWindow(Optional args As Teigha.DatabaseServices.ResultBuffer = Nothing) As Object
        If ValidCadVersion(25) = False Then
            System.Windows.Forms.MessageBox.Show(StringTable.GetText30(), StringTable.GetText31(), System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Asterisk)
            Return False
        End If

        ' If the license check does not return the expected text, one activation attempt is made,
        ' and the function returns Nil if that also fails.
        If StartUp_Class_1.al.CheckLicenseOrTrial(False, 0, False) <> _unlockOk Then
            If StartUp_Class_1.al.EnterActivationKey(StringTable.GetText32(), 0L) <> _unlockOk Then
                Return New Teigha.DatabaseServices.TypedValue(Teigha.Runtime.LispDataType.Nil)
            End If
        End If

        Try
            Dim ed As Editor = ThisEditor()

            Dim pointOptions As New Bricscad.EditorInput.PromptPointOptions(StringTable.GetText33())
            ' Pressing Enter then gives status None rather than OK, which returns Nil below.
            pointOptions.AllowNone = True
            Dim res As PromptPointResult = ed.GetPoint(pointOptions)
            If res.Status <> PromptStatus.OK Then Return New Teigha.DatabaseServices.TypedValue(Teigha.Runtime.LispDataType.Nil)

            Dim pt1 As Point3d = res.Value
            Dim entlist As New List(Of Teigha.DatabaseServices.Entity)()
            Dim cornerOptions As Bricscad.EditorInput.PromptCornerOptions = New Bricscad.EditorInput.PromptCornerOptions(StringTable.GetText34(), pt1)
            res = ed.GetCorner(cornerOptions)
            If res.Status <> PromptStatus.OK Then Return New Teigha.DatabaseServices.TypedValue(Teigha.Runtime.LispDataType.Nil)
            Dim pt2 As Point3d = res.Value

            ' Converting to WCS before taking min and max makes the rectangle axis-aligned in
            ' world coordinates, whatever the UCS.
            pt1 = Commons.ToWCS(pt1)
            pt2 = Commons.ToWCS(pt2)
            Dim x0 As Double = Math.Min(pt1.X, pt2.X)
            Dim x1 As Double = Math.Max(pt1.X, pt2.X)
            Dim y0 As Double = Math.Min(pt1.Y, pt2.Y)
            Dim y1 As Double = Math.Max(pt1.Y, pt2.Y)

            Dim pl As Polyline = New Polyline(4)

            pt1 = New Point3d(x0, y0, 0)
            pt2 = New Point3d(x1, y0, 0)
            Dim pt3 As Point3d = New Point3d(x1, y1, 0)
            Dim pt4 As Point3d = New Point3d(x0, y1, 0)

            ' Each vertex is inserted at index 0, so the final order is (x0,y1), (x1,y1), (x1,y0),
            ' (x0,y0): still the same closed rectangle, but traversed in reverse.
            pl.AddVertexAt(0, New Point2d(x0, y0), 0, 0, 0)
            pl.AddVertexAt(0, New Point2d(x1, y0), 0, 0, 0)
            pl.AddVertexAt(0, New Point2d(x1, y1), 0, 0, 0)
            pl.AddVertexAt(0, New Point2d(x0, y1), 0, 0, 0)
            pl.Closed = True
            ' The midpoint of the window; for example, x0 = 2 and x1 = 10 give x = 6.
            Dim centerWCS As New Point3d(x0 * 0.5 + x1 * 0.5, y0 * 0.5 + y1 * 0.5, 0)
            Dim ids As ObjectId() = Nothing
            Dim trans As Transaction = NewTrans(Nothing)

            Using ThisDocument().LockDocument()
                Using trans
                    Dim sels As Bricscad.EditorInput.SelectionSet
                    Dim selres As Bricscad.EditorInput.PromptSelectionResult

                    ' Build a selection set of crossing polygon
                    Dim sspts As New Point3dCollection
                    ' SelectCrossingPolygon takes UCS points, so the world-coordinate corners are
                    ' converted back.
                    sspts.Add(Commons.ToUCS(pt1))
                    sspts.Add(Commons.ToUCS(pt2))
                    sspts.Add(Commons.ToUCS(pt3))
                    sspts.Add(Commons.ToUCS(pt4))
                    selres = ThisEditor.SelectCrossingPolygon(sspts)

                    ' Jumping to endsub still commits the transaction; entlist is empty then, so
                    ' the function returns Nil.
                    If selres.Status <> PromptStatus.OK Then GoTo endsub
                    sels = selres.Value
                    Dim pts As New List(Of Point3d)
                    pts.AddRange({pt1, pt2, pt3, pt4})

                    _drawing = New AcadDrawing(ThisDatabase, trans)
                    entlist = Geometry.GeoTrimWindow.TrimWindow(pts, sels.GetObjectIds, _drawing)
                    If entlist.Count = 0 Then
                        ThisEditor.WriteMessage(StringTable.GetText35())
                        GoTo endsub
                    End If
                    ' The boundary is appended only after a non-empty result, so it never comes
                    ' back on its own.
                    entlist.Add(pl)
                    If My.Settings.CopyToClipboard = True Then
                        ' This path passes the origin as base point, while the drawing path passes
                        ' centerWCS.
                        ids = Geometry.GeoTrimWindow.TrimWindow_CollectResult(entlist, centerWCS, _drawing, New Point3d, My.Settings.CreateBlock, My.Settings.CopyToClipboard, Nothing)
                    Else
                        TrimWindow_DrawResult(entlist, centerWCS)
                    End If

endsub:
                    trans.Commit()
                End Using
            End Using
            _drawing = Nothing
            ' entlist is non-empty only when TrimWindow returned entities, and T is returned only
            ' on the CopyToClipboard path, after the resulting ids become the implied selection.
            If entlist.Count <> 0 Then
                If My.Settings.CopyToClipboard = True Then
                    _selectionFlag = 1
                    ed.SetImpliedSelection(ids)
                    Return New Teigha.DatabaseServices.TypedValue(Teigha.Runtime.LispDataType.T_atom)
                Else
                    Return New Teigha.DatabaseServices.TypedValue(Teigha.Runtime.LispDataType.Nil)
                End If

            Else
                Return New Teigha.DatabaseServices.TypedValue(Teigha.Runtime.LispDataType.Nil)
            End If

        Catch ex As System.Exception
            MessageBoxShow(StringTable.GetText36() + ex.Message)
            Return New Teigha.DatabaseServices.TypedValue(Teigha.Runtime.LispDataType.Nil)
        Finally
            _drawing = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Collects the entities through the current transaction, then runs the move jig. If the jig
    ''' returns False, each collected object is erased in that same transaction, so the later commit
    ''' leaves none of them.
    ''' </summary>
    Private Shared Sub TrimWindow_DrawResult(enl As List(Of Teigha.DatabaseServices.Entity), centerWCS As Point3d)
        Dim ids As ObjectId() = Geometry.GeoTrimWindow.TrimWindow_CollectResult(enl, centerWCS, _drawing, centerWCS, My.Settings.CreateBlock, My.Settings.CopyToClipboard, Nothing)
        If Geometry.JigMoveRorationScale.JIGMove(ids, centerWCS) = False Then
            For Each id As ObjectId In ids
                _drawing.Transaction.GetObject(id, OpenMode.ForWrite).Erase()
            Next
        End If
    End Sub
    ''' <summary>
    ''' Echoes the message on the command line, prefixed by slot 37's text, then shows it in a
    ''' dialog titled with the product name.
    ''' </summary>
    Public Shared Sub MessageBoxShow(Msg As String)
        ThisEditor.WriteMessage(StringTable.GetText37() + Msg)
        System.Windows.Forms.MessageBox.Show(Msg, My.Application.Info.ProductName)
    End Sub

End Class
End Namespace
