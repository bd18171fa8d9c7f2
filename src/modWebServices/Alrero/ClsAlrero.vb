' Sends route sheets to the Alrero service and copies client branch coordinates back from it,
' reporting each outcome in a message box. An upload runs inside the shared session transaction
' from ClsVariablesSesion, so the local sent flag is only committed after the post succeeds. Point
' updates query Alrero once per branch and save each branch separately, without a transaction.
Imports System.Windows.Forms
Imports modEntities

Namespace modWebServices.Alrero
    Public Class ClsAlrero
        Public Shared Sub SubirHojaRutaAlrero(hr As hoja_ruta)
            Dim dao_alrero As New api_alrero
            If dao_alrero.Conectado Then
                ' An empty SUBIDO_ALRERO value means the sheet has not been sent yet. Any stored
                ' value blocks a second upload.
                If hr.getAdicional("SUBIDO_ALRERO").Length = 0 Then
                    ' IniciarTrn has to run before any getTrn call, because Update, Commit and
                    ' Rollback below all use that one session transaction.
                    modEntities.ClsVariablesSesion.Instancia.IniciarTrn()
                    Dim subido As Boolean = False
                    Try
                        ' The route sheet is posted before the flag is saved. A failed post
                        ' throws, so the rollback runs and SUBIDO_ALRERO stays empty, which allows a
                        ' later retry.
                        If Not dao_alrero.postRouteSheets(hr) Then Throw New Exception(dao_alrero.StrError)
                        hr.setAdicional("SUBIDO_ALRERO", "SI")
                        hr.Update(modEntities.ClsVariablesSesion.Instancia.getConn, modEntities.ClsVariablesSesion.Instancia.getTrn)
                        modEntities.ClsVariablesSesion.Instancia.getTrn.Commit()
                        ' Setting this only after Commit keeps the success message from showing
                        ' when any step has failed.
                        subido = True
                    Catch ex As Exception
                        modEntities.ClsVariablesSesion.Instancia.getTrn.Rollback()
                        MessageBox.Show("Ocurrio un error y posiblemente no se subio la hoja de ruta. " & ex.Message, "Atencion")
                    End Try
                    If subido Then MessageBox.Show(String.Format("La hoja de ruta numero: {0} con fecha: {1} se subio correctamente al ALRERO.", hr.nro, hr.fechahora))
                Else
                    MessageBox.Show(String.Format("Atencion la Hoja de Ruta {0} ya esta subida a Alrero", hr.nro), "Atencion")
                End If
            Else
                ' Reached when api_alrero reports no connection, and StrError carries its reason.
                MessageBox.Show(String.Format("No se pudo subir la hoja de ruta {0} al ALRERO. {1}", hr.nro, dao_alrero.StrError), "Atencion")
            End If
        End Sub
        Public Shared Sub ActualizarPuntos(ClienteSucursal As cliente_sucursal)
            ' Reloads every branch with the same cliente_id, so passing one branch refreshes all
            ' of that client's branches.
            cliente_sucursal.FillListByCliente(ClienteSucursal.cliente_id, modEntities.ClsVariablesSesion.Instancia.getConn).ForEach(AddressOf ActualizarPunto)
        End Sub
        Public Shared Sub ActualizarPunto(ClienteSucursal As cliente_sucursal)
            Dim dao_Alrero As New api_alrero
            Try
                ' The branch id is the lookup key, and when several points come back only the
                ' first is used.
                Dim lp_Interes = dao_Alrero.getPointInteres(CStr(ClienteSucursal.id))
                If lp_Interes.Any Then
                    ClienteSucursal.punto.latitud = Convert.ToDouble(lp_Interes.First.lat)
                    ClienteSucursal.punto.longitud = Convert.ToDouble(lp_Interes.First.lng)
                    ' Passing Nothing saves this branch on its own, so a failure here does not
                    ' undo branches already saved.
                    ClienteSucursal.Update(modEntities.ClsVariablesSesion.Instancia.getConn, Nothing)
                End If
            Catch ex As Exception
                ' Errors are dropped without a message, so a failing branch is skipped and ForEach
                ' goes on to the next.
                Return
            End Try
        End Sub
    End Class
End Namespace
