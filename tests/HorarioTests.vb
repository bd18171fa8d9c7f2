Imports System.Net
Imports modWebServices

''' <summary>
''' Checks ClsHorario.ValidarHorarioServidor against the time reported at Db.Stubs/hora, which
''' MoverReloj shifts by whole minutes. A day off shows an Atencion box and returns False, while a
''' few minutes off shows the box but returns True.
''' </summary>
<Collection("db")>
Public Class HorarioTests

    Private Sub MoverReloj(minutos As Integer)
        Using wc As New WebClient
            wc.UploadString(Db.Stubs & "/hora/desfase?minutos=" & minutos, "")
        End Using
    End Sub

    <Fact>
    Public Sub ServerClockADayOffReturnsFalse()
        Dim resultado As Boolean
        Try
            MoverReloj(0)
            Assert.Empty(Dialogos.Responder(Sub() resultado = ClsHorario.ValidarHorarioServidor()))
            Assert.True(resultado)

            MoverReloj(24 * 60)
            Assert.Equal({"Atencion"}, Dialogos.Responder(Sub() resultado = ClsHorario.ValidarHorarioServidor()))
            Assert.False(resultado)

            ' The sign keeps the shifted clock in the current hour: at minute 1, +3 gives minute 4
            ' instead of minute 58 of the previous hour.
            MoverReloj(If(Now.Minute >= 3, -3, 3))
            Assert.Equal({"Atencion"}, Dialogos.Responder(Sub() resultado = ClsHorario.ValidarHorarioServidor()))
            Assert.True(resultado)

            ' The session's clock is the database server's: moved with it, the service agrees.
            Db.Valor("SET time_zone = '+05:45'")
            MoverReloj(CInt(Math.Round((CDate(Db.Valor("SELECT NOW()")) - Now).TotalMinutes)))
            Assert.Empty(Dialogos.Responder(Sub() resultado = ClsHorario.ValidarHorarioServidor()))
        Finally
            ' Restores the service offset and the session time zone for the other tests in the
            ' collection.
            MoverReloj(0)
            Db.Valor("SET time_zone = DEFAULT")
        End Try
    End Sub

End Class
