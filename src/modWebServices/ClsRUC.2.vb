' Looks up a taxpayer RUC by driving a WebBrowser control that is never shown: it loads a search
' page, fills in the search field, clicks its search button and then reads the results table.
' ConsultarDatos and AutocompletarDatos both reset state and start navigation.
' event_DocumentCompleted submits the form once, guarded by flag_invoke, and then attaches
' Web_Resultado to handle the results page. Web_Resultado fills lstDataPersona and asks the user
' whether to copy the first match's name parts into the text boxes. datos_persona splits the
' business name at its comma into surname and given name.
Imports System.Windows.Forms
Namespace modWebServices

Public Class ClsRUC

    ''' <summary>
    ''' One browser is reused for every lookup, so each handler is removed before it is added again,
    ''' keeping one subscription of each.
    ''' </summary>
    Public WithEvents Web As WebBrowser = New WebBrowser()

    Public ruc As String
    ''' <summary>
    ''' A new list is made for each lookup, so rows from an earlier lookup are dropped.
    ''' </summary>
    Public lstDataPersona As List(Of datos_persona)

    ''' <summary>
    ''' Only AutocompletarDatos sets these boxes, and Web_Resultado skips a box that is Nothing.
    ''' </summary>
    Public txtNombre As TextBox
    Public txtApellido As TextBox

    ''' <summary>
    ''' Set once the search button has been clicked, so later DocumentCompleted events do not fill
    ''' in or submit the form again.
    ''' </summary>
    Dim flag_invoke As Boolean

    Public Sub ConsultarDatos(strRuc As String)

        Web.ScriptErrorsSuppressed = True
        flag_invoke = False

        ruc = strRuc
        lstDataPersona = New List(Of datos_persona)

        RemoveHandler Web.DocumentCompleted, AddressOf event_DocumentCompleted
        AddHandler Web.DocumentCompleted, AddressOf event_DocumentCompleted
        Web.Navigate("https://py.tributalo.com")
        ' Pumps the message loop until the page reports Complete, so DocumentCompleted handlers
        ' can run while the caller waits on this thread.
        While Web.ReadyState <> WebBrowserReadyState.Complete
            Application.DoEvents()
        End While
    End Sub

    ''' <summary>
    ''' Works like ConsultarDatos, but also keeps the text boxes that Web_Resultado fills when the
    ''' user confirms.
    ''' </summary>
    Public Sub AutocompletarDatos(strRuc As String, ByRef txtNombre As TextBox, ByRef txtApellido As TextBox)

        Web.ScriptErrorsSuppressed = True
        flag_invoke = False

        ruc = strRuc
        Me.txtNombre = txtNombre
        Me.txtApellido = txtApellido

        lstDataPersona = New List(Of datos_persona)

        RemoveHandler Web.DocumentCompleted, AddressOf event_DocumentCompleted
        AddHandler Web.DocumentCompleted, AddressOf event_DocumentCompleted
        Web.Navigate("https://py.tributalo.com")
        While Web.ReadyState <> WebBrowserReadyState.Complete
            Application.DoEvents()
        End While
    End Sub


    Private Sub event_DocumentCompleted(ByVal sender As Object, ByVal e As WebBrowserDocumentCompletedEventArgs)
        ' Only pages completed before the click are treated as the search form.
        If flag_invoke <> True Then
            InjectAlertBlocker()
            Dim wDocument As HtmlWindow = Web.Document.Window
            ' Rellenando campos
            Dim txfCiudad As HtmlElement = Web.Document.GetElementById("CompaniesName")
            If txfCiudad IsNot Nothing Then
                txfCiudad.SetAttribute("value", ruc)
                ' Pulsando botón
                Dim elementCollection As HtmlElementCollection = Web.Document.GetElementsByTagName("input")
                For Each curElement As HtmlElement In elementCollection
                    ' The first submit input whose value is Buscar is clicked. If none matches,
                    ' flag_invoke stays False and the next completed document is tried again.
                    If curElement.GetAttribute("type") = "submit" And curElement.GetAttribute("value") = "Buscar" Then
                        curElement.InvokeMember("click")
                        flag_invoke = True
                        ' The results handler is attached only after the click, so it handles the
                        ' page that the submit loads.
                        RemoveHandler Web.DocumentCompleted, AddressOf Web_Resultado
                        AddHandler Web.DocumentCompleted, AddressOf Web_Resultado
                        Exit For
                    End If
                Next
            End If
        End If
    End Sub

    Private Sub Web_Resultado(ByVal sender As Object, ByVal e As WebBrowserDocumentCompletedEventArgs)
        ' Records whether any row had a RUC cell, which decides between the confirmation dialog
        ' and the no-results message.
        Dim r_ruc As Boolean = False

        Dim tbl_list As HtmlElement = Web.Document.GetElementById("list_table")
        If tbl_list IsNot Nothing Then
            ' Rows from every tbody are gathered into one list before they are parsed.
            Dim lstTR = New List(Of HtmlElement)

            Dim lsttBody As HtmlElementCollection = tbl_list.GetElementsByTagName("tbody")
            If lsttBody IsNot Nothing Then
                For Each tBody As HtmlElement In lsttBody
                    Dim lsttTR As HtmlElementCollection = tBody.GetElementsByTagName("tr")
                    If lsttTR IsNot Nothing Then
                        For Each tr As HtmlElement In lsttTR
                            lstTR.Add(tr)
                        Next
                    End If
                Next
            End If

            For Each row As HtmlElement In lstTR
                Dim dataPersona As New datos_persona
                Dim fila_ruc As Boolean = False
                Dim lsttd As HtmlElementCollection = row.GetElementsByTagName("td")
                If lsttd IsNot Nothing Then
                    For Each td As HtmlElement In lsttd
                        ' Cells are matched by their data-label through ToUpper, so the match
                        ' ignores case. For example, "Razon Social" fills razon_social. Cells
                        ' without a label are ignored.
                        Dim dataLabel = td.GetAttribute("data-label")
                        If Not String.IsNullOrWhiteSpace(dataLabel) Then
                            Select Case dataLabel.ToUpper
                                Case "RUC"
                                    dataPersona.ruc = td.InnerText
                                    r_ruc = True
                                    fila_ruc = True
                                Case "RAZON SOCIAL"
                                    dataPersona.razon_social = td.InnerText
                            End Select
                        End If
                    Next

                    ' A row is kept only if it had a RUC cell, even when that cell's text is
                    ' empty.
                    If fila_ruc Then
                        lstDataPersona.Add(dataPersona)
                    End If
                End If
            Next

            ' If the page has no list_table, neither message is shown.
            If r_ruc Then

                If lstDataPersona Is Nothing OrElse lstDataPersona.Any = False Then
                    Exit Sub
                End If

                Dim msg As String = ""
                ' Only the first row is shown and used, even when there are several matches.
                msg &= String.Format("{0}- RUC: {1}", vbCrLf, lstDataPersona.First.ruc)
                msg &= String.Format("{0}- Apellido y Nombre: {1}", vbCrLf, lstDataPersona.First.razon_social)
                msg &= String.Format("{0}{1}¿Desea reemplazar los datos encontrados?", vbCrLf, vbCrLf)
                Dim bttDialog As MessageBoxButtons = MessageBoxButtons.YesNoCancel
                Dim frm = New modFunciones.FrmInfo("Resultados de La Búsqueda", msg, "", bttDialog, MessageBoxDefaultButton.Button3, False)
                modEstilos.ClsEstilo.AplicarEstilo(frm, modEntities.ClsVariablesSesion.Instancia)
                ' Only Yes copies the names. No and Cancel leave the boxes unchanged.
                If frm.ShowDialog = DialogResult.Yes Then
                    If txtNombre IsNot Nothing Then txtNombre.Text = lstDataPersona.First.vNombre
                    If txtApellido IsNot Nothing Then txtApellido.Text = lstDataPersona.First.vApellido
                End If


            Else
                MessageBox.Show("No se encontraron resultados.", "Búsqueda por RUC")
            End If
        End If
    End Sub

    Private Sub InjectAlertBlocker()
        Dim document = Web.Document
        ' Takes the first head element of the page and appends the script there.
        Dim head = document.GetElementsByTagName("head")(0)
        Dim scriptEl = document.CreateElement("script")
        ' Setting "text" gives the script its body, which defines an empty function named Salir in
        ' the page.
        scriptEl.SetAttribute("text", "function Salir()  { };")
        head.AppendChild(scriptEl)
    End Sub


    Public Class datos_persona
        Public Property ruc As String = ""
        Public Property razon_social As String = ""
        ''' <summary>
        ''' Returns the trimmed text before the first comma, so "PEREZ, JUAN" gives "PEREZ". A name
        ''' with no comma returns the whole trimmed text.
        ''' </summary>
        Public ReadOnly Property vApellido As String
            Get
                If Not String.IsNullOrWhiteSpace(razon_social) Then
                    Dim x = razon_social.Split(",")
                    If x.Length > 0 Then Return x(0).Trim
                End If
                Return ""
            End Get
        End Property
        ''' <summary>
        ''' Returns the trimmed second piece, so "PEREZ, JUAN" gives "JUAN" and "A, B, C" gives "B".
        ''' A name with no comma returns "".
        ''' </summary>
        Public ReadOnly Property vNombre As String
            Get
                If Not String.IsNullOrWhiteSpace(razon_social) Then
                    Dim x = razon_social.Split(",")
                    If x.Length > 1 Then Return x(1).Trim
                End If
                Return ""
            End Get
        End Property

    End Class

End Class
End Namespace
