' Money totals and references for a transaction, with amounts as Double and references of unknown
' shape as Object.
Imports Newtonsoft.Json

Namespace modWebServices
Public Class TransactionDetails
    <JsonProperty("acquirer_reference")>
    Public Property AcquirerReference As Object

    <JsonProperty("external_resource_url")>
    Public Property ExternalResourceUrl As Object

    <JsonProperty("financial_institution")>
    Public Property FinancialInstitution As Object

    ''' <summary>
    ''' Double keeps fractional currency values, and a missing key leaves 0 rather than Nothing.
    ''' </summary>
    <JsonProperty("installment_amount")>
    Public Property InstallmentAmount As Double

    <JsonProperty("net_received_amount")>
    Public Property NetReceivedAmount As Double

    ''' <summary>
    ''' OverpaidAmount is Long, unlike the other amounts, so it holds only whole numbers.
    ''' </summary>
    <JsonProperty("overpaid_amount")>
    Public Property OverpaidAmount As Long

    <JsonProperty("payable_deferral_period")>
    Public Property PayableDeferralPeriod As Object

    <JsonProperty("payment_method_reference_id")>
    Public Property PaymentMethodReferenceId As Object

    <JsonProperty("total_paid_amount")>
    Public Property TotalPaidAmount As Double
End Class
End Namespace
