<%@ Page Language="VB" AutoEventWireup="false" CodeBehind="BloodBankBulkSale.aspx.vb" Inherits="BloodBank_BloodBankBulkSale" %>

<!DOCTYPE html PUBLIC "-//W3C//DTD XHTML 1.0 Transitional//EN" "http://www.w3.org/TR/xhtml1/DTD/xhtml1-transitional.dtd">
<html xmlns="http://www.w3.org/1999/xhtml">
<head runat="server">
    <title></title>
    <link href="../css/EMRStyle.css" rel="stylesheet" type="text/css" />
    <link href="../css/EMRPatientRecord.css" rel="stylesheet" type="text/css" />
    <link href="../css/NSStyle.css" rel="stylesheet" type="text/css" />
    <script src="../js/jquery-1.8.3.min.js" type="text/javascript"></script>
    <link href="../jqueryui/css/cupertino/jquery-ui-1.10.0.custom.css" rel="stylesheet" type="text/css" />
    <script type="text/javascript" src="../jqueryui/js/jquery.datetimepicker.js" charset="utf-8"></script>
    <link href="../CSS/jquery.datetimepicker.css" rel="stylesheet" type="text/css" />
    <script src="../jqueryui/js/jquery.dataTables.js" type="text/javascript"></script>
    <script src="../jqueryui/js/jquery-DT-pagination.js" type="text/javascript"></script>
    <link href="../CSS/jquery-DT-pagination.css" rel="stylesheet" type="text/css" />

    <script language="javascript" type="text/javascript">
        var _isDialogLoaded = false;

        function savesuccess(data) {

            if (data == "SUCCESS") {
                $('#<%=hidPrevSlno.ClientID%>').val(""); document.getElementById("<%= RptItemDetails.ClientID%>").innerHTML = "";
                alert("Updated Successfully");
                location.reload();
            }
            else {
                var data1 = data.split('~');
                var Command = data1[1];
                if (Command == "PreExist") {
                    alert("Item already exist. Do you want to add another row?");
                }
                else {
                    alert("Updating failed: " + data1[2]);
                }
            }

        }

        function ViewPre() {
            if (document.getElementById("<%=hidPrevSlno.ClientID%>").value.replace(/^\s+|\s+$/g, "").length > 0) {
                $('#btnView').css('background-color', '#FFFFFF');
                $('#btnView').css('color', '#000000');
                CallServer("ViewPre~" + document.getElementById("<%=hidPrevSlno.ClientID%>").value.replace(/^\s+|\s+$/g, ""), "");
            }
            else {
                alert("No Previous Request.");
            }
        }

        function ReceiveServerData(args, context) {
            data_args = args.split("~");
            if (data_args[0] == "ViewPre") {
                document.getElementById("<%= RptItemDetails.ClientID%>").innerHTML = data_args[2];
                AssignToRepeater();
                if (data_args[3] == "NoPrevious") {
                    alert("No Previous Request.");
                }
                else {
                    alert("Previous request is viewed.");
                }
            }
            else if (data_args[0] == "CancelAddNew") {
                if (data_args[3] == "Fail") {
                    alert("Cancel Add New Failed: " + data_args[4]);
                }
                else {
                    document.getElementById("<%= RptItemDetails.ClientID%>").innerHTML = data_args[2];
                    var Structure = data_args[4].split("~");
                    $('#<%=hidCancelReqNo.ClientID%>').val(Structure[1]);
                    $('#<%=hidCancelRemoved.ClientID%>').val("");
                    $('#<%=hidCancelSurgeryDate.ClientID%>').val("");
                    AssignToRepeater();
                }
            }
            else if (data_args[0] == "CancelDelete") {
                if (data_args[3] == "Fail") {
                    alert("Cancel Removing Failed: " + data_args[4]);
                }
                else {
                    document.getElementById("<%= RptItemDetails.ClientID%>").innerHTML = data_args[2];
                    var Structure = data_args[4].split("~");
                    $('#<%=hidCancelReqNo.ClientID%>').val(Structure[1]);
                    $('#<%=hidCancelRemoved.ClientID%>').val("");
                    $('#<%=hidCancelSurgeryDate.ClientID%>').val("");
                    AssignToRepeater();
                }
            }

        }

        function SearchData() {
            var bloodbankbulksaleStructure = new Array();
            $('#dvData > table > tbody > tr:not(:first)').remove();
            if (document.getElementById('<%=txtStDate.ClientID%>').value.replace(/^\s+|\s+$/g, "").length <= 0) {
                alert("Please Enter/Select Start Date");
                document.getElementById('<%=txtStDate.ClientID%>').focus();
                return;
            }

            var startDate = document.getElementById('<%=txtStDate.ClientID%>').value.replace(/^\s+|\s+$/g, "");
            var Data = startDate;
            document.getElementById("<%= RptMasterData.ClientID%>").innerHTML = "";
            CallServer("Search~" + Data, "");
        }

        function ReceiveData(args) {
            if (args == "Delete") {
                if (confirm("Do you want to delete this request item?")) {
                    AssignToRepeaterHidden();
                    __doPostBack('', '');
                } else {
                    document.body.style.cursor = 'auto';
                    AssignToRepeaterCancel();
                    __doPostBack('', '');
                }
            }
            else {
                AssignToRepeaterHidden();
                __doPostBack('', '');
            }

        }

        function LeftClick() {
            if (document.getElementById("<%=hdnMode.ClientID%>").value != "Search") {
                if (ClearRow() != "Add") {
                    return;
                }
            }

            if (document.getElementById("<%=hdnMode.ClientID%>").value == "Search") {
                document.getElementById('Div1').style.display = 'block';
                divDetails.style.display = "block";
                SummaryDiv.style.display = "none";
            }
            else {
                document.getElementById('Div1').style.display = 'none';
                divDetails.style.display = "none";
                SummaryDiv.style.display = "block";
                if (document.getElementById("<%=hdnMode.ClientID%>").value == "Details") {
                    document.getElementById("<%=hdnMode.ClientID%>").value = "Summary";
                    $('#rptPatientSearch tr.ClsSelectedRow').addClass('normal');
                    $('#rptPatientSearch tr').removeClass('ClsSelectedRow');
                }
                else {
                    document.getElementById("<%=hdnMode.ClientID%>").value = "Details";
                }
            }
        }

        function PostBillEntry(args) {
            var data = args.split("~");
            if (data[0] == "Search") {
                document.getElementById("<%= RptMasterData.ClientID%>").innerHTML = data[1];
                AssignToMaster();
            }
            else if (data[0] == "GridData") {
                document.getElementById("<%= RptItemDetails.ClientID%>").innerHTML = data[1];
                AssignToRepeater();
                $('#<%=hidPrevSlno.ClientID%>').val(data[2]); $('#<%=hdnMode.ClientID%>').val(data[3]);
                if (data[3] != "0") {
                    if (data[3] == "ExistBill" || data[3] == "ExistAddBill") {
                        alert("Bill already entered for this request.");
                        LeftClick();
                    }
                    else {
                        $('#<%=txtBillNo.ClientID%>').val(data[4]); $('#<%=txtBillDate.ClientID%>').val(data[5]);
                        LeftClick();
                        alert("Request details loaded for fill bill and submit.");
                    }
                }
            }
            else if (data[0] == "BloodBulkSale") {
                if (data[1] == "After") {
                    if (data[5] == "ExistBill" || data[5] == "ExistAddBill") {
                        alert("Bill already entered for this request.");
                        LeftClick();
                    }
                    else {
                        alertSuccess(data[3], data[4], document.getElementById('<%= RptItemDetails.ClientID%>'), 26, 'HI', '', data[2]);
                    }
                }
                else {
                    if (data[1] == "Fail") {
                        alert("Bill Entry Failed: " + data[3]);
                    }
                }

            }

        }

        $(document).ready(function () {
            NewCal();
            Sys.WebForms.PageRequestManager.getInstance().add_endRequest(updateVisibility);
            $(document).on('click', '#<%=chkBillNo.ClientID%>', updateVisibility);

            $(document).on('change', '#<%=txtLabTech.ClientID%>', function () {
                CallPageMethod('GetLabTech', { text: this.value }, function (r, found) {
                    if (found) $('#<%=txtLabTech.ClientID%>').val(r.name);
                    $('#<%=hidLabTech.ClientID%>').val(found ? r.code : '');
                });
            });

            $(document).on('change', '#<%=txtSupplier.ClientID%>', function () {
                CallPageMethod('GetSupplier', { text: this.value }, function (r, found) {
                    if (found) $('#<%=txtSupplier.ClientID%>').val(r.name);
                    $('#<%=hidSupplier.ClientID%>').val(found ? r.code : '');
                    SetPosted('#<%=txtSupplerAddress.ClientID%>', found ? r.address : '');
                    SetPosted('#<%=txtMobPhone.ClientID%>', found ? r.mobile : '');
                });
            });

            $(document).on('change', '#<%=txtBillNo.ClientID%>, #<%=txtBillDate.ClientID%>', function () {
                var billNo = $('#<%=txtBillNo.ClientID%>').val(), billDate = $('#<%=txtBillDate.ClientID%>').val();
                if (billNo == '' || billDate == '') return;
                CallPageMethod('GetBillDetails', { bmno: billNo, billdate: billDate }, function (r, found) {
                    if (found) $('#<%=txtBillNo.ClientID%>').val(r.bmno);
                    $('#<%=hdnBmcSlno.ClientID%>').val(found ? r.bmcslno : '');
                    $('#<%=lblPatDet.ClientID%>').text(found ? r.patdetails : '');
                });
            });

            $(document).on('change', "[id$='_txtFooterBagNo']", function () {
                CallPageMethod('GetBagDetails', { bagno: this.value }, function (r, found) {
                    $("[id$='_hidFooterBagNo']").val(found ? r.bagno : '');
                    SetPosted("[id$='_txtFooterType']", found ? r.type : '');
                    SetPosted("[id$='_txtFooterExpDate']", found ? r.expdate : '');
                    SetPosted("[id$='_txtFooterVolume']", found ? r.volume : '');
                    SetPosted("[id$='_txtFooterDaystoexp']", found ? r.expdays : '');
                });
            });

            $('#<%=btSearch.ClientID%>').click(function () {
                SearchData();
            });

            $(document).on('click', '#<%=CloseButton.ClientID%>', function () {
                CheckClose();
            });

            //--- save button click ---
            $(document).on('click', '#<%=btSave.ClientID%>', function () {
                if (ValidateFields() != "Validated") {
                    return false;
                }
                if (($("[id$='_txtFooterBagNo']").val().replace(/^\s+|\s+$/g, "") != "") || ($("[id$='_txtFooterType']").val().replace(/^\s+|\s+$/g, "") != "") || ($("[id$='_txtFooterExpDate']").val().replace(/^\s+|\s+$/g, "") != "") || ($("[id$='_txtFooterVolume']").val().replace(/^\s+|\s+$/g, "") != "") || ($("[id$='_txtFooterDaystoexp']").val().replace(/^\s+|\s+$/g, "") != "")) {
                    alert("Please add/remove cleared items");
                    return false
                }


                RptDetFields = [];
                //---for repeater validation
                RptDetFields.push('~~' + '~~' + '~~' + '~~' + '~~' + '~~' + '~~' + '~~' + '~~' + '~~' + '~~' + '~~' + 'hidSaved~')

                var Structure = new Array();

                var dtltabToinsert = $('#hiddocode').val();
                var dtlTabdet = {
                    BMC_SLNO: $('#<%=hdnBmcSlno.ClientID%>').val().replace(/^\s+|\s+$/g, ""),
                    BMC_BSC_SLNO: $('#<%=hidPrevSlno.ClientID%>').val().replace(/^\s+|\s+$/g, ""),
                    BMC_SDATE: document.getElementById('<%=txtEntDate.ClientID%>').value.replace(/^\s+|\s+$/g, ""),
                    BMC_TDATE: document.getElementById('<%=txtEntDate.ClientID%>').value.replace(/^\s+|\s+$/g, ""),
                    BMC_CONTENT_DETAILS: document.getElementById('<%=txtLabTech.ClientID%>').value.replace(/^\s+|\s+$/g, ""),
                    BMC_NO: '',
                    BMC_DATE: '',
                    BMC_REMARKS: document.getElementById('<%=txtRemarks.ClientID%>').value.replace(/^\s+|\s+$/g, ""),
                    BMC_SUPPLIER_SLNO: document.getElementById('<%=hidSupplier.ClientID%>').value.replace(/^\s+|\s+$/g, ""),
                    BMC_SUPPLIER_NAME: document.getElementById('<%=txtSupplier.ClientID%>').value.replace(/^\s+|\s+$/g, ""),
                    BMC_SUPPLIER_ADD: document.getElementById('<%=txtSupplerAddress.ClientID%>').value.replace(/^\s+|\s+$/g, ""),
                    BMC_MOBILE_NO: document.getElementById('<%=txtMobPhone.ClientID%>').value.replace(/^\s+|\s+$/g, ""),
                    RCMAXID: dtltabToinsert
                }

                Structure.push(dtlTabdet);
                if ($('#<%=chkBillNo.UniqueID%>')[0].checked == true) {
                    if ($('#<%=txtBillNo.ClientID%>').val().replace(/^\s+|\s+$/g, "") == "" || $('#<%=txtBillDate.ClientID%>').val().replace(/^\s+|\s+$/g, "") == "") {
                        alert("Please enter all values in bill no and bill date");
                        return false
                    }
                }
                StDetstr = "";
                StrSaved = "";
                StDetstr = JSON.stringify(RptDetFields);
                StrSaved = JSON.stringify(Structure);
            });


        });

        function AssignToRepeater() {
            var row = $('#items tr').length;


            for (var i = 1; i <= row; i++) {
                document.getElementById('<%=RptItemDetails.ClientID%>_ctl' + ('0' + i).slice(-2) + '_txtFooterBagNo').disabled = true;
                document.getElementById('<%=RptItemDetails.ClientID%>_ctl' + ('0' + i).slice(-2) + '_txtFooterType').disabled = true;
                document.getElementById('<%=RptItemDetails.ClientID%>_ctl' + ('0' + i).slice(-2) + '_txtFooterExpDate').disabled = true;
                document.getElementById('<%=RptItemDetails.ClientID%>_ctl' + ('0' + i).slice(-2) + '_txtFooterVolume').disabled = true;
                document.getElementById('<%=RptItemDetails.ClientID%>_ctl' + ('0' + i).slice(-2) + '_txtFooterDaystoexp').disabled = true;
                document.getElementById('<%=RptItemDetails.ClientID%>_ctl' + ('0' + i).slice(-2) + '_ImgbtnDel').style.display = "none";


            }
        }


        function RptBind(StrSaved, startSlno, Seq) {
            var broughtDetdet = StrSaved.split("¥");
            for (var t = 0; t < broughtDetdet.length; t++) {
                var broughtItem = broughtDetdet[t].split("µ");
                document.getElementById('<%=RptItemDetails.ClientID%>' + "_" + "ctl" + ('0' + startSlno).slice(-2) + "_" + "hidSaved").value = "0";
                document.getElementById('<%=RptItemDetails.ClientID%>' + "_" + "ctl" + ('0' + startSlno).slice(-2) + "_" + "txtFooterBagNo").value = broughtItem[13];
                document.getElementById('<%=RptItemDetails.ClientID%>' + "_" + "ctl" + ('0' + startSlno).slice(-2) + "_" + "txtFooterType").value = broughtItem[7];
                document.getElementById('<%=RptItemDetails.ClientID%>' + "_" + "ctl" + ('0' + startSlno).slice(-2) + "_" + "txtFooterExpDate").value = broughtItem[5];
                document.getElementById('<%=RptItemDetails.ClientID%>' + "_" + "ctl" + ('0' + startSlno).slice(-2) + "_" + "txtFooterVolume").value = broughtItem[8];
                document.getElementById('<%=RptItemDetails.ClientID%>' + "_" + "ctl" + ('0' + startSlno).slice(-2) + "_" + "txtFooterDaystoexp").value = broughtItem[6];
                document.getElementById('<%=RptItemDetails.ClientID%>' + "_" + "ctl" + ('0' + startSlno).slice(-2) + "_" + "hidFooterBagNo").value = broughtItem[13];
                document.getElementById('<%=RptItemDetails.ClientID%>' + "_" + "ctl" + ('0' + startSlno).slice(-2) + "_" + "hidFooterItemSlno").value = broughtItem[1];
                startSlno += 1;
            }
        }

        function ValidateFields() {
            if ($('#<%=txtEntDate.ClientID%>').val() == "") {
                alert("Select Entry date"); $('#<%=txtEntDate.ClientID%>').focus(); $('#<%=txtEntDate.ClientID%>').select(); return;
            }

            if ($('#<%=txtLabTech.ClientID%>').val() == "") {
                alert("Enter Lab Tech"); $('#<%=txtLabTech.ClientID%>').focus(); $('#<%=txtLabTech.ClientID%>').select(); return;
            }

            if ($('#<%=txtRemarks.ClientID%>').val() == "") {
                alert("Enter Remarks"); $('#<%=txtRemarks.ClientID%>').focus(); $('#<%=txtRemarks.ClientID%>').select(); return;
            }

            return "Validated"
        }

        function ShowError(kind, text) {
            alert(kind + ": " + text);
        }

        function NewCal() {
            $('#<%=txtEntDate.ClientID%>, #<%=txtStDate.ClientID%>, #<%=txtBillDate.ClientID%>').datetimepicker({ timepicker: false, format: 'd/m/Y', closeOnDateSelect: true });
        }

        function CheckClose() {
            if (confirm("Do you want to close this page?")) {
                window.close();
            }
        }

        // Opens the sale's print view (stubs/BulkSaleReport.aspx stands in for the hospital program's report).
        function LoadBulkDetails(slno, date, hocode) {
            window.open('../stubs/BulkSaleReport.aspx?slno=' + encodeURIComponent(slno) + '&date=' + encodeURIComponent(date) + '&hocode=' + encodeURIComponent(hocode), '_blank');
        }

        // Bill No checked: bill no and date are entered, not the supplier; unchecked: the reverse, and the bill is cleared.
        function updateVisibility() {
            var billNo = $('#<%=chkBillNo.ClientID%>')[0].checked;
            $('#<%=txtBillNo.ClientID%>, #<%=txtBillDate.ClientID%>').prop('disabled', !billNo);
            $('#<%=txtSupplier.ClientID%>').prop('disabled', billNo);
            if (!billNo) {
                $('#<%=txtBillNo.ClientID%>, #<%=txtBillDate.ClientID%>, #<%=hdnBmcSlno.ClientID%>').val('');
                $('#<%=lblPatDet.ClientID%>').text('');
            } else if ($('#<%=lblPatDet.ClientID%>').text() == '') {
                $('#<%=txtBillNo.ClientID%>').change(); // a postback does not keep the patient details that the script filled
            }
        }

        // Calls a web method of this page: a Dictionary in, a Dictionary with rowCount out.
        function CallPageMethod(name, paramData, done) {
            $.ajax({
                type: 'POST', url: 'BloodBankBulkSale.aspx/' + name, contentType: 'application/json; charset=utf-8', dataType: 'json',
                data: JSON.stringify({ paramData: paramData }),
                success: function (result) { done(result.d, result.d.rowCount > 0); }
            });
        }

        // Fills a read-only input that the browser must post: a disabled one is not posted.
        function SetPosted(selector, value) {
            $(selector).val(value).prop('disabled', false).prop('readOnly', true);
        }
    </script>

</head>
<body>
    <form id="form1" runat="server">
    <asp:ScriptManager ID="ScriptManager1" runat="server">
    </asp:ScriptManager>
  
  
       
            <asp:UpdatePanel ID="UpdatePanel1" runat="server">
                <ContentTemplate>
                       <div id="SummaryDiv" style="width: 100%;height:536px;margin-top: 36px;box-sizing: border-box;border: 1px solid lightgray;padding: 3px;" > 
                        <asp:UpdateProgress ID="divLoadMessage" runat="server">
                            <ProgressTemplate>
                <div class="divNormalMessage">
                    Processing.. Please Wait...</div>
            </ProgressTemplate>
                        </asp:UpdateProgress>
                        <div>
                            <table style="width: 100%; box-sizing: border-box; font-family: Trebuchet MS; font-size: 11px;
                                table-layout: fixed; margin-top: 1px; text-align: left;">
                                <tr style="padding-top: 1%">
                                    <td style="width: 10%; text-align: left">
                                        Entry Date
                                    </td>
                                    <td style="width: 30%">
                                        <input type="text" id="txtEntDate" runat="server" style="width: 90%;" readonly="readonly"
                                            class="Mandatory" tabindex="1" />
                                </td>
                                <td style="width: 10%;">Lab Technician</td>
                                <td style="width: 30%;">
                                    <input type="text" id="txtLabTech" runat="server" style="width: 90%;" class="Mandatory"
                                        tabindex="2" />
                                    <input type="hidden" id="hidLabTech" runat="server" />
                                </td >
                                <td style="width: 10%;">Remarks</td>
                                <td style="width: 20%;">
                                    <textarea id="txtRemarks" runat="server" style="resize: none; width: 90%;" maxlength="500"
                                        class="Mandatory" tabindex="3"></textarea>
                                </td>
                            </tr>
                            <tr>
                                <td>To Supplier Name </td>
                                <td>
                                    <input type="text" id="txtSupplier" runat="server" style="width: 90%;" class="Mandatory"
                                        tabindex="4" />
                                    <input type="hidden" id="hidSupplier" runat="server" />
                                </td>
                                <td>Supplier Address</td>
                                <td>
                                    <input type="text" id="txtSupplerAddress" runat="server" style="width: 90%;" disabled="true"
                                        tabindex="5" />
                                </td>
                                <td>Supplier Moble/Phone</td>
                                <td>
                                    <input type="text" id="txtMobPhone" runat="server" style="width: 90%;" disabled="true"
                                        tabindex="6" />
                                </td>
                            </tr>
                             <tr>
                                <td><input type="checkbox" id="chkBillNo" runat="server" /> <label for="chkBillNo" style="margin-left:3px;">Bill No</label></td>
                                <td>
                                    <input type="text" id="txtBillNo" runat="server" style="width: 30%;" class="Mandatory"
                                        tabindex="4" disabled="true" />  
                                    Bill Date 
                                    <input type="text" id="txtBillDate" runat="server" style="width: 36%;" class="Mandatory"
                                        tabindex="4" disabled="true" /> 
                                    <input type="hidden" id="hdnBmcSlno" runat="server" />                                  
                                </td>
                                <td>Patient Details</td>
                                <td >
                                    <label id="lblPatDet" runat="server" style="font-weight:bold;"></label>
                                </td>
                                <td></td><td></td>
                            </tr>
                        </table>
                    </div>
           
                    <input type="hidden" id="hdnMode" runat="server" />
                 
                    <input type="hidden" id="hidPrevSlno" runat="server" />
                    <asp:Repeater ID="RptItemDetails" runat="server">
                        <HeaderTemplate>
                           <div style="width:100%;height:56.9%;border:1px solid lightgray;box-sizing:border-box;padding: 3px; overflow: auto;margin: auto;" id="items">
                                <table style="width: 100%; box-sizing: border-box; font-family: Trebuchet MS; border-collapse: collapse; 
                                    font-size: 11px; table-layout: fixed; text-align: left;" >
                                        <tr style="background-color: lightgray;height:25px;">
                                               <th style="width: 3%;">
                                                   SNo
                                               </th>
                                               <th style="width: 19%;">
                                                  Bag No
                                               </th>
                                               <th style="width: 19%;">
                                                   Type
                                               </th>
                                               <th style="width: 19%;">
                                                   Exp Date
                                               </th>
                                               <th style="width: 17%;">
                                                   Volume
                                               </th>
                                               <th style="width: 19%;">
                                                   Days to exp
                                               </th>
                                               <th style="width: 2%;">
                                               </th>
                                               <th style="width: 2%;">
                                               </th>
                                           </tr>
                                       </HeaderTemplate>
                                       <ItemTemplate>
                                           <tr>
                                               <td style="width: 3%;">
                                                   <%# Container.ItemIndex + 1%>
                                               </td>
                                               <td style="width: 19%;">
                                                   <%# Container.DataItem("BagNo")%>
                                                   <input id="hidBagNo" runat="server" type="hidden" value='<%# Container.DataItem("BagNo")%>' />
                                               </td>
                                               <td style="width: 19%;">
                                                   <%# Container.DataItem("Type")%>
                                                   <input id="hidType" runat="server" type="hidden" value='<%# Container.DataItem("Type")%>' />
                                               </td>
                                               <td style="width: 19%;">
                                                   <%# New GenFunction().GetDateString(CDate(Container.DataItem("ExpDate")), "dd/MM/yyyy")%>
                                                   <input id="hidExpDate" runat="server" type="hidden" value='<%# New GenFunction().GetDateString(CDate(Container.DataItem("ExpDate")), "dd/MM/yyyy")%>' />
                                               </td>
                                               <td style="width: 17%;">
                                                   <%# Container.DataItem("Volume")%>
                                                   <input id="hidVolume" runat="server" type="hidden" value='<%# Container.DataItem("Volume")%>' />
                                               </td>
                                               <td style="width: 19%;">
                                                   <%# Container.DataItem("ExpDays")%>
                                                   <input id="hidExpDays" runat="server" type="hidden" value='<%# Container.DataItem("ExpDays")%>' />
                                               </td>
                                               <td style="width: 2%;">
                                                   <input id="hidSaved" runat="server" type="hidden" value='<%# Container.DataItem("Saved")%>' />
                                                   <input id="hidRemoved" runat="server" type="hidden" value='<%# Container.DataItem("Removed")%>' />
                                                   <input type="hidden" id="hidItemSlno" runat="server" value='<%# Container.ItemIndex + 1%>' />
                                                   <asp:ImageButton ID="imgView" runat="server" ImageUrl="../Img/Edit.png"
                                                       Style="padding: 2px" CommandName="EditRow" CommandArgument='<%# Container.ItemIndex + 1%>'
                                                       class="NewButton" ToolTip="Edit Item" Visible='<%# If(Container.DataItem("Saved") = 1, False, True) %>' />
                                               </td>
                                               <td style="width: 2%;">
                                                   <asp:ImageButton ID="ImgbtnDel" runat="server" ImageUrl="../Img/Clear.png"
                                                       Style="padding: 2px" CommandName="DeleteRow" CommandArgument='<%# Container.ItemIndex + 1%>'
                                                       class="NewButton" ToolTip="Delete Item" />
                                               </td>
                                           </tr>
                                       </ItemTemplate>
                                       <FooterTemplate>
                                           <tr>
                                               <td style="width: 3%;"></td>
                                               <td style="width: 19%;">
                                                   <input type="text" id="txtFooterBagNo" runat="server" style="width: 90%;" class="Mandatory" />
                                                   <input id="hidFooterBagNo" runat="server" type="hidden" />
                                               </td>
                                               <td style="width: 19%;">
                                                   <input type="text" id="txtFooterType" runat="server" style="width: 90%;" disabled="true" />
                                               </td>
                                               <td style="width: 19%;">
                                                   <input type="text" id="txtFooterExpDate" runat="server" style="width: 90%;" disabled="true" />
                                               </td>
                                               <td style="width: 17%;">
                                                   <input type="text" id="txtFooterVolume" runat="server" style="width: 90%;" disabled="true"/>
                                               </td>
                                               <td style="width: 19%;">
                                                   <input type="text" id="txtFooterDaystoexp" runat="server" style="width: 90%;" disabled="true"/>
                                               </td>
                                               <td style="width: 2%;">
                                                   <input type="hidden" id="hidFooterItemSlno" runat="server" />
                                                   <asp:ImageButton ID="imgAdd" runat="server" ImageUrl="../Img/OK.png"
                                                       Style="padding: 2px" CommandName="AddRow" class="NewButton" ToolTip="Add Item" />
                                               </td>
                                               <td style="width: 2%;">
                                                   <asp:ImageButton ID="ImgbtnDel" runat="server" ImageUrl="~/Img/Clear.png"
                                                       Style="padding: 2px" CommandName="ClearRow" class="NewButton" ToolTip="Clear Item" />
                                               </td>
                                           </tr>
                                           </table>
                                       </FooterTemplate>
                    </asp:Repeater>
                               </div>
                               <input type="hidden" id="hiddocode" runat="server" />

                               <div id="divDetails" runat="server" style="width: 100%; height: 45%; box-sizing: border-box;margin-top:20px;overflow: auto;" visible="false">
                               
                                   <div id="Div1" runat="server" class="bedshift_popup_txt2" style="color: black">
                                          Start Date
                                       <input type="text" id="txtStDate" runat="server" />
                                       <input type="button" id="btSearch" runat="server" title="Click to search" value="Search" class="NewButton" />
                                   </div>
                                   <asp:Repeater ID="RptMasterData" runat="server">
                                        <HeaderTemplate>
                                           <table style="width: 100%; box-sizing: border-box; font-family: Trebuchet MS; border-collapse: collapse; 
                                    font-size: 11px; table-layout: fixed; text-align: left;" >
                                        <tr style="background-color: lightgray;height:25px;">
                                               <th style="width: 1%;">
                                                   SNo
                                               </th>
                                               <th style="width: 19%;">
                                                 Entered Date
                                               </th>
                                               <th style="width: 19%;">
                                                  Lab Technician
                                               </th>
                                               <th style="width: 19%;">
                                                  Supplier Name
                                               </th>
                                               <th style="width: 19%;">
                                                  Remarks
                                               </th>
                                               <th style="width: 2%;">
                                               </th>
                                           </tr>
                                       </HeaderTemplate>
                                       <ItemTemplate>
                                           <tr>
                                               <td style="width: 1%;">
                                                   <%# Container.ItemIndex + 1%>
                                               </td>
                                               <td style="width: 19%;">
                                                   <%# New GenFunction().GetDateString(CDate(Container.DataItem("BSD_SDATE")), "dd/MM/yyyy")%>
                                               </td>
                                               <td style="width: 19%;">
                                                   <%# Container.DataItem("LTC_DESC")%>
                                               </td>
                                               <td style="width: 19%;">
                                                   <%# Container.DataItem("SUPPLIERNAME")%>
                                               </td>
                                               <td style="width: 19%;">
                                                   <%# Container.DataItem("BSC_REMARKS")%>
                                               </td>
                                               <td style="width: 2%;">
                                                   <asp:ImageButton ID="imgView" runat="server" ImageUrl="../Img/Edit.png"
                                                       Style="padding: 2px" CommandName="ViewRow" CommandArgument='<%# Container.DataItem("BSC_SLNO")%>'
                                                       class="NewButton" ToolTip="Edit Item" />
                                               </td>
                                               
                                               <td style="width: 2%;">
                                                   <asp:ImageButton ID="btnPrint" runat="server" ImageUrl="../Img/print.png" CommandArgument='<%# Container.DataItem("BSC_SLNO")%>'
                                                       CommandName="Print" ToolTip="Print" class="NewButton" />
                                               </td>

                                           </tr>
                                       </ItemTemplate>
                                       <FooterTemplate>
                                           </table>
                                       </FooterTemplate>
                                   </asp:Repeater>
                               </div>
                           </div>
                <div id="divBottomSave" style="bottom: 0px;">
                    <asp:Button ID="btnView" runat="server" Text="View Previous" CssClass="NewButton"
                        Style="padding: 5px; height: 35px; width: 100px;" />
                    <asp:Button ID="btSave" runat="server" Text="Save [Alt+S]" CssClass="NewButton"
                        Style="padding: 5px; height: 35px; width: 100px;" />
                    <input name="CloseButton" type="button" class="NewButton" id="CloseButton" runat="server"
                        value=" Close [Alt+O] " style="padding: 5px; height: 35px; width: 100px;" />
                                       
                                        <!---cancellation --->                              
                    <input type="hidden" id="hdnCancelItemSlno" runat="server" />
                        <input type="hidden" id="hidCancelReqNo" runat="server" />
                        <input type="hidden" id="hidCancelRemoved" runat="server" />
                        <input type="hidden" id="hidCancelSurgeryDate" runat="server" />
                        <input type="button" id="btnCancel" runat="server" style="display: none" />
                        <input type="hidden" id="hdnStatus" runat="server" value="N" />
                    </div>

                </ContentTemplate>
            </asp:UpdatePanel>

    </form>
</body>
</html>
