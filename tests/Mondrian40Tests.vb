Imports System.IO

Public Class Mondrian40Tests

    <Fact>
    Public Sub SingleRunWritesEveryYearAndEndsWithTheEndMessage()
        Dim app As New MondrianApp("Mondrian40")
        app.RunAll(batch:=False, details:=True)
        Dim rows = app.BGCRows()
        Assert.Equal(6, rows.Count)  '2 runs x 3 years
        Assert.True(File.Exists(Path.Combine(app.Output, "MondrianResultsSp1.txt")))
        Assert.True(app.Form("EndMsg").Visible)
        For Each r In rows
            Console.WriteLine(String.Join(" ", r))
        Next
    End Sub

End Class
