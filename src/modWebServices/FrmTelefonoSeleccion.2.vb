' A dialog that lets the user choose which of an entity's phone numbers to send to, optionally
' adding a new one, and hands the chosen numbers back through Tag. The grid binds directly to the
' caller's telefono list, and each row's checkbox starts from the stored default-message flag. On
' accept, checked numbers are normalized by Depurar to ten digits and collected, and a typed new
' number is inserted into the database first by NuevoTel. When AgregarPorDefecto is set, accept
' instead saves every row through Update and returns an empty list.
Imports modEntities
Imports MySql.Data.MySqlClient

Namespace modWebServices
Public Class FrmTelefonoSeleccion
    Protected Cls As New ClsMensajes
    Dim lstTel As New List(Of telefono)
    Dim entidad_id As Integer
    ''' <summary>
    ''' Switches the form between choosing numbers to send to and editing which numbers are
    ''' defaults.
    ''' </summary>
    Dim _banderaAgregarPorDefecto As Boolean

    Public Sub New(ListaTelefonos As List(Of telefono), Entidad As entidad, Optional AgregarPorDefecto As Boolean = False)
        _banderaAgregarPorDefecto = AgregarPorDefecto
        InitializeComponent()
        ' The caller's list instance is kept, not copied, so flag changes made through the grid
        ' land on the caller's objects.
        lstTel = ListaTelefonos
        entidad_id = Entidad.id
        lblClienteValor.Text = Entidad.ApeyNom
    End Sub

    Private Sub FrmTelefonoSeleccion_Load(sender As Object, e As EventArgs) Handles Me.Load
        dgvTelefonos.AutoGenerateColumns = False
        dgvTelefonos.DataSource = lstTel
    End Sub

    Private Sub btnAceptar_Click(sender As Object, e As EventArgs) Handles btnAceptar.Click
        Dim n As telefono
        Dim lstFrmSelTel As New List(Of String)
        Try
            If Not _banderaAgregarPorDefecto Then
                ' Both new-number boxes must be filled to add a number. Otherwise only the checked
                ' grid rows are used.
                If txtNuevoNro.TextLength > 0 And txtNuevoCodArea.TextLength > 0 Then
                    ' Only the combined length matters here: area code "351" plus number "4567890"
                    ' gives ten digits and passes.
                    If Depurar(txtNuevoNro.Text + txtNuevoCodArea.Text).Length = 0 Then
                        MessageBox.Show("El Número de Télefono Debe tener 10 (Diez) Dígitos en Total.", "Mas Dígitos", MessageBoxButtons.OK, MessageBoxIcon.Information)
                        Exit Sub
                    End If
                    ' Checked rows with an id of zero or less are skipped in this branch.
                    For Each t As telefono In TelefonoSeleccionado()
                        If Not IsNothing(t) Then
                            If t.id > 0 Then
                                If Depurar(t.cod_area + t.numero).Length = 0 Then
                                    MessageBox.Show("El Número de Télefono Debe tener 10 (Diez) Dígitos en Total." & vbCrLf &
                                                    "Si desea enviar a este Número, por favor carguelo como Nuevo Télefono ", "Mas Dígitos", MessageBoxButtons.OK, MessageBoxIcon.Information)
                                    Exit Sub
                                End If
                                lstFrmSelTel.Add(Depurar(t.cod_area + t.numero))
                            End If
                        End If
                    Next
                    'agrego el nuevo numero de telefono
                    n = NuevoTel(txtNuevoCodArea.Text, txtNuevoNro.Text)
                    ' The new number is appended after the checked ones and is already stored in
                    ' the database at this point.
                    lstFrmSelTel.Add(Depurar(n.cod_area + n.numero))
                Else
                    For Each t As telefono In TelefonoSeleccionado()
                        If Not IsNothing(t) Then
                            If t.id > 0 Then
                                If Depurar(t.cod_area + t.numero).Length = 0 Then
                                    MessageBox.Show("El Número de Télefono Debe tener 10 (Diez) Dígitos en Total." & vbCrLf &
                                                    "Si desea enviar a este Número, por favor carguelo como Nuevo Télefono ", "Mas Dígitos", MessageBoxButtons.OK, MessageBoxIcon.Information)
                                    Exit Sub
                                End If
                                lstFrmSelTel.Add(Depurar(t.cod_area + t.numero))
                            Else
                                ' A checked row without an id ends the handler quietly, leaving
                                ' the dialog open with no result set.
                                Exit Sub
                            End If
                        End If
                    Next
                End If
            Else
                ' Every row is written back with the shared connection and transaction, and Tag
                ' receives an empty list.
                For Each t As telefono In telefonos()
                    t.Update(Cls.getConn, Cls.gettrn)
                Next
            End If
            ' The caller reads Tag as a List(Of String) of ten-digit numbers. Cancel sets it to
            ' Nothing.
            Me.Tag = lstFrmSelTel
            Me.DialogResult = DialogResult.OK
        Catch ex As Exception
            txtNuevoNro.Text = ""
            ' Clears the new number box, then rethrows a plain Exception that carries only the
            ' message.
            Throw New Exception(ex.Message)
        End Try
    End Sub

    Private Function TelefonoSeleccionado() As List(Of telefono)
        Dim l As New List(Of telefono)
        For Each r As DataGridViewRow In Me.dgvTelefonos.Rows
            If r.Cells(colSeleccionEnviar.Name).Value = True Then
                l.Add(r.DataBoundItem)
            End If
        Next
        Return l
    End Function

    Private Function telefonos() As List(Of telefono)
        Dim l As New List(Of telefono)
        For Each r As DataGridViewRow In Me.dgvTelefonos.Rows
            l.Add(r.DataBoundItem)
        Next
        Return l
    End Function


    Private Function Depurar(tel As String) As String
        ' For example, "(351) 456-7890" becomes "3514567890" and is kept, while "0351-4567890" has
        ' eleven digits and becomes empty.
        Dim res As String = tel.Trim.Replace("-", "").Replace("(", "").Replace(")", "").Replace(" ", "").Replace("/", "")
        If Not IsNumeric(res) Or res.Length <> 10 Then
            res = ""
        End If
        Return res
    End Function


    Private Function NuevoTel(cod As String, nro As String) As telefono
        Dim t As New telefono
        With t
            .entidad_id = Me.entidad_id
            .cod_area = cod
            .numero = nro
            ' New numbers get type OTRO and are marked as the default for messages. The id is
            ' taken from Insert's return value.
            .tipo = "OTRO"
            .setAdicional("defecto_mensaje", "1")
            .id = .Insert(Cls.getConn, Cls.gettrn)
        End With
        Return t
    End Function

    Private Sub btnCancelar_Click(sender As Object, e As EventArgs) Handles btnCancelar.Click
        Me.Tag = Nothing
        Me.DialogResult = DialogResult.Cancel
    End Sub

    Private Sub txtNuevoTel_KeyPress(sender As Object, e As KeyPressEventArgs) Handles txtNuevoNro.KeyPress
        ' Only digits and backspace reach the number box. Any other key is swallowed by replacing
        ' it with the null character.
        If (Not IsNumeric(e.KeyChar)) And (e.KeyChar <> ChrW(Keys.Back)) Then
            e.KeyChar = ChrW(0)
        End If
    End Sub

    Private Sub dgvTelefonos_DataBindingComplete(sender As Object, e As DataGridViewBindingCompleteEventArgs) Handles dgvTelefonos.DataBindingComplete
        'Es necesario replicar el valor de la DB sobre la col de seleccion
        For Each r As DataGridViewRow In Me.dgvTelefonos.Rows
            ' After each binding, each row's checkbox is reset to the stored default-message flag,
            ' so default numbers start out checked.
            CType(r.DataBoundItem, telefono).v_seleccionado = CType(r.DataBoundItem, telefono).v_es_mensajes_default
        Next
    End Sub

    Private Sub dgvTelefonos_CellClick(sender As Object, e As DataGridViewCellEventArgs) Handles dgvTelefonos.CellClick
        ' Header clicks report row index -1 and are ignored.
        If e.RowIndex < 0 Then Exit Sub
        If e.ColumnIndex = colSeleccionEnviar.Index Then
            ' The checkbox is toggled in code on each click, and CurrentRow is the clicked row by
            ' the time CellClick fires.
            dgvTelefonos.CurrentRow.Cells(colSeleccionEnviar.Name).Value = Not dgvTelefonos.CurrentRow.Cells(colSeleccionEnviar.Name).Value
        End If
        If e.ColumnIndex = colPredeterminadoMensaje.Index Then
            ' The default column can only be changed in AgregarPorDefecto mode, and accept then
            ' saves the change through Update.
            If _banderaAgregarPorDefecto Then
                CType(dgvTelefonos.CurrentRow.DataBoundItem, telefono).vAdicPredeterminado = Not CType(dgvTelefonos.CurrentRow.DataBoundItem, telefono).vAdicPredeterminado
            End If
        End If
    End Sub
End Class
End Namespace
