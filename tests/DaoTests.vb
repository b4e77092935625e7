Imports PmsPatch

''' <summary>
''' The .dbf side of DAO through the program's own steps: what
''' OpenTableAIOCD_DtOleDbAll_Dbf writes into acompsel.dbf is what its next run reads back.
''' </summary>
Public Class DaoTests

    ''' <summary>
    ''' A run with Alpha Pharma and Beta Labs picked leaves acompsel.dbf holding just their
    ''' codes; the next run preselects exactly those two and offers the code given last time.
    ''' After a second run with only Gamma Remedies, acompsel holds only its code.
    ''' </summary>
    <Fact>
    Public Sub TheCompaniesPickedAreKeptInAcompselForTheNextRun()
        DbfJobTests.Run("4567", {"Alpha Pharma", "Beta Labs"}, Nothing)
        Assert.Equal({"101", "102"}, Acompsel())

        Dim preselected As New List(Of String)
        Dim offered As New List(Of String)
        DbfJobTests.Again("4568", {"Gamma Remedies"}, preselected, offered)

        Assert.Equal({"Alpha Pharma", "Beta Labs"}, preselected)
        Assert.Equal({"4567"}, offered)
        Assert.Equal({"103"}, Acompsel())
    End Sub

    Private Shared Function Acompsel() As List(Of String)
        Dim db = New DAO.DBEngine().Workspaces(0).OpenDatabase(Sample.Folder, False, False, "foxpro 2.5;")
        Dim codes = DbfJobTests.Rows(db.OpenRecordset("acompsel", DAO.RecordsetTypeEnum.dbOpenDynaset), "compcode")
        db.Close()
        Return codes
    End Function

End Class
