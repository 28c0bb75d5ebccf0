Public Class LockingTests

    ''' <summary>Makes the E_CT file of the station (after change) and fills its lock columns; returns the E_CT file.</summary>
    Private Shared Function Locked(name As String, Optional change As Action(Of XLWorkbook) = Nothing, Optional changeEct As String = Nothing) As String
        Dim input = Station(change)
        Dim file = PointsAndTracks(input, name)
        If changeEct IsNot Nothing Then
            Using book As New XLWorkbook(file)
                book.Worksheet("E_CT").Cell(changeEct.Split("="c)(0)).Value = changeEct.Split("="c)(1)
                book.Save()
            End Using
        End If
        Assert.Equal({"Locks Routes Generated!!"}, Locking(input, file))
        Return file
    End Function

    <Fact>
    Public Sub TheStationGetsItsLockRoutes()
        Dim file = Locked("LK1")
        ' Indirect locks: the routes that need the other lie of one of the route's points.
        Assert.Equal("1B,4A,8B", Cell(file, "E_CT", "R4"))
        Assert.Equal("1A,3A,8A", Cell(file, "E_CT", "R5"))
        Assert.Equal("1B,4A,8B", Cell(file, "E_CT", "R6"))
        Assert.Equal("_", Cell(file, "E_CT", "R10"))
        ' 3A starts at 1A's exit signal, so it is ahead of 1A on the same move.
        Assert.Equal("3A", Cell(file, "E_CT", "S4"))
        ' 11A's overshoot runs into 1A against 1A's direction.
        Assert.Equal("11A", Cell(file, "E_CT", "W4"))
        Assert.Equal("1A,1B", Cell(file, "E_CT", "W10"))
        ' 1A runs over T2, the overlap of 8A; 3A over T5, the overlap of 1A.
        Assert.Equal("8AOV", Cell(file, "E_CT", "AB4"))
        Assert.Equal("1AOV", Cell(file, "E_CT", "AB6"))
        Assert.Equal("_", Cell(file, "E_CT", "AB10"))
    End Sub

    <Fact>
    Public Sub AnAheadRoutePermittedByLockingDefIsNotLocked()
        Dim file = Locked("LK2", Sub(book) book.Worksheet("LOCKING_DEF").Cell("H5").Value = "P")
        Assert.Equal("_", Cell(file, "E_CT", "S4"))
    End Sub

    <Fact>
    Public Sub AnOppositeOvershootPermittedByLockingDefIsNotLocked()
        ' AN5: a MAIN set route against a SHUNT check route overshooting the other way.
        Dim file = Locked("LK3", Sub(book) book.Worksheet("LOCKING_DEF").Cell("AN5").Value = "P")
        Assert.Equal("_", Cell(file, "E_CT", "W4"))
        Assert.Equal("1A,1B", Cell(file, "E_CT", "W10"))
    End Sub

    <Fact>
    Public Sub AnOverlapIsLockedOnlyWhereTheRouteRunsOverItsTracks()
        Dim file = Locked("LK4", changeEct:="L8=T1")
        Assert.Equal("_", Cell(file, "E_CT", "AB4"))
    End Sub

    <Fact>
    Public Sub NoEctFileAsksForOne()
        Dim said = Locking(Station(), "")
        Assert.Equal({"Please Select E_CT File"}, said)
    End Sub

    <Fact>
    Public Sub ARerunLeavesNoOverlapLockOfTheRunBefore()
        Dim input = Station()
        Dim file = PointsAndTracks(input, "LK5")
        Locking(input, file)
        Using book As New XLWorkbook(file)
            book.Worksheet("E_CT").Cell("L8").Value = "T1"
            book.Save()
        End Using
        Locking(input, file)
        Assert.Equal("_", Cell(file, "E_CT", "AB4"))
    End Sub

    <Fact>
    Public Sub IndirectLocksMatchWholeNames()
        ' Points 1 and 21 lie N or R, route 1B is named 14A, and 11A isolates point 1 normal.
        Dim file = Locked("LK6", Sub(book)
                                     For Each pair In {"P1=1", "P2=21", "P1N=1N", "P1R=1R", "P2N=21N", "P2R=21R", "1B=14A"}
                                         Rename(book, pair.Split("="c)(0), pair.Split("="c)(1))
                                     Next
                                 End Sub, "H10=1N")
        Assert.Equal("14A,4A,8B", Cell(file, "E_CT", "R4"))
        Assert.Equal("14A,8B", Cell(file, "E_CT", "R10"))
    End Sub
End Class
