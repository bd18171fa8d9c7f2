' Builds a modal message box entirely in code. The constructor first stacks the label and the
' optional detail box, adding each one's height to a running offset, alto. It then sizes the
' window from that offset and lines up one button per result along the bottom. Each button carries
' its DialogResult, so pressing it closes the dialog with that value.
Namespace modFunciones
    ''' <summary>
    ''' The ERP's message box: a title, a message, an optional detail (a read-only box under the
    ''' message), the buttons of MessageBoxButtons with the default one chosen. ShowDialog returns
    ''' the DialogResult of the button pressed.
    ''' </summary>
    Public Class FrmInfo
        Inherits Form

        Public Sub New(titulo As String, mensaje As String, detalle As String, botones As MessageBoxButtons,
                       botonDefecto As MessageBoxDefaultButton, siempreVisible As Boolean)
            Text = titulo
            TopMost = siempreVisible
            FormBorderStyle = FormBorderStyle.FixedDialog
            StartPosition = FormStartPosition.CenterScreen
            MinimizeBox = False
            MaximizeBox = False
            ShowInTaskbar = False
            Dim lbl As New Label With {.Name = "lblMensaje", .Text = mensaje, .Location = New Point(12, 12), .MaximumSize = New Size(420, 0), .AutoSize = True}
            Controls.Add(lbl)
            ' The label wraps at 420 px because its MaximumSize has height 0, which leaves its
            ' height unlimited. alto is its wrapped height plus 24, the offset where the next
            ' control starts.
            Dim alto = lbl.PreferredSize.Height + 24
            If Not String.IsNullOrWhiteSpace(detalle) Then
                Controls.Add(New TextBox With {.Name = "txtDetalle", .Text = detalle, .Multiline = True, .ReadOnly = True, .ScrollBars = ScrollBars.Vertical,
                                               .Location = New Point(12, alto), .Size = New Size(420, 90)})
                ' The detail box is 90 px tall, and 10 more leave a gap below it.
                alto += 100
            End If
            ' 40 px are added for the button row. For example, a 13 px label with no detail gives
            ' alto 37 and a client height of 77.
            ClientSize = New Size(444, alto + 40)

            Dim resultados As DialogResult() = Nothing
            Select Case botones
                Case MessageBoxButtons.OKCancel : resultados = {DialogResult.OK, DialogResult.Cancel}
                Case MessageBoxButtons.AbortRetryIgnore : resultados = {DialogResult.Abort, DialogResult.Retry, DialogResult.Ignore}
                Case MessageBoxButtons.YesNoCancel : resultados = {DialogResult.Yes, DialogResult.No, DialogResult.Cancel}
                Case MessageBoxButtons.YesNo : resultados = {DialogResult.Yes, DialogResult.No}
                Case MessageBoxButtons.RetryCancel : resultados = {DialogResult.Retry, DialogResult.Cancel}
                ' OK, and any value not listed above, gets a single OK button.
                Case Else : resultados = {DialogResult.OK}
            End Select
            Dim textos As New Dictionary(Of DialogResult, String) From {
                {DialogResult.OK, "Aceptar"}, {DialogResult.Cancel, "Cancelar"}, {DialogResult.Abort, "Anular"}, {DialogResult.Retry, "Reintentar"},
                {DialogResult.Ignore, "Omitir"}, {DialogResult.Yes, "Sí"}, {DialogResult.No, "No"}}
            ' Button1 to Button3 give index 0 to 2, and any other value gives -1.
            Dim indiceDefecto = {MessageBoxDefaultButton.Button1, MessageBoxDefaultButton.Button2, MessageBoxDefaultButton.Button3}.ToList.IndexOf(botonDefecto)
            For i = 0 To resultados.Length - 1
                ' Buttons are right-aligned, 87 px apart. With two buttons in the 444 px client,
                ' the first sits at 444 - 174 - 6 = 264 and the second at 351.
                Dim btn As New Button With {.Name = "btn" & resultados(i).ToString, .Text = textos(resultados(i)), .DialogResult = resultados(i),
                                            .Location = New Point(ClientSize.Width - 87 * (resultados.Length - i) - 6, alto + 6)}
                Controls.Add(btn)
                ' The index is clamped: -1 picks the first button, and Button3 with only two
                ' buttons picks the last.
                If i = Math.Min(Math.Max(indiceDefecto, 0), resultados.Length - 1) Then
                    AcceptButton = btn
                    ActiveControl = btn
                End If
                ' Esc answers Cancel, or No in YesNo. With OK alone or AbortRetryIgnore, no
                ' CancelButton is set.
                If resultados(i) = DialogResult.Cancel OrElse (resultados(i) = DialogResult.No AndAlso Not resultados.Contains(DialogResult.Cancel)) Then CancelButton = btn
            Next
        End Sub
    End Class
End Namespace
