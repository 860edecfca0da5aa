Imports System.Configuration
Imports Cylaza.Mediware.CAS.Domain
Imports Npgsql

Namespace Cylaza.Mediware.CAS.Core
    ' The blood bank's reads and writes in PostgreSQL (schema and seed: BloodBank.sql).
    Public Class BloodBankBLL
        ''' <summary>
        ''' Shared by the sale list and the single-bag lookup so both give the page the same bag
        ''' fields; PostgreSQL subtracting two dates gives whole days, so a bag expiring 15 June
        ''' read on 10 June shows ExpDays 5, and an expired bag goes negative.
        ''' </summary>
        Private Const BagColumns As String = "b.bag_no AS ""BagNo"", b.bag_type AS ""Type"", b.exp_date AS ""ExpDate"", b.exp_date - current_date AS ""ExpDays"""

        ' One row per bag still in a sale of the hospital recorded on or after fromDate; Nothing when the read fails.
        Public Function GetBulkSaleList(ByVal fromDate As Date, ByVal hoCode As String) As DataTable
            ' Only this read is wrapped: a failed query is logged and the caller gets Nothing,
            ' while the other reads let the exception reach the caller.
            Try
                ' Inner joins keep only sales whose technician exists and that hold at least one
                ' bag, while the outer supplier join still lists a sale with no supplier. The
                ' constant Saved 1 and Removed 0 mark every row as stored and kept, the flags
                ' SaveBulkSale later reads back to tell old bags from new and removed ones;
                ' fromDate.Date drops the time so the whole start day counts.
                Return Fill("SELECT s.bsc_slno AS ""BSC_SLNO"", s.bsd_sdate AS ""BSD_SDATE"", s.bsc_ltcode AS ""BSC_LTCODE"", l.ltc_desc AS ""LTC_DESC"", " &
                            "s.bsc_suppliercode AS ""BSC_SUPPLIERCODE"", su.su_name AS ""SUPPLIERNAME"", su.su_address AS ""ADDRESS"", su.su_mobile AS ""MOBILENUM"", " &
                            "s.bsc_remarks AS ""BSC_REMARKS"", s.bm_no AS ""BM_NO"", s.bmc_slno AS ""BMC_SLNO"", " & BagColumns & ", d.volume AS ""Volume"", 1 AS ""Saved"", 0 AS ""Removed"" " &
                            "FROM bulk_sale s JOIN lab_technician l ON l.ltc_code = s.bsc_ltcode LEFT JOIN supplier su ON su.su_code = s.bsc_suppliercode " &
                            "JOIN bulk_sale_bag d ON d.bsc_slno = s.bsc_slno JOIN blood_bag b ON b.bag_no = d.bag_no " &
                            "WHERE s.ho_code = @hoCode AND s.recorded_on >= @fromDate ORDER BY s.bsc_slno, d.bag_no", "hoCode", hoCode, "fromDate", fromDate.Date)
            Catch ex As Exception
                Call New GenFunction().AddToLogFile("GetBulkSaleList: " & ex.Message, ex, "", "")
                Return Nothing
            End Try
        End Function

        ' The bill by its serial number when one is given, else by bill number and date.
        Public Function GetBillDetails(ByVal bmNo As String, ByVal billDate As Date, ByVal bmcSlno As String) As DataTable
            Dim _sql As String = "SELECT bm_no AS ""BM_NO"", bmc_slno AS ""BMC_SLNO"", bmd_date AS ""BMD_DATE"", pt_no AS ""PT_NO"", ptc_name AS ""PTC_NAME"", " &
                                 "ptn_yearage AS ""PTN_YEARAGE"", ptc_sex AS ""PTC_SEX"", bmc_mobileno AS ""BMC_MOBILENO"", bmc_loadd1 AS ""BMC_LOADD1"" FROM bill WHERE "
            ' VB string comparison treats Nothing as "", so both Nothing and "" fall through to
            ' the number-and-date search; the serial is sent as text and cast in SQL.
            If bmcSlno <> "" Then Return Fill(_sql & "bmc_slno = CAST(@bmcSlno AS integer)", "bmcSlno", bmcSlno)
            ' Both number and date must match, so the same bill number on another day gives an
            ' empty table.
            Return Fill(_sql & "bm_no = @bmNo AND bmd_date = @billDate", "bmNo", bmNo, "billDate", billDate.Date)
        End Function

        ' Lab technicians whose code is the text, or whose name starts with it, case-blind.
        Public Function GetLabTechnicians(ByVal text As String) As DataTable
            ' An empty text reaches SQL as NULL through Command, making the first test NULL and
            ' the result empty rather than every technician; "anita" matches a name starting
            ' "Anita" through upper(...) LIKE 'ANITA%'.
            Return Fill("SELECT ltc_code AS ""LTC_CODE"", ltc_desc AS ""LTC_DESC"" FROM lab_technician " &
                        "WHERE @text <> '' AND (upper(ltc_code) = upper(@text) OR upper(ltc_desc) LIKE upper(@text) || '%') ORDER BY ltc_desc", "text", text)
        End Function

        ' Suppliers whose code is the text, or whose name starts with it, case-blind.
        Public Function GetSuppliers(ByVal text As String) As DataTable
            ' Same matching as GetLabTechnicians: an exact code such as "su02" against "SU02", or
            ' a name prefix, with empty text giving no rows.
            Return Fill("SELECT su_code AS ""SUCODE"", su_name AS ""SUPPLIERNAME"", su_address AS ""ADDRESS"", su_mobile AS ""MOBILENUM"" FROM supplier " &
                        "WHERE @text <> '' AND (upper(su_code) = upper(@text) OR upper(su_name) LIKE upper(@text) || '%') ORDER BY su_name", "text", text)
        End Function

        ' The bag of that number, when it is in no sale.
        Public Function GetUnsoldBag(ByVal bagNo As String) As DataTable
            ' Volume here comes from the bag itself, while GetBulkSaleList takes it from the
            ' sale's bag row; a bag already in any sale, or an unknown number, yields an empty
            ' table.
            Return Fill("SELECT " & BagColumns & ", b.volume AS ""Volume"" FROM blood_bag b " &
                        "WHERE b.bag_no = @bagNo AND NOT EXISTS (SELECT 1 FROM bulk_sale_bag d WHERE d.bag_no = b.bag_no)", "bagNo", bagNo)
        End Function

        ' "S" records a new sale with its bags; "U" updates sale dto.Slno, adds its new bags and drops the removed ones.
        ' True when saved, a message when a bag is already in another sale, False when the write fails.
        Public Function SaveBulkSale(ByVal dto As BloodBankBulkSaleDTO, ByVal mode As String) As Object
            ' The connection and transaction are disposed on every exit, so a return before
            ' Commit, the message or False, leaves nothing written.
            Using _con As NpgsqlConnection = Open(), _tran As NpgsqlTransaction = _con.BeginTransaction()
                Try
                    ' New bags are rows not yet stored and not removed; a row added and removed
                    ' before saving has Saved 0 and Removed 1 and is neither checked nor written.
                    Dim _newBags = dto.BagItemDetails.Where(Function(b) b.Saved = 0 AndAlso b.Removed = 0).ToList()
                    ' Every new bag is checked before any write, so the first one found in a sale
                    ' stops the save with a message naming that sale, e.g. "Bag BB1001 is already
                    ' in sale 1".
                    For Each _bag In _newBags
                        Dim _soldIn = Command(_con, "SELECT bsc_slno FROM bulk_sale_bag WHERE bag_no = @bagNo", "bagNo", _bag.BagNo).ExecuteScalar()
                        If _soldIn IsNot Nothing Then Return "Bag " & _bag.BagNo & " is already in sale " & _soldIn.ToString
                    Next
                    ' Built once for both statements; any empty string among them reaches SQL as
                    ' NULL. Its slno is the incoming one, used only by the update.
                    Dim _values() As Object = {"entDate", dto.EntDate.Date, "ltcode", dto.Ltcode, "suCode", dto.SuCode, "bmNo", dto.BmNo, "bmcSlno", dto.BmcSlno,
                                               "remarks", dto.Remarks, "userCode", dto.UserCode, "hoCode", dto.MultiHospitalCode, "slno", dto.Slno}
                    If mode = "S" Then
                        ' The database assigns the serial; RETURNING hands it back into dto.Slno,
                        ' so the bag inserts below attach to the new sale and the caller sees its
                        ' number.
                        dto.Slno = Command(_con, "INSERT INTO bulk_sale (ho_code, bsd_sdate, bsc_ltcode, bsc_suppliercode, bm_no, bmc_slno, bsc_remarks, user_code) " &
                                           "VALUES (@hoCode, @entDate, @ltcode, @suCode, @bmNo, CAST(@bmcSlno AS integer), @remarks, @userCode) RETURNING bsc_slno", _values).ExecuteScalar().ToString
                    Else
                        ' The hospital code is not in the SET list, so an update keeps the sale's
                        ' original hospital.
                        Command(_con, "UPDATE bulk_sale SET bsd_sdate = @entDate, bsc_ltcode = @ltcode, bsc_suppliercode = @suCode, bm_no = @bmNo, " &
                                "bmc_slno = CAST(@bmcSlno AS integer), bsc_remarks = @remarks, user_code = @userCode WHERE bsc_slno = CAST(@slno AS integer)", _values).ExecuteNonQuery()
                        ' Only rows both stored and removed are deleted; a removed row that was
                        ' never stored has nothing to delete.
                        For Each _bag In dto.BagItemDetails.Where(Function(b) b.Saved = 1 AndAlso b.Removed = 1)
                            Command(_con, "DELETE FROM bulk_sale_bag WHERE bsc_slno = CAST(@slno AS integer) AND bag_no = @bagNo", "slno", dto.Slno, "bagNo", _bag.BagNo).ExecuteNonQuery()
                        Next
                    End If
                    ' Runs in both modes after the sale row exists, since in "S" mode dto.Slno is
                    ' only known after the insert.
                    For Each _bag In _newBags
                        Command(_con, "INSERT INTO bulk_sale_bag (bsc_slno, bag_no, volume) VALUES (CAST(@slno AS integer), @bagNo, CAST(@volume AS integer))",
                                "slno", dto.Slno, "bagNo", _bag.BagNo, "volume", _bag.Volume).ExecuteNonQuery()
                    Next
                    _tran.Commit()
                    Return True
                Catch ex As Exception
                    Call New GenFunction().AddToLogFile("SaveBulkSale: " & ex.Message, ex, "", dto.UserCode)
                    ' The failure is logged with the user's code and reported as False; disposing
                    ' the uncommitted transaction rolls back whatever was written.
                    Return False
                End Try
            End Using
        End Function

        Public Function GetLastBscSlno() As Integer
            Using _con As NpgsqlConnection = Open()
                Return CInt(Command(_con, "SELECT max(bsc_slno) FROM bulk_sale").ExecuteScalar())
            End Using
        End Function

        ''' <summary>
        ''' Each call opens its own connection from the "BloodBank" connection string; the caller
        ''' owns it and must dispose it, as the Using blocks here do.
        ''' </summary>
        Private Function Open() As NpgsqlConnection
            Dim _con As New NpgsqlConnection(ConfigurationManager.ConnectionStrings("BloodBank").ConnectionString)
            _con.Open()
            Return _con
        End Function

        ' A command with its parameters given as name, value pairs; Nothing and "" are sent as NULL.
        Private Function Command(ByVal con As NpgsqlConnection, ByVal sql As String, ByVal ParamArray nameValues() As Object) As NpgsqlCommand
            Dim _cmd As New NpgsqlCommand(sql, con)
            ' Pairs are read two at a time, name then value; an odd last name without a value is
            ' ignored.
            For i As Integer = 0 To nameValues.Length - 2 Step 2
                Dim _value As Object = nameValues(i + 1)
                ' Only Nothing and the empty string become NULL; other values go as they are,
                ' which is why the SQL casts text serials and volumes to integer.
                If _value Is Nothing OrElse TypeOf _value Is String AndAlso CStr(_value) = "" Then _value = DBNull.Value
                _cmd.Parameters.AddWithValue(CStr(nameValues(i)), _value)
            Next
            Return _cmd
        End Function

        Private Function Fill(ByVal sql As String, ByVal ParamArray nameValues() As Object) As DataTable
            Using _con As NpgsqlConnection = Open()
                Dim _table As New DataTable
                ' The table is filled completely before End Using closes the connection, so
                ' callers get a table that needs no open connection.
                Call New NpgsqlDataAdapter(Command(_con, sql, nameValues)).Fill(_table)
                Return _table
            End Using
        End Function
    End Class
End Namespace
