Namespace Cylaza.Mediware.CAS.Domain
    ' The edited rates of one stock batch, handed from the page to PharmacyStoreBLL.SaveRateEditing.
    Public Class RateEditingDto
        Public Property ExpDate As Date
        Public Property PurType As String
        Public Property PurRate As Double
        Public Property MrpType As String
        Public Property Mrp As Double
        Public Property OriginalMrp As Double
        Public Property TaxCode As String
        Public Property ItemDocNo As String
        Public Property DocType As String
        Public Property SlNo As String
    End Class
End Namespace
