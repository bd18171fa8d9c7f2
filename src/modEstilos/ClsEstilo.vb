Imports modEntities

Namespace modEstilos
    ''' <summary>
    ''' The ERP's look: the font and colours of its screens, and the named colours of the styles.
    ''' </summary>
    Public Class ClsEstilo
        Private Shared ReadOnly Colores As New Dictionary(Of String, Color)(StringComparer.OrdinalIgnoreCase) From {
            {"SEMAFORO_VERDE", Color.LimeGreen},
            {"SEMAFORO_AMARILLO", Color.Gold},
            {"SEMAFORO_NARANJA", Color.DarkOrange},
            {"SEMAFORO_ROJO", Color.Red}
        }

        ''' <summary>Gives the form and its grids the ERP's font and colours.</summary>
        Public Shared Sub AplicarEstilo(frm As Form, sesion As ClsVariablesSesion)
            frm.Font = New Font("Microsoft Sans Serif", 8.25!)
            For Each dgv In TodosLosControles(frm).OfType(Of DataGridView)()
                dgv.AlternatingRowsDefaultCellStyle.BackColor = Color.AliceBlue
                dgv.ColumnHeadersDefaultCellStyle.Font = New Font(frm.Font, FontStyle.Bold)
            Next
        End Sub

        ''' <summary>Sets the control's property to the value of the named style.</summary>
        Public Shared Sub AplicarPropiedad(ctrl As Control, propiedad As String, estilo As String)
            CallByName(ctrl, propiedad, CallType.Set, Colores(estilo))
        End Sub

        Private Shared Iterator Function TodosLosControles(padre As Control) As IEnumerable(Of Control)
            For Each c As Control In padre.Controls
                Yield c
                For Each h In TodosLosControles(c)
                    Yield h
                Next
            Next
        End Function
    End Class
End Namespace
