Namespace Cylaza.Mediware.CAS.Domain
    ' A bulk sale of blood bags, as the Bulk Sale page hands it to BloodBankBLL.SaveBulkSale.
    Public Class BloodBankBulkSaleDTO
        Public Property Slno As String
        Public Property EntDate As Date
        Public Property Ltcode As String
        Public Property SuCode As String
        Public Property BmNo As String
        Public Property BmcSlno As String
        Public Property Remarks As String
        Public Property UserCode As String
        Public Property MultiHospitalCode As String
        Public Property BagItemDetails As List(Of BloodBankBulkSaleDetailDTO)
    End Class

    ' One bag of a bulk sale: Saved when it is already stored with the sale, Removed when the user took it off.
    Public Class BloodBankBulkSaleDetailDTO
        Public Property BagNo As String
        Public Property Volume As String
        Public Property Saved As Integer
        Public Property Removed As Integer
    End Class
End Namespace
