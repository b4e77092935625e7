Imports System.Data.OleDb

Module Module1
    Public db As DAO.Database
    ''' <summary>
    ''' Set by the main window: 0 when it opens, 107 when Exit is chosen.
    ''' </summary>
    Public menu1 As Short
    ''' <summary>
    ''' DAO recordsets of the older routines. Nothing here opens them.
    ''' </summary>
    Public mytemp, Mytable2, Mytable3, Mytable4, Mytable5, Mytable7, Mytable8, Mytable70, Mytable100, Mytable307, Mytable319, Mytable334, Mytable1000 As DAO.Recordset

    ''' <summary>
    ''' The unattended run (CallingSource True): opens the company database FILE as the main
    ''' window does, runs the patch and ends the program.
    ''' </summary>
    Public Sub LoadPatch()
        DbopenAdo()
        OpenOleConnection()
        RunIMS_AIOCD()
        End
    End Sub

    ''' <summary>
    ''' Brings ExportDetail_AI and ExportDetail_AI_WithCompanyDetail of an older database up to
    ''' the columns the program reads and writes: a missing table is created, a missing column
    ''' added. FileOrConstr is a database file without extension (as FILE) or a connection string.
    ''' </summary>
    Public Sub checkColumnNamePresent(ByVal FileOrConstr As String)
        Dim constr As String = FileOrConstr
        If Not constr.Contains("=") Then constr = mpReturnDynamicConstrOledb(FileOrConstr, DatabaseType)
        Using con As New OleDbConnection(constr)
            con.Open()
            AddMissingColumns(con, "ExportDetail_AI", "DeveloperID TEXT(255)", "UserIDEX TEXT(255)", "PasswordEX TEXT(255)", "stockistscode TEXT(255)", "AutoUploadFrequency INTEGER", "CompanyCodes MEMO", "LastUploadDateTime DATETIME", "IMSHostName TEXT(255)", "Vendor INTEGER", "DataListOfVendor TEXT(255)", "SaleUrl TEXT(255)", "PurchaseUrl TEXT(255)", "StockUrl TEXT(255)", "ExportType INTEGER")
            AddMissingColumns(con, "ExportDetail_AI_WithCompanyDetail", "CompanyCode LONG", "PinCodeData INTEGER", "CompanyData INTEGER", "StockData INTEGER", "SalesData INTEGER")
        End Using
    End Sub

    Private Sub AddMissingColumns(ByVal con As OleDbConnection, ByVal table As String, ByVal ParamArray columns() As String)
        Dim dt As New DataTable
        Try
            Using da As New OleDbDataAdapter("select * from " & table & " where 1=0", con)
                da.Fill(dt)
            End Using
        Catch ex As Exception
            ' No such table: it is made with all its columns.
            Using cmd As New OleDbCommand("CREATE TABLE " & table & " (" & String.Join(", ", columns) & ")", con)
                cmd.ExecuteNonQuery()
            End Using
            Exit Sub
        End Try
        For Each column As String In columns
            If Not dt.Columns.Contains(column.Split(" "c)(0)) Then
                Using cmd As New OleDbCommand("ALTER TABLE " & table & " ADD COLUMN " & column, con)
                    cmd.ExecuteNonQuery()
                End Using
            End If
        Next
    End Sub
End Module
