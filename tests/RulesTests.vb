Imports System.Globalization

Public Class RulesTests

    <Fact>
    Public Sub PipeName_IsTheBranchWithTheCountAsThreeDecimals()
        Dim format As NumberFormatInfo = CType(NumberFormatInfo.InvariantInfo.Clone(), NumberFormatInfo)
        format.NumberDecimalDigits = 3
        ' Branch 12 with count 45 at three decimals gives 12.045, so the count fills the digits
        ' after the point.
        Assert.Equal("12.045", MDBranch.PipeName(12, 45, format))
    End Sub

    <Fact>
    Public Sub IsUltimateParentBranchMainOne_FollowsTheParentsToBranchOne()
        Dim branches As List(Of MDBranch) = Enumerable.Range(1, 5).Select(Function(n) New MDBranch(n, 1)).ToList()
        ' The list index is one below the branch number: branch 2 gets parent 1, branch 3 parent
        ' 2, and branch 5 parent 4.
        branches(1)._ParentBranch = 1
        branches(2)._ParentBranch = 2
        branches(4)._ParentBranch = 4
        ' Branch 1 is the main one, and 2 and 3 reach it through their chains; branch 4 keeps its
        ' constructed parent, and neither it nor 5 leads to branch 1.
        Assert.Equal({True, True, True, False, False}, branches.Select(Function(b) b.IsUltimateParentBranchMainOne(branches)))
        ' A parent beyond the list ends the search.
        branches(3)._ParentBranch = 9
        Assert.False(branches(3).IsUltimateParentBranchMainOne(branches))
    End Sub

End Class
