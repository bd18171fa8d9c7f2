Imports modEntities
Imports MySql.Data.MySqlClient
Namespace modWebServices
Public Class FrmTelefonoSeleccion
    Protected Cls As New ClsMensajes
    ''' <summary>
    ''' List bound to the grid. The constructor replaces it with the caller's own list, so any
    ''' change the grid makes to the selection flags lands on the caller's Telefono objects.
    ''' </summary>
    Private lstTel As New List(Of Telefono)
    Private entidad_id As Integer

    Private _banderaAgregarPorDefecto As Boolean
    ''' <summary>
    ''' The flag is stored before InitializeComponent. It picks one of two modes: the default mode,
    ''' which saves the message-default changes, or the normal mode, which returns the numbers to
    ''' send.
    ''' </summary>
    Public Sub New(ListaTelefonos As List(Of Telefono), Entidad As Entidad, Optional AgregarPorDefecto As Boolean = False)

        _banderaAgregarPorDefecto = AgregarPorDefecto

        ' Llamada necesaria para el diseñador.
        InitializeComponent()
        lstTel = ListaTelefonos
        entidad_id = Entidad.Id
        lblClienteValor.Text = Entidad.ApeyNom
        ' Agregue cualquier inicialización después de la llamada a InitializeComponent().

    End Sub

    Private Sub FrmTelefonoSeleccion_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' With AutoGenerateColumns turned off, only the designer columns appear. The grid does not
        ' add a column for every Telefono property.
        dgvTelefonos.AutoGenerateColumns = False
        dgvTelefonos.DataSource = lstTel
    End Sub

    Private Sub btnAceptar_Click(sender As Object, e As EventArgs) Handles btnAceptar.Click
        'SI no es el Cliente, Entonces se produce el evento Only si se selecciono 1 Nro.
        '          Con por defecto, se genera el Evento desde otro Modulo.

        Dim Lista As New List(Of String)

        Try
            ' In normal mode, the selected numbers are collected into Lista and handed back
            ' through Tag. In default mode, the edits are saved and Lista stays empty.
            If Not _banderaAgregarPorDefecto Then
                ' The new-number path runs only when both the number and the area-code boxes have
                ' text. Otherwise only the rows ticked in the grid are used.
                If txtNuevoNro.TextLength > 0 AndAlso txtNuevoCodArea.TextLength > 0 Then 'se colocó el telefono nuevo

                    ' The two boxes are joined here in the order number then area code. The check
                    ' only tests for digits and a total length of 10, so the order does not change
                    ' the result.
                    If Depurar(txtNuevoNro.Text & txtNuevoCodArea.Text).Length = 0 Then
                        MessageBox.Show("El Número de Télefono Debe tener 10 (Diez) Dígitos en Total.", "Mas Dígitos",
                                        MessageBoxButtons.OK, MessageBoxIcon.Information)
                        Exit Sub
                    Else
                        For Each Tel As Telefono In TelefonoSeleccionado()
                            If Tel IsNot Nothing Then
                                ' Selected rows with an Id of zero or less are skipped here. In
                                ' the branch without a new number, such a row ends the click
                                ' without closing the dialog.
                                If Tel.Id > 0 Then
                                    If Depurar(Tel.Cod_Area & Tel.Numero).Length = 0 Then
                                        MessageBox.Show("El Número de Télefono Debe tener 10 (Diez) Dígitos en Total." & vbCrLf &
                                                        "Si desea enviar a este Número, por favor carguelo como Nuevo Télefono ", "Mas Dígitos",
                                                        MessageBoxButtons.OK, MessageBoxIcon.Information)
                                        Exit Sub
                                    End If
                                    Lista.Add(Depurar(Tel.Cod_Area & Tel.Numero))
                                End If
                            End If
                        Next

                        ' The new phone is inserted through Cls before its number is added. This
                        ' happens only after every selected row has passed validation.
                        Dim TelGuardar As Telefono = NuevoTel(txtNuevoCodArea.Text, txtNuevoNro.Text)
                        Lista.Add(Depurar(TelGuardar.Cod_Area & TelGuardar.Numero))

                    End If
                Else
                    For Each Tel As Telefono In TelefonoSeleccionado()
                        If Tel IsNot Nothing AndAlso Tel.Id > 0 Then
                            If Depurar(Tel.Cod_Area & Tel.Numero).Length = 0 Then
                                MessageBox.Show("El Número de Télefono Debe tener 10 (Diez) Dígitos en Total." & vbCrLf &
                                                "Si desea enviar a este Número, por favor carguelo como Nuevo Télefono ", "Mas Dígitos",
                                                MessageBoxButtons.OK, MessageBoxIcon.Information)
                                Exit Sub
                            Else
                                Lista.Add(Depurar(Tel.Cod_Area & Tel.Numero))
                            End If
                        Else
                            ' A selected row that is Nothing or unsaved stops the click silently.
                            ' No message is shown and DialogResult is not set.
                            Exit Sub
                        End If
                    Next

                End If


            ElseIf _banderaAgregarPorDefecto Then
                ' si se cargo un Nuevo Telefono Para el Cliente, hay que dejarlo como Default de Mensajes
                For Each tel As Telefono In telefonos()

                    ' Every bound row is written back, not only the changed ones. This stores any
                    ' vAdicPredeterminado toggles made in the grid.
                    tel.Update(Cls.getconn, Cls.gettrn)

                Next

            End If

            ' The caller reads the cleaned numbers from Tag after the dialog returns OK. Setting
            ' DialogResult closes a modal form.
            Tag = Lista
            DialogResult = DialogResult.OK

        Catch ex As Exception
            ' The number box is cleared before the error is raised again. The new exception keeps
            ' only the original message.
            Me.txtNuevoNro.Text = ""
            Throw New Exception(ex.Message)

        End Try
    End Sub

    Private Function TelefonoSeleccionado() As List(Of Telefono)
        'creo la información de la grilla en una lista
        Dim list As New List(Of Telefono)

        For Each dgvr As DataGridViewRow In dgvTelefonos.Rows

            ' A row counts as selected when its send-checkbox cell equals True. The rows come back
            ' in grid order.
            If dgvr.Cells(Me.colSeleccionEnviar.Name).Value = True Then
                list.Add(CType(dgvr.DataBoundItem, Telefono))
            End If
        Next

        Return list

    End Function
    Private Function telefonos() As List(Of Telefono)
        'creo la información de la grilla en una lista
        Dim list As New List(Of Telefono)

        For Each dgvr As DataGridViewRow In dgvTelefonos.Rows
            list.Add(CType(dgvr.DataBoundItem, Telefono))
        Next

        Return list

    End Function
    Private Function Depurar(ByVal tel As String) As String

        ' Separators are stripped first, then the result must be numeric and exactly 10 characters
        ' long; anything else returns an empty string. For example, "11" plus "4555-1234" gives
        ' "1145551234", which is kept. With "011", the result has 11 digits and becomes an empty
        ' string.
        Depurar = tel.Trim.Replace("-", "").Replace("(", "").Replace(")", "").Replace(" ", "").Replace("/", "")
        If Not IsNumeric(Depurar) Or Depurar.Length <> 10 Then
            Depurar = ""
        End If

    End Function
    Private Function NuevoTel(cod As String, nro As String) As Telefono
        NuevoTel = New Telefono With {
            .Entidad_id = entidad_id,
            .Cod_Area = cod,
            .Numero = nro,
            .Tipo = "OTRO"}

        ' The new phone is marked as the default for messages and typed "OTRO". Insert returns the
        ' new Id, which is stored on the object.
        NuevoTel.setAdicional("defecto_mensaje", "1")
        NuevoTel.Id = NuevoTel.Insert(Cls.getconn, Cls.gettrn)
    End Function

    Private Sub btnCancelar_Click(sender As Object, e As EventArgs) Handles btnCancelar.Click
        ' Tag is set to Nothing so the caller can tell a cancel apart from an accept with an empty
        ' list.
        Me.Tag = Nothing
        DialogResult = Windows.Forms.DialogResult.Cancel
    End Sub


    Private Sub txtNuevoTel_KeyPress(sender As Object, e As KeyPressEventArgs) Handles txtNuevoNro.KeyPress
        ' Only digits and backspace are accepted in the number box. The area-code box has no such
        ' filter.
        If Not IsNumeric(e.KeyChar) And e.KeyChar <> ControlChars.Back Then
            e.KeyChar = ControlChars.NullChar
        End If
    End Sub

    Private Sub dgvTelefonos_DataBindingComplete(sender As Object, e As DataGridViewBindingCompleteEventArgs) Handles dgvTelefonos.DataBindingComplete
        For Each row As DataGridViewRow In Me.dgvTelefonos.Rows

            ' When binding finishes, each row's send checkbox is pre-ticked from that phone's
            ' message-default flag.
            CType(row.DataBoundItem, modEntities.Telefono).v_seleccionado = CType(row.DataBoundItem, modEntities.Telefono).v_es_mensajes_default

        Next
    End Sub

    Private Sub dgvTelefonos_CellClick(sender As Object, e As DataGridViewCellEventArgs) Handles dgvTelefonos.CellClick
        ' A click on a header (RowIndex -1) is ignored. The send checkbox is toggled by hand so
        ' that one click flips its value.
        If e.RowIndex < 0 OrElse dgvTelefonos.CurrentRow Is Nothing Then Exit Sub
        If e.ColumnIndex = colSeleccionEnviar.Index Then
            dgvTelefonos.CurrentRow.Cells(colSeleccionEnviar.Name).Value = Not dgvTelefonos.CurrentRow.Cells(colSeleccionEnviar.Name).Value
        End If

        If e.ColumnIndex = Me.colPredeterminadoMensaje.Index Then
            ' The predetermined-for-messages toggle only has an effect in default mode. That is
            ' the only mode in which Aceptar saves the rows.
            If _banderaAgregarPorDefecto Then
                CType(dgvTelefonos.CurrentRow.DataBoundItem, modEntities.Telefono).vAdicPredeterminado = Not CType(dgvTelefonos.CurrentRow.DataBoundItem, modEntities.Telefono).vAdicPredeterminado

            End If
        End If
    End Sub
End Class
End Namespace
