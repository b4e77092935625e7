Imports System.Data
Imports PmsPatch

''' <summary>
''' The Jet/ACE OLE DB stand-in: the company database opened the way the program opens
''' it (OpenOleConnection), queried through the program's own routines.
''' </summary>
Public Class JetTests

    ''' <summary>
    ''' The export's batch-wise stock (MR_ReturnOpeningStock_04092019, #MM-dd-yyyy# ranges from
    ''' yearfrom to the day before) counts the rows of that range: at 1 December, the sale of 30
    ''' November is in and the sale of 2 December is out. LAST and FIRST take the last and first
    ''' row of a #M/d/yyyy# range.
    ''' </summary>
    <Fact>
    Public Sub DateRangeQueriesCountTheRowsOfTheRangeAndJetAggregatesWork()
        Sample.Reset()
        Sample.OpenCompany()

        Dim stock = clsConvert.MR_ReturnOpeningStock_04092019(#12/1/2026#, clsConvert.G_DtoleCon, True, "", "")
        ' A1001: opening 100 + purchase 55 - S001 20 + C001 2 - S002 22 + C002 3 = 118.
        Assert.Equal({"1|A1001|Alpha Pharma|118", "2|A2001|Alpha Pharma|40", "3|B3001|Beta Labs|54", "4|G4001|Gamma Remedies|10"},
                     stock.Rows.Cast(Of DataRow).Select(Function(r) String.Join("|", r.ItemArray)).OrderBy(Function(s) s).ToArray())

        Dim sales = ModuleGlobalMain.mpReturnDatatable("select FIRST(invno) as f, LAST(invno) as l, LAST(invdate) as d from sale where invdate between #10/28/2026# and #11/30/2026#", clsConvert.G_DtoleCon)
        Assert.Equal("S001", sales.Rows(0)("f"))
        Assert.Equal("S004", sales.Rows(0)("l"))
        Assert.Equal(#11/30/2026#, sales.Rows(0)("d"))
    End Sub

End Class
