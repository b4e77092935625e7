' Opens an OLE DB connection from a connection string built by mpReturnDynamicConstrOledb(FILE,
' DatabaseType) and keeps it in the shared field G_DtoleCon. OpenOleConnection only replaces that
' connection. DbopenOledb replaces it the same way and then reads whole tables through it into the
' public DataTable fields, so other code can work on in-memory copies. Until DbopenOledb runs,
' those fields hold the empty DataTables created at declaration. Each call rebuilds the connection
' string, so changes to FILE or DatabaseType take effect on the next call.
Imports System.IO
Imports ISAM = PmsPatch.clsMyDB.ACCESS_ISAM
Imports System.Data.OleDb

Partial Module clsConvert

    ''' <summary>
    ''' Connection string from the most recent call to either open method. It is rebuilt on every
    ''' call, so it matches the connection most recently created here.
    ''' </summary>
    Public Ole_DtConstr As String
    ''' <summary>
    ''' Module-wide connection shared by both open methods and passed to every query in DbopenOledb.
    ''' It starts as a connection with no connection string, in the Closed state, so the first call
    ''' skips the Close step.
    ''' </summary>
    Public G_DtoleCon As New OleDbConnection
    Public CallingSource As Boolean
    ''' <summary>
    ''' Each field below starts as an empty DataTable. DbopenOledb assigns to most of them the
    ''' result of a "select * from" query on one table. The number in a field's name does not follow
    ''' a sequence of table names: Mytable8_Dt holds product, while Mytable7_Dt and Mytable9_Dt are
    ''' not assigned in DbopenOledb. Check the assignment there before relying on a field.
    ''' </summary>
    Public Mytable_Dt As New DataTable
    Public Mytable1_Dt As New DataTable
    Public Mytable2_Dt As New DataTable
    Public Mytable3_Dt As New DataTable
    Public Mytable4_Dt As New DataTable
    Public Mytable5_Dt As New DataTable
    Public Mytable6_Dt As New DataTable
    Public Mytable7_Dt As New DataTable
    Public Mytable8_Dt As New DataTable
    Public Mytable9_Dt As New DataTable
    Public Mytable10_Dt As New DataTable
    Public Mytable11_Dt As New DataTable
    Public Mytable12_Dt As New DataTable
    Public Mytable13_Dt As New DataTable
    Public Mytable17_Dt As New DataTable
    Public Mytable18_Dt As New DataTable
    Public Mytable19_Dt As New DataTable
    Public Mytable20_Dt As New DataTable
    Public Mytable29_Dt As New DataTable
    Public Mytable30_Dt As New DataTable
    Public Mytable31_Dt As New DataTable
    Public Mytable32_Dt As New DataTable
    Public Mytable33_Dt As New DataTable
    Public Mytable34_Dt As New DataTable
    Public Mytable40_Dt As New DataTable
    Public Mytable50_Dt As New DataTable
    Public Mytable51_Dt As New DataTable
    Public Mytable52_Dt As New DataTable
    Public Mytable70_Dt As New DataTable
    Public Mytable80_Dt As New DataTable
    Public Mytable81_Dt As New DataTable
    Public Mytable82_Dt As New DataTable
    Public Mytable83_Dt As New DataTable
    Public Mytable84_Dt As New DataTable
    Public Mytable85_Dt As New DataTable
    Public Mytable86_Dt As New DataTable
    Public Mytable87_Dt As New DataTable
    Public Mytable88_Dt As New DataTable
    Public Mytable89_Dt As New DataTable
    Public Mytable301_Dt As New DataTable
    Public Mytable302_Dt As New DataTable
    Public Mytable303_Dt As New DataTable
    Public Mytable304_Dt As New DataTable
    Public Mytable305_Dt As New DataTable
    Public Mytable306_Dt As New DataTable
    Public Mytable307_Dt As New DataTable
    Public Mytable308_Dt As New DataTable
    Public Mytable309_Dt As New DataTable
    Public Mytable310_Dt As New DataTable
    Public Mytable311_Dt As New DataTable
    Public Mytable312_Dt As New DataTable
    Public Mytable313_Dt As New DataTable
    Public Mytable314_Dt As New DataTable
    Public Mytable315_Dt As New DataTable
    Public Mytable317_Dt As New DataTable
    Public Mytable319_Dt As New DataTable
    Public Mytable321_Dt As New DataTable
    Public Mytable323_Dt As New DataTable
    Public Mytable325_Dt As New DataTable
    Public Mytable327_Dt As New DataTable
    Public Mytable328_Dt As New DataTable
    Public Mytable329_Dt As New DataTable
    Public Mytable330_Dt As New DataTable
    Public Mytable331_Dt As New DataTable
    Public Mytable332_Dt As New DataTable
    Public Mytable333_Dt As New DataTable
    Public Mytable334_Dt As New DataTable
    Public Mytable335_Dt As New DataTable
    Public Mytable340_Dt As New DataTable
    Public Mytable341_Dt As New DataTable
    Public Mytable33111_Dt As New DataTable
    Public Mytable33112_Dt As New DataTable
    Public Mytable701_Dt As New DataTable
    Public Mytable888_Dt As New DataTable
    Public Mytable889_Dt As New DataTable
    Public Mytable900_Dt As New DataTable
    Public Mytable970_Dt As New DataTable
    Public Mytable980_Dt As New DataTable
    Public Mytable990_Dt As New DataTable
    Public Mytable100_Dt As New DataTable
    Public Mytable1000_Dt As New DataTable
    Public Mytable1001_Dt As New DataTable
    Public Mytable1002_Dt As New DataTable
    Public Mytable1003_Dt As New DataTable
    Public Mytable1004_Dt As New DataTable
    Public Mytable1101_Dt As New DataTable
    Public Mytable1102_Dt As New DataTable
    Public Mytable1201_Dt As New DataTable
    Public Mytable1202_Dt As New DataTable
    Public Mytable1300_Dt As New DataTable
    Public Mytable1301_Dt As New DataTable
    Public Mytable1500_Dt As New DataTable
    Public Mytable1600_Dt As New DataTable
    Public Mytable3101_Dt As New DataTable
    Public Mytable3102_Dt As New DataTable
    Public Mytable3103_Dt As New DataTable
    Public Mytable3104_Dt As New DataTable
    Public Mytable3105_Dt As New DataTable
    Public Mytable3106_Dt As New DataTable
    Public Mytable3107_Dt As New DataTable
    Public Mytable3108_Dt As New DataTable
    Public Mytable3109_Dt As New DataTable
    Public Mytable3110_Dt As New DataTable
    Public Mytable4101_Dt As New DataTable
    Public Mytable4102_Dt As New DataTable
    Public Mytable4103_Dt As New DataTable
    Public Mytable4104_Dt As New DataTable
    Public Mytable4105_Dt As New DataTable
    Public Mytable4106_Dt As New DataTable
    Public Mytable6001_Dt As New DataTable
    Public Mytable6002_Dt As New DataTable
    Public Mytable6003_Dt As New DataTable
    Public Mytable6005_Dt As New DataTable
    ''' <summary>
    ''' The four Coupon fields hold, in order, coupon, coupondetail, coupon1 and coupon1detail once
    ''' DbopenOledb has run.
    ''' </summary>
    Public Coupon1_Dt As New DataTable
    Public Coupon2_Dt As New DataTable
    Public Coupon3_Dt As New DataTable
    Public Coupon4_Dt As New DataTable
    ''' <summary>
    ''' After loading, MyYear1_Dt holds fyear and MyYear2_Dt holds fyeardetail.
    ''' </summary>
    Public MyYear1_Dt As New DataTable
    Public MyYear2_Dt As New DataTable
    Public Mytable6007_Dt As New DataTable
    Public Mytable6008_Dt As New DataTable
    Public Mytable901_Dt As New DataTable
    Public Mytable890_Dt As New DataTable
    Public Mytable891_Dt As New DataTable
    ''' <summary>
    ''' Holds the CompanyList table, loaded right after the company table that goes into
    ''' Mytable1000_Dt.
    ''' </summary>
    Public Mytable1companylist_Dt As New DataTable
    ''' <summary>
    ''' Private, unlike the other tables, so code outside this module cannot read the
    ''' Quotreturndetail rows that DbopenOledb loads into it.
    ''' </summary>
    Private Mytable342_Dt As New DataTable
    Private log As New clsPmsErrorLog
    ''' <summary>
    ''' Replaces the shared connection without loading any tables. Callers that only need to run
    ''' queries through G_DtoleCon can use it instead of DbopenOledb.
    ''' </summary>
    Public Sub OpenOleConnection()
        ' The string is rebuilt from FILE and DatabaseType on each call rather than reused from
        ' Ole_DtConstr. This way the new connection points at whatever those values hold now.
        Ole_DtConstr = mpReturnDynamicConstrOledb(FILE, DatabaseType)
        ' An open connection is closed before the field is overwritten. Without this, the old
        ' connection would stay open with nothing left referencing it.
        If G_DtoleCon.State = ConnectionState.Open Then G_DtoleCon.Close()
        ' A new connection object is created each time. Any code still holding the previous object
        ' keeps a closed or unrelated connection.
        G_DtoleCon = New OleDbConnection(Ole_DtConstr)
        ' If Open throws, the old connection is already closed, and G_DtoleCon refers to the new,
        ' unopened object.
        G_DtoleCon.Open()
    End Sub
    ''' <summary>
    ''' Opens a fresh connection and then reloads every table assigned below, one query at a time. A
    ''' call is needed before any of those fields hold rows. Calling it again discards the earlier
    ''' tables in favour of newly read ones.
    ''' </summary>
    Public Sub DbopenOledb()

        ' Repeats the connection steps of OpenOleConnection inline rather than calling it. A
        ' change to how the connection is opened must be made in both places.
        Ole_DtConstr = mpReturnDynamicConstrOledb(FILE, DatabaseType)
        ' Only a connection in the Open state is closed. A connection in any other state is
        ' dropped without a Close call when the field is reassigned below.
        If G_DtoleCon.State = ConnectionState.Open Then
            G_DtoleCon.Close()
        End If
        ' Every query below runs on this object, so it must be assigned before the first query.
        G_DtoleCon = New OleDbConnection(Ole_DtConstr)
        ' Opening here, before the first query, lets all the reads below share one open connection
        ' instead of each opening its own.
        G_DtoleCon.Open()

        ' Each line assigns a new DataTable reference to its field. Code that copied the old
        ' reference keeps the old rows, so callers should read the field again after a reload. If
        ' a call throws partway through, tables before it hold new data and tables after it keep
        ' their earlier contents. "select *" reads every row and column, so time and memory grow
        ' with table size.
        Mytable_Dt = mpReturnDatatable("select * from purchase", G_DtoleCon)
        Mytable1_Dt = mpReturnDatatable("select * from purchasedetail", G_DtoleCon)
        Mytable2_Dt = mpReturnDatatable("select * from stock", G_DtoleCon)
        Mytable3_Dt = mpReturnDatatable("select * from party", G_DtoleCon)
        Mytable4_Dt = mpReturnDatatable("select * from unit", G_DtoleCon)
        Mytable5_Dt = mpReturnDatatable("select * from sale", G_DtoleCon)
        Mytable6_Dt = mpReturnDatatable("select * from saledetail", G_DtoleCon)
        Mytable8_Dt = mpReturnDatatable("select * from product", G_DtoleCon)
        Mytable10_Dt = mpReturnDatatable("select * from moneydetail", G_DtoleCon)
        Mytable11_Dt = mpReturnDatatable("select * from voucher", G_DtoleCon)
        Mytable12_Dt = mpReturnDatatable("select * from taxsaledetail", G_DtoleCon)
        Mytable13_Dt = mpReturnDatatable("select * from voucherdetail", G_DtoleCon)
        Mytable17_Dt = mpReturnDatatable("select * from StockTransfer", G_DtoleCon)
        Mytable18_Dt = mpReturnDatatable("select * from credit", G_DtoleCon)
        Mytable19_Dt = mpReturnDatatable("select * from creditdetail", G_DtoleCon)
        Mytable20_Dt = mpReturnDatatable("select * from groupaccount", G_DtoleCon)
        Mytable29_Dt = mpReturnDatatable("select * from dsm", G_DtoleCon)
        Mytable30_Dt = mpReturnDatatable("select * from rsm", G_DtoleCon)
        Mytable31_Dt = mpReturnDatatable("select * from asm", G_DtoleCon)
        Mytable32_Dt = mpReturnDatatable("select * from msr", G_DtoleCon)
        Mytable40_Dt = mpReturnDatatable("select * from employee", G_DtoleCon)
        Mytable50_Dt = mpReturnDatatable("select * from state", G_DtoleCon)
        Mytable51_Dt = mpReturnDatatable("select * from area", G_DtoleCon)
        Mytable52_Dt = mpReturnDatatable("select * from district", G_DtoleCon)
        Mytable70_Dt = mpReturnDatatable("select * from taxplan", G_DtoleCon)
        Mytable80_Dt = mpReturnDatatable("select * from target", G_DtoleCon)
        Mytable81_Dt = mpReturnDatatable("select * from targetdetail", G_DtoleCon)
        Mytable82_Dt = mpReturnDatatable("select * from inventory", G_DtoleCon)
        Mytable83_Dt = mpReturnDatatable("select * from inventorydetail", G_DtoleCon)
        Mytable84_Dt = mpReturnDatatable("select * from transit", G_DtoleCon)
        Mytable85_Dt = mpReturnDatatable("select * from transitdetail", G_DtoleCon)
        Mytable86_Dt = mpReturnDatatable("select * from readytodispatch", G_DtoleCon)
        Mytable87_Dt = mpReturnDatatable("select * from readytodispatchdetail", G_DtoleCon)
        Mytable88_Dt = mpReturnDatatable("select * from partyshare", G_DtoleCon)
        Mytable89_Dt = mpReturnDatatable("select * from partysharedetail", G_DtoleCon)
        Mytable301_Dt = mpReturnDatatable("select * from pack", G_DtoleCon)
        Mytable302_Dt = mpReturnDatatable("select * from packdetail", G_DtoleCon)
        Mytable303_Dt = mpReturnDatatable("select * from challan", G_DtoleCon)
        Mytable304_Dt = mpReturnDatatable("select * from challandetail", G_DtoleCon)
        Mytable305_Dt = mpReturnDatatable("select * from sample", G_DtoleCon)
        Mytable306_Dt = mpReturnDatatable("select * from sampledetail", G_DtoleCon)
        Mytable307_Dt = mpReturnDatatable("select * from closing", G_DtoleCon)
        Mytable308_Dt = mpReturnDatatable("select * from sadj", G_DtoleCon)
        Mytable309_Dt = mpReturnDatatable("select * from sadjdetail", G_DtoleCon)
        Mytable311_Dt = mpReturnDatatable("select * from prodcompdetail", G_DtoleCon)
        Mytable313_Dt = mpReturnDatatable("select * from orderdetail", G_DtoleCon)
        Mytable314_Dt = mpReturnDatatable("select * from taxpurchasedetail", G_DtoleCon)
        Mytable315_Dt = mpReturnDatatable("select * from scheme", G_DtoleCon)
        Mytable317_Dt = mpReturnDatatable("select * from discount", G_DtoleCon)
        Mytable319_Dt = mpReturnDatatable("select * from prodstockopening", G_DtoleCon)
        Mytable321_Dt = mpReturnDatatable("select * from adjustvalue", G_DtoleCon)
        Mytable323_Dt = mpReturnDatatable("select * from openingbalance", G_DtoleCon)
        Mytable325_Dt = mpReturnDatatable("select * from purchaseplan", G_DtoleCon)
        Mytable327_Dt = mpReturnDatatable("select * from message", G_DtoleCon)
        Mytable328_Dt = mpReturnDatatable("select * from parameter", G_DtoleCon)
        Mytable329_Dt = mpReturnDatatable("select * from salesreturndetail", G_DtoleCon)
        Mytable330_Dt = mpReturnDatatable("select * from toutreturndetail", G_DtoleCon)
        Mytable331_Dt = mpReturnDatatable("select * from commtt", G_DtoleCon)
        Mytable332_Dt = mpReturnDatatable("select * from commttdetail", G_DtoleCon)
        ' The temp1 and temp tables are loaded like the other tables, into Mytable333_Dt and
        ' Mytable334_Dt respectively.
        Mytable333_Dt = mpReturnDatatable("select * from temp1", G_DtoleCon)
        Mytable334_Dt = mpReturnDatatable("select * from temp", G_DtoleCon)
        Mytable335_Dt = mpReturnDatatable("select * from voucherheadadj", G_DtoleCon)
        ' The field names here carry a five-digit suffix: Mytable33111_Dt holds lrdispatch and
        ' Mytable33112_Dt holds lrdispatchdetail.
        Mytable33111_Dt = mpReturnDatatable("select * from lrdispatch", G_DtoleCon)
        Mytable33112_Dt = mpReturnDatatable("select * from lrdispatchdetail", G_DtoleCon)
        Mytable340_Dt = mpReturnDatatable("select * from packreturndetail", G_DtoleCon)
        Mytable341_Dt = mpReturnDatatable("select * from BillSeries", G_DtoleCon)
        ' This is the only load into the private field. The rows are visible only inside this
        ' module.
        Mytable342_Dt = mpReturnDatatable("select * from Quotreturndetail", G_DtoleCon)
        Mytable701_Dt = mpReturnDatatable("select * from meeting", G_DtoleCon)
        Mytable888_Dt = mpReturnDatatable("select * from journal", G_DtoleCon)
        Mytable889_Dt = mpReturnDatatable("select * from journaldetail", G_DtoleCon)
        Mytable890_Dt = mpReturnDatatable("select * from mjournal", G_DtoleCon)
        Mytable891_Dt = mpReturnDatatable("select * from mjournaldetail", G_DtoleCon)
        ' The config table goes into Mytable100_Dt, and the next line puts company into
        ' Mytable1000_Dt. The two names differ by a single zero, so check which one is meant.
        Mytable100_Dt = mpReturnDatatable("select * from config", G_DtoleCon)
        Mytable1000_Dt = mpReturnDatatable("select * from company", G_DtoleCon)
        Mytable1companylist_Dt = mpReturnDatatable("select * from CompanyList", G_DtoleCon)
        ' distributionparameter goes into Mytable900_Dt and distributionpara into Mytable901_Dt.
        ' These are two separate tables with similar names.
        Mytable900_Dt = mpReturnDatatable("select * from distributionparameter", G_DtoleCon)
        Mytable901_Dt = mpReturnDatatable("select * from distributionpara", G_DtoleCon)
        ' The three menu tables load into Mytable970_Dt, Mytable980_Dt and Mytable990_Dt in the
        ' order shown.
        Mytable970_Dt = mpReturnDatatable("select * from mdi_Dtmenu", G_DtoleCon)
        Mytable980_Dt = mpReturnDatatable("select * from reportf6_Dtmenu", G_DtoleCon)
        Mytable990_Dt = mpReturnDatatable("select * from reportf7_Dtmenu", G_DtoleCon)
        Mytable1001_Dt = mpReturnDatatable("select * from companyorder", G_DtoleCon)
        Mytable1002_Dt = mpReturnDatatable("select * from companyorderdetail", G_DtoleCon)
        Mytable1003_Dt = mpReturnDatatable("select * from companyscheme", G_DtoleCon)
        Mytable1004_Dt = mpReturnDatatable("select * from companyschemedetail", G_DtoleCon)
        Mytable1101_Dt = mpReturnDatatable("select * from transferout", G_DtoleCon)
        Mytable1102_Dt = mpReturnDatatable("select * from transferoutdetail", G_DtoleCon)
        Mytable1201_Dt = mpReturnDatatable("select * from transferin", G_DtoleCon)
        Mytable1202_Dt = mpReturnDatatable("select * from transferindetail", G_DtoleCon)
        Mytable1300_Dt = mpReturnDatatable("select * from debit", G_DtoleCon)
        Mytable1301_Dt = mpReturnDatatable("select * from debitdetail", G_DtoleCon)
        Mytable1500_Dt = mpReturnDatatable("select * from lettermaster", G_DtoleCon)
        Mytable1600_Dt = mpReturnDatatable("select * from letter", G_DtoleCon)
        ' From here the header and detail tables alternate in pairs: an odd suffix holds the
        ' header table and the next even suffix holds its detail table. For example, 3101 holds
        ' breakage and 3102 holds breakagedetail.
        Mytable3101_Dt = mpReturnDatatable("select * from breakage", G_DtoleCon)
        Mytable3102_Dt = mpReturnDatatable("select * from breakagedetail", G_DtoleCon)
        Mytable3103_Dt = mpReturnDatatable("select * from surplus", G_DtoleCon)
        Mytable3104_Dt = mpReturnDatatable("select * from surplusdetail", G_DtoleCon)
        Mytable3105_Dt = mpReturnDatatable("select * from shortage", G_DtoleCon)
        Mytable3106_Dt = mpReturnDatatable("select * from shortagedetail", G_DtoleCon)
        Mytable3107_Dt = mpReturnDatatable("select * from hold", G_DtoleCon)
        Mytable3108_Dt = mpReturnDatatable("select * from holddetail", G_DtoleCon)
        Mytable3109_Dt = mpReturnDatatable("select * from release", G_DtoleCon)
        Mytable3110_Dt = mpReturnDatatable("select * from releasedetail", G_DtoleCon)
        Mytable4101_Dt = mpReturnDatatable("select * from replacein", G_DtoleCon)
        Mytable4102_Dt = mpReturnDatatable("select * from replaceindetail", G_DtoleCon)
        Mytable4103_Dt = mpReturnDatatable("select * from replaceout", G_DtoleCon)
        Mytable4104_Dt = mpReturnDatatable("select * from replaceoutdetail", G_DtoleCon)
        ' These two tables share the Mytable41xx numbering with the replace tables but are not
        ' header and detail of each other: 4105 holds inventorydetailtransitsale and 4106 holds
        ' inventorydetailtransittout.
        Mytable4105_Dt = mpReturnDatatable("select * from inventorydetailtransitsale", G_DtoleCon)
        Mytable4106_Dt = mpReturnDatatable("select * from inventorydetailtransittout", G_DtoleCon)
        Mytable6001_Dt = mpReturnDatatable("select * from orderin", G_DtoleCon)
        Mytable6002_Dt = mpReturnDatatable("select * from orderindetail", G_DtoleCon)
        Mytable6003_Dt = mpReturnDatatable("select * from interestrate", G_DtoleCon)
        Mytable6005_Dt = mpReturnDatatable("select * from godown", G_DtoleCon)
        ' Quotation and QuotationDetail go into Mytable6007_Dt and Mytable6008_Dt, a numbering
        ' separate from the private field that holds Quotreturndetail.
        Mytable6007_Dt = mpReturnDatatable("select * from Quotation", G_DtoleCon)
        Mytable6008_Dt = mpReturnDatatable("select * from QuotationDetail", G_DtoleCon)
        Coupon1_Dt = mpReturnDatatable("select * from coupon", G_DtoleCon)
        Coupon2_Dt = mpReturnDatatable("select * from coupondetail", G_DtoleCon)
        Coupon3_Dt = mpReturnDatatable("select * from coupon1", G_DtoleCon)
        Coupon4_Dt = mpReturnDatatable("select * from coupon1detail", G_DtoleCon)
        ' The financial year tables are the last ones read. Once this line finishes, every field
        ' assigned in this method holds data from the current connection.
        MyYear1_Dt = mpReturnDatatable("select * from fyear", G_DtoleCon)
        MyYear2_Dt = mpReturnDatatable("select * from fyeardetail", G_DtoleCon)
        Exit Sub
        MsgBox(Err.Description)
        Resume Next

    End Sub

End Module
