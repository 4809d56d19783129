' Runs a sales-invoice entry page against a SQL Server database: the first request sets the shared
' connection string and default dates, stores an empty item table in ViewState and fills the
' product list. Choosing a product looks up its stock balance and pack size. btn_search.Click has
' three handlers attached, so one click reloads the customer list, loads the customer's details
' and credit standing, and works out the free quantity for the entered amount. CreditDays applies
' approved collections to credit invoices oldest first and reports how many days the oldest
' uncovered invoice has been outstanding. Insert and BindGrid depend on the ViewState table that
' Page_Load stores on the first request.
Imports System.Data.SqlClient
Imports System.Web.UI
Imports System.Web.UI.WebControls
Public Class INVOICE
    Inherits System.Web.UI.Page

    Protected Sub Page_Load(sender As Object, e As EventArgs) Handles Me.Load
        If Not IsPostBack Then
            ' The connection string is set only on the first request, and every handler here reads
            ' PubVar.strCONN as it was left then; the user and password come from appSettings.
            PubVar.sDBN = "SQLEXPRESS"
            PubVar.strCONN = "Server=.\" & PubVar.sDBN & " ;Database=ERP ; User id = " & WebConfigurationManager.AppSettings("DbUser") & "; password = " & WebConfigurationManager.AppSettings("DbPassword") & ";"

            ' txt_date1 is read back later as the as-on date for the month-close check, so it must
            ' stay parseable as a date.
            txt_date1.Text = Date.Today
            txt_date2.Text = DateAdd(DateInterval.Day, 1, Date.Today)

            Dim dt As New DataTable()
            With dt.Columns
                ' Twelve untyped columns; Insert fills only the first three by position and leaves
                ' the rest null.
                .AddRange(New DataColumn(11) {New DataColumn("Qty"), New DataColumn("Name"), New DataColumn("TP"), New DataColumn("Trade Price"), New DataColumn("Disc"), New DataColumn("Vat Value"), New DataColumn("Net Value"), New DataColumn("B_Qty"), New DataColumn("F_Rate"), New DataColumn("Vat"), New DataColumn("Stock"), New DataColumn("N_Disc")})
            End With


            ' The table is serialized into the page's ViewState, so it survives postbacks only
            ' through this key.
            ViewState("Customers") = dt
            BindGrid()
            BindDropdown()

        End If

    End Sub

    Protected Sub BindGrid()
        ' Requires ViewState("Customers") to already hold the table stored by Page_Load.
        GridView1.DataSource = CType(ViewState("Customers"), DataTable)
        GridView1.DataBind()
    End Sub

    Protected Sub ddlProduct_SelectedIndexChanged(sender As Object, e As EventArgs) Handles dd_product.SelectedIndexChanged
        ' The product code is written first and is replaced by the stock balance only when the
        ' lookup below returns a row.
        txt_stock.Text = dd_product.SelectedValue
        Dim da As SqlDataAdapter
        Dim ds As New DataSet
        ' The stock balance is always read for this one fixed depot.
        Dim depot_code As String = "CG"
        Dim con As New SqlConnection(PubVar.strCONN)
        Try
            da = New SqlDataAdapter(" SELECT A.balance, B.PACK_SIZE " & _
                        " FROM si_stock A, PRODUCT B " & _
                        " where A.prodcode = @prodcode and A.depot_code = @depot_code" & _
                        " AND A.PRODCODE = B.PRODCODE  " _
                             , con)
            da.SelectCommand.Parameters.AddWithValue("@prodcode", Me.dd_product.SelectedValue.ToString())
            da.SelectCommand.Parameters.AddWithValue("@depot_code", depot_code)
            da.Fill(ds)
            ' Only the first row is used: column 0 is the balance and column 1 the pack size,
            ' matching the SELECT order.
            If ds.Tables(0).Rows.Count > 0 Then
                Me.txt_stock.Text = ds.Tables(0).Rows(0).Item(0).ToString()
                Me.txt_pack_size.Text = ds.Tables(0).Rows(0).Item(1).ToString()

            Else
                MsgBox("No Record Found")
            End If


        Finally

        End Try


    End Sub
    Protected Sub DropdownCustomer()
        Dim con As New SqlConnection(PubVar.strCONN)
        con.Open()
        ' The typed length drives a prefix match; typing "AB" gives len 2, so LEFT(cust_name, 2)
        ' must equal "AB".
        Dim len As Integer = txt_cust_code.Text.Length
        Dim Src As String
        If Me.txt_cust_code.Text = "" Then
            Src = "SELECT cust_code, cust_name from si_customer " & _
                  "       ORDER BY cust_name "
        Else
            ' The display text appends the code in parentheses, so customers with the same name
            ' can be told apart.
            Src = "SELECT cust_code, (cust_name + ' (' + CUST_CODE + ')') AS CUST_NAME from si_customer " & _
                   "       where LEFT(cust_name, @len )  =  @cust_code " & _
                   "          ORDER BY cust_NAME "
        End If
        Dim cmd As New SqlCommand(Src, con)
        ' Both parameters are added in every case; the unfiltered query simply does not reference
        ' them.
        cmd.Parameters.AddWithValue("@len", len)
        cmd.Parameters.AddWithValue("@cust_code", txt_cust_code.Text)
        Dim UnSelected As New WebControls.ListItem()
        UnSelected.Text = "Select Customer"
        UnSelected.Value = "0"

        ' Clearing first stops repeated searches from piling up items, because
        ' AppendDataBoundItems keeps whatever is already in the list.
        Me.dd_customer.Items.Clear()
        Dim RS As SqlDataReader = cmd.ExecuteReader()
        Me.dd_customer.AppendDataBoundItems = True
        ' The placeholder with value "0" stays on top, above the bound customers.
        Me.dd_customer.Items.Add(UnSelected)

        Me.dd_customer.DataSource = RS
        Me.dd_customer.DataTextField = "CUST_NAME"
        Me.dd_customer.DataValueField = "CUST_CODE"

        ' DataBind reads the whole reader here, which is why the connection is closed only
        ' afterwards.
        Me.dd_customer.DataBind()
        con.Close()

    End Sub
    ''' <summary>
    ''' Fills the product list and resets the customer list to just its placeholder, so a customer
    ''' appears only after a search.
    ''' </summary>
    Protected Sub BindDropdown()
        Dim con As New SqlConnection(PubVar.strCONN)
        con.Open()
        Dim cmd As New SqlCommand("SELECT prodcode, prodname from product ORDER BY prodNAME ", con)
        Dim UnSelected As New WebControls.ListItem()
        UnSelected.Text = "Select Product"
        UnSelected.Value = "0"

        Me.dd_product.Items.Clear()
        Dim RS As SqlDataReader = cmd.ExecuteReader()


        Me.dd_product.AppendDataBoundItems = True
        Me.dd_product.Items.Add(UnSelected)

        Me.dd_product.DataSource = RS
        Me.dd_product.DataTextField = "prodname"
        Me.dd_product.DataValueField = "prodcode"

        Me.dd_product.DataBind()

        Dim UnSelected1 As New WebControls.ListItem()
        UnSelected1.Text = "Select Customer"
        UnSelected1.Value = "0"
        Me.dd_customer.Items.Clear()
        Me.dd_customer.AppendDataBoundItems = True
        Me.dd_customer.Items.Add(UnSelected1)
        con.Close()
    End Sub

    Protected Sub Insert(sender As Object, e As EventArgs) Handles Button1.Click
        Dim dt As DataTable = DirectCast(ViewState("Customers"), DataTable)
        ' Values are placed by position: the MPO text goes into Qty, the market text into Name and
        ' "ss" into TP.
        dt.Rows.Add(Me.txt_mpo.Text.Trim(), Me.txt_market.Text.Trim(), "ss")
        ViewState("Customers") = dt
        BindGrid()

        ' The inputs are cleared only after the grid has been rebound with the new row.
        txt_mpo.Text = String.Empty
        txt_market.Text = String.Empty

    End Sub

    Protected Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click

    End Sub
    Protected Sub btn_customer_name_click(sender As Object, e As EventArgs) Handles btn_search.Click
        DropdownCustomer()


    End Sub

    ''' <summary>
    ''' Reads the same query twice. The first pass totals approved collections, and the second walks
    ''' invoices by date, using up that total oldest first. Example: collections 150 and invoices of
    ''' 100 (40 days old) and 80 (20 days old); the first invoice is fully covered, leaving 50, and
    ''' the second is only partly covered, so the result is 20. The customer code is read from
    ''' txt_cust_code.
    ''' </summary>
    Public Function CreditDays(ByVal CustCode As String) As Integer
        Dim dr As SqlDataReader, CurrDays As Integer, FirstDueDays As Integer
        Dim ToDayDate As Date, InvDate As Date, TotalDueDays As Integer
        Dim CollAmt As Double, FirstDue As Double, CollAmtRem As Double
        Dim str As String
        ' UNION ALL takes its column names from the first SELECT, so collection amounts arrive as
        ' NET_VALUE and collection dates as INV_DATE, with TRN telling invoices (I) from payments
        ' (P). Only collections with a non-blank COL_APPRO and credit invoices from a fixed cutoff
        ' are included.
        str = "SELECT B.MIO_CODE, B.INO, B.NET_VALUE, B.INV_DATE, 'I' AS TRN " & _
              "            FROM SI_CUSTOMER A, SI_INV_MAIN B " & _
              "            Where a.CUST_CODE = b.CUST_CODE AND B.TRNSTATUS = 'I'  AND B.CREDIT_STATUS = 'Y' " & _
              "            AND CONVERT(CHAR(8),B.INV_DATE, 112) >= '20140801' and B.CUST_CODE = @cust_code " & _
              "            Union All " & _
              "         SELECT '' AS MIO_CODE, C.INO, C.AMOUNT, C.CDATE, 'P' AS TRN " & _
             "          FROM COLLECTION C " & _
                        "  WHERE LEN(RTRIM(ISNULL(c.COL_APPRO,''))) > 0 " & _
                          " and C.CUST_CODE = @cust_code " & _
              "           ORDER BY INV_DATE "

        Dim con As New SqlConnection(PubVar.strCONN)
        Dim cmd As New SqlCommand(str, con)
        cmd.Parameters.AddWithValue("@cust_code", txt_cust_code.Text)
        con.Open()
        dr = cmd.ExecuteReader()
        If dr.HasRows Then
            Do While dr.Read()
                ' The first pass only sums payments; invoices are handled in the second pass.
                If dr("trn") = "P" Then
                    CollAmt = CollAmt + Convert.ToDouble(dr("net_value"))
                End If
            Loop
        End If
        Dim FirstFifo As Boolean = False
        dr.Close()
        ' A data reader is forward-only, so the query is run again, and the first reader must be
        ' closed before a second can open on this connection.
        dr = cmd.ExecuteReader()
        If dr.HasRows Then
            Do While dr.Read()
                If dr("TRN") = "I" Then
                    InvDate = Convert.ToDateTime(dr("INV_DATE"))
                    ToDayDate = Now()
                    ' Whole days elapsed; part of a day is dropped.
                    CurrDays = ToDayDate.Subtract(InvDate).Days
                    TotalDueDays = TotalDueDays + ToDayDate.Subtract(InvDate).Days
                    If CollAmt > 0 Then
                        ' The invoice is fully paid: its value is taken out of the pool and its
                        ' days are removed from the running total, so it never counts as overdue.
                        If CollAmt >= Convert.ToDouble(dr("net_value")) Then
                            CollAmt = CollAmt - Convert.ToDouble(dr("net_value"))
                            CollAmtRem = Convert.ToDouble(dr("net_value"))
                            CurrDays = 0
                            TotalDueDays = TotalDueDays - ToDayDate.Subtract(InvDate).Days
                            FirstDue = 0
                        Else
                            ' The invoice is only partly paid: the unpaid part is added to
                            ' FirstDue and the pool goes negative, which routes every later
                            ' invoice to the Else branch.
                            CollAmtRem = CollAmt
                            FirstDue = FirstDue + (Convert.ToDouble(dr("net_value")) - CollAmt)
                            CollAmt = CollAmt - Convert.ToDouble(dr("net_value"))
                        End If
                    Else
                        ' Once the pool is used up, each later invoice counts in full as due.
                        CollAmt = 0
                        CollAmtRem = 0
                        FirstDue = FirstDue + Convert.ToDouble(dr("net_value"))
                    End If

                Else

                End If
                ' Only the first row with positive CurrDays is recorded. Payment rows keep the
                ' value from the previous invoice row, and a fully covered invoice sets it to 0,
                ' so covered invoices are passed over.
                If FirstFifo = False Then
                    If CurrDays > 0 Then
                        FirstFifo = True
                        FirstDueDays = CurrDays
                    End If
                End If
            Loop
            ' The function is assigned only when rows exist; otherwise it returns the Integer
            ' default of 0.
            CreditDays = FirstDueDays
        End If
        ' The same figure is also shown on the page, even when there were no rows.
        txt_last_due.Text = FirstDueDays
        dr.Close()
        con.Close()


    End Function

    Protected Sub btn_customer_search_Click(sender As Object, e As EventArgs) Handles btn_search.Click

        Dim conMONTH_CLOSE As New SqlConnection(PubVar.strCONN)
        Dim ConLast As New SqlConnection(PubVar.strCONN)
        Dim icmd As SqlCommand
        Dim icmdLast As SqlCommand
        Dim drM As SqlDataReader
        Dim drLast As SqlDataReader
        ' Convert.ToDateTime throws if txt_date1 does not hold a date.
        Dim AsOnDate As Date = Convert.ToDateTime(txt_date1.Text)
        Dim YM As String
        Dim str, CrStatus As String
        Dim block_amt As Double
        Dim AvaLimit As Double
        Dim SDDISC As Double
        Dim CreditDays1 As Integer
        ' The six-digit year-month text compares in date order, so a close mark for this month or
        ' any later month blocks invoicing.
        YM = AsOnDate.ToString("yyyyMM")
        str = " SELECT * FROM SI_MONTH_CLOSE_MARK WHERE YM >= @ym  "
        icmd = New SqlCommand(str, conMONTH_CLOSE)
        icmd.Parameters.AddWithValue("@ym", YM)
        conMONTH_CLOSE.Open()
        drM = icmd.ExecuteReader
        If drM.HasRows Then

            ScriptManager.RegisterStartupScript(Me.Page, Me.Page.GetType(), Guid.NewGuid().ToString(), "alert('Invoice Not Allowed, Already Month Close');", True)
            conMONTH_CLOSE.Close()
            Exit Sub
        End If


        conMONTH_CLOSE.Close()
        ' The same connection is reused for the customer lookup after the month-close reader is
        ' closed.
        str = "SELECT * FROM SI_CUSTOMER WHERE CUST_CODE = @cust_code "

        conMONTH_CLOSE.Open()
        icmd = New SqlCommand(str, conMONTH_CLOSE)
        icmd.Parameters.AddWithValue("@cust_code", txt_cust_code.Text)
        drM = icmd.ExecuteReader
        If drM.HasRows Then

            Do While drM.Read


                block_amt = Convert.ToDouble(drM("block_amt"))
                txt_name.Text = drM("cust_name")
                ' The two address lines are joined with no separator.
                txt_address.Text = drM("add1") + drM("add2")
                txt_market.Text = drM("mkt_code")

                txt_mpo_code.Text = drM("mio_code")

                txt_busi_type.Text = drM("busi_type")

                txt_inv_type.Text = drM("CUST_STATUS")
                txt_route.Text = drM("route_code")
                Dim Route As String = drM("route_code")
                ' A blank S_DISC is treated as 0.
                SDDISC = IIf(drM("S_DISC").ToString() = "", 0, drM("S_DISC"))
                ' Single-letter business types are shown as labels; any other code is left as
                ' stored.
                If txt_busi_type.Text = "R" Then txt_busi_type.Text = "Retail"
                If txt_busi_type.Text = "C" Then txt_busi_type.Text = "Clinic"
                If txt_busi_type.Text = "D" Then txt_busi_type.Text = "Doctor Cum Chemist"
                If txt_busi_type.Text = "H" Then txt_busi_type.Text = "Hospital"
                If txt_busi_type.Text = "I" Then txt_busi_type.Text = "Institution"
                If txt_busi_type.Text = "W" Then txt_busi_type.Text = "Whole Sale"

                ' The checkbox, not the customer record, decides credit or cash, and the limit and
                ' days are filled only for credit.
                If CheckBox1.Checked Then
                    txt_inv_type.Text = "Credit"
                    CrStatus = "Y"
                    txt_credit_limit.Text = drM("credit_amount")
                    txt_credit_days.Text = drM("credit_days")
                Else
                    txt_inv_type.Text = "Cash"
                    CrStatus = "N"

                End If

                If CrStatus = "Y" Then
                    ' CreditDays also writes txt_last_due as a side effect.
                    CreditDays1 = CreditDays(txt_cust_code.Text)
                    ' The result is one row: credit sales from a fixed cutoff, minus all approved
                    ' collections for the customer, each defaulting to 0 when there are none.
                    str = "SELECT ISNULL(SUM(B.NET_VALUE),0) as SALES_AMT, " & _
                        "        ISNULL((SELECT SUM(C.AMOUNT) FROM COLLECTION C WHERE LEN(RTRIM(ISNULL(c.COL_APPRO,''))) > 0 " & _
                       "and C.CUST_CODE = @cust_code   ),0.00) AS C_AMT " & _
               "       FROM SI_INV_MAIN B " & _
              "       WHERE b.CUST_CODE = @cust_code " & _
              "        AND B.TRNSTATUS = 'I' AND B.CREDIT_STATUS = 'Y' " & _
              "         AND CONVERT(CHAR(8),B.INV_DATE, 112) >= '20130801'  "

                    ConLast.Open()
                    icmdLast = New SqlCommand(str, ConLast)
                    icmdLast.Parameters.AddWithValue("@cust_code", txt_cust_code.Text)
                    drLast = icmdLast.ExecuteReader
                    If drLast.HasRows Then

                        Do While drLast.Read

                            Dim due As Double
                            due = Convert.ToDouble(drLast("SALES_AMT")) - Convert.ToDouble(drLast("C_AMT"))
                            txt_credit_dues.Text = due
                            ' The available limit is clamped at 0. With a limit of 10000 and 12500
                            ' due, 10000 - 12500 = -2500 gives 0 and raises the alert; with 4000
                            ' due it gives 6000.
                            AvaLimit = IIf(Convert.ToDouble(txt_credit_limit.Text) - due < 0, 0, Convert.ToDouble(txt_credit_limit.Text) - due)

                            txt_avai_limit.Text = AvaLimit
                            ' Only a zero available limit stops processing; any positive amount
                            ' lets the handler continue.
                            If CDbl(txt_avai_limit.Text) > 0 Then
                            Else

                                Try
                                    ' The format groups thousands and keeps two decimals, so 12500
                                    ' is shown as 12,500.00.
                                    ScriptManager.RegisterStartupScript(Me.Page, Me.Page.GetType(), Guid.NewGuid().ToString(), _
                                              "alert('Total Limit : ' + '" & Format(Convert.ToDouble(txt_credit_limit.Text), "##,###,##0.00") & "'   + ' ' + 'Total Due : ' + " & _
                                              "'" & Format(due, "##,###,##0.00") & "'  );", True)

                                Catch ex As Exception
                                    ScriptManager.RegisterStartupScript(Me.Page, Me.Page.GetType(), Guid.NewGuid().ToString(), "alert( '" + ex.ToString() + "' );", True)
                                End Try
                                ' Both connections are closed before leaving, because the normal
                                ' close calls below are skipped.
                                ConLast.Close()
                                drLast.Close()
                                conMONTH_CLOSE.Close()
                                Exit Sub
                            End If


                        Loop

                    End If
                    drLast.Close()
                    ConLast.Close()

                End If

            Loop

        Else
            ' Reached only when no customer row matches the typed code.
            MsgBox("Customer Not Found", MsgBoxStyle.Information, "Error")
            ScriptManager.RegisterStartupScript(Me.Page, Me.Page.GetType(), Guid.NewGuid().ToString(), "alert('Customer Not Found');", True)
            conMONTH_CLOSE.Close()
            Exit Sub
        End If

        conMONTH_CLOSE.Close()

    End Sub



    Protected Sub btn_search_Click(sender As Object, e As EventArgs) Handles btn_search.Click
        ' Nothing is calculated unless both a quantity and a stock value are present.
        If txt_qty.Text = "" Then Exit Sub
        If txt_stock.Text = "" Then Exit Sub
        Dim bq(10) As Object
        Dim fq(10) As Object

        Dim con As New SqlConnection(PubVar.strCONN)

        Dim i As Integer = 0

        Dim q As Double
        Dim f As Integer
        Dim str As String
        Try
            str = "SELECT * FROM SI_CUST_PRODUCT WHERE CUST_CODE = '' AND PRODCODE = '" & dd_product.SelectedValue & "'" & _
                   "        FROM PRODUCT B " & _
               "        where B.prodcode = @prodcode    "
            Dim cmd0 As New SqlCommand(str, con)

        Catch ex As Exception

        End Try

        Try
            ' A stale count from an earlier search is cleared; text that is not numeric throws here
            ' and is reported by the Catch.
            Me.Text3.Text = ""
            q = txt_qty.Text
            str = "SELECT B.BQ1, B.BQ2, B.BQ3, B.BQ4, B.BQ5, B.BQ6, B.BQ7, B.BQ8, B.BQ9, B.BQ10, " & _
                "            B.FQ1, B.FQ2, B.FQ3, B.FQ4, B.FQ5, B.FQ6, B.FQ7, B.FQ8, B.FQ9, B.FQ10 " & _
                "        FROM PRODUCT B " & _
                "        where B.prodcode = @prodcode    "
            Dim cmd As New SqlCommand(str, con)

            cmd.Parameters.AddWithValue("@prodcode", Me.dd_product.SelectedValue)

            con.Open()
            Dim dr As SqlDataReader = cmd.ExecuteReader()

            ' Every slab starts at 0, so a product with no row gives no free quantity.
            For i = 0 To 9
                bq(i) = 0
                fq(i) = 0
            Next
            Dim indexBins As Integer = 0
            If dr.HasRows Then
                Do While dr.Read()
                    ' Slot indexBins holds slab BQ(indexBins + 1) and FQ(indexBins + 1); a slab
                    ' stored as 0 is skipped by the bq > 0 test.
                    For indexBins = 0 To 9
                        ' Slab values are kept as text and compared and divided as numbers further
                        ' down by late binding.
                        bq(indexBins) = dr("BQ" & indexBins + 1).ToString()
                        fq(indexBins) = dr("FQ" & indexBins + 1).ToString()
                    Next
                Loop
            Else
                Console.WriteLine("No rows found.")
            End If
            con.Close()

            ' Works greedily from slab 10 down to slab 1, giving the free quantity for each whole
            ' multiple and carrying the remainder on. Example: BQ2=50 with FQ2=6 and BQ1=10 with
            ' FQ1=1, for q=125; slab 2 gives 2*6=12 and leaves 25, and slab 1 gives 2*1=2 and
            ' leaves 5, so Text3 shows 14.
            For ji As Integer = 9 To 0 Step -1

                If bq(ji) > 0 Then
                    If q >= bq(ji) Then
                        f = f + (Int(q / bq(ji)) * fq(ji))
                        q = q Mod bq(ji)
                        Me.Text3.Text = f

                    End If
                End If
                If ji < 0 Then
                    Exit For
                End If
                ' Stops as soon as the quantity is fully used up by slabs.
                If q = 0 Then
                    Exit For
                End If

            Next
        Catch ex As Exception
            ' Errors such as non-numeric quantity text end up here.
            MsgBox(ex.Message)

        Finally
        End Try


    End Sub


End Class
