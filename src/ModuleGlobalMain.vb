' Holds the program's shared connection settings and opens the main database through ADODB.
' DbopenAdo builds the connection string with mpReturnDynamicConstr from FILE and DatabaseType
' under the working folder WArea, replaces G_con with a new connection, and opens each module
' recordset on its table with a keyset cursor and pessimistic locking. After it returns, forms
' read and write those recordsets directly, all on the one G_con. It also makes sure the parameter
' recordset has a row to stand on.
Imports ADODB

Partial Module ModuleGlobalMain


    Public dbfcon As System.Data.OleDb.OleDbConnection = New System.Data.OleDb.OleDbConnection
    ''' <summary>
    ''' DatabaseType picks the format in the builders: ACCDB in any letter case means ACE and
    ''' .accdb, any other value means Jet and .mdb. FILE is the database DbopenAdo opens, either a
    ''' bare name looked up under WArea or a full path without extension.
    ''' </summary>
    Public DatabaseType, LDatabaseType, FILE As String


    Public WidthCol As Short


    Public dbstat, Invoice1 As Short


    Public PF As Integer
    Public pass As String

    ''' <summary>
    ''' WArea is the folder the builders put before a bare database name, joined with a backslash;
    ''' for example C:\Data and pms give C:\Data\pms.
    ''' </summary>
    Public WArea, WAreaAppPath As String
    Public cdt1, cdt2 As Date

    Public Menu As Short

    ''' <summary>
    ''' ADOStrcnn keeps the string G_con was opened with, including the password that was in D_pwd
    ''' at the time.
    ''' </summary>
    Public ADOStrcnn As String
    ''' <summary>
    ''' G_con is the one ADODB connection that DbopenAdo opens every recordset on. DbopenAdo swaps
    ''' in a new object on each call, so a reference to an earlier instance ends up pointing at a
    ''' closed connection.
    ''' </summary>
    Public G_con As New ADODB.Connection
    Public dbfConstr As String



    ''' <summary>
    ''' Can be called again to reopen or switch databases: closing the old G_con also closes the
    ''' recordsets opened on it, as ADO does for a connection's active recordsets, and that lets the
    ''' Open calls below open them again on the new connection.
    ''' </summary>
    Public Sub DbopenAdo()
        ' Building the string test-opens the file and may switch D_pwd between the known
        ' passwords, so this must finish before G_con is opened. A file that cannot be opened is
        ' reported to the caller.
        ADOStrcnn = mpReturnDynamicConstr(FILE, DatabaseType)
        ' Closing the old connection is best effort; an error here is ignored.
        On Error Resume Next
        If (G_con.State = ADODB.ObjectStateEnum.adStateOpen) Then
            G_con.Close()
        End If
        ' A fresh Connection object each time, so no setting on the previous one carries over.
        G_con = New ADODB.Connection
        ' A connection that cannot be opened is reported to the caller instead of being skipped.
        On Error GoTo 0
        Call G_con.Open(ADOStrcnn)
        ' From here on every error is ignored. A table missing from the file, or a recordset still
        ' open from before, leaves that recordset as it was without stopping the others, so code
        ' that uses one should check its State first.
        On Error Resume Next

        ' adOpenKeyset keeps a fixed set of keys, so RecordCount is exact and the cursor can move
        ' freely; adLockPessimistic locks a record at the data source as soon as editing starts.
        Mytable_.Open("purchase", G_con, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockPessimistic)

        ' Headers and their detail tables are opened in adjacent pairs for reading ease only; each
        ' Open stands alone, so a new table can go anywhere after G_con.Open.
        Mytable1_.Open("purchasedetail", G_con, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockPessimistic)
        Mytable2_.Open("stock", G_con, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockPessimistic)
        Mytable3_.Open("party", G_con, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockPessimistic)
        Mytable4_.Open("unit", G_con, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockPessimistic)
        Mytable5_.Open("sale", G_con, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockPessimistic)
        Mytable6_.Open("saledetail", G_con, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockPessimistic)


        Mytable8_.Open("product", G_con, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockPessimistic)
        Mytable10_.Open("moneydetail", G_con, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockPessimistic)
        Mytable11_.Open("voucher", G_con, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockPessimistic)
        Mytable12_.Open("taxsaledetail", G_con, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockPessimistic)
        Mytable13_.Open("voucherdetail", G_con, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockPessimistic)
        Mytable17_.Open("StockTransfer", G_con, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockPessimistic)
        Mytable18_.Open("credit", G_con, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockPessimistic)
        Mytable19_.Open("creditdetail", G_con, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockPessimistic)
        Mytable20_.Open("groupaccount", G_con, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockPessimistic)

        Mytable29_.Open("dsm", G_con, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockPessimistic)
        Mytable30_.Open("rsm", G_con, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockPessimistic)
        Mytable31_.Open("asm", G_con, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockPessimistic)
        Mytable32_.Open("msr", G_con, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockPessimistic)

        Mytable40_.Open("employee", G_con, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockPessimistic)
        Mytable50_.Open("state", G_con, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockPessimistic)
        Mytable51_.Open("area", G_con, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockPessimistic)
        Mytable52_.Open("district", G_con, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockPessimistic)
        Mytable70_.Open("taxplan", G_con, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockPessimistic)

        Mytable80_.Open("target", G_con, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockPessimistic)
        Mytable81_.Open("targetdetail", G_con, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockPessimistic)

        Mytable82_.Open("inventory", G_con, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockPessimistic)
        Mytable83_.Open("inventorydetail", G_con, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockPessimistic)

        Mytable84_.Open("transit", G_con, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockPessimistic)
        Mytable85_.Open("transitdetail", G_con, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockPessimistic)

        Mytable86_.Open("readytodispatch", G_con, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockPessimistic)
        Mytable87_.Open("readytodispatchdetail", G_con, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockPessimistic)

        Mytable88_.Open("partyshare", G_con, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockPessimistic)
        Mytable89_.Open("partysharedetail", G_con, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockPessimistic)

        Mytable301_.Open("pack", G_con, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockPessimistic)
        Mytable302_.Open("packdetail", G_con, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockPessimistic)

        Mytable303_.Open("challan", G_con, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockPessimistic)
        Mytable304_.Open("challandetail", G_con, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockPessimistic)


        Mytable305_.Open("sample", G_con, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockPessimistic)
        Mytable306_.Open("sampledetail", G_con, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockPessimistic)
        Mytable307_.Open("closing", G_con, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockPessimistic)


        Mytable308_.Open("sadj", G_con, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockPessimistic)
        Mytable309_.Open("sadjdetail", G_con, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockPessimistic)

        Mytable311_.Open("prodcompdetail", G_con, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockPessimistic)
        Mytable313_.Open("orderdetail", G_con, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockPessimistic)
        Mytable314_.Open("taxpurchasedetail", G_con, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockPessimistic)
        Mytable315_.Open("scheme", G_con, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockPessimistic)
        Mytable317_.Open("discount", G_con, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockPessimistic)
        Mytable319_.Open("prodstockopening", G_con, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockPessimistic)
        Mytable321_.Open("adjustvalue", G_con, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockPessimistic)
        Mytable323_.Open("openingbalance", G_con, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockPessimistic)
        Mytable325_.Open("purchaseplan", G_con, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockPessimistic)
        Mytable327_.Open("message", G_con, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockPessimistic)

        ' parameter is the recordset checked for an existing row at the end of this method.
        Mytable328_.Open("parameter", G_con, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockPessimistic)

        Mytable329_.Open("salesreturndetail", G_con, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockPessimistic)
        Mytable330_.Open("toutreturndetail", G_con, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockPessimistic)
        Mytable331_.Open("commtt", G_con, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockPessimistic)
        Mytable332_.Open("commttdetail", G_con, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockPessimistic)

        Mytable333_.Open("temp1", G_con, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockPessimistic)
        Mytable334_.Open("temp", G_con, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockPessimistic)
        Mytable335_.Open("voucherheadadj", G_con, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockPessimistic)

        Mytable340_.Open("packreturndetail", G_con, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockPessimistic)
        Mytable341_.Open("BillSeries", G_con, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockPessimistic)
        ' This is the one recordset here that is Private to the module.
        Mytable342_.Open("Quotreturndetail", G_con, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockPessimistic)

        'mytable700 for meeting 
        Mytable701_.Open("meeting", G_con, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockPessimistic)

        Mytable888_.Open("Journal", G_con, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockPessimistic)
        Mytable889_.Open("JournalDetail", G_con, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockPessimistic)

        Mytable890_.Open("mJournal", G_con, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockPessimistic)
        Mytable891_.Open("mJournalDetail", G_con, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockPessimistic)

        Mytable100_.Open("config", G_con, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockPessimistic)
        Mytable1000_.Open("company", G_con, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockPessimistic)

        Mytable1companylist_.Open("CompanyList", G_con, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockPessimistic)

        Mytable900_.Open("distributionparameter", G_con, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockPessimistic)
        Mytable901_.Open("distributionpara", G_con, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockPessimistic)

        Mytable970_.Open("mdi_menu", G_con, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockPessimistic)
        Mytable980_.Open("reportf6_menu", G_con, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockPessimistic)
        Mytable990_.Open("reportf7_menu", G_con, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockPessimistic)

        Mytable1001_.Open("companyorder", G_con, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockPessimistic)
        Mytable1002_.Open("companyorderdetail", G_con, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockPessimistic)

        Mytable1003_.Open("companyscheme", G_con, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockPessimistic)
        Mytable1004_.Open("companyschemedetail", G_con, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockPessimistic)

        Mytable1101_.Open("transferout", G_con, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockPessimistic)
        Mytable1102_.Open("transferoutdetail", G_con, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockPessimistic)

        Mytable1201_.Open("transferin", G_con, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockPessimistic)
        Mytable1202_.Open("transferindetail", G_con, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockPessimistic)

        Mytable1300_.Open("debit", G_con, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockPessimistic)
        Mytable1301_.Open("debitdetail", G_con, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockPessimistic)

        Mytable1500_.Open("lettermaster", G_con, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockPessimistic)
        Mytable1600_.Open("letter", G_con, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockPessimistic)

        Mytable3101_.Open("breakage", G_con, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockPessimistic)
        Mytable3102_.Open("breakagedetail", G_con, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockPessimistic)

        Mytable3103_.Open("surplus", G_con, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockPessimistic)
        Mytable3104_.Open("surplusdetail", G_con, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockPessimistic)

        Mytable3105_.Open("shortage", G_con, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockPessimistic)
        Mytable3106_.Open("shortagedetail", G_con, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockPessimistic)

        Mytable3107_.Open("hold", G_con, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockPessimistic)
        Mytable3108_.Open("holddetail", G_con, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockPessimistic)

        Mytable3109_.Open("release", G_con, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockPessimistic)
        Mytable3110_.Open("releasedetail", G_con, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockPessimistic)

        Mytable4101_.Open("replacein", G_con, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockPessimistic)
        Mytable4102_.Open("replaceindetail", G_con, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockPessimistic)

        Mytable4103_.Open("replaceout", G_con, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockPessimistic)
        Mytable4104_.Open("replaceoutdetail", G_con, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockPessimistic)
        Mytable4105_.Open("inventorydetailtransitsale", G_con, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockPessimistic)
        Mytable4106_.Open("inventorydetailtransittout", G_con, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockPessimistic)

        Mytable6001_.Open("orderin", G_con, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockPessimistic)
        Mytable6002_.Open("orderindetail", G_con, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockPessimistic)

        Mytable6003_.Open("interestrate", G_con, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockPessimistic)
        Mytable6005_.Open("godown", G_con, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockPessimistic)

        Mytable6007_.Open("Quotation", G_con, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockPessimistic)
        Mytable6008_.Open("QuotationDetail", G_con, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockPessimistic)

        Coupon1_.Open("coupon", G_con, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockPessimistic)
        Coupon2_.Open("coupondetail", G_con, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockPessimistic)

        Coupon3_.Open("coupon1", G_con, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockPessimistic)
        Coupon4_.Open("coupon1detail", G_con, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockPessimistic)

        MyYear1_.Open("fyear", G_con, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockPessimistic)
        MyYear2_.Open("fyeardetail", G_con, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockPessimistic)

        ' Leaves the parameter recordset on a real row: with rows present it moves to the first
        ' one, and on an empty table AddNew then Update writes a single row in which this code
        ' sets no field, so later code reading parameter fields finds a current record.
        ' RecordCount is exact here because of the keyset cursor.
        If (Mytable328_.RecordCount > 0) Then
            Call Mytable328_.MoveFirst()
        Else
            Call Mytable328_.AddNew()
            Call Mytable328_.Update()
        End If


    End Sub


End Module
