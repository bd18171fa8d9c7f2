Namespace modWebServices.Zalritix
''' <summary>
''' Where the operation was made (checkout, link, ...), as the Mobbex operations reply
''' (MobbexOrderInfo) gives it. ObtenerDatosMobbex reads none of its fields: it keeps the card
''' number and source name of the operation itself.
''' </summary>
Public Class Context
End Class
End Namespace
