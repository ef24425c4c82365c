''' <summary>Each subassembly drawn by the host's SUBASSEMBLY command on the example drawing: a centre line, a
''' right-of-way line 12 to its right (用地境界) and a plane ground at 90 on the centre line falling 0.1 per unit of
''' offset to the right (現況地盤), at station 100.</summary>
Public Class SubassemblyTests

    Private Shared ReadOnly Drawing As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "section.json")
    Private Shared ReadOnly Dll As String = GetType(BenchJP).Assembly.Location

    ''' <summary>Runs SUBASSEMBLY for each (class, elevation, parameters) and returns the last corridor state.</summary>
    Private Shared Function Draw(ByVal ParamArray runs()() As String) As CorridorState
        Return DrawOn(Drawing, runs)
    End Function

    Private Shared Function DrawOn(ByVal file As String, ByVal ParamArray runs()() As String) As CorridorState
        Dim lines As New List(Of String)
        For Each r As String() In runs
            lines.AddRange({"SUBASSEMBLY", Dll, r(0), "100,0," & r(1)})
            lines.AddRange(r.Skip(2))
            lines.Add("")
        Next
        Dim host As New Host(New PeekableReader(lines), New StringWriter())
        host.Open(file)
        host.Run()
        Return SubassemblyCommands.LastState
    End Function

    Private Shared Sub AssertPoint(ByVal p As Autodesk.Civil.DatabaseServices.Point, ByVal offset As Double, ByVal elevation As Double, ByVal ParamArray codes() As String)
        Assert.Equal(offset, p.Offset, 6)
        Assert.Equal(elevation, p.Elevation, 6)
        For Each c As String In codes
            Assert.Contains(c, p.Codes)
        Next
    End Sub

    <Fact>
    Public Sub BenchJPInFillBenchesEveryFiveMetresDownToTheGround()
        Dim s As CorridorState = Draw({"BenchJP", "100", "TargetDTM=現況地盤", "TargetHA=用地境界"})
        Assert.Equal(6, s.Points.Count)
        AssertPoint(s.Points(0), 0, 0, "Hinge_Fill")
        AssertPoint(s.Points(1), 9.0, -5, "Bench_In_Fill")
        AssertPoint(s.Points(2), 10.5, -5, "Bench_Out_Fill")
        AssertPoint(s.Points(3), 19.5, -10, "Bench_In_Fill")
        AssertPoint(s.Points(4), 21.0, -10, "Bench_Out_Fill")
        ' From (21, 90) at 1:1.8 down to the ground 90 - 0.1 * offset.
        Dim d As Double = 2.1 / (1 / 1.8 - 0.1)
        AssertPoint(s.Points(5), 21 + d, -10 - d / 1.8, "Slope_toe", "Daylight_Fill")
        Assert.Equal(5, s.Links.Count)
        Assert.Equal({"Top", "Datum", "Daylight", "Daylight_Fill"}, s.Links(4).Codes.ToArray())
        Assert.Same(s.Points(5), s.Links(4).Points(1))
    End Sub

    <Fact>
    Public Sub BenchJPInCutClimbsWithABenchDrainToTheGround()
        Dim s As CorridorState = Draw({"BenchJP", "70", "TargetDTM=現況地盤", "TargetHA=用地境界", "CutNeedsDrain=1:1", "CutBenchSlope=A:4*4"})
        AssertPoint(s.Points(0), 0, 0, "Hinge_Cut")
        AssertPoint(s.Points(1), 3.5, 7, "Bench_In_Cut")
        ' Drain 0.3 wide, 1.0 in, 4 % either side: the bench falls 0.036 over its 1.5.
        AssertPoint(s.Points(2), 4.5, 6.96)
        AssertPoint(s.Points(15), 5.0, 6.964, "Bench_Out_Cut")
        AssertPoint(s.Points(16), 8.5, 13.964, "Bench_In_Cut")
        AssertPoint(s.Points(17), 10.0, 13.904, "Bench_Out_Cut")
        Dim d As Double = (90 - 1.0 - 83.904) / 2.1
        AssertPoint(s.Points(18), 10 + d, 13.904 + 2 * d, "Daylight_Cut")
        Assert.Equal(19, s.Points.Count)
    End Sub

    <Theory>
    <InlineData("1:-4")>
    <InlineData("2:-4")>
    Public Sub BenchJPCutHmaxType4TakesARiseNextToAFlatBenchOutOfHmax(ByVal slope As String)
        ' One bench rises 0.06 over its 1.5 and the other is flat: the second slope stands 7 - 0.06.
        Dim s As CorridorState = Draw({"BenchJP", "70", "TargetDTM=現況地盤", "TargetHA=用地境界", "CutHmaxType=4", "CutBenchSlope=" & slope})
        Assert.Contains("Bench_In_Cut", s.Points(3).Codes)
        Assert.Equal(13.94, s.Points(3).Elevation, 6)
    End Sub

    <Fact>
    Public Sub WallAfterBenchJPStandsAtItsRightOfWayPoint()
        Dim s As CorridorState = Draw({"BenchJP", "96", "TargetDTM=現況地盤", "TargetHA=用地境界", "UseRetainWall=1"},
                                      {"GravityType", "96"})
        ' Right-of-way 12 less RowOffset 0.5; the ground there is 90 - 1.15, 7.15 below the origin.
        Dim edge As Autodesk.Civil.DatabaseServices.Point = s.Points.Single(Function(p) p.Codes.Contains("RW_Edge_OUT"))
        AssertPoint(edge, 11.5, -7.15)
        AssertPoint(s.Points(1), 9.0, -5, "Bench_In_Fill")
        Assert.Equal({"Concret", "Cobbel"}, s.Shapes.Select(Function(x) x.Codes(0)).ToArray())
        ' BenchJP itself left that slope to the wall.
        Dim bench As CorridorState = Draw({"BenchJP", "96", "TargetDTM=現況地盤", "TargetHA=用地境界", "UseRetainWall=1"})
        Assert.Equal(0, bench.Points.Count)
    End Sub

    <Theory>
    <InlineData("LType")>
    <InlineData("ReversTtype")>
    Public Sub WallOnASlopedBenchStandsOnTheBench(ByVal wall As String)
        ' Benches 4 wide rising 4 %: the one at 5 below the origin runs from 9 past the wall at 11.5.
        Dim s As CorridorState = Draw({"BenchJP", "95", "TargetDTM=現況地盤", "TargetHA=用地境界", "UseRetainWall=1", "FillBenchWidth=A:4", "FillBenchSlope=A:4"},
                                      {wall, "95"})
        AssertPoint(s.Points.Single(Function(p) p.Codes.Contains("RW_Out")), 11.5, -5 + 2.1 * 0.04)
        Assert.Empty(s.Messages)
    End Sub

    <Fact>
    Public Sub WallOnTheLeftMirrorsTheWallOnTheRight()
        ' The example mirrored: the right-of-way 12 to the left and the ground falling to the left.
        Dim mirrored As String = Path.Combine(Path.GetTempPath(), "section-left.json")
        File.WriteAllText(mirrored, File.ReadAllText(Drawing).Replace("-12.0", "12.0").Replace("84.0", "#").Replace("96.0", "84.0").Replace("#", "96.0"))
        Dim bench As String() = {"BenchJP", "96", "TargetDTM=現況地盤", "TargetHA=用地境界", "UseRetainWall=1", "FillBenchSlope=A:4"}
        Dim right As CorridorState = Draw(bench, {"GravityType", "96"})
        Dim left As CorridorState = DrawOn(mirrored, bench.Concat({"Side=1"}).ToArray(), {"GravityType", "96", "Side=1"})
        Assert.Equal(16, left.Points.Count)
        For i As Integer = 0 To right.Points.Count - 1
            AssertPoint(left.Points(i), -right.Points(i).Offset, right.Points(i).Elevation)
        Next
        ' RowOffset 4 sets the wall 8 out on either side, short of the slope's reach to the ground at 15.13.
        Assert.Equal(0, DrawOn(mirrored, bench.Concat({"RowOffset=4", "Side=1"}).ToArray()).Points.Count)
    End Sub

    <Fact>
    Public Sub WallAfterBenchJPWithoutSurfaceDrawsNothing()
        Dim s As CorridorState = Draw({"BenchJP", "96", "TargetDTM=現況地盤", "TargetHA=用地境界", "UseRetainWall=1"},
                                      {"BenchJP", "96", "TargetHA=用地境界", "UseRetainWall=1"},
                                      {"GravityType", "96"})
        Assert.Equal(0, s.Points.Count)
    End Sub

    <Fact>
    Public Sub LaneFollowsTheSuperelevationAndANegativeWidthIsRecorded()
        ' Right outer lane superelevation -0.02 at station 0 to -0.06 at 200 (left 0.06): -0.04 at 100.
        Dim s As CorridorState = Draw({"LaneOutsideSuperJP", "100", "Width=-1"})
        Assert.Equal(-0.04, s.ParamsDouble.Value("Lane Slope"), 9)
        AssertPoint(s.Points(0), 0, 0, "Crown")
        AssertPoint(s.Points(1), 3.5, -0.14, "ETW")
        AssertPoint(s.Points.Single(Function(p) p.Codes.Contains("SH_In")), 0.5, -0.02)
        Dim e As CorridorMessage = s.Messages.Single()
        Assert.Equal({"Error", "-2147221484", "Width", "LaneOutsideSuperJP"}, {e.Level, CStr(e.Number), e.Description, e.Source})
    End Sub

    <Fact>
    Public Sub LaneBreaksAtDecimalWidthsThatAddUpToWidth()
        ' 0.5 + 1.1 + 1.1 + 1.1 is 3.8000000000000003 in binary.
        Dim s As CorridorState = Draw({"LaneOutsideSuperJP", "100", "Width=3.8", "LaneWidthSolo=1.1,1.1,1.1"})
        Assert.Empty(s.Messages)
        AssertPoint(s.Points.Single(Function(p) p.Codes.Contains("Lane2")), 2.7, -0.108)
    End Sub

    <Fact>
    Public Sub LaneWithoutPave1LayerDrawsEveryShape()
        Dim s As CorridorState = Draw({"LaneOutsideSuperJP", "100", "Pave1Depth=0"})
        Assert.Empty(s.Messages)
        AssertPoint(s.Points(3), 3.5, -0.14, "ETW_Pave1")
        Assert.Equal(5, s.Shapes.Count)
    End Sub

    <Fact>
    Public Sub LaneWidthFollowsItsWidthTarget()
        ' The right-of-way line 12 to the right as the Width target: the lane's edge follows it.
        Dim s As CorridorState = Draw({"LaneOutsideSuperJP", "100", "Width=用地境界"})
        AssertPoint(s.Points(1), 12, -0.48, "ETW")
    End Sub

    <Fact>
    Public Sub ShoulderDrainType2()
        Dim s As CorridorState = Draw({"ShoulderDrain", "100", "Type=2"})
        AssertPoint(s.Points(1), 0.1, -0.005, "Eod_S2")
        AssertPoint(s.Points(2), 0.35, -0.03, "Eod_S3")
        AssertPoint(s.Points(4), 0.45, 0.07, "Eod_S5")
        Assert.Equal(15, s.Points.Count)
        Assert.Equal(17, s.Links.Count)
        Assert.Equal({"Curb", "Luc", "Cobblstone"}, s.Shapes.Select(Function(x) x.Codes(0)).ToArray())
    End Sub

    <Fact>
    Public Sub BenchTablesParseAllBenchesAndARange()
        Dim dan(3) As DanDimension
        Assert.True(BenchJpUtilities.GetDanDimension(dan, "A:5.0", 3, "A:7.0"))
        Assert.Equal({5.0, 5.0, 5.0}, dan.Skip(1).Select(Function(x) x.dvalue).ToArray())
        Dim drains(5) As DrainDimension
        Assert.True(BenchJpUtilities.GetDrainDimension(drains, "2-4:1.5*0.6", 5, True))
        Assert.Equal({0.3, 1.5, 1.5, 1.5, 0.3}, drains.Skip(1).Select(Function(x) x.B).ToArray())
        Assert.Equal({0.3, 0.6, 0.6, 0.6, 0.3}, drains.Skip(1).Select(Function(x) x.H).ToArray())
    End Sub

End Class
