' Defines two AutoCAD commands that work on the active document inside a transaction. c2p replaces
' each selected circle with a lightweight polyline made of two half-circle arcs. It adds each
' polyline to the current space and erases the circle, then commits once at the end. GET asks for
' a single entity, prints its ObjectId and .NET type name, and reports any exception as a message.
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.Geometry

Public Class Class1
    <CommandMethod("c2p")> _
    Public Sub CircleToPolyline()
        Dim doc As Document = Application.DocumentManager.MdiActiveDocument
        Dim db As Database = doc.Database
        Dim ed As Editor = doc.Editor

        Using tran As Transaction = db.TransactionManager.StartTransaction()
            Dim bltable As BlockTable = tran.GetObject(db.BlockTableId, OpenMode.ForRead)

            ' Opened for write because every new polyline is appended to the current space (model
            ' or paper), which need not be the circle's own owner.
            Dim blrecord As BlockTableRecord = tran.GetObject(db.CurrentSpaceId, OpenMode.ForWrite)

            Dim psr As PromptSelectionResult = ed.GetSelection()

            '定义选择集

            Dim ss As SelectionSet = Nothing

            '如果选择集存在，那么将PromptSelectionResult的选择集赋值过来

            If psr.Status = PromptStatus.OK Then

                ss = psr.Value

                '遍历选择集中的每一个实体

                For Each sso As SelectedObject In ss

                    ' Opening for write lets the circle be erased later; TryCast yields Nothing
                    ' for lines, text and other non-circles, which are then skipped.
                    Dim circle As Circle = TryCast(tran.GetObject(sso.ObjectId, OpenMode.ForWrite), Circle)

                    If circle Is Nothing Then Continue For

                    '获取圆半径

                    Dim radius As Double = circle.Radius

                    '获取圆心

                    Dim center As Point3d = circle.Center

                    '圆转为多段线时，需要的坐标点：center.X + radius,   center.Y -> center.X - radius,   center.Y -> center.X + radius,   center.Y

                    Dim ptstart As New Point2d(center.X + radius, center.Y)
                    Dim ptend As New Point2d(center.X - radius, center.Y)

                    Dim plinecircle As New Polyline()

                    ' Bulge 1.0 is tan(180°/4), so each segment is a semicircle; e.g. center
                    ' (10,5), radius 2 gives vertices (12,5), (8,5), (12,5), whose two arcs trace
                    ' the full circle.
                    plinecircle.AddVertexAt(0, ptstart, 1.0, 0.0, 0.0)
                    plinecircle.AddVertexAt(1, ptend, 1.0, 0.0, 0.0)
                    ' Repeating the start point closes the shape geometrically; in an open
                    ' polyline the bulge on this last vertex has no following segment.
                    plinecircle.AddVertexAt(2, ptstart, 1.0, 0.0, 0.0)

                    blrecord.AppendEntity(plinecircle)
                    tran.AddNewlyCreatedDBObject(plinecircle, True)

                    '将圆对象删除

                    circle.Erase(True)
                Next
            End If
            tran.Commit()
        End Using

    End Sub

    <CommandMethod("GET")> _
    Public Sub GetEntityType()
        Dim doc As Document = Application.DocumentManager.MdiActiveDocument
        Dim db As Database = doc.Database
        Dim ed As Editor = doc.Editor

        Dim pEntOpt As PromptEntityOptions = New PromptEntityOptions("请选择一个实体")

        Dim pEntRes As PromptEntityResult = Nothing


        Try
            pEntRes = ed.GetEntity(pEntOpt)

            If pEntRes.Status = PromptStatus.OK Then
                Dim id As ObjectId = pEntRes.ObjectId
                Dim tran As Transaction = db.TransactionManager.StartTransaction()
                ' The True argument also allows an erased entity to be opened.
                Dim ent As Entity = tran.GetObject(id, OpenMode.ForRead, True)
                ed.WriteMessage("实体ObjectId为：" + ent.ObjectId.ToString() + "实体类型为：" + ent.GetType().FullName)
                tran.Commit()
                tran.Dispose()
            End If
        Catch ex As Exception
            ed.WriteMessage("发生异常，原因为：" + ex.Message)
        End Try

    End Sub
End Class
