Namespace modWebServices.Zalritix
''' <summary>
''' The means of payment of the operation (card, cash, ...), as the Mobbex operations reply
''' (MobbexOrderInfo) gives it. ObtenerDatosMobbex reads none of its fields: it keeps the card
''' number and source name of the operation itself.
''' </summary>
Public Class Source
End Class
End Namespace
