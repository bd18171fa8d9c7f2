' Compares the date and time returned by a remote time web service with the session's current
' date-time and warns the user through message boxes. A different year, month or day returns
' False. Every other outcome returns True, including an hour or minute difference, an unparsable
' reply or any exception.
Imports System.Net.Sockets
Imports System.Windows.Forms
Imports modEntities

Namespace modWebServices
Public Class ClsHorario
    Public Shared Function ValidarHorarioServidor() As Boolean
        Try

            Dim fecha_servidor As Date = Nothing
            Dim fecha_server As Date = Nothing

            Dim srvZentanixHora As New wsZentanixServices.zentanixSrv

            ' The service reply is a string. If it does not parse as a date, no comparison is made
            ' and the method returns True.
            If Date.TryParse(srvZentanixHora.getDateTime("TIME_SERVICE_KEY"), fecha_servidor) Then
                fecha_server = ClsVariablesSesion.Instancia.FechaHora
                ' Year, month and day are compared field by field, so a one-second gap across
                ' midnight still counts as a wrong date.
                If fecha_servidor.Year <> fecha_server.Year Or fecha_servidor.Month <> fecha_server.Month Or fecha_servidor.Day <> fecha_server.Day Then
                    MessageBox.Show(String.Format("La fecha ({0}) del servidor no es correcta, solucione el problema para poder continuar", fecha_servidor.ToShortDateString), "Atencion", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    Return False
                Else
                    If fecha_servidor.Hour <> fecha_server.Hour Then
                        MessageBox.Show(String.Format("La hora ({0}) del servidor no es correcta, solucione el problema para poder continuar", fecha_servidor.TimeOfDay.ToString), "Atencion", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    Else
                        If fecha_servidor.Minute <> fecha_server.Minute Then
                            ' Only the minute fields are compared, so 14 against 16 gives 2 and
                            ' shows an informational notice, while 15 against 16 passes silently.
                            ' Neither case blocks.
                            If Math.Abs(fecha_servidor.Minute - fecha_server.Minute) > 1 Then
                                MessageBox.Show(String.Format("Hay diferencias de minutos con servidor ({0}) real ({1})", fecha_server.TimeOfDay.ToString, fecha_servidor.TimeOfDay.ToString), "Atencion", MessageBoxButtons.OK, MessageBoxIcon.Information)
                            End If
                        End If
                    End If
                End If
            End If
        Catch e As Exception

        End Try

        ' Reached on every path except a calendar-date mismatch, because the Catch ignores
        ' exceptions.
        Return True
    End Function
End Class
End Namespace
