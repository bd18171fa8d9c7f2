Namespace modWebServices.Zalritix
''' <summary>
''' What the operation was meant to do (payment, refund, ...), as the Mobbex operations reply
''' (MobbexOrderInfo) gives it. ObtenerDatosMobbex reads none of its fields: it keeps the card
''' number and source name of the operation itself.
''' </summary>
Public Class Intent
End Class
End Namespace
