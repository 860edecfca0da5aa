Imports Cylaza.Mediware.CAS.Domain
Imports Cylaza.Mediware.CAS.Core
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports System.Web.Services

Partial Class BloodBank_BloodBankBulkSale
    Inherits System.Web.UI.Page
    ''' <summary>
    ''' One helper serves the whole page. It parses and formats dd/MM/yyyy dates, queues client
    ''' script calls through RunScript and writes log entries.
    ''' </summary>
    Private _genfun As New GenFunction
    ''' <summary>
    ''' The first request sets the search start date and fills the sale list. Each postback only
    ''' queues the client NewCal() call, and the list keeps its rendered state.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        If Not IsPostBack Then
            ' The default search start is one year before today's date, with the time part
            ' dropped.
            txtStDate.Value = _genfun.GetDateString(System.DateTime.Now.Date.AddYears(-1), "dd/MM/yyyy")
            LoadRepeater()
        Else
            _genfun.RunScript(Me, "NewCal();", False)
        End If
    End Sub

    ''' <summary>
    ''' Fills the master list with one row per sale and empties the bag-entry grid. Binding an empty
    ''' table still renders the grid's footer, which holds the inputs that AddRow and ClearRow read.
    ''' Search, first load and a successful save all call this.
    ''' </summary>
    Private Sub LoadRepeater()
        Dim _startDate As New System.DateTime
        ' The start date is parsed from the text box as dd/MM/yyyy, so the same format must reach
        ' it from the client.
        _genfun.ConvertToDate(txtStDate.Value, _startDate, "dd/MM/yyyy")
        Dim blbBll As New BloodBankBLL
        ' The list has item-level rows: ViewRow reads BagNo, Volume and other bag columns from
        ' this same call. For that reason the rows are collapsed below before they are shown as
        ' sales.
        Dim _dtList As DataTable = blbBll.GetBulkSaleList(_startDate, Session("HoCode"))
        ' If the business layer returns Nothing, both repeaters keep whatever they were last bound
        ' to.
        If IsNothing(_dtList) Then
            Exit Sub
        End If

        Dim _distinctTable As DataTable
        ' BSC_SLNO is part of the distinct key. Two sales with the same technician, supplier,
        ' remarks and date therefore stay separate rows. A sale with three bags gives three list
        ' rows but one master row.
        Dim _columns() As String = {"LTC_DESC", "SUPPLIERNAME", "BSC_REMARKS", "BSD_SDATE", "BSC_SLNO"}
        Dim view As DataView = New DataView(_dtList)
        _distinctTable = view.ToTable(True, _columns)

        RptMasterData.DataSource = _distinctTable
        RptMasterData.DataBind()


        Dim _dtItemEmpty As New DataTable
        RptItemDetails.DataSource = _dtItemEmpty
        RptItemDetails.DataBind()
    End Sub


    ''' <summary>
    ''' The bag grid keeps no server-side table; each row's values live in its hidden fields. AddRow
    ''' and DeleteRow rebuild a DataTable from those fields and rebind it. EditRow and ClearRow only
    ''' change the footer inputs. The column names match the hidden-field suffixes and the item
    ''' columns that ViewRow binds.
    ''' </summary>
    Protected Sub RptItemDetails_ItemCommand(source As Object, e As RepeaterCommandEventArgs) Handles RptItemDetails.ItemCommand
        Try
            Dim _dtItems As New DataTable
            Dim _drItem As DataRow
            Dim i As Integer

            _dtItems.Columns.Add("BagNo")
            _dtItems.Columns.Add("Type")
            _dtItems.Columns.Add("ExpDate")
            _dtItems.Columns.Add("Volume")
            _dtItems.Columns.Add("ExpDays")
            _dtItems.Columns.Add("ItemSlno")
            _dtItems.Columns.Add("Saved")
            _dtItems.Columns.Add("Removed")

            Select Case e.CommandName
                Case "AddRow"
                    ' The footer is the repeater's last child control. Its first control is used
                    ' as the starting point for finding footer inputs, and every command does the
                    ' same.
                    Dim _repCount As Integer = RptItemDetails.Controls.Count
                    Dim _ctrl As Control = RptItemDetails.Controls(_repCount - 1).Controls(0)
                    ' Both the hidden bag number and the visible text must be non-empty. Text
                    ' typed into the box without a bag being chosen is rejected.
                    If DirectCast(_ctrl.FindControl("hidFooterBagNo"), HtmlInputHidden).Value = "" Or DirectCast(_ctrl.FindControl("txtFooterBagNo"), HtmlInputText).Value = "" Then
                        _genfun.RunScript(Me, "ShowError('Warning','Please select a blood bag');", False)
                        CType(_ctrl.FindControl("txtFooterBagNo"), HtmlInputText).Focus()
                        Exit Sub
                    End If
                    _ctrl = Nothing
                    ' Every existing item is copied back, including rows hidden as removed. A
                    ' saved row marked Removed=1 therefore keeps being posted until the next save.
                    For i = 0 To RptItemDetails.Items.Count - 1
                        With RptItemDetails
                            _drItem = _dtItems.NewRow
                            _drItem("BagNo") = DirectCast(.Items(i).FindControl("hidBagNo"), HtmlInputHidden).Value
                            _drItem("Type") = DirectCast(.Items(i).FindControl("hidType"), HtmlInputHidden).Value
                            Dim _expiryDate As New Date
                            ' The expiry date travels as dd/MM/yyyy text in the hidden field and
                            ' is parsed back to a Date for the table.
                            _genfun.ConvertToDate(DirectCast(.Items(i).FindControl("hidExpDate"), HtmlInputHidden).Value, _expiryDate, "dd/MM/yyyy")
                            _drItem("ExpDate") = _expiryDate
                            _drItem("Volume") = DirectCast(.Items(i).FindControl("hidVolume"), HtmlInputHidden).Value
                            _drItem("ExpDays") = DirectCast(.Items(i).FindControl("hidExpDays"), HtmlInputHidden).Value
                            _drItem("ItemSlno") = DirectCast(.Items(i).FindControl("hidItemSlno"), HtmlInputHidden).Value
                            _drItem("Saved") = DirectCast(.Items(i).FindControl("hidSaved"), HtmlInputHidden).Value
                            _drItem("Removed") = DirectCast(.Items(i).FindControl("hidRemoved"), HtmlInputHidden).Value
                            _dtItems.Rows.Add(_drItem)
                        End With
                    Next
                    With RptItemDetails.Controls(RptItemDetails.Controls.Count - 1).Controls(0)
                        ' In edit mode a footer ItemSlno that matches an existing row selects that
                        ' row, which is then overwritten in place, and the mode is cleared.
                        ' Otherwise a bag number already in the grid is refused. Any other case
                        ' starts a new row flagged as not saved and not removed.
                        If _dtItems.Select("ItemSlno='" & DirectCast(.FindControl("hidFooterItemSlno"), HtmlInputHidden).Value & "'").Count <> 0 And hdnMode.Value = "E" Then
                            hdnMode.Value = ""
                            _drItem = _dtItems.Select("ItemSlno='" & DirectCast(.FindControl("hidFooterItemSlno"), HtmlInputHidden).Value & "'").FirstOrDefault
                        ElseIf _dtItems.Select("BagNo='" & DirectCast(.FindControl("hidFooterBagNo"), HtmlInputHidden).Value & "'").Count <> 0 Then
                            _genfun.RunScript(Me, "ShowError('Warning','Bag already added');", False)
                            CType(.FindControl("txtFooterBagNo"), HtmlInputText).Focus()
                            Exit Sub
                        Else
                            ' A new row gets no ItemSlno here. Only rows that come from a stored
                            ' sale carry one.
                            _drItem = _dtItems.NewRow
                            _drItem("Saved") = 0
                            _drItem("Removed") = 0
                        End If
                        _drItem("BagNo") = DirectCast(.FindControl("hidFooterBagNo"), HtmlInputHidden).Value
                        _drItem("Type") = CType(.FindControl("txtFooterType"), HtmlInputText).Value
                        Dim _expiryDate As New Date
                        _genfun.ConvertToDate(CType(.FindControl("txtFooterExpDate"), HtmlInputText).Value, _expiryDate, "dd/MM/yyyy")

                        _drItem("ExpDate") = _expiryDate
                        _drItem("Volume") = CType(.FindControl("txtFooterVolume"), HtmlInputText).Value
                        _drItem("ExpDays") = CType(.FindControl("txtFooterDaystoexp"), HtmlInputText).Value

                        ' By this point an edited row already holds the footer bag number, so it
                        ' matches itself and is not added twice. Only a freshly created row with a
                        ' new bag number is added.
                        If _dtItems.Select("BagNo='" & DirectCast(.FindControl("hidFooterBagNo"), HtmlInputHidden).Value & "'").Count = 0 Then
                            _dtItems.Rows.Add(_drItem)
                        End If
                    End With
                    ' After rebinding, ItemDataBound hides rows with Removed=1, and the footer
                    ' inputs are rendered again from the footer template.
                    _dtItems.AcceptChanges()
                    RptItemDetails.DataSource = _dtItems
                    RptItemDetails.DataBind()
                ' Edit copies the chosen row into the footer and sets hdnMode to "E". The grid is
                ' not rebound and keeps its rendered rows. A later AddRow writes the footer values
                ' back into the row whose ItemSlno matches.
                Case "EditRow"
                    hdnMode.Value = "E"
                    With RptItemDetails
                        _dtItems.Clear()
                        For i = 0 To RptItemDetails.Items.Count - 1
                            ' The row is matched by comparing CommandArgument with its hidden
                            ' ItemSlno, and the loop stops at the first match.
                            If e.CommandArgument = DirectCast(.Items(i).FindControl("hidItemSlno"), HtmlInputHidden).Value Then
                                Dim _ctrl As Control = RptItemDetails.Controls(RptItemDetails.Controls.Count - 1).Controls(0)
                                CType(_ctrl.FindControl("txtFooterBagNo"), HtmlInputText).Value = DirectCast(RptItemDetails.Items(i).FindControl("hidBagNo"), HtmlInputHidden).Value
                                DirectCast(_ctrl.FindControl("hidFooterBagNo"), HtmlInputHidden).Value = DirectCast(RptItemDetails.Items(i).FindControl("hidBagNo"), HtmlInputHidden).Value
                                CType(_ctrl.FindControl("txtFooterType"), HtmlInputText).Value = DirectCast(RptItemDetails.Items(i).FindControl("hidType"), HtmlInputHidden).Value.Trim
                                CType(_ctrl.FindControl("txtFooterExpDate"), HtmlInputText).Value = DirectCast(RptItemDetails.Items(i).FindControl("hidExpDate"), HtmlInputHidden).Value
                                CType(_ctrl.FindControl("txtFooterVolume"), HtmlInputText).Value = DirectCast(RptItemDetails.Items(i).FindControl("hidVolume"), HtmlInputHidden).Value
                                CType(_ctrl.FindControl("txtFooterDaystoexp"), HtmlInputText).Value = DirectCast(RptItemDetails.Items(i).FindControl("hidExpDays"), HtmlInputHidden).Value
                                DirectCast(_ctrl.FindControl("hidFooterItemSlno"), HtmlInputHidden).Value = DirectCast(RptItemDetails.Items(i).FindControl("hidItemSlno"), HtmlInputHidden).Value
                                _ctrl = Nothing
                                Exit For
                            End If
                        Next
                    End With
                ' Delete rebuilds the grid without the chosen row unless that row is already
                ' saved. A saved row is kept and flagged Removed=1, so it is hidden but still sent
                ' on save. For example, deleting an unsaved row drops it, while deleting a saved
                ' row only hides it.
                Case "DeleteRow"
                    With RptItemDetails
                        _dtItems.Clear()
                        For i = 0 To RptItemDetails.Items.Count - 1
                            If e.CommandArgument <> (DirectCast(.Items(i).FindControl("hidItemSlno"), HtmlInputHidden).Value) Or DirectCast(.Items(i).FindControl("hidSaved"), HtmlInputHidden).Value = 1 Then
                                _drItem = _dtItems.NewRow
                                _drItem("BagNo") = DirectCast(.Items(i).FindControl("hidBagNo"), HtmlInputHidden).Value
                                _drItem("Type") = DirectCast(.Items(i).FindControl("hidType"), HtmlInputHidden).Value
                                Dim _expiryDate As New Date
                                _genfun.ConvertToDate(DirectCast(.Items(i).FindControl("hidExpDate"), HtmlInputHidden).Value, _expiryDate, "dd/MM/yyyy")
                                _drItem("ExpDate") = _expiryDate
                                _drItem("Volume") = DirectCast(.Items(i).FindControl("hidVolume"), HtmlInputHidden).Value
                                _drItem("ExpDays") = DirectCast(.Items(i).FindControl("hidExpDays"), HtmlInputHidden).Value
                                _drItem("ItemSlno") = DirectCast(.Items(i).FindControl("hidItemSlno"), HtmlInputHidden).Value
                                _drItem("Saved") = DirectCast(.Items(i).FindControl("hidSaved"), HtmlInputHidden).Value
                                ' Only the targeted saved row gets Removed set to 1. Other rows
                                ' carry over whatever removed flag they already had.
                                If e.CommandArgument = DirectCast(.Items(i).FindControl("hidItemSlno"), HtmlInputHidden).Value And DirectCast(.Items(i).FindControl("hidSaved"), HtmlInputHidden).Value = 1 Then
                                    _drItem("Removed") = 1
                                Else
                                    _drItem("Removed") = DirectCast(.Items(i).FindControl("hidRemoved"), HtmlInputHidden).Value
                                End If
                                _dtItems.Rows.Add(_drItem)
                            End If
                        Next
                    End With
                    _dtItems.AcceptChanges()
                    RptItemDetails.DataSource = _dtItems
                    RptItemDetails.DataBind()
                ' Clear empties every footer input, including the hidden item serial. It leaves
                ' hdnMode and the grid rows untouched.
                Case "ClearRow"
                    Dim _repCount As Integer = RptItemDetails.Controls.Count
                    Dim _ctrl As Control = RptItemDetails.Controls(_repCount - 1).Controls(0)
                    CType(_ctrl.FindControl("txtFooterBagNo"), HtmlInputText).Value = String.Empty
                    DirectCast(_ctrl.FindControl("hidFooterBagNo"), HtmlInputHidden).Value = String.Empty
                    CType(_ctrl.FindControl("txtFooterType"), HtmlInputText).Value = String.Empty
                    CType(_ctrl.FindControl("txtFooterExpDate"), HtmlInputText).Value = String.Empty
                    CType(_ctrl.FindControl("txtFooterVolume"), HtmlInputText).Value = String.Empty
                    CType(_ctrl.FindControl("txtFooterDaystoexp"), HtmlInputText).Value = String.Empty
                    DirectCast(_ctrl.FindControl("hidFooterItemSlno"), HtmlInputHidden).Value = String.Empty


                    _ctrl = Nothing
            End Select

        Catch ex As Exception
            ' Failures in any grid command are only logged. The user gets no message, and the grid
            ' stays as it was last rendered.
            _genfun.AddToLogFile("Method : " & System.Reflection.MethodInfo.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub

    ''' <summary>
    ''' Header and footer items are skipped because only data items hold hidRemoved. Hidden items
    ''' stay in Items, so the loops in AddRow, DeleteRow and save still read them.
    ''' </summary>
    Protected Sub RptItemDetails_ItemDataBound(sender As Object, e As System.Web.UI.WebControls.RepeaterItemEventArgs) Handles RptItemDetails.ItemDataBound
        If (e.Item.ItemType = ListItemType.Item) Or (e.Item.ItemType = ListItemType.AlternatingItem) Then
            If DirectCast(e.Item.FindControl("hidRemoved"), HtmlInputHidden).Value = 1 Then
                e.Item.Visible = False
            End If
        End If
    End Sub

    ''' <summary>
    ''' Save builds a header object from the form and one detail object per grid item. It then
    ''' inserts ("S") when no sale is loaded in hidPrevSlno, or updates ("U") that sale. A Boolean
    ''' result means success or failure; any other result is shown as the error text.
    ''' </summary>
    Protected Sub btSave_Click(sender As Object, e As EventArgs) Handles btSave.Click
        Try
            If ValidatePage() = True Then
                Dim _bulksaleDto As New BloodBankBulkSaleDTO
                Dim _bulksaleDtoList As New List(Of BloodBankBulkSaleDetailDTO)
                Dim _bulksaleDetailDto As BloodBankBulkSaleDetailDTO
                With _bulksaleDto
                    .Ltcode = hidLabTech.Value
                    ' Single quotes are stripped from the remarks, so "bag's ok" is stored as
                    ' "bags ok".
                    .Remarks = txtRemarks.Value.Replace("'", "")
                    .SuCode = hidSupplier.Value
                    .UserCode = Session("UserCode").ToString()
                    .MultiHospitalCode = Session("HoCode").ToString()
                    .BmNo = txtBillNo.Value.Trim
                    .BmcSlno = hdnBmcSlno.Value
                    ' ValidatePage has already checked that this date parses, so EntDate is set
                    ' here.
                    _genfun.ConvertToDate(txtEntDate.Value, .EntDate, "dd/MM/yyyy")
                    For i As Integer = 0 To RptItemDetails.Items.Count - 1
                        _bulksaleDetailDto = New BloodBankBulkSaleDetailDTO
                        _bulksaleDetailDto.BagNo = DirectCast(RptItemDetails.Items(i).FindControl("hidBagNo"), HtmlInputHidden).Value
                        _bulksaleDetailDto.Volume = DirectCast(RptItemDetails.Items(i).FindControl("hidVolume"), HtmlInputHidden).Value

                        _bulksaleDtoList.Add(_bulksaleDetailDto)
                        ' Removed and Saved become 1 only when the hidden value is 1. Any other
                        ' value, including an empty one, becomes 0.
                        _bulksaleDetailDto.Removed = IIf(DirectCast(RptItemDetails.Items(i).FindControl("hidRemoved"), HtmlInputHidden).Value = 1, 1, 0)
                        _bulksaleDetailDto.Saved = IIf(DirectCast(RptItemDetails.Items(i).FindControl("hidSaved"), HtmlInputHidden).Value = 1, 1, 0)
                    Next
                    .BagItemDetails = _bulksaleDtoList
                    ' The count includes removed rows. A sale whose bags were all deleted but were
                    ' saved before still passes this check.
                    If .BagItemDetails.Count = 0 Then
                        _genfun.RunScript(Me, "ShowError('Warning','Please add bags');", False)
                        CType(RptItemDetails.Controls(RptItemDetails.Controls.Count - 1).Controls(0).FindControl("txtFooterBagNo"), HtmlInputText).Focus()
                        Exit Sub
                    End If



                End With
                Dim _result As Object

                ' hidPrevSlno is set by the master list's ViewRow or Print. An empty value means
                ' the form holds a new sale.
                If hidPrevSlno.Value.Trim.Length = 0 Then
                    _result = New BloodBankBLL().SaveBulkSale(_bulksaleDto, "S")
                Else
                    _bulksaleDto.Slno = hidPrevSlno.Value
                    _result = New BloodBankBLL().SaveBulkSale(_bulksaleDto, "U")
                End If
                If TypeOf (_result) Is Boolean Then
                    If _result Then
                        _genfun.RunScript(Me, "ShowError('Info','Data saved successfully');", False)
                        ' On success the list is reloaded and the grid emptied, and the bill
                        ' fields go back to the no-bill state that ViewRow uses. The client is
                        ' then asked to show the sale numbered by GetLastBscSlno, with today's
                        ' date and the hospital code.
                        LoadRepeater()
                        chkBillNo.Checked = False
                        txtBillDate.Disabled = True
                        txtBillNo.Disabled = True
                        txtSupplier.Disabled = False
                        txtBillDate.Value = ""
                        txtBillNo.Value = ""
                        lblPatDet.InnerText = ""
                        hdnBmcSlno.Value = ""
                        Dim _slNo = New BloodBankBLL().GetLastBscSlno()
                        Dim _hocode = Session("HoCode")
                        _genfun.RunScript(Me, "LoadBulkDetails('" & _slNo & "','" & _genfun.GetDateString(Today.Date, "dd/MM/yyyy") & "','" & _hocode & "')", True)
                    Else
                        _genfun.RunScript(Me, "ShowError('Error','Error on save');", False)
                    End If
                Else
                    _genfun.RunScript(Me, "ShowError('Error','" & _result & "');", False)
                End If

            End If
        Catch ex As Exception
            _genfun.AddToLogFile("Method : " & System.Reflection.MethodInfo.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
            _genfun.RunScript(Me, "ShowError('Error','Error on save');", False)
        End Try
    End Sub

    ''' <summary>
    ''' The checks run in a fixed order. The first one that fails shows one warning, focuses its
    ''' field and returns False.
    ''' </summary>
    Private Function ValidatePage() As Boolean
        If txtEntDate.Value.Trim.Length = 0 Then
            _genfun.RunScript(Me, "ShowError('Warning','Please select entry date');", False)
            txtEntDate.Focus()
            ValidatePage = False
            Exit Function
        End If

        Dim _entryDate As New Date
        ' ConvertToDate returns False when the text is not a dd/MM/yyyy date.
        If _genfun.ConvertToDate(txtEntDate.Value, _entryDate, "dd/MM/yyyy") = False Then
            _genfun.RunScript(Me, "ShowError('Warning','Invalid date');", False)
            txtEntDate.Focus()
            ValidatePage = False
            Exit Function
        End If

        If hidLabTech.Value.Trim.Length = 0 Then
            _genfun.RunScript(Me, "ShowError('Warning','Please select lab technician');", False)
            txtLabTech.Focus()
            ValidatePage = False
            Exit Function
        End If


        ' With the bill box ticked, a bill number is required and the supplier is not. Without it,
        ' a supplier must be chosen. This matches the bill and supplier fields that ViewRow and
        ' save enable or disable.
        If chkBillNo.Checked = True Then
            If txtBillNo.Value.Trim.Length = 0 Then
                _genfun.RunScript(Me, "ShowError('Warning','Please Enter Bill No');", False)
                txtBillNo.Focus()
                ValidatePage = False
                Exit Function
            End If
        ElseIf hidSupplier.Value.Trim.Length = 0 Then
            _genfun.RunScript(Me, "ShowError('Warning','Please select supplier');", False)
            txtSupplier.Focus()
            ValidatePage = False
            Exit Function
        End If
        If txtRemarks.Value.Trim.Length = 0 Then
            _genfun.RunScript(Me, "ShowError('Warning','Please enter remarks');", False)
            txtRemarks.Focus()
            ValidatePage = False
            Exit Function
        End If
        ValidatePage = True
    End Function

    ''' <summary>
    ''' Shows the details section and hides the view button on the client.
    ''' </summary>
    Protected Sub btnView_Click(sender As Object, e As EventArgs) Handles btnView.Click
        divDetails.Visible = True
        _genfun.RunScript(Me, "$('#btnView').css('display','none');", True)
    End Sub

    ''' <summary>
    ''' ViewRow loads one sale into the form for editing: its header fields, bill link and bag rows.
    ''' It also sets hidPrevSlno so that the next save updates that sale. Print only sets
    ''' hidPrevSlno and asks the client to show that sale.
    ''' </summary>
    Protected Sub RptMasterData_ItemCommand(source As Object, e As RepeaterCommandEventArgs) Handles RptMasterData.ItemCommand
        Try
            Select Case e.CommandName
                Case "ViewRow"
                    Dim _command_arg As Object
                    _command_arg = e.CommandArgument
                    hidPrevSlno.Value = _command_arg.ToString.Trim
                    Dim _startDate As New System.DateTime
                    _genfun.ConvertToDate(txtStDate.Value, _startDate, "dd/MM/yyyy")
                    Dim blbBll As New BloodBankBLL
                    ' The list is fetched again with the current start date. A sale older than
                    ' that date is not found, and the form fields stay as they were.
                    Dim _dtList As DataTable = blbBll.GetBulkSaleList(_startDate, Session("HoCode"))
                    If Not IsNothing(_dtList) Then
                        Dim _distinctTable As DataTable
                        Dim _drs As DataRow()

                        ' This set is wider than the one in LoadRepeater. The codes, contact
                        ' details and bill link come with it, so one distinct row fills the whole
                        ' header.
                        Dim _columns() As String = {"LTC_DESC", "SUPPLIERNAME", "BSC_REMARKS", "BSD_SDATE", "BSC_SLNO", "BSC_LTCODE", "BSC_SUPPLIERCODE", "MOBILENUM", "ADDRESS", "BM_NO", "BMC_SLNO"}
                        Dim view As DataView = New DataView(_dtList)
                        _distinctTable = view.ToTable(True, _columns)
                        _drs = _distinctTable.Select("[BSC_SLNO]='" & _command_arg & "'")
                        If _drs.Count > 0 Then
                            txtEntDate.Value = _genfun.GetDateString(_drs(0).Item("BSD_SDATE"), "dd/MM/yyyy")
                            txtLabTech.Value = _drs(0).Item("LTC_DESC")
                            hidLabTech.Value = _drs(0).Item("BSC_LTCODE")
                            txtSupplier.Value = _drs(0).Item("SUPPLIERNAME").ToString
                            hidSupplier.Value = _drs(0).Item("BSC_SUPPLIERCODE").ToString
                            ' A DBNull address or mobile number shows as an empty box.
                            txtSupplerAddress.Value = IIf(IsDBNull(_drs(0).Item("ADDRESS")), "", _drs(0).Item("ADDRESS"))
                            txtMobPhone.Value = IIf(IsDBNull(_drs(0).Item("MOBILENUM")), "", _drs(0).Item("MOBILENUM"))
                            txtRemarks.Value = _drs(0).Item("BSC_REMARKS")
                            txtBillNo.Value = _drs(0).Item("BM_NO").ToString
                            hdnBmcSlno.Value = _drs(0).Item("BMC_SLNO").ToString
                            ' A non-empty BM_NO puts the form into bill mode: bill inputs enabled
                            ' and the supplier box disabled. An empty one resets all bill fields
                            ' and the patient line.
                            If _drs(0).Item("BM_NO").ToString.Trim <> "" Then
                                chkBillNo.Checked = True
                                txtBillDate.Disabled = False
                                txtBillNo.Disabled = False
                                txtSupplier.Disabled = True
                                If (_drs(0).Item("BMC_SLNO").ToString <> "") Then
                                    ' The bill is looked up by BMC_SLNO, with an empty bill number
                                    ' and today's date. GetBillDetails, the web method, instead
                                    ' passes a number and a date with an empty serial.
                                    Dim _dtBill As DataTable = blbBll.GetBillDetails("", DateTime.Today, _drs(0).Item("BMC_SLNO").ToString)
                                    If _dtBill.Rows.Count > 0 Then
                                        txtBillDate.Value = _genfun.GetDateString(_dtBill.Rows(0).Item("BMD_DATE"), "dd/MM/yyyy")
                                        Dim _patDetails As String = ""
                                        _patDetails = _dtBill.Rows(0).Item("PT_NO").ToString
                                        If _patDetails <> "" Then _patDetails = _patDetails & " - "
                                        ' Example: PT_NO P1, name X, age 30, sex F, mobile 9,
                                        ' address Y gives "P1 - X, 30 /F,Mob : 9,Address : Y". An
                                        ' empty PT_NO drops the leading "P1 - ".
                                        _patDetails = _patDetails & _dtBill.Rows(0).Item("PTC_NAME").ToString & ", " & _dtBill.Rows(0).Item("PTN_YEARAGE").ToString & " /" & _dtBill.Rows(0).Item("PTC_SEX").ToString
                                        If _dtBill.Rows(0).Item("BMC_MOBILENO").ToString <> "" Then _patDetails = _patDetails & ",Mob : " & _dtBill.Rows(0).Item("BMC_MOBILENO").ToString
                                        If _dtBill.Rows(0).Item("BMC_LOADD1").ToString <> "" Then _patDetails = _patDetails & ",Address : " & _dtBill.Rows(0).Item("BMC_LOADD1").ToString
                                        lblPatDet.InnerText = _patDetails
                                    End If
                                Else
                                    lblPatDet.InnerText = ""
                                    hdnBmcSlno.Value = ""
                                End If
                            Else
                                chkBillNo.Checked = False
                                txtBillDate.Disabled = True
                                txtBillNo.Disabled = True
                                txtSupplier.Disabled = False
                                txtBillDate.Value = ""
                                txtBillNo.Value = ""
                                hdnBmcSlno.Value = ""
                                lblPatDet.InnerText = ""
                            End If

                        End If

                        Dim _itemDistinctTable As DataTable
                        Dim _itemdrs As DataRow()

                        ' Bag rows are taken from the same list, made distinct and filtered to
                        ' this sale.
                        Dim _itemcolumns() As String = {"BagNo", "ExpDate", "Volume", "Type", "ExpDays", "Saved", "Removed", "BSC_SLNO"}
                        Dim viewitem As DataView = New DataView(_dtList)
                        _itemDistinctTable = viewitem.ToTable(True, _itemcolumns)
                        _itemdrs = _itemDistinctTable.Select("[BSC_SLNO]='" & _command_arg & "'")
                        ' CopyToDataTable throws on an empty array, so the grid is rebound only
                        ' when the sale has bag rows. Otherwise it keeps its previous rows.
                        If _itemdrs.Count > 0 Then

                            RptItemDetails.DataSource = _itemdrs.CopyToDataTable
                            RptItemDetails.DataBind()
                        End If
                    End If
                    _genfun.RunScript(Me, "updateVisibility();", True)
                    divDetails.Visible = False
                Case "Print"
                    Dim _command_arg As Object
                    _command_arg = e.CommandArgument
                    Dim _hocode = Session("HoCode")
                    ' Print also sets hidPrevSlno, so a save made after printing updates that
                    ' sale.
                    hidPrevSlno.Value = _command_arg.ToString.Trim
                    _genfun.RunScript(Me, "LoadBulkDetails('" & HttpUtility.JavaScriptStringEncode(hidPrevSlno.Value) & "','" & HttpUtility.JavaScriptStringEncode(txtStDate.Value) & "','" & _hocode & "')", True)
            End Select
        Catch ex As Exception
            _genfun.AddToLogFile("Method : " & System.Reflection.MethodInfo.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub

    ''' <summary>
    ''' Reloads the list from the start date now in the box, and empties the bag grid.
    ''' </summary>
    Protected Sub btSearch_ServerClick(sender As Object, e As EventArgs) Handles btSearch.ServerClick
        LoadRepeater()
    End Sub

    ''' <summary>
    ''' Client page method that finds a bill by number and date and returns its serial and a patient
    ''' summary line.
    ''' </summary>
    <WebMethod()>
    Public Shared Function GetBillDetails(paramData As Dictionary(Of String, String)) As Dictionary(Of String, String)
        Dim _result As New Dictionary(Of String, String)
        Dim _genFunction As New GenFunction
        Dim _billdate As New DateTime
        Dim _dtBill As DataTable
        Dim blBll As New BloodBankBLL
        Try
            Dim _billDateText = paramData("billdate")
            Dim _billNo = paramData("bmno")
            ' The bill number is left-padded with zeros to six characters, so "42" becomes
            ' "000042". Longer numbers are left unchanged.
            _billNo = _billNo.PadLeft(6, "0"c)
            _genFunction.ConvertToDate(_billDateText, _billdate, "dd/MM/yyyy")
            _dtBill = blBll.GetBillDetails(_billNo, _billdate, "")
            ' Only the first matching row is used, while rowCount reports how many matched. When
            ' nothing matches, only rowCount 0 is returned.
            If _dtBill.Rows.Count > 0 Then
                _result.Add("bmno", _dtBill.Rows(0).Item("BM_NO").ToString)
                _result.Add("bmcslno", _dtBill.Rows(0).Item("BMC_SLNO").ToString)
                _result.Add("rowCount", _dtBill.Rows.Count)
                Dim _patDetails As String = ""
                _patDetails = _dtBill.Rows(0).Item("PT_NO").ToString
                If _patDetails <> "" Then _patDetails = _patDetails & " - "
                _patDetails = _patDetails & _dtBill.Rows(0).Item("PTC_NAME").ToString & ", " & _dtBill.Rows(0).Item("PTN_YEARAGE").ToString & " /" & _dtBill.Rows(0).Item("PTC_SEX").ToString
                If _dtBill.Rows(0).Item("BMC_MOBILENO").ToString <> "" Then _patDetails = _patDetails & ",Mob : " & _dtBill.Rows(0).Item("BMC_MOBILENO").ToString
                If _dtBill.Rows(0).Item("BMC_LOADD1").ToString <> "" Then _patDetails = _patDetails & ",Address : " & _dtBill.Rows(0).Item("BMC_LOADD1").ToString
                _result.Add("patdetails", _patDetails)
            Else
                _result.Add("rowCount", 0)
            End If
            Return _result
        Catch ex As Exception
            ' A missing "billdate" or "bmno" key, or a failed lookup, ends up here. The entry is
            ' logged and rowCount 0 is added.
            _genFunction.AddToLogFile("Method : " & System.Reflection.MethodInfo.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
            _result.Add("rowCount", 0)
            Return _result
        End Try
    End Function

    <WebMethod()>
    Public Shared Function GetLabTech(paramData As Dictionary(Of String, String)) As Dictionary(Of String, String)
        ' Returns code and name from LTC_CODE and LTC_DESC for the text the client sends.
        Return GetLookup(Function(bll) bll.GetLabTechnicians(paramData("text")), "code", "LTC_CODE", "name", "LTC_DESC")
    End Function

    <WebMethod()>
    Public Shared Function GetSupplier(paramData As Dictionary(Of String, String)) As Dictionary(Of String, String)
        ' Returns code, name, address and mobile for the supplier text the client sends.
        Return GetLookup(Function(bll) bll.GetSuppliers(paramData("text")), "code", "SUCODE", "name", "SUPPLIERNAME", "address", "ADDRESS", "mobile", "MOBILENUM")
    End Function

    <WebMethod()>
    Public Shared Function GetBagDetails(paramData As Dictionary(Of String, String)) As Dictionary(Of String, String)
        ' Returns the bag's type, expiry date, volume and days to expiry. These are the same
        ' fields that AddRow reads from the footer.
        Return GetLookup(Function(bll) bll.GetUnsoldBag(paramData("bagno")), "bagno", "BagNo", "type", "Type", "expdate", "ExpDate", "volume", "Volume", "expdays", "ExpDays")
    End Function

    ' The first row that the lookup finds, as key, column pairs (dates as dd/MM/yyyy), with rowCount.
    Private Shared Function GetLookup(lookup As Func(Of BloodBankBLL, DataTable), ParamArray keyColumns() As String) As Dictionary(Of String, String)
        ' keyColumns alternate between result key and column name.
        ' ("code","SUCODE","name","SUPPLIERNAME") gives i = 0 and 2. An unpaired last entry is
        ' ignored because the loop stops at Length - 2.
        Dim _result As New Dictionary(Of String, String)
        Dim _genFunction As New GenFunction
        Try
            ' The lookup runs inside the Try, so a missing paramData key in the caller's lambda is
            ' logged here too.
            Dim _dt As DataTable = lookup(New BloodBankBLL)
            ' rowCount is added first and reports every row found, although only the first row's
            ' values are returned.
            _result.Add("rowCount", _dt.Rows.Count)
            If _dt.Rows.Count > 0 Then
                For i As Integer = 0 To keyColumns.Length - 2 Step 2
                    Dim _value As Object = _dt.Rows(0).Item(keyColumns(i + 1))
                    ' Date values are formatted as dd/MM/yyyy. Everything else goes through
                    ' ToString, so a DBNull column becomes an empty string.
                    _result.Add(keyColumns(i), If(TypeOf _value Is Date, _genFunction.GetDateString(_value, "dd/MM/yyyy"), _value.ToString))
                Next
            End If
        Catch ex As Exception
            _genFunction.AddToLogFile("Method : GetLookup , Exception: " & ex.Message, ex, "", "")
            _result("rowCount") = 0
        End Try
        Return _result
    End Function
End Class
