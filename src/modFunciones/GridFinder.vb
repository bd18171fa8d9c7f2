Namespace modFunciones
    ''' <summary>
    ''' A search box for a grid: each search selects the next row that holds the text in any cell.
    ''' </summary>
    Public Class GridFinder
        Inherits UserControl

        Private ReadOnly txtBuscar As New TextBox With {.Name = "txtBuscar", .Location = New Point(3, 20), .Width = 160}
        Private ReadOnly btnBuscar As New Button With {.Name = "btnBuscar", .Text = "Buscar", .Location = New Point(167, 18)}

        Public Property Grilla As DataGridView

        Public Sub New()
            Visible = False
            Controls.Add(New Label With {.Text = "Buscar:", .Location = New Point(3, 3), .AutoSize = True})
            Controls.Add(txtBuscar)
            Controls.Add(btnBuscar)
            AddHandler btnBuscar.Click, Sub() Buscar(txtBuscar.Text)
            AddHandler txtBuscar.KeyDown, Sub(s, e)
                                              If e.KeyCode = Keys.Enter Then Buscar(txtBuscar.Text)
                                          End Sub
        End Sub

        ''' <summary>Selects the next row after the current one that holds the text; False when none does.</summary>
        Public Function Buscar(texto As String) As Boolean
            If Grilla Is Nothing OrElse Grilla.Rows.Count = 0 OrElse texto = "" Then Return False
            Dim inicio = If(Grilla.CurrentRow Is Nothing, -1, Grilla.CurrentRow.Index)
            For n = 1 To Grilla.Rows.Count
                Dim fila = Grilla.Rows((inicio + n) Mod Grilla.Rows.Count)
                For Each celda As DataGridViewCell In fila.Cells
                    If celda.Visible AndAlso CStr(If(celda.FormattedValue, "")).IndexOf(texto, StringComparison.CurrentCultureIgnoreCase) >= 0 Then
                        Grilla.CurrentCell = celda
                        Return True
                    End If
                Next
            Next
            Return False
        End Function
    End Class
End Namespace
