Imports TELRAREL.Common.Helpers
Imports Xunit

Public Class GeneralHelpersTests

    <Fact>
    Public Sub ParseKeywords_ForAClient_ReplacesThePlaceholders()
        ' With a client ID, {YOU} once threw: the keyword was compared with the clientID argument.
        Assert.Equal("Did you or your spouse file for client 7?", CaptionHelper.ParseKeywords(Nothing, "Did {YOU} file for client {CLIENTID}?", 7, Nothing, True, Nothing))
    End Sub

    <Fact>
    Public Sub ExactMatch_NothingMatchesOnlyNothing()
        ' Nothing equals only Nothing (and DBNull); it never equals 0, False or an empty string,
        ' in either order.
        Assert.True(GeneralHelpers.ExactMatch(CType(Nothing, Integer?), CType(Nothing, Integer?)))
        Assert.False(GeneralHelpers.ExactMatch(CType(Nothing, Integer?), 0))
        Assert.False(GeneralHelpers.ExactMatch(0, CType(Nothing, Integer?)))
        Assert.True(GeneralHelpers.ExactMatch(7, 7))
        Assert.False(GeneralHelpers.ExactMatch(CType(Nothing, Boolean?), False))
        Assert.False(GeneralHelpers.ExactMatch(Nothing, ""))
        Assert.True(GeneralHelpers.ExactMatch(CObj(DBNull.Value), Nothing))
    End Sub

    <Fact>
    Public Sub NullSafeComparisons_AreFalseWhenEitherSideIsNothing()
        ' When either side is Nothing, the comparison returns False instead of treating Nothing as
        ' a default value.
        Assert.False(GeneralHelpers.GreaterThan(Nothing, 1))
        Assert.True(GeneralHelpers.GreaterThan(2, 1))
        Assert.False(GeneralHelpers.LessThan(Of Integer?)(Nothing, 3))
        Assert.True(GeneralHelpers.GreaterThanOrEqual(Of Integer?)(3, 3))
    End Sub

    <Fact>
    Public Sub SafeRows_ReturnsNothingForAMissingTableOrRow()
        Dim tbl As New DataTable
        tbl.Columns.Add("ID", GetType(Integer))
        tbl.Rows.Add(5)
        ' A missing table, an index one past the end and a negative index all give Nothing instead
        ' of throwing.
        Assert.Null(CType(Nothing, DataTable).SafeRows(0))
        Assert.Null(tbl.SafeRows(1))
        Assert.Null(tbl.SafeRows(-1))
        Assert.Equal(5, tbl.SafeRows(0)?.Field(Of Integer?)("ID"))
    End Sub

End Class
