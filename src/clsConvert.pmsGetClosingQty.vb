' Computes a closing quantity for a product and batch: the opening quantity from the first table,
' plus type1=1 sums and minus type1=2 sums from an optional second table.
Imports System.Data.SqlClient
Imports PmsPatch.clsGlobal

Module clsConvert

    Public Function pmsGetClosingQty(ByVal ds As DataSet, ByVal Pno1 As Integer, ByVal BatchNo As String) As Double
        Dim tblD As New DataTable
        Dim tblC As New DataTable
        tblD = ds.Tables(0)
        Dim dbltemp1 As Double
        ' The key is number text plus batch, so 12 and "B7" give "12B7"; quotes are doubled below
        ' for the filter literal.
        Dim strfind As String = Pno1.ToString.Trim & BatchNo

        Try
            dbltemp1 = Val(tblD.Compute("sum(temp)", "fld='" & strfind.Replace("'", "''") & "'").ToString)
        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try


        If ds.Tables.Count > 1 Then
            tblC = ds.Tables(1)
        End If
        Dim dbltotTR As Double = 0
        Dim dbltotTP As Double = 0
        Dim dtfilt1 As New DataTable
        Dim dsview As New DataView
        ' With only one table, tblC is still the new empty table, so no rows pass.
        dsview = tblC.DefaultView
        If ds.Tables.Count > 1 Then dsview.RowFilter = "TEMP Is Not null"
        dtfilt1 = dsview.ToTable
        dsview.Dispose()
        dtfilt1.Dispose()
        Dim dblGrossBal As Double = dbltemp1
        ' With no non-null TEMP rows, the opening quantity is returned.
        If dtfilt1.Rows.Count > 0 Then
            Try
                dbltotTR = Val(dtfilt1.Compute("sum(temp)", "type1=1").ToString)
                dbltotTR = dbltotTR + dbltemp1
                dbltotTP = Val(dtfilt1.Compute("sum(temp)", "type1=2").ToString)
                ' With opening 10, a type1=1 sum of 5 and a type1=2 sum of 3, the result is 12; a
                ' failed Compute leaves the opening value.
                dblGrossBal = dbltotTR - dbltotTP
            Catch ex As Exception
                MsgBox(ex.ToString)
            End Try

        End If
        Return dblGrossBal
    End Function

End Module
