''' <summary>The calculators compute their figures from the inputs (figures worked out by hand).</summary>
Public Class CalculatorTests

    Private Shared ReadOnly Jan1 As New Date(2026, 1, 1)

    Private Shared Function Row(table As DataTable, i As Integer, ParamArray columns As String()) As String
        Return String.Join(" ", columns.Select(Function(c) Convert.ToDecimal(table.Rows(i)(c)).ToString("0.00")))
    End Function

    ' 12,000 at 12% for 12 months: r = 1%, EMI = 12000*0.01*1.01^12/(1.01^12-1) = 1,066.19; first month's interest 120.00.
    <Fact>
    Public Sub GetEMIChart_gives_monthly_equated_instalments_down_to_zero()
        Dim chart = New Request().GetEMIChart(Jan1, 12000, 12, 0, 12).Tables(0)
        Assert.Equal(12, chart.Rows.Count)
        Assert.Equal(New Date(2026, 2, 1), CDate(chart.Rows(0)("InstallmentDate")))
        Assert.Equal("12000.00 120.00 946.19 1066.19 11053.81", Row(chart, 0, "OpeningBalance", "Interest", "Principal", "Installment", "ClosingBalance"))
        Assert.Equal("1055.58 10.56 1066.14 0.00", Row(chart, 11, "OpeningBalance", "Interest", "Installment", "ClosingBalance"))
        ' opened on a month end: the instalments fall on the month ends, and the first month's interest is a whole month's
        Dim monthEnds = New Request().GetEMIChart(New Date(2026, 1, 31), 60000, 12, 0, 6).Tables(0)
        Assert.Equal({28, 31, 30, 31, 30, 31}, monthEnds.Rows.Cast(Of DataRow)().Select(Function(r) CDate(r("InstallmentDate")).Day))
        Assert.Equal("600.00", Row(monthEnds, 0, "Interest"))
    End Sub

    ' 10,000 at 10% for 12 months compounded quarterly: 10000*1.025^4 = 11,038.13.
    <Fact>
    Public Sub GetFDRecknor_compounds_and_GetDepositScheme_lists_the_schemes()
        Dim answer = New Request().GetFDRecknor(1, 10000, Jan1, 12, 2, 10, 0, False, 0, 3).Tables(0).Rows(0)
        Assert.Equal("1038.13", answer("InterestAmount"))
        Assert.Equal("11038.13", answer("MaturityAmount"))
        Dim schemes = New Request().GetDepositScheme("0").Tables(0).Rows.Cast(Of DataRow)().Select(Function(r) CInt(r("DepositSchemeId"))).ToList()
        Assert.Contains(4001, schemes)
        Assert.Contains(4002, schemes)
        Assert.DoesNotContain(4003, schemes)
        Assert.Equal(1, CInt(New Request().GetDepositScheme("4002").Tables(0).Rows(0)("ProfitShareFrequency")))
    End Sub

    <Fact>
    Public Sub FD_reckoner_simple_interest_payouts_day_periods_and_schemes_that_fit()
        Dim fd = Function(method As Integer?, period As Integer, unit As Integer, rate As Decimal, payout As Integer)
                     Dim r = New Request().GetFDRecknor(method, 10000, Jan1, period, unit, rate, 0, False, payout, 0).Tables(0).Rows(0)
                     Return r("InterestAmount") & "/" & r("MaturityAmount")
                 End Function
        ' simple: 10000*10%*1 year = 1000; paid out monthly, the deposit itself matures; 200 days at 7.3% = 2.00 a day = 400
        Assert.Equal("1000.00/11000.00", fd(Nothing, 12, 2, 10, 0))
        Assert.Equal("1000.00/10000.00", fd(0, 1, 3, 10, 1))
        Assert.Equal("400.00/10400.00", fd(0, 200, 1, 7.3D, 0))
        ' 12 months fit 4001 (6-120 months) and 4002 (12-60), not 4003 (7-364 days); 150 days (under 6 months) fit only 4003
        Dim fits = Function(period As Integer, unit As Integer) New Request().GetFDRecknor(Nothing, 10000, Jan1, period, unit, 0, 0.5D, True, 0, 0).Tables(0) _
                       .Rows.Cast(Of DataRow)().Where(Function(r) CInt(r("DepositSchemeId")) >= 4000).Select(Function(r) r("DepositSchemeId") & "@" & CDec(r("InterestRate")).ToString("0.00"))
        Assert.Equal({"4001@8.00", "4002@7.75"}, fits(12, 2))
        Assert.Equal({"4003@6.50"}, fits(150, 1))
    End Sub

    ' 1,000 a month for 12 months at 8% compounded quarterly: sum of 1000*1.02^(k/3), k = 1..12 = 12,529.33.
    <Fact>
    Public Sub GetRDRecknor_gives_the_maturity_and_lists_the_RD_schemes()
        Assert.Equal("12529.33", New Request().GetRDRecknor(1000, Jan1, 12, 2, 8, 0, False).Tables(0).Rows(0)("MaturityAmount"))
        Dim schemes = New Request().GetRDRecknor(1000, Jan1, 1, 3, 0, 0.25D, True).Tables(0).Rows.Cast(Of DataRow)()
        Assert.Equal(7.25D, CDec(schemes.Single(Function(r) CInt(r("DepositSchemeId")) = 4011)("InterestRate")))
        Assert.DoesNotContain(schemes, Function(r) CInt(r("DepositSchemeId")) = 4001)
    End Sub

    ' 1031 over 1 year of monthly instalments: the EMI of 1,066.19 again; Urban stops at the expiry date (5 instalments:
    ' EMI = 12000*0.01*1.01^5/(1.01^5-1) = 2,472.48).
    <Fact>
    Public Sub Repayment_schedules_for_IBL_and_Urban()
        Dim ibl = New Request().GetAmortizationChart_IBL(1031, 0, 0, 1, 1, 0, 12000, Jan1, New Date(2026, 2, 1), New Date(2026, 2, 1), 1, 3, 12).Tables(0)
        Assert.Equal(12, ibl.Rows.Count)
        Assert.Equal("120.00 946.19 1066.19", Row(ibl, 0, "Interest", "Principal", "Installment"))
        Assert.Equal("0.00", Row(ibl, 11, "ClosingBalance"))
        Dim urban = New Request().GetAmortizationChart_Urban(1031, New Date(2026, 6, 15), 0, 1, 12000, Jan1, New Date(2026, 2, 1), 12, 12).Tables(0)
        Assert.Equal(5, urban.Rows.Count)
        Assert.Equal("120.00 2352.48 2472.48", Row(urban, 0, "Interest", "Principal", "Installment"))
        Assert.Equal("2448.00 24.48 0.00", Row(urban, 4, "Principal", "Interest", "ClosingBalance"))
    End Sub

    ' 1033, 1,000 of principal every month, 12% interest every quarter on the balances of its months:
    ' (12000+11000+10000)*1% = 330 on 1 April, (9000+8000+7000)*1% = 240 on 1 July, 150 on 1 October, 60 on 1 January.
    <Fact>
    Public Sub GetAmortizationChart_pays_monthly_principal_with_quarterly_interest()
        Dim chart = New Request().GetAmortizationChart(1033, 0, 12, 1, 3, 0, 12000, Jan1, New Date(2026, 2, 1), New Date(2026, 4, 1), 12, 2, 12).Tables(0)
        Assert.Equal(12, chart.Rows.Count)
        Assert.Equal(New Date(2026, 3, 1), CDate(chart.Rows(1)("InstallmentDate")))
        Assert.True(chart.Rows.Cast(Of DataRow)().All(Function(r) CDec(r("Principal")) = 1000))
        Assert.Equal({0D, 0D, 330D, 0D, 0D, 240D, 0D, 0D, 150D, 0D, 0D, 60D}, chart.Rows.Cast(Of DataRow)().Select(Function(r) CDec(r("Interest"))))
        Dim ibl = New Request().GetAmortizationChart_IBL(1033, 0, 12, 1, 3, 0, 12000, Jan1, New Date(2026, 2, 1), New Date(2026, 4, 1), 12, 2, 12).Tables(0)
        Assert.Equal(chart.Rows.Cast(Of DataRow)().Select(Function(r) CDec(r("Interest")) & " " & CDec(r("Principal"))),
                     ibl.Rows.Cast(Of DataRow)().Select(Function(r) CDec(r("Interest")) & " " & CDec(r("Principal"))))
        ' with no instalment count, a loan period of 1 year (unit 3) gives 12 monthly instalments
        Assert.Equal(12, New Request().GetAmortizationChart(1031, 0, 0, 1, 1, 0, 120000, Jan1, New Date(2026, 2, 1), New Date(2026, 2, 1), 1, 3, 10).Tables(0).Rows.Count)
    End Sub

    ' 12,000 over 12 months: 1037 with 780 of total interest and 1038 with a sale value of 12,780 both give 1,000 + 65;
    ' 1039 with a rental of 1,100 at 12%: 120 interest + 980 principal, and the last rental settles the balance.
    <Fact>
    Public Sub Flat_sale_value_and_rental_methods()
        For Each m In {1037, 1038}
            Dim flat = New Request().GetAmortizationChart_IBL(m, If(m = 1037, 780, 12780), 12, 1, 1, 0, 12000, Jan1, New Date(2026, 2, 1), New Date(2026, 2, 1), 12, 2, 12).Tables(0)
            Assert.Equal(12, flat.Rows.Count)
            For i = 0 To 11
                Assert.Equal("1000.00 65.00 1065.00", Row(flat, i, "Principal", "Interest", "Installment"))
            Next
        Next
        Dim rental = New Request().GetAmortizationChart(1039, 1100, 12, 1, 1, 0, 12000, Jan1, New Date(2026, 2, 1), New Date(2026, 2, 1), 12, 2, 12).Tables(0)
        Assert.Equal("120.00 980.00 1100.00 11020.00", Row(rental, 0, "Interest", "Principal", "Installment", "ClosingBalance"))
        Assert.Equal("664.50 6.64 0.00", Row(rental, 11, "Principal", "Interest", "ClosingBalance"))
    End Sub

    ' Simple, paid monthly: 100,000 at 7.3% = 608.33 a month; compound quarterly: 250, 256.25, 262.66, 269.22 = 1,038.13,
    ' all paid at maturity.
    <Fact>
    Public Sub GetFDPayMentSchedule_gives_the_payouts_and_their_sum()
        Dim simple = New Request().GetFDPayMentSchedule(0, 2, 3, 100000, 7.3D, Jan1, 0, 1)
        Assert.Equal(3, simple.Tables(0).Rows.Count)
        Assert.True(simple.Tables(0).Rows.Cast(Of DataRow)().All(Function(r) CDec(r("PayoutAmount")) = 608.33D))
        Assert.Equal(1824.99D, CDec(simple.Tables(1).Rows(0)("TotalInterestAmount")))
        Dim compound = New Request().GetFDPayMentSchedule(1, 2, 12, 10000, 10, Jan1, 0, 3)
        Assert.Equal({250D, 256.25D, 262.66D, 269.22D}, compound.Tables(0).Rows.Cast(Of DataRow)().Select(Function(r) CDec(r("InterestAmount"))))
        Assert.Equal("0.00 0.00 0.00 1038.13", String.Join(" ", compound.Tables(0).Rows.Cast(Of DataRow)().Select(Function(r) CDec(r("PayoutAmount")).ToString("0.00"))))
        Assert.Equal(1038.13D, CDec(compound.Tables(1).Rows(0)("TotalInterestAmount")))
        ' from a month end: the payouts fall on the month ends, and every period is a whole month, 100,000 at 8% = 666.67
        Dim monthEnds = New Request().GetFDPayMentSchedule(0, 2, 12, 100000, 8, New Date(2026, 1, 31), 0, 1)
        Assert.Equal({28, 31, 30, 31}, monthEnds.Tables(0).Rows.Cast(Of DataRow)().Take(4).Select(Function(r) CDate(r("ToDate")).Day))
        Assert.True(monthEnds.Tables(0).Rows.Cast(Of DataRow)().All(Function(r) CDec(r("InterestAmount")) = 666.67D))
        Assert.Equal(8000.04D, CDec(monthEnds.Tables(1).Rows(0)("TotalInterestAmount")))
    End Sub

End Class
