' Builds an invoice-entry page that fills product and customer lists, shows a product's stock,
' checks a customer's month-close and credit state, and works out free quantity from a product's
' tiers. Page_Load runs once per visit: it sets the shared connection string in PubVar, creates an
' empty 12-column item table in ViewState, and binds the grid and product list. Later postbacks
' read that connection string and that ViewState table. The btn_search click runs three handlers
' (customer list, customer lookup, free-quantity calculation), and the Button1 click runs two.
Imports System.Data
Imports System.Data.SqlClient
Imports System.Web.UI
Imports System.Web.UI.WebControls

Public Class INVOICE_EVVENEX
    Inherits System.Web.UI.Page
    ''' <summary>
    ''' Setup runs only on the first request, so dates typed by the user and the item table in
    ''' ViewState survive postbacks and are not reset.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        If Not IsPostBack Then
            PubVar.sDBN = "SQLEXPRESS"
            ' Every other method in this page opens connections with PubVar.strCONN, and this page
            ' assigns it only here, so the handlers rely on this first load having run.
            PubVar.strCONN = "Server=.\" & PubVar.sDBN & " ;Database=ERP ; User id = " & WebConfigurationManager.AppSettings("DbUser") & "; password = " & WebConfigurationManager.AppSettings("DbPassword") & ";"

            ' The first date defaults to today and the second to the next day; the customer lookup
            ' later parses the first one to check month close.
            txt_date1.Text = Date.Today
            txt_date2.Text = DateAdd(DateInterval.Day, 1, Date.Today)
            'Lets assume  a table variable 
            Dim dtProducts As New DataTable()

            'add the columns to datatable
            dtProducts.Columns.AddRange(New DataColumn(11) {New DataColumn("Qty"), New DataColumn("Name"),
            New DataColumn("TP"), New DataColumn("Trade Price"), New DataColumn("Disc"), New DataColumn("Vat Value"),
             New DataColumn("Net Value"), New DataColumn("B_Qty"), New DataColumn("F_Rate"),
            New DataColumn("Vat"), New DataColumn("Stock"), New DataColumn("N_Disc")})

            'store the table in viewstate
            ViewState("Customers") = dtProducts

            'Bind the gridview with the empty datatable
            BindGrid()
            ' BindDropdown also resets the customer list to its placeholder, so the page starts
            ' with no customer choices until a search is run.
            BindDropdown()
        End If

    End Sub

    ''' <summary>
    ''' Rebinds the grid from the ViewState table, so any row added to that table shows only after
    ''' this call.
    ''' </summary>
    Protected Sub BindGrid()
        GridView1.DataSource = DirectCast(ViewState("Customers"), DataTable)
        GridView1.DataBind()
    End Sub

    ''' <summary>
    ''' Looks up the selected product's stock balance and pack size for one fixed depot and shows
    ''' them in the text boxes.
    ''' </summary>
    Protected Sub ddlProduct_SelectedIndexChanged(sender As Object, e As EventArgs) Handles dd_product.SelectedIndexChanged
          ' If the query below returns no row, txt_stock is left holding this product code.
          txt_stock.Text = dd_product.SelectedValue

        Dim ds2 As DataSet = New DataSet()
        Dim sDcode As String

        ' The depot is fixed, so stock is always read for this single depot code, whatever the
        ' customer or user.
        sDcode = "CG"
        Using con As New SqlConnection(PubVar.strCONN)
            Dim sda As SqlDataAdapter = New SqlDataAdapter(" SELECT A.balance, B.PACK_SIZE 
        FROM si_stock A, PRODUCT B 
        where A.prodcode = @prodcode and A.depot_code = @depot_code 
        AND A.PRODCODE = B.PRODCODE  ", con)
            sda.SelectCommand.Parameters.AddWithValue("@prodcode", dd_product.SelectedValue)
            sda.SelectCommand.Parameters.AddWithValue("@depot_code", sDcode)
            sda.Fill(ds2)
            ' Only the first row is used: column 0 is the balance and column 1 is PACK_SIZE, in
            ' the order of the SELECT.
            If ds2.Tables(0).Rows.Count > 0 Then
                txt_stock.Text = ds2.Tables(0).Rows(0)(0).ToString()
                txt_pack_size.Text = ds2.Tables(0).Rows(0)(1).ToString()
            Else
                MsgBox("No Record Found")
            End If
        End Using


    End Sub

    ''' <summary>
    ''' Reloads the customer list, either with all customers or only those whose name starts with
    ''' the text in txt_cust_code.
    ''' </summary>
    Protected Sub DropdownCustomer()

    
        Dim con_cust As New SqlConnection(PubVar.strCONN)
        Dim cmd_cust As SqlCommand
        Dim reader_cust As SqlDataReader
        Dim li_cust As ListItem
        Dim sStr As String
        Dim iLen As Integer

        con_cust.Open()

        iLen = txt_cust_code.Text.Length

        ' With text "ABC", iLen is 3 and the filter becomes LEFT(cust_name, '3') = 'ABC', a prefix
        ' match; the shown name then gets the code appended, as "name (code)".
        If txt_cust_code.Text = "" Then
            sStr = "SELECT cust_code, cust_name from si_customer" &
         " ORDER BY cust_name "
        Else
            sStr = "SELECT cust_code, (cust_name + ' (' + CUST_CODE + ')') AS CUST_NAME " &
                "from si_customer       " &
                " where LEFT(cust_name, '" & iLen & "' )  =  @cust_name " &
        "          ORDER BY cust_NAME "

        End If

      
        ' The parameter is added in both branches, but only the filtered query uses @cust_name.
        cmd_cust = New SqlCommand(sStr, con_cust)
        cmd_cust.Parameters.AddWithValue("@cust_name", txt_cust_code.Text)
        ' populate the list item control with the default value
        li_cust = New ListItem()
        li_cust.Text = "Select Customer"
        li_cust.Value = "0"

        ' Clear the contents of the drop down list control
        dd_customer.Items.Clear()
        ' execute the sql command
        reader_cust = cmd_cust.ExecuteReader()

        ' now populate the drop down list control
        dd_customer.AppendDataBoundItems = True
        ' Items are cleared first and AppendDataBoundItems is set, so the "Select Customer" item
        ' with value "0" stays at the top and bound rows follow it without repeating earlier ones.
        dd_customer.Items.Add(li_cust)
        dd_customer.DataSource = reader_cust
        dd_customer.DataTextField = "CUST_NAME"
        dd_customer.DataValueField = "CUST_CODE"
        dd_customer.DataBind()
        con_cust.Close()
    End Sub

    ''' <summary>
    ''' Fills the product list from PRODUCT ordered by name, with a "Select Product" item of value
    ''' "0" first, then empties the customer list except for its placeholder.
    ''' </summary>
    Protected Sub BindDropdown()
        Dim con As New SqlConnection(PubVar.strCONN)
        Dim cmd As SqlCommand
        Dim reader As SqlDataReader
        Dim li As ListItem
        con.Open()
        cmd = New SqlCommand("SELECT prodcode, prodname from product" &
         " ORDER BY prodNAME ", con)
        ' populate the list item control with the default value
        li = New ListItem()
        li.Text = "Select Product"
        li.Value = "0"

        ' Clear the contents of the drop down list control
        dd_product.Items.Clear()
        ' execute the sql command
        reader = cmd.ExecuteReader()

        ' now populate the drop down list control
        dd_product.AppendDataBoundItems = True
        dd_product.Items.Add(li)
        dd_product.DataSource = reader
        dd_product.DataTextField = "prodname"
        dd_product.DataValueField = "prodcode"
        dd_product.DataBind()

     
        Dim cli As ListItem


        ' populate the list item control with the default value
        cli = New ListItem()
        cli.Text = "Select Customer"
        cli.Value = "0"


        ' The customer list is left holding only its placeholder here; DropdownCustomer fills it
        ' later from a search.
        dd_customer.Items.Clear()

        ' now populate the drop down list control
        dd_customer.AppendDataBoundItems = True
        dd_customer.Items.Add(cli)

        con.Close()
    End Sub


    ''' <summary>
    ''' Adds one row to the ViewState item table from the two inputs plus a fixed third value, saves
    ''' the table back and rebinds the grid. Rows.Add fills the leading columns in order (Qty, Name,
    ''' TP), and the other nine columns stay DBNull.
    ''' </summary>
    Protected Sub Insert(sender As Object, e As EventArgs) Handles Button1.Click

        ' insert data into the table
        'First fetch the data table from viewstate
        Dim dtCustomers As DataTable = DirectCast(ViewState("Customers"), DataTable)

        'add new row to table
        dtCustomers.Rows.Add(txt_mpo.Text.Trim(), txt_market.Text.Trim(), "ss")

        'store table in viewstate for future use
        ViewState("Customers") = dtCustomers

        'Bind the gridview
        BindGrid()

        'Clear the inputs
        txt_mpo.Text = String.Empty
        txt_market.Text = String.Empty
    End Sub

    ''' <summary>
    ''' Button1.Click also runs Insert; this handler adds no work of its own.
    ''' </summary>
    Protected Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click

    End Sub

    ''' <summary>
    ''' btn_search.Click is wired to this method, btn_customer_search_Click and btn_search_Click, so
    ''' one click reloads the customer list, looks up the customer and computes free quantity.
    ''' </summary>
    Protected Sub btn_customer_name_click(sender As Object, e As EventArgs) Handles btn_search.Click
        DropdownCustomer()
    End Sub

    ''' <summary>
    ''' Loads a customer by code, fills the detail fields, and for credit sales works out the
    ''' outstanding due and available limit. It stops early if the invoice month is already closed,
    ''' the customer is missing, or no credit is left.
    ''' </summary>
    Protected Sub btn_customer_search_Click(sender As Object, e As EventArgs) Handles btn_search.Click
        Dim con_cust As New SqlConnection(PubVar.strCONN)
        Dim con_due As New SqlConnection(PubVar.strCONN)
        Dim cmd_cust As SqlCommand
        Dim cmd_due As SqlCommand
        Dim dr_cust As SqlDataReader
        Dim dr_due As SqlDataReader
        Dim str_cust As String
        Dim str_cr_status As String
        Dim db_block_amt As Double
        Dim str_route As String
        Dim db_s_disc As Double

        Dim dDATE As Date = Convert.ToDateTime(txt_date1.Text)
        ' The fixed-width yyyyMM form makes the string comparison YM >= sYm follow month order, so
        ' any close mark in this month or a later one blocks the invoice.
        Dim sYm As String = dDATE.ToString("yyyyMM")

        str_cust = " SELECT * FROM SI_MONTH_CLOSE_MARK WHERE YM >= '" & sYm & "'  "
        cmd_cust = New SqlCommand(str_cust, con_cust)

        con_cust.Open()

        dr_cust = cmd_cust.ExecuteReader()

        If dr_cust.HasRows = True Then

            ScriptManager.RegisterStartupScript(Page, Page.GetType(), Guid.NewGuid().ToString(), "alert('Invoice Not Allowed, Already Month Close');", True)
            con_cust.Close()
            Exit Sub
        End If
        con_cust.Close()

        str_cust = "SELECT * FROM SI_CUSTOMER WHERE CUST_CODE = @cust_code "

        con_cust.Open()

        cmd_cust = New SqlCommand(str_cust, con_cust)
        cmd_cust.Parameters.AddWithValue("@cust_code", txt_cust_code.Text)

        dr_cust = cmd_cust.ExecuteReader()

        ' The customer code is expected to be unique, so the loop normally runs once; a second row
        ' would overwrite the fields.
        If dr_cust.HasRows = True Then


            While dr_cust.Read

                db_block_amt = Convert.ToDouble(dr_cust("block_amt"))

                txt_name.Text = dr_cust("cust_name")
                txt_address.Text = dr_cust("add1") + dr_cust("add2")

                txt_market.Text = dr_cust("mkt_code")
                txt_mpo_code.Text = dr_cust("mio_code")
                txt_busi_type.Text = dr_cust("busi_type")
                txt_inv_type.Text = dr_cust("CUST_STATUS")
                txt_route.Text = dr_cust("route_code")
                str_route = dr_cust("route_code")
                ' A blank S_DISC becomes 0.
                db_s_disc = IIf(dr_cust("S_DISC").ToString = "", 0, dr_cust("S_DISC"))


                ' Single-letter business types become readable names; any other code is shown as
                ' stored.
                If txt_busi_type.Text = "R" Then
                    txt_busi_type.Text = "Retail"
                End If

                If txt_busi_type.Text = "C" Then
                    txt_busi_type.Text = "Clinic"
                End If

                If txt_busi_type.Text = "D" Then
                    txt_busi_type.Text = "Doctor Cum Chemist"
                End If

                If txt_busi_type.Text = "H" Then
                    txt_busi_type.Text = "Hospital"
                End If


                If txt_busi_type.Text = "I" Then
                    txt_busi_type.Text = "Institution"
                End If

                If txt_busi_type.Text = "W" Then
                    txt_busi_type.Text = "Whole Sale"
                End If


                ' The checkbox, not the customer's stored status, decides credit or cash. The
                ' credit limit is filled only on the credit path, which is the only path that
                ' later parses it.
                If CheckBox1.Checked = True Then
                    txt_inv_type.Text = "Credit"
                    str_cr_status = "Y"

                    txt_credit_limit.Text = dr_cust("credit_amount")
                    txt_credit_days.Text = dr_cust("credit_days")

                Else
                    txt_inv_type.Text = "Cash"
                    str_cr_status = "N"
                End If

                If str_cr_status = "Y" Then

                    Dim db_avai_limit As Double
                    Dim db_due As Double

                    ' Due is the total net value of this customer's issued credit invoices from a
                    ' fixed start onward, minus all of the customer's collections that have a
                    ' non-blank approval mark. ISNULL makes both totals 0 when nothing matches.
                    str_cust = "SELECT ISNULL(SUM(B.NET_VALUE),0) as SALES_AMT,
        ISNULL((SELECT SUM(C.AMOUNT) FROM COLLECTION C WHERE LEN(RTRIM(ISNULL(c.COL_APPRO,''))) > 0 and C.CUST_CODE = @cust_code" &
        "   ),0.00) AS C_AMT
       FROM SI_INV_MAIN B 
      WHERE b.CUST_CODE = @cust_code" &
      "        AND B.TRNSTATUS = 'I' AND B.CREDIT_STATUS = 'Y' 
        AND CONVERT(CHAR(8),B.INV_DATE, 112) >= '20130801'  "

                    con_due.Open()


                    cmd_due = New SqlCommand(str_cust, con_due)
                    cmd_due.Parameters.AddWithValue("@cust_code", txt_cust_code.Text)

                    dr_due = cmd_due.ExecuteReader()

                    If dr_due.HasRows Then

                        While dr_due.Read

                            ' Example: sales 62,000 and approved collections 20,000 give a due of
                            ' 42,000; with a limit of 50,000 the available limit is 8,000, and a
                            ' due above the limit gives 0, never a negative value.
                            db_due = Convert.ToDouble(dr_due("SALES_AMT")) - Convert.ToDouble(dr_due("C_AMT"))
                            txt_credit_dues.Text = db_due
                            db_avai_limit = IIf(Convert.ToDouble(txt_credit_limit.Text) - db_due < 0, 0, Convert.ToDouble(txt_credit_limit.Text) - db_due)
                            txt_avai_limit.Text = db_avai_limit

                            ' A positive available limit lets processing go on. At zero, the limit
                            ' and due are shown in an alert and the method returns at once.
                            If CDbl(txt_avai_limit.Text) > 0 Then


                            Else
                                Try
                                    ScriptManager.RegisterStartupScript(Page, Page.GetType(), Guid.NewGuid().ToString(), "alert('Total Limit : ' + '" & Format(Convert.ToDouble(txt_credit_limit.Text), "##,###,##0.00") & "'" _
                                                                       & "   + ' ' + 'Total Due : ' + '" & Format(db_due, "##,###,##0.00") & "'  );", True)

                                Catch ex As Exception

                                End Try
                                con_due.Close()
                                dr_due.Close()
                                con_cust.Close()

                                Exit Sub

                            End If
                        End While

                    End If
                    dr_due.Close()
                    con_due.Close()


                End If

            End While


        Else
            MsgBox("Customer Not Found", MsgBoxStyle.Information, "Error")
            ScriptManager.RegisterStartupScript(Page, Page.GetType(), Guid.NewGuid().ToString(), "alert('Customer Not Found');", True)
            con_cust.Close()
            Exit Sub

        End If
        con_cust.Close()
    End Sub

    ''' <summary>
    ''' Works out free quantity for the ordered quantity from the product's ten buy/free tiers,
    ''' taking the largest tiers first, and shows it in Text3. It does nothing when the quantity or
    ''' stock box is empty.
    ''' </summary>
    Protected Sub btn_search_Click(ByVal sender As Object, e As EventArgs) Handles btn_search.Click

        If txt_qty.Text = "" Then
            Exit Sub
        End If
        If txt_stock.Text = "" Then
            Exit Sub
        End If
        ' The arrays have 11 slots; only indices 0 to 9 are used, one per tier.
        Dim QTY() As Object = New Object(10) {}
        Dim FREE() As Object = New Object(10) {}
        Dim nTot As Integer
        Dim sStr As String
        Dim cmdCustProduct As SqlCommand

        Dim sqlConn As New SqlConnection(PubVar.strCONN)

        Dim qty1 As Double

        Try

            sStr = "SELECT * FROM SI_CUST_PRODUCT WHERE CUST_CODE = '' AND PRODCODE = @prodcode
        FROM PRODUCT B 
        where B.prodcode = @prodcode   
         "


            cmdCustProduct = New SqlCommand(sStr, sqlConn)

        Catch ex As Exception

        End Try

        Try
            ' A stale count from an earlier search is cleared; a non-numeric quantity throws here
            ' and is reported by the Catch.
            Text3.Text = ""
            qty1 = txt_qty.Text
            sStr = "SELECT B.BQ1, B.BQ2, B.BQ3, B.BQ4, B.BQ5, B.BQ6, B.BQ7, B.BQ8, B.BQ9, B.BQ10, 
                    B.FQ1, B.FQ2, B.FQ3, B.FQ4, B.FQ5, B.FQ6, B.FQ7, B.FQ8, B.FQ9, B.FQ10
            FROM PRODUCT B 
        where B.prodcode = @prodcode   
         "


            Dim cmd As SqlCommand = New SqlCommand(sStr, sqlConn)

            cmd.Parameters.AddWithValue("@prodcode", dd_product.SelectedValue)

            sqlConn.Open()

            Dim dr As SqlDataReader = cmd.ExecuteReader()
            Dim i As Integer
            Dim j As Integer

            ' Tiers start at 0, so if the product has no row, every tier is skipped and no free
            ' quantity is shown.
            For i = 0 To 9
                QTY(i) = 0
                FREE(i) = 0
            Next

            j = 0

            If dr.HasRows Then
                While dr.Read

                    ' Tier j is loaded from BQ(j + 1) and FQ(j + 1). A second row would
                    ' overwrite them.
                    For j = 0 To 9
                        QTY(j) = dr("BQ" & j + 1).ToString()
                        FREE(j) = dr("FQ" & j + 1).ToString()
                    Next

                End While
            Else
                Console.WriteLine("No rows found.")
            End If

            sqlConn.Close()

            ' Example: tiers 10→1 and 50→6 with qty 65. The 50 tier gives 1×6 = 6 and leaves 15;
            ' the 10 tier adds 1×1 and leaves 5, so Text3 shows 7. Tiers with a buy quantity of 0
            ' are skipped.
            For k = 9 To 0 Step -1
                If QTY(k) > 0 Then
                    If qty1 >= QTY(k) Then

                        nTot = nTot + (Int(qty1 / QTY(k)) * FREE(k))
                        qty1 = qty1 Mod QTY(k)

                        Text3.Text = nTot
                    End If
                End If
                ' Once the quantity is used up exactly, smaller tiers could add nothing, so the
                ' loop stops.
                If qty1 = 0 Then
                    Exit For
                End If
            Next

        Catch ex As Exception
            ' Any failure, such as a non-numeric quantity or a database error, ends the
            ' calculation and leaves Text3 cleared or partly updated.
            MsgBox(ex.Message)
            Exit Sub

        Finally


        End Try

    End Sub

End Class
