''' <summary>The services answer from the started database stand-in.</summary>
Public Class FoundationTests

    <Fact>
    Public Sub DoWork_answers()
        Call New Service1().DoWork()
    End Sub

    <Fact>
    Public Sub GetYear_returns_the_years_of_HD_YEAR()
        Dim years = New Client().getYear().Tables(0)
        ' The test passes when any row has the expected YearValue, so other years in the table do
        ' not fail it.
        Assert.Contains(years.Rows.Cast(Of DataRow)(), Function(r) CInt(r("YearValue")) = 2026)
    End Sub

    <Fact>
    Public Sub GetWorkingDate_returns_the_open_business_date()
        Dim rows = New Request().GetWorkingDate().Tables(0).Rows
        ' The test expects exactly one open working date.
        Assert.Equal(1, rows.Count)
        Assert.Equal(New Date(2026, 12, 15), CDate(rows(0)("WorkingDate")))
    End Sub

    <Fact>
    Public Sub GetloginHeaderText1_lists_the_headings_and_joins_a_headings_subtexts()
        ' With "0" the call is expected to list at least two headings; with "1" and a heading name
        ' it returns that heading's subtext rows, matched here on exact text.
        Assert.True(New Request().GetloginHeaderText1("0", "").Tables(0).Rows.Count >= 2)
        Dim subtexts = New Request().GetloginHeaderText1("1", "Security Tips").Tables(0)
        Assert.Contains(subtexts.Rows.Cast(Of DataRow)(), Function(r) CStr(r("subtext")) = "*    Never share your password.")
    End Sub

End Class
