Imports modWebServices

Public Class PaymentReplyTests

    <Fact>
    Public Sub PaymentReplyReadsNullDatesAndWritesNoNulls()
        ' The id 9876543210 is above Int32's 2147483647, so it is read as a 64-bit value; one date
        ' is null at the top and one inside card.
        Dim json = "{""id"": 9876543210, ""status"": ""approved"", ""transaction_amount"": 1500.5," &
                   """date_created"": ""2024-03-01T10:15:00.000-03:00"", ""date_approved"": null," &
                   """external_reference"": ""FC-0001-00000012"", ""transaction_amount_refunded"": 250.75, ""card"": {""date_created"": null}}"

        Dim pago = mercadopago_responseJson.FromJson(json)

        Assert.Equal(9876543210L, CLng(pago.Id))
        Assert.Equal("approved", pago.Status)
        Assert.Equal(250.75, CDbl(pago.TransactionAmountRefunded))
        Assert.False(pago.DateApproved.HasValue)
        ' The -03:00 offset is kept, not converted.
        Assert.Equal(New DateTimeOffset(2024, 3, 1, 10, 15, 0, TimeSpan.FromHours(-3)), pago.DateCreated.Value)
        Assert.False(pago.Card.DateCreated.HasValue)

        ' Serializing leaves the null date out instead of writing null.
        Dim escrito = Serialize.ToJson(pago)
        Assert.DoesNotContain("date_approved", escrito)
        Assert.Contains("""date_created"":""2024-03-01T10:15:00-03:00""", escrito)
        ' Empty input gives Nothing, not an exception.
        Assert.Null(mercadopago_responseJson.FromJson(""))
    End Sub

End Class
