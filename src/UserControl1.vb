' Clicking the control's button draws a circle of radius 100, centred on the origin, into the
' active drawing's current space and reports any error on the command line.
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Runtime
Public Class UserControl1
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Dim ed As Editor = Application.DocumentManager.MdiActiveDocument.Editor
        Dim db As Database = ed.Document.Database
        Dim trans As Transaction = db.TransactionManager.StartTransaction

        Dim lock As DocumentLock

        ' The click comes from a palette rather than a command, so the document must be locked
        ' before its database is changed.
        lock = Application.DocumentManager.MdiActiveDocument.LockDocument()

        Using trans
        Using lock
            Try
                Dim origin As New Point3d(0.0, 0.0, 0.0)
                Dim circle As New Circle(origin, Vector3d.ZAxis, 100.0)

                Dim btr As BlockTableRecord = trans.GetObject(db.CurrentSpaceId, OpenMode.ForWrite)
                btr.AppendEntity(circle)
                trans.AddNewlyCreatedDBObject(circle, True)

                ' If an exception skips this commit, disposing the transaction discards the new
                ' circle.
                trans.Commit()

            Catch ex As Exception
                ed.WriteMessage("Error: " & ex.Message)
            End Try
        End Using
        End Using
    End Sub
End Class
