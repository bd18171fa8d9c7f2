Namespace modWebServices.Zalritix
''' <summary>
''' A label put on the operation, as the Mobbex operations reply (MobbexOrderInfo) gives it.
''' ObtenerDatosMobbex reads none of its fields: it keeps the card number and source name of the
''' operation itself.
''' </summary>
Public Class Tag
End Class
End Namespace
