' Compares the date and time returned by a remote web service with the session's stored date-time
' and warns the user through message boxes when they differ. A different calendar day is the only
' case that returns False. A different hour shows a stop warning but still returns True, and a
' minute gap of more than one shows an informational note. If the server string does not parse, or
' any exception is raised, the check is skipped and the result is True.
Imports System.Windows.Forms
Imports modWebServices.wsZentanixServices
Imports modEntities

Namespace modWebServices
Public Class ClsHorario

    Public Shared Function ValidarHorarioServidor() As Boolean
        'normalmente se tiene que chequear ya que ambas PCs hablan con el mismo serv, pero si otra app (por ejemplo la anterior)
        'cambia la hora, pudiera causar problemas para la integridad y funcionalidad del sist.
        Try

            Dim fecha As New Date
            Dim fechaAct As New Date
            Dim ySrv As New zentanixSrv

            If Date.TryParse(ySrv.getDateTime("TIME_SERVICE_KEY_PLACEHOLDER"), fecha) Then

                fechaAct = ClsVariablesSesion.Instancia.FechaHora

                If fecha.Year <> fechaAct.Year Or fecha.Month <> fechaAct.Month Or fecha.Day <> fechaAct.Day Then
                    MessageBox.Show(String.Format("La fecha ({0}) del servidor no es correcta, solucione el problema para poder continuar", fecha.ToShortDateString), "Atencion", MessageBoxButtons.OK, MessageBoxIcon.Stop)
                    Return False
                Else
                    ' This branch is reached only when year, month and day all match, and after
                    ' the message it still falls through to Return True.
                    If fecha.Hour <> fechaAct.Hour Then
                        MessageBox.Show(String.Format("La hora ({0}) del servidor no es correcta, solucione el problema para poder continuar", fecha.TimeOfDay.ToString), "Atencion", MessageBoxButtons.OK, MessageBoxIcon.Stop)

                    Else
                        If fecha.Minute <> fechaAct.Minute Then
                            ' Only the minute fields are compared, and the hours already match at
                            ' this point. Server 10:05 against session 10:07 gives a difference of
                            ' 2 and shows the note. Against 10:06 the difference is 1, so nothing
                            ' is shown.
                            If Math.Abs(fecha.Minute - fechaAct.Minute) > 1 Then

                                MessageBox.Show(String.Format("Hay diferencias de minutos con servidor ({0}) real ({1})", fechaAct.TimeOfDay.ToString, fecha.TimeOfDay.ToString), "Atencion", MessageBoxButtons.OK, MessageBoxIcon.Information)

                            End If
                        End If
                    End If
                End If

            End If

        Catch ex As Exception

        End Try
        Return True
    End Function


End Class
End Namespace
