Public Class CommandTests
    ' Runs the lines on the stand-in's command line with the real Class1.
    Private Shared Function Run(ParamArray lines As String()) As String()
        Dim output As New IO.StringWriter
        Autodesk.AutoCAD.CommandLine.Run(GetType(ClassLibrary1.CADTest.Class1).Assembly, New IO.StringReader(String.Join(vbLf, lines)), output)
        Return output.ToString().Split(vbLf, StringSplitOptions.RemoveEmptyEntries)
    End Function

    <Fact>
    Public Sub C2pTurnsSelectedCirclesIntoPolylines()
        ' The circles are 3 and 4, so the new polylines are 5 and 6. LIST shows only the
        ' polylines, which means the circles were erased.
        Assert.Equal({"Select objects:", "(5) Polyline (5,0) bulge 1 (-5,0) bulge 1 (5,0) bulge 1",
                      "(6) Polyline (12,0) bulge 1 (8,0) bulge 1 (12,0) bulge 1"},
                     Run("CIRCLE 0 0 5", "CIRCLE 10 0 2", "c2p", "3 4", "LIST"))
    End Sub

    <Fact>
    Public Sub C2pChangesNothingWhenCancelledAndSkipsNonCircles()
        ' The empty line cancels the first c2p. "3" turns the circle into polyline 4. The third
        ' c2p selects polyline 4, which stays as it was.
        Assert.Equal({"Select objects:", "Select objects:", "Select objects:", "(4) Polyline (1,0) bulge 1 (-1,0) bulge 1 (1,0) bulge 1"},
                     Run("CIRCLE 0 0 1", "c2p", "", "c2p", "3", "c2p", "4", "LIST"))
    End Sub

    <Fact>
    Public Sub GetNamesThePickedEntity()
        ' Only three objects exist, so "9" makes GetObject index past the list and throw, and the
        ' fifth printed line reports that.
        Dim output = Run("CIRCLE 0 0 5", "GET", "3", "GET", "", "GET", "9")
        Assert.Equal({"请选择一个实体", "实体ObjectId为：(3)实体类型为：Autodesk.AutoCAD.DatabaseServices.Circle",
                      "请选择一个实体", "请选择一个实体"}, output.Take(4))
        Assert.StartsWith("发生异常，原因为：", output(4))
    End Sub
End Class
