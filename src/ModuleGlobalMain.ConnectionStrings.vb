' Builds OLE DB connection strings for the program's Access databases and dBase folders, and holds
' the shared ADODB recordsets and the database password fields. The Access builders join WArea
' with a database name, add .accdb with the ACE provider or .mdb with the Jet provider by database
' type, insert D_pwd as the password, and test-open the result. On a file-name error they retry
' with the name treated as a full path, and some retry on a password error by calling VerPass,
' which changes D_pwd for every later call. InitPwd has to fill the password fields before any of
' this runs. The mpOpen helpers load a built string into a caller's connection and open it, and
' the DataTable helpers run queries into tables.
Imports System.Data.OleDb
Partial Module ModuleGlobalMain

    Public filepass As String = String.Empty
    Public newpass As String = String.Empty
    Public oldpass As String = String.Empty

    'ADODB Recordset Declaration
    Public Mytable_ As New ADODB.Recordset
    ''' <summary>
    ''' These and the recordsets below are created once when the module loads and shared by the
    ''' whole program; DbopenAdo opens them on G_con against one table each by name, such as
    ''' Mytable_ on purchase and Mytable1_ on purchasedetail, so every form using one shares its
    ''' current position and pending edits.
    ''' </summary>
    Public Mytable1_ As New ADODB.Recordset
    Public Mytable2_ As New ADODB.Recordset
    Public Mytable3_ As New ADODB.Recordset
    Public Mytable4_ As New ADODB.Recordset
    Public Mytable5_ As New ADODB.Recordset
    Public Mytable6_ As New ADODB.Recordset
    Public Mytable7_ As New ADODB.Recordset
    Public Mytable8_ As New ADODB.Recordset
    Public Mytable9_ As New ADODB.Recordset
    Public Mytable10_ As New ADODB.Recordset
    Public Mytable11_ As New ADODB.Recordset
    Public Mytable12_ As New ADODB.Recordset
    Public Mytable13_ As New ADODB.Recordset

    'Property Table Recordset
    Public Mytable17_ As New ADODB.Recordset
    Public Mytable18_ As New ADODB.Recordset
    Public Mytable19_ As New ADODB.Recordset
    Public Mytable20_ As New ADODB.Recordset

    'Distribution table Recordset
    Public Mytable29_ As New ADODB.Recordset
    Public Mytable30_ As New ADODB.Recordset
    Public Mytable31_ As New ADODB.Recordset
    Public Mytable32_ As New ADODB.Recordset
    Public Mytable33_ As New ADODB.Recordset
    Public Mytable34_ As New ADODB.Recordset

    'Employee Description
    Public Mytable40_ As New ADODB.Recordset
    Public Mytable50_ As New ADODB.Recordset
    Public Mytable51_ As New ADODB.Recordset
    Public Mytable52_ As New ADODB.Recordset
    'state area district

    Public Mytable70_ As New ADODB.Recordset

    'Auto Cash Recordset
    Public Mytable80_ As New ADODB.Recordset
    Public Mytable81_ As New ADODB.Recordset

    'PhysicalStockTable
    Public Mytable82_ As New ADODB.Recordset
    Public Mytable83_ As New ADODB.Recordset

    'TransitTable
    Public Mytable84_ As New ADODB.Recordset
    Public Mytable85_ As New ADODB.Recordset

    'ReadyToDispatchTable
    Public Mytable86_ As New ADODB.Recordset
    Public Mytable87_ As New ADODB.Recordset

    'PartyShareTable
    Public Mytable88_ As New ADODB.Recordset
    Public Mytable89_ As New ADODB.Recordset

    Public Mytable301_ As New ADODB.Recordset
    Public Mytable302_ As New ADODB.Recordset

    Public Mytable303_ As New ADODB.Recordset
    Public Mytable304_ As New ADODB.Recordset

    Public Mytable305_ As New ADODB.Recordset
    Public Mytable306_ As New ADODB.Recordset
    Public Mytable307_ As New ADODB.Recordset

    Public Mytable308_ As New ADODB.Recordset
    Public Mytable309_ As New ADODB.Recordset

    Public Mytable310_ As New ADODB.Recordset
    Public Mytable311_ As New ADODB.Recordset

    Public Mytable312_ As New ADODB.Recordset

    Public Mytable313_ As New ADODB.Recordset
    Public Mytable314_ As New ADODB.Recordset
    Public Mytable315_ As New ADODB.Recordset

    Public Mytable317_ As New ADODB.Recordset

    Public Mytable319_ As New ADODB.Recordset
    Public Mytable321_ As New ADODB.Recordset
    Public Mytable323_ As New ADODB.Recordset
    Public Mytable325_ As New ADODB.Recordset
    Public Mytable327_ As New ADODB.Recordset
    Public Mytable328_ As New ADODB.Recordset
    Public Mytable329_ As New ADODB.Recordset

    Public Mytable330_ As New ADODB.Recordset
    Public Mytable331_ As New ADODB.Recordset
    Public Mytable332_ As New ADODB.Recordset
    Public Mytable333_ As New ADODB.Recordset
    Public Mytable334_ As New ADODB.Recordset
    Public Mytable335_ As New ADODB.Recordset
    Public Mytable340_ As New ADODB.Recordset
    Public Mytable341_ As New ADODB.Recordset

    Public Mytable33111_ As New ADODB.Recordset
    Public Mytable33112_ As New ADODB.Recordset
    Public Mytable701_ As New ADODB.Recordset

    Public Mytable888_ As New ADODB.Recordset
    Public Mytable889_ As New ADODB.Recordset

    Public Mytable900_ As New ADODB.Recordset
    Public Mytable970_ As New ADODB.Recordset
    Public Mytable980_ As New ADODB.Recordset
    Public Mytable990_ As New ADODB.Recordset

    Public Mytable100_ As New ADODB.Recordset
    Public Mytable1000_ As New ADODB.Recordset
    Public Mytable1001_ As New ADODB.Recordset
    Public Mytable1002_ As New ADODB.Recordset
    Public Mytable1003_ As New ADODB.Recordset
    Public Mytable1004_ As New ADODB.Recordset
    Public Mytable1101_ As New ADODB.Recordset
    Public Mytable1102_ As New ADODB.Recordset
    Public Mytable1201_ As New ADODB.Recordset
    Public Mytable1202_ As New ADODB.Recordset

    Public Mytable1300_ As New ADODB.Recordset
    Public Mytable1301_ As New ADODB.Recordset

    Public Mytable1500_ As New ADODB.Recordset
    Public Mytable1600_ As New ADODB.Recordset

    Public Mytable3101_ As New ADODB.Recordset
    Public Mytable3102_ As New ADODB.Recordset

    Public Mytable3103_ As New ADODB.Recordset
    Public Mytable3104_ As New ADODB.Recordset

    Public Mytable3105_ As New ADODB.Recordset
    Public Mytable3106_ As New ADODB.Recordset

    Public Mytable3107_ As New ADODB.Recordset
    Public Mytable3108_ As New ADODB.Recordset

    Public Mytable3109_ As New ADODB.Recordset
    Public Mytable3110_ As New ADODB.Recordset

    Public Mytable4101_ As New ADODB.Recordset
    Public Mytable4102_ As New ADODB.Recordset

    Public Mytable4103_ As New ADODB.Recordset
    Public Mytable4104_ As New ADODB.Recordset
    Public Mytable4105_ As New ADODB.Recordset
    Public Mytable4106_ As New ADODB.Recordset

    Public Mytable6001_ As New ADODB.Recordset
    Public Mytable6002_ As New ADODB.Recordset

    Public Mytable6003_ As New ADODB.Recordset
    Public Mytable6005_ As New ADODB.Recordset
    Public Coupon1_ As New ADODB.Recordset
    Public Coupon2_ As New ADODB.Recordset
    Public Coupon3_ As New ADODB.Recordset
    Public Coupon4_ As New ADODB.Recordset



    'call year data

    Public MyYear1_ As New ADODB.Recordset
    Public MyYear2_ As New ADODB.Recordset

    Public Mytable6007_ As New ADODB.Recordset
    Public Mytable6008_ As New ADODB.Recordset

    Public Mytable901_ As New ADODB.Recordset
    Public Mytable890_ As New ADODB.Recordset, Mytable891_ As New ADODB.Recordset


    Public Mytable1companylist_ As New ADODB.Recordset
    ''' <summary>
    ''' Private, so only code in this module reaches it; DbopenAdo opens it on Quotreturndetail.
    ''' </summary>
    Private Mytable342_ As New ADODB.Recordset

#Region " Code declaration"
    ''' <summary>
    ''' D_pwd is the only one of these written into connection strings; the other three are the
    ''' values VerPass switches it between. InitPwd fills them, so it must run before any builder or
    ''' VerPass call.
    ''' </summary>
    Public D_pwdNW As String = ""
    Public D_pwd As String = ""
    Public D_pwdODAccdb As String = ""
    Public D_pwdOD As String = ""
    ''' <summary>
    ''' Gives D_pwd and D_pwdNW the same value, so the first password every builder tries is the new
    ''' one. Calling it again resets D_pwd and replaces any value VerPass produced in D_pwdNW by
    ''' decryption or encryption.
    ''' </summary>
    Public Sub InitPwd()
        D_pwdNW = "<DB_PASSWORD_NEW>"
        D_pwd = "<DB_PASSWORD_NEW>"
        D_pwdODAccdb = "<DB_PASSWORD_OLD_ACCDB>"
        D_pwdOD = "<DB_PASSWORD_OLD_MDB>"
    End Sub
    ''' <summary>
    ''' Dect 1 or 2 rewrites D_pwdNW in place through the Encrypt helper's decryption or encryption
    ''' and leaves D_pwd alone, so D_pwd picks up the result only when a later toggle copies D_pwdNW
    ''' into it. Any other Dect toggles D_pwd between the old password for currDbFileType and
    ''' D_pwdNW. Example for ACCDB right after InitPwd: D_pwd equals D_pwdNW, the first call sets it
    ''' to D_pwdODAccdb, and a second call puts D_pwdNW back. The change is global, so every later
    ''' connection string uses it.
    ''' </summary>
    Public Function VerPass(Optional ByRef Dect As Object = 0, Optional currDbFileType As String = "ACCDB") As Object
        ' Under Resume Next a failing decryption or encryption call skips only its own assignment,
        ' so D_pwdNW is then set to str1's initial String.Empty.
        On Error Resume Next
        Dim enc As New PmsGuidSourceNet4.Encrypt
        Dim str As String = String.Empty
        Dim str1 As String = String.Empty
        If Dect = 1 Then
            str1 = enc.decryption(D_pwdNW)
            D_pwdNW = str1
        ElseIf Dect = 2 Then
            str1 = enc.encryption(D_pwdNW)
            D_pwdNW = str1
        Else
            ' "ACCDB" in any letter case selects the ACCDB pair, as in the builders.
            If currDbFileType.ToUpper = "ACCDB" Then
                ' A toggle, not a fixed choice: holding the old value sends D_pwd to the new one
                ' and anything else sends it to the old one, which is what lets the builders
                ' alternate on repeated password errors.
                If D_pwd = D_pwdODAccdb Then
                    D_pwd = D_pwdNW
                Else
                    D_pwd = D_pwdODAccdb
                End If
            Else
                ' Same toggle for .mdb files, using D_pwdOD as the old value.
                If D_pwd = D_pwdOD Then
                    D_pwd = D_pwdNW
                Else
                    D_pwd = D_pwdOD
                End If
            End If
            str = Nothing
            str1 = Nothing
        End If
    End Function

#End Region
    ''' <summary>
    ''' Returns a connection string for WArea\file with the extension the database type selects,
    ''' after proving that it opens. Password errors are not retried here: they and any other
    ''' unhandled failure fall through to the second Open after the Try, which throws to the caller.
    ''' Example: WArea C:\Data, file pms and type ACCDB give Data Source=C:\Data\pms.accdb.
    ''' </summary>
    Public Function mpReturnDynamicConstr_G24022023_1(file As String, databasetype1 As String) As String
        Dim mpConstr As String = ""
        Dim mpCon As OleDb.OleDbConnection = New OleDb.OleDbConnection
        Dim filepath As String = WArea + "\" + file
' Retry target; each pass rebuilds mpConstr from the current filepath and D_pwd.
nextl:
        Try
            If databasetype1.ToUpper = "ACCDB" Then
                mpConstr = "Provider=Microsoft.ACE.OLEDB.12.0;Data Source=" + filepath + ".accdb;Jet OLEDB:Database Password=" + D_pwd
            Else
                mpConstr = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" + filepath + ".mdb;" +
             "Persist Security Info=False;Jet OLEDB:Database Password=" + D_pwd
            End If
            mpCon = New OleDb.OleDbConnection(mpConstr)
            mpCon.Open()
        Catch ex As Exception
            '"Not a valid file name."
            If ex.ToString.ToUpper.Contains("Not a valid file name.".ToUpper) AndAlso filepath <> file Then
                ' The second try treats file as a complete path without extension. After this
                ' filepath equals file, so a repeat of the error fails the condition and the loop
                ' runs at most twice.
                filepath = file
                ' The failed connection is disposed before a new one is built on the next pass.
                mpCon.Dispose()
                mpCon = Nothing
                GoTo nextl
            End If

        End Try

        ' Reached after success or after an error no retry handled. An open connection goes
        ' straight to Dispose, which closes it; a closed one is opened again, so the original
        ' failure is raised here as an exception and no unusable string is returned.
        If mpCon.State = ConnectionState.Closed Then mpCon.Open()
        mpCon.Dispose()
        mpCon = Nothing
        Return mpConstr
    End Function
    ''' <summary>
    ''' Main builder, used by DbopenAdo and the mpOpen helpers. It takes file as a full path when
    ''' that file already exists, otherwise uses WArea\file, and on password errors toggles D_pwd
    ''' through VerPass up to twice. Because D_pwd is global, whichever password last opened a file
    ''' is the first one tried for the next file, whatever its database.
    ''' </summary>
    Public Function mpReturnDynamicConstr(file As String, databasetype1 As String) As String
        Dim mpConstr As String = ""
        Dim mpCon As OleDb.OleDbConnection = New OleDb.OleDbConnection
        Dim filepath As String = WArea + "\" + file
        ' Counts password retries only; the file-name retry is limited separately by the filepath
        ' <> file test.
        Dim ct As Integer = 0
nextl:
        Try
            If databasetype1.ToUpper = "ACCDB" Then
                'Added if condition and system dir condition which was missing due to this it was creating problem when single company is created

                If file.Contains("\") Then
                    If System.IO.Directory.Exists(file.Substring(0, file.LastIndexOf("\")) + "\") Then
                        If System.IO.File.Exists(file + ".accdb") Then
                            filepath = file
                        End If
                    End If
                End If

                mpConstr = "Provider=Microsoft.ACE.OLEDB.12.0;Data Source=" + filepath + ".accdb;Jet OLEDB:Database Password=" + D_pwd
            Else
                'Added the same condition here also just for accdb but for other database types. 
                If file.Contains("\") Then
                    If System.IO.Directory.Exists(file.Substring(0, file.LastIndexOf("\")) + "\") Then
                        If System.IO.File.Exists(file + ".mdb") Then
                            filepath = file
                        End If
                    End If
                End If

                mpConstr = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" + filepath + ".mdb;" +
             "Persist Security Info=False;Jet OLEDB:Database Password=" + D_pwd
            End If
            mpCon = New OleDb.OleDbConnection(mpConstr)
            mpCon.Open()
        Catch ex As Exception
            '"Not a valid file name."
            If ex.ToString.ToUpper.Contains("Not a valid file name.".ToUpper) AndAlso filepath <> file Then
                filepath = file
                mpCon.Dispose()
                mpCon = Nothing
                GoTo nextl
            End If

            ' Trace with D_pwd starting at the new value: attempt one fails, ct becomes 1 and
            ' D_pwd moves to the old value; attempt two fails, ct becomes 2 and D_pwd returns to
            ' the new value; attempt three fails, the test is false, and the final Open throws
            ' with D_pwd left at the new value.
            If ex.ToString.ToUpper.Contains("Not a valid password.".ToUpper) AndAlso ct < 2 Then
                'now connection string is correct and it needs password
                ct = ct + 1
                Call VerPass(0, databasetype1)
                GoTo nextl
            End If

        End Try

        ' As in the other builders, a connection still closed here is opened once more so an
        ' unhandled failure reaches the caller as an exception.
        If mpCon.State = ConnectionState.Closed Then mpCon.Open()
        mpCon.Dispose()
        mpCon = Nothing
        Return mpConstr
    End Function
    ''' <summary>
    ''' Like mpReturnDynamicConstr_G24022023_1, but the file-name retry has no filepath &lt;&gt;
    ''' file test: it repeats with filepath = file up to 100 times through ct and then rethrows the
    ''' provider's exception. Password and other errors fall to the final Open.
    ''' </summary>
    Public Function mpReturnDynamicConstrOledb_24022023_1(file As String, databasetype1 As String) As String
        Dim mpConstr As String = ""

        Dim mpCon As OleDb.OleDbConnection = New OleDb.OleDbConnection
        Dim filepath As String = WArea + "\" + file
        Dim ct As Integer = 0
nextl:
        Try
            If databasetype1.ToUpper = "ACCDB" Then
                mpConstr = "Provider=Microsoft.ACE.OLEDB.12.0;Data Source=" + filepath + ".accdb;Jet OLEDB:Database Password=" + D_pwd
            Else
                mpConstr = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" + filepath + ".mdb;" +
             "Persist Security Info=False;Jet OLEDB:Database Password=" + D_pwd
            End If
            mpCon = New OleDb.OleDbConnection(mpConstr)
            mpCon.Open()
        Catch ex As Exception
            '"Not a valid file name."
            If ex.ToString.ToUpper.Contains("Not a valid file name.".ToUpper) Then
                filepath = file
                mpCon.Dispose()
                mpCon = Nothing
                ' After the first retry filepath already equals file, so the later passes rebuild
                ' the same string; ct is what ends the loop, after 101 attempts in all.
                If ct < 100 Then
                    ct = ct + 1
                    GoTo nextl
                End If
                ' A bare Throw inside the Catch rethrows the caught exception with its original
                ' stack.
                Throw

            End If

        End Try

        If mpCon.State = ConnectionState.Closed Then mpCon.Open()
        mpCon.Dispose()
        mpCon = Nothing
        Return mpConstr
    End Function


    ''' <summary>
    ''' Same path and password handling as mpReturnDynamicConstr, but file-name retries are capped
    ''' at 100 through ct1. Password retries are capped at two through ct.
    ''' </summary>
    Public Function mpReturnDynamicConstrOledb(file As String, databasetype1 As String) As String
        Dim mpConstr As String = ""
        Dim mpCon As OleDb.OleDbConnection = New OleDb.OleDbConnection
        Dim filepath As String = WArea + "\" + file
        Dim ct As Integer = 0
        Dim ct1 As Integer = 0
nextl:
        Try
            If databasetype1.ToUpper = "ACCDB" Then
                If file.Contains("\") Then
                    If System.IO.Directory.Exists(file.Substring(0, file.LastIndexOf("\")) + "\") Then
                        If System.IO.File.Exists(file + ".accdb") Then
                            filepath = file
                        End If
                    End If
                End If

                mpConstr = "Provider=Microsoft.ACE.OLEDB.12.0;Data Source=" + filepath + ".accdb;Jet OLEDB:Database Password=" + D_pwd
            Else
                If file.Contains("\") Then
                    If System.IO.Directory.Exists(file.Substring(0, file.LastIndexOf("\")) + "\") Then
                        If System.IO.File.Exists(file + ".mdb") Then
                            filepath = file
                        End If
                    End If
                End If

                mpConstr = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" + filepath + ".mdb;" +
                 "Persist Security Info=False;Jet OLEDB:Database Password=" + D_pwd
            End If
            mpCon = New OleDb.OleDbConnection(mpConstr)
            mpCon.Open()
        Catch ex As Exception
            '"Not a valid file name."
            If ex.ToString.ToUpper.Contains("Not a valid file name.".ToUpper) Then
                filepath = file
                mpCon.Dispose()
                mpCon = Nothing
                If ct1 < 100 Then
                    ct1 = ct1 + 1
                    GoTo nextl
                End If
                ' Unlike mpReturnDynamicConstr, a file-name error that outlasts the retries is
                ' rethrown here rather than at the final Open.
                Throw

            ElseIf ex.ToString.ToUpper.Contains("Not a valid password.".ToUpper) AndAlso ct < 2 Then
                ct = ct + 1
                Call VerPass(0, databasetype1)
                GoTo nextl
            End If

        End Try

        If mpCon.State = ConnectionState.Closed Then mpCon.Open()
        mpCon.Dispose()
        mpCon = Nothing
        Return mpConstr
    End Function

    ''' <summary>
    ''' Builds a Jet string that reads a folder of dBase IV files as tables; Data Source is the
    ''' folder with a backslash appended. Failure of the test open is caught and the string is
    ''' returned anyway, so a bad folder shows up only when the caller opens it.
    ''' </summary>
    Public Function mpReturnDynamicConstrDbf(filePath As String) As String
        Dim mpCon As New OleDb.OleDbConnection
        Dim mpConstr As String = ""

        Try
            mpConstr = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" + filePath + "\;Extended Properties=dBase IV;"
            mpCon = New OleDb.OleDbConnection(mpConstr)
            mpCon.Open()
            ' The connection was only a test, so it is closed before the string is returned.
            If mpCon.State = ConnectionState.Open Then mpCon.Close()
            mpCon = Nothing

        Catch ex As Exception
            If mpCon.State = ConnectionState.Open Then mpCon.Close()
            mpCon = Nothing
        End Try

        Return mpConstr
    End Function
    ''' <summary>
    ''' Points the caller's connection at a dBase folder and opens it, leaving the caller to own and
    ''' close it. Closing first is required because OleDbConnection rejects a new ConnectionString
    ''' while open. Open has no handler, so a bad folder throws here.
    ''' </summary>
    Public Sub mpOpenDBf(filepath As String, mpCon As OleDb.OleDbConnection)
        Dim mpConstr As String = ""
        mpConstr = mpReturnDynamicConstrDbf(filepath)
        If mpCon.State = ConnectionState.Open Then mpCon.Close()
        mpCon.ConnectionString = mpConstr
        mpCon.Open()
    End Sub

    ''' <summary>
    ''' Opens the caller's connection on the pms database under WArea with DatabaseType. It neither
    ''' closes first nor handles errors, so mpCon must be closed on entry and any failure, including
    ''' one from the builder, reaches the caller.
    ''' </summary>
    Public Sub mpOpenMainDB(mpCon As OleDb.OleDbConnection)
        Dim mpConstr As String = ""
        mpConstr = mpReturnDynamicConstr("pms", DatabaseType)
        mpCon.ConnectionString = mpConstr
        mpCon.Open()
    End Sub
    ''' <summary>
    ''' Same as mpOpenMainDB for the local database, but On Error Resume Next hides every failure,
    ''' so callers have to check mpCon.State before using it.
    ''' </summary>
    Public Sub mpOpenlocalDB(mpCon As OleDb.OleDbConnection)
        On Error Resume Next
        Dim mpConstr As String = ""
        mpConstr = mpReturnDynamicConstr("local", DatabaseType)

        mpCon.ConnectionString = mpConstr
        mpCon.Open()
    End Sub

    ''' <summary>
    ''' Opens any named database the same way; failures are hidden, as in mpOpenlocalDB.
    ''' </summary>
    Public Sub mpOpenDbAll(mpCon As OleDb.OleDbConnection, filename As String)
        On Error Resume Next
        Dim mpConstr As String = ""
        mpConstr = mpReturnDynamicConstr(filename, DatabaseType)
        mpCon.ConnectionString = mpConstr
        mpCon.Open()
    End Sub

    ''' <summary>
    ''' Builds the string for filename and opens mpCon on it with errors ignored, the same steps as
    ''' mpOpenDbAll.
    ''' </summary>
    Public Sub mpCloseDbAll(mpCon As OleDb.OleDbConnection, filename As String)
        On Error Resume Next
        Dim mpConstr As String = ""
        mpConstr = mpReturnDynamicConstr(filename, DatabaseType)
        mpCon.ConnectionString = mpConstr
        mpCon.Open()
    End Sub
    ''' <summary>
    ''' Only mpcon's ConnectionString is used: a separate connection is opened, filled from and
    ''' disposed, so mpcon's own state does not change and it may stay closed. mpstr runs exactly as
    ''' given.
    ''' </summary>
    Public Function mpReturnDatatable(mpstr As String, mpcon As OleDb.OleDbConnection) As DataTable
        Dim mpdt As New DataTable
        Using con = New OleDb.OleDbConnection(mpcon.ConnectionString)
            con.Open()
            Dim squery As String = mpstr
            Using dataadp = New OleDb.OleDbDataAdapter(squery, con)
                dataadp.Fill(mpdt)
            End Using
            con.Close()
        End Using
        Return mpdt
    End Function

    ''' <summary>
    ''' An adapter made from a query and a connection string creates its own connection; Fill opens
    ''' it and closes it again, so nothing is left open.
    ''' </summary>
    Public Function ReturnDataTable(query As String, conn As String) As DataTable
        Dim adp As New OleDb.OleDbDataAdapter
        adp = New OleDb.OleDbDataAdapter(query, conn)
        Dim dt As New DataTable
        adp.Fill(dt)
        adp.Dispose()
        Return dt
    End Function
    ''' <summary>
    ''' Runs each query in turn and appends its rows to one table shaped like TableSchema. Example:
    ''' queries returning 3 and 2 rows against an empty TableSchema give a table of 5 rows. An empty
    ''' mpstrList skips the loop and returns a table with no columns.
    ''' </summary>
    Public Function CreateDataTableForList(mpstrList() As String, mpcon As OleDb.OleDbConnection, TableSchema As DataTable) As DataTable
        Dim mpst As String
        Dim mpdt As New DataTable
        Dim mpdt1 As New DataTable

        Dim ct As Integer = 0
        Dim row As DataRow
        If mpstrList.Length > 0 Then
            For Each str As String In mpstrList
                mpst = str
                mpdt1 = New DataTable
                ' Fill works on mpcon itself: a closed mpcon is opened and closed again for each
                ' query, and an open one is left open.
                Using dataadp = New OleDb.OleDbDataAdapter(mpst, mpcon)
                    dataadp.Fill(mpdt1)
                End Using

                ' The copy is made on the first pass whether or not that query returned rows. Copy
                ' brings TableSchema's columns and any rows it already holds.
                If ct = 0 Then
                    mpdt = TableSchema.Copy
                End If

                If mpdt1.Rows.Count > 0 Then
                    For Each rw As DataRow In mpdt1.Rows
                        row = mpdt.NewRow
                        ' Values go across by position, not by column name, so every query must
                        ' return its columns in TableSchema's order and with compatible types.
                        row.ItemArray = rw.ItemArray
                        mpdt.Rows.Add(row)
                    Next
                End If

                ct = ct + 1
            Next

        End If
        Return mpdt
    End Function

End Module
