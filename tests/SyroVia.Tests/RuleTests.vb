''' <summary>
''' The rules under the start and the requests, called in the program's own classes.
''' </summary>
Public Class RuleTests
    <Fact>
    Public Sub OnlineArgsTakeOnlyTheLaunchersEncodingAndDefaultTheChannel()
        ' Plain query text must not be accepted; only the Base64 form, below, is parsed.
        Assert.Null(OnlineArgs.Parse("parent=12&lang=de"))
        ' The empty channel value must fall back to "online".
        Dim args = OnlineArgs.Parse(Convert.ToBase64String(Text.Encoding.UTF8.GetBytes("parent=12&lang=de&channel=")))
        Assert.Equal(12, args.ProcessID)
        Assert.Equal("de", args.Lang)
        Assert.Equal("online", args.Channel)
    End Sub

    <Fact>
    Public Sub ClampTakesItsBoundsInEitherOrder()
        ' Bounds are given high first: 5 lies inside and is returned, 12 is cut to 10 and -3 is
        ' raised to 0.
        Assert.Equal(5, GraphicsHelper.Clamp(5, 10, 0))
        Assert.Equal(10, GraphicsHelper.Clamp(12, 10, 0))
        Assert.Equal(0, GraphicsHelper.Clamp(-3, 10, 0))
    End Sub

    <Fact>
    Public Sub RoundPathKeepsToItsRectangle()
        Dim track = RectangleF.FromLTRB(0, 0, 303, 18)
        Using path = GraphicsHelper.CreateRoundPath(track, New GraphicsHelper.ArcRadiusF(4.5F), 1, 1)
            ' With a 4.5 radius on a 303 by 18 track, the rounded outline must still fill exactly
            ' the rectangle's bounds.
            Assert.Equal(track, path.GetBounds())
        End Using
        Using path = GraphicsHelper.CreateRoundPath(RectangleF.Empty, New GraphicsHelper.ArcRadiusF(4.5F))
            ' An empty rectangle gives a path with no points.
            Assert.Equal(0, path.PointCount)
        End Using
        Using path = GraphicsHelper.CreateRoundPath(track, GraphicsHelper.ArcRadiusF.Empty)
            ' An empty radius gives a plain rectangle of four corner points, with no arcs.
            Assert.Equal(4, path.PointCount)
        End Using
    End Sub
End Class
