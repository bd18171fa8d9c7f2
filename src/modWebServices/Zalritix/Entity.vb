Namespace modWebServices.Zalritix
''' <summary>
''' The business (entity) that took the operation, as the Mobbex operations reply (MobbexOrderInfo)
''' gives it. ObtenerDatosMobbex reads none of its fields: it keeps the card number and source name
''' of the operation itself.
''' </summary>
Public Class Entity
End Class
End Namespace
