' Asks for a single-line or multi-line text in a modal dialog. Aceptar checks the value before
' closing, while Cancelar closes at once through its DialogResult.
Namespace modFunciones
    ''' <summary>
    ''' Asks the user for a text. On OK, Tag holds the text entered.
    ''' </summary>
    Public Class FrmIngresar
        Inherits Form

        Private ReadOnly txtValor As TextBox
        ''' <summary>
        ''' Kept for Aceptar, which checks it on each click.
        ''' </summary>
        Private ReadOnly obligatorio As Boolean

        Public Sub New(mensaje As String, titulo As String, textoInicial As String, tipo As Char, valor As Decimal,
                       obligatorio As Boolean, multilinea As Boolean)
            Me.obligatorio = obligatorio
            Text = titulo
            FormBorderStyle = FormBorderStyle.FixedDialog
            StartPosition = FormStartPosition.CenterScreen
            MinimizeBox = False
            MaximizeBox = False
            ' The multi-line layout is 90 px taller, matching the taller text box.
            ClientSize = New Size(420, If(multilinea, 200, 110))
            Dim lbl As New Label With {.Text = mensaje, .Location = New Point(10, 10), .AutoSize = True}
            txtValor = New TextBox With {.Name = "txtValor", .Text = textoInicial, .Multiline = multilinea, .Location = New Point(10, 32),
                                         .Size = New Size(400, If(multilinea, 120, 20))}
            ' btnAceptar has no DialogResult, so a click runs Aceptar, which may keep the form
            ' open.
            Dim btnAceptar As New Button With {.Name = "btnAceptar", .Text = "Aceptar", .Location = New Point(254, ClientSize.Height - 34)}
            Dim btnCancelar As New Button With {.Name = "btnCancelar", .Text = "Cancelar", .DialogResult = DialogResult.Cancel,
                                                .Location = New Point(335, ClientSize.Height - 34)}
            AddHandler btnAceptar.Click, AddressOf Aceptar
            Controls.AddRange({lbl, txtValor, btnAceptar, btnCancelar})
            ' In multi-line mode, Enter does not accept the form while typing several lines.
            If Not multilinea Then AcceptButton = btnAceptar
            CancelButton = btnCancelar
        End Sub

        Private Sub Aceptar(sender As Object, e As EventArgs)
            ' When obligatorio is set, a blank or spaces-only text is refused and the form stays
            ' open.
            If obligatorio AndAlso txtValor.Text.Trim = "" Then
                MessageBox.Show("Debe ingresar un valor.", Text, MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Return
            End If
            ' Tag is set before DialogResult, because setting DialogResult closes the modal form.
            ' The text is stored untrimmed.
            Tag = txtValor.Text
            DialogResult = DialogResult.OK
        End Sub
    End Class
End Namespace
