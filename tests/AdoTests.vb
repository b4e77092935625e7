Imports PmsPatch

''' <summary>
''' The ADODB stand-in: G_con and the module recordsets opened by DbopenAdo on the
''' sample company, as MDIForm1_Load opens them.
''' </summary>
Public Class AdoTests

    ''' <summary>
    ''' DbopenAdo opens the tables there are (a missing one, unit, stays closed) and MDIForm1_Load
    ''' reads the firm from Mytable1000_, with its dates as dates.
    ''' </summary>
    <Fact>
    Public Sub DbopenAdoOpensTheCompanyTablesForTheMainWindow()
        Sample.Reset()
        Sample.OpenCompany()

        Assert.Equal(ADODB.ObjectStateEnum.adStateOpen, G_con.State)
        Assert.Equal(0, Mytable4_.State)
        Assert.Equal(1, Mytable1000_.RecordCount)
        Mytable1000_.MoveFirst()
        Assert.Equal("Sample Distributors, Pune", Mytable1000_.Fields("companyinfo").Value)
        Assert.Equal(#4/1/2026#, Mytable1000_.Fields("yearfrom").Value)
        Mytable70_.Filter = "taxname='gst12'"
        Assert.Equal(2, Mytable70_.RecordCount)
        Mytable70_.Filter = ""
    End Sub

    ''' <summary>DbopenAdo gives an empty parameter table a blank row (AddNew, Update).</summary>
    <Fact>
    Public Sub DbopenAdoAddsABlankParameterRowWhenThereIsNone()
        Sample.Reset()
        Dim db = Path.Combine(Sample.Folder, "pms01.mdb")
        Sample.Execute(db, "delete from parameter")
        Sample.OpenCompany()

        Assert.Equal(1L, Sample.Query(db, "select count(*) from parameter where fieldname is null").Rows(0)(0))
        Assert.Equal(1, Mytable328_.RecordCount)
    End Sub

    ''' <summary>With no licence and no USESMS row, mpGetRegistrationNo finds no number.</summary>
    <Fact>
    Public Sub RegistrationNumberIsEmptyWithoutALicence()
        Sample.Reset()
        Sample.OpenCompany()

        Assert.Equal("", mpGetRegistrationNo())
    End Sub

End Class
