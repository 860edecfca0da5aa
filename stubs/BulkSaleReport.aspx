<%@ Page Language="VB" %>
<%@ Import Namespace="System.Data" %>
<%@ Import Namespace="System.Collections.Generic" %>
<%-- Stand-in for the hospital program's bulk sale report, which is not rebuilt: the page's LoadBulkDetails(slno, date, hocode)
     opens it. It shows the sale read through BloodBankBLL.GetBulkSaleList(date, hocode) and starts the browser's printing. --%>
<script runat="server">
    Protected Bags As New List(Of DataRow)

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As EventArgs)
        Dim _fromDate As Date
        Call New GenFunction().ConvertToDate(Request.QueryString("date"), _fromDate, "dd/MM/yyyy")
        Dim _list As DataTable = New BloodBankBLL().GetBulkSaleList(_fromDate, Request.QueryString("hocode"))
        If _list Is Nothing Then Exit Sub
        For Each _row As DataRow In _list.Rows
            If _row("BSC_SLNO").ToString = Request.QueryString("slno") Then Bags.Add(_row)
        Next
    End Sub

    Protected Function Text(ByVal value As Object) As String
        Return HttpUtility.HtmlEncode(If(TypeOf value Is Date, New GenFunction().GetDateString(value, "dd/MM/yyyy"), value.ToString))
    End Function
</script>
<html>
<head><title>Blood Bank Bulk Sale</title></head>
<body onload="window.print();" style="font-family: Trebuchet MS; font-size: 12px;">
<% If Bags.Count = 0 Then %>
    <p>No such sale.</p>
<% Else %>
    <h3>Blood Bank Bulk Sale No <%= Text(Bags(0)("BSC_SLNO")) %></h3>
    <p>Entry Date: <%= Text(Bags(0)("BSD_SDATE")) %><br />
       Lab Technician: <%= Text(Bags(0)("LTC_DESC")) %><br />
       Supplier: <%= Text(Bags(0)("SUPPLIERNAME")) %><br />
       Bill No: <%= Text(Bags(0)("BM_NO")) %><br />
       Remarks: <%= Text(Bags(0)("BSC_REMARKS")) %></p>
    <table border="1" cellpadding="4" style="border-collapse: collapse;">
        <tr><th>Bag No</th><th>Type</th><th>Exp Date</th><th>Volume</th></tr>
<% For Each _bag As DataRow In Bags %>
        <tr><td><%= Text(_bag("BagNo")) %></td><td><%= Text(_bag("Type")) %></td><td><%= Text(_bag("ExpDate")) %></td><td><%= Text(_bag("Volume")) %></td></tr>
<% Next %>
    </table>
<% End If %>
</body>
</html>
