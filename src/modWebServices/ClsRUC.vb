' Looks up a RUC through a web page driven by an embedded WebBrowser, then offers the match to the
' user. Each public method resets state, hooks event_DocumentCompleted and navigates to the
' configured URL. That handler types the number into the CompaniesName field, clicks the Buscar
' submit input and hooks Web_Resultado. Web_Resultado reads the rows of list_table into
' datos_persona entries and shows the first one in a Yes/No/Cancel dialog. On Yes, the name parts
' go into the boxes stored by AutocompletarDatos.
Imports System.Windows.Forms
Imports modEntities
Imports modEstilos

Namespace modWebServices
Public Class ClsRUC
    Public WithEvents Web As New WebBrowser
    Public ruc As String
    Public lstDataPersona As List(Of datos_persona)
    Public txtNombre As TextBox
    Public txtApellido As TextBox
    ''' <summary>
    ''' False until the search button is clicked; while True, event_DocumentCompleted ignores every
    ''' later page load, including the results page.
    ''' </summary>
    Private flag_invoke As Boolean

    Public Sub ConsultarDatos(strRuc As String)
        Web.ScriptErrorsSuppressed = True
        flag_invoke = False

        ruc = strRuc
        ' A fresh list per lookup, so Web_Resultado reports only rows from this search.
        lstDataPersona = New List(Of datos_persona)
        ' The handlers of an earlier lookup go first, so a reused instance shows one dialog.
        RemoveHandler Web.DocumentCompleted, AddressOf event_DocumentCompleted
        RemoveHandler Web.DocumentCompleted, AddressOf Web_Resultado
        AddHandler Web.DocumentCompleted, AddressOf event_DocumentCompleted
        Web.Navigate(My.Settings.modWebServices_ClsRUC_Url)

        ' Pumps messages so the browser can load and raise DocumentCompleted on this thread; the
        ' results dialog comes from the event handlers, not from this loop.
        While 1
            If Web.ReadyState = WebBrowserReadyState.Complete Then
                Exit While
            End If
            Application.DoEvents()
        End While
    End Sub

    ''' <summary>
    ''' Same steps as ConsultarDatos, plus keeping both boxes in fields so Web_Resultado can fill
    ''' them when the user answers Yes.
    ''' </summary>
    Public Sub AutocompletarDatos(strRuc As String, ByRef txtNombre As TextBox, ByRef txtApellido As TextBox)
        Web.ScriptErrorsSuppressed = True
        flag_invoke = False

        ruc = strRuc
        Me.txtNombre = txtNombre
        Me.txtApellido = txtApellido
        lstDataPersona = New List(Of datos_persona)
        ' The handlers of an earlier lookup go first, so a reused instance shows one dialog.
        RemoveHandler Web.DocumentCompleted, AddressOf event_DocumentCompleted
        RemoveHandler Web.DocumentCompleted, AddressOf Web_Resultado
        AddHandler Web.DocumentCompleted, AddressOf event_DocumentCompleted
        Web.Navigate(My.Settings.modWebServices_ClsRUC_Url)

        While 1
            If Web.ReadyState = WebBrowserReadyState.Complete Then
                Exit While
            End If
            Application.DoEvents()
        End While
    End Sub

    Private Sub event_DocumentCompleted(sender As Object, e As WebBrowserDocumentCompletedEventArgs)
        ' This handler stays attached after the click, so without this check each later load would
        ' fill and submit the form again.
        If flag_invoke Then Return
        ' Runs on each handled load before the form is touched, adding an empty Salir function to
        ' the page.
        InjectAlertBlocker()
        Dim win = Web.Document.Window

        Dim txt As HtmlElement = Web.Document.GetElementById("CompaniesName")

        ' Loads without the CompaniesName field are skipped, and the handler waits for the next
        ' one.
        If txt IsNot Nothing Then
            txt.SetAttribute("value", ruc)

            Dim allInputs As HtmlElementCollection = Web.Document.GetElementsByTagName("input")
            For Each inputbtn As HtmlElement In allInputs
                ' Only a submit input whose value is Buscar counts; the first match is clicked and
                ' the loop stops, so one search is sent.
                If inputbtn.GetAttribute("type") = "submit" And inputbtn.GetAttribute("value") = "Buscar" Then
                    inputbtn.InvokeMember("click") 'click on the submit button  
                    flag_invoke = True
                    ' Hooked only after the click, so the results handler sees only loads that
                    ' follow the submission.
                    AddHandler Web.DocumentCompleted, AddressOf Web_Resultado
                    Exit For
                End If
            Next

        End If
    End Sub

    Private Sub Web_Resultado(sender As Object, e As WebBrowserDocumentCompletedEventArgs)
        Dim existe As Boolean = False
        Dim tabla As HtmlElement = Web.Document.GetElementById("list_table")
        ' Loads without the results table produce no list and no dialog.
        If tabla Is Nothing Then Return

        Dim lst As New List(Of HtmlElement)

        Dim oTags As HtmlElementCollection = tabla.GetElementsByTagName("tbody")
        If oTags IsNot Nothing Then
            For Each item As HtmlElement In oTags
                Dim tr As HtmlElementCollection = item.GetElementsByTagName("tr")
                If tr IsNot Nothing Then
                    For Each trr As HtmlElement In tr
                        lst.Add(trr)
                    Next
                End If
            Next
        End If

        For Each x As HtmlElement In lst
            Dim data As New datos_persona
            ' A row is kept only if one of its cells has data-label RUC in any letter case; a row
            ' with only a RAZON SOCIAL cell is dropped.
            existe = False
            Dim td As HtmlElementCollection = x.GetElementsByTagName("td")
            If td IsNot Nothing Then
                For Each td_elemento As HtmlElement In td
                    Dim label As String
                    label = td_elemento.GetAttribute("data-label")
                    If Not String.IsNullOrWhiteSpace(label) Then
                        If label.ToUpper = "RUC" Then
                            data.ruc = td_elemento.InnerText
                            existe = True
                        End If
                        If label.ToUpper = "RAZON SOCIAL" Then
                            data.razon_social = td_elemento.InnerText
                        End If
                    End If
                Next
                If existe Then
                    lstDataPersona.Add(data)
                End If
            End If
        Next

        ' With no kept rows, a plain message reports no results; otherwise only the first entry is
        ' shown, however many rows matched.
        If lstDataPersona.Any() Then
            If lstDataPersona IsNot Nothing Then
                If lstDataPersona.Any() Then
                    Dim vmsg As String = ""
                    vmsg += String.Format("{0}- RUC: {1}", vbNewLine, lstDataPersona.First().ruc)
                    vmsg += String.Format("{0}- Apellido y Nombre: {1}", vbNewLine, lstDataPersona.First().razon_social)
                    vmsg += String.Format("{0}{1}¿Desea reemplazar los datos encontrados?", vbNewLine, vbNewLine)

                    Dim msgButton = MessageBoxButtons.YesNoCancel
                    Dim msgObj As Form = New modFunciones.FrmInfo("Resultados de La Búsqueda", vmsg, "", msgButton, MessageBoxDefaultButton.Button3, False)
                    ClsEstilo.AplicarEstilo(msgObj, ClsVariablesSesion.Instancia)

                    Dim result = msgObj.ShowDialog()
                    ' After ConsultarDatos the boxes are the ones the caller set, if any.
                    If result = DialogResult.Yes AndAlso txtNombre IsNot Nothing AndAlso txtApellido IsNot Nothing Then
                        ' Both values come from splitting razon_social at its commas; see
                        ' datos_persona.
                        txtNombre.Text = lstDataPersona.First().vNombre
                        txtApellido.Text = lstDataPersona.First().vApellido
                    End If

                End If
            End If
        Else
            MessageBox.Show("No se encontraron resultados.", "Búsqueda por RUC")
        End If
    End Sub

    Private Sub InjectAlertBlocker()
        Dim document As HtmlDocument = Web.Document
        ' Assumes the page has a head element and takes the first one; appending the script there
        ' runs its definition in the page.
        Dim head As HtmlElement = document.GetElementsByTagName("head")(0)
        Dim script As HtmlElement = document.CreateElement("script")

        script.SetAttribute("text", SCRIPT_BLOCKER_ALERT)
        head.AppendChild(script)
    End Sub

    Private Const SCRIPT_BLOCKER_ALERT = "function Salir()  { };"

    Public Class datos_persona
        Public Property ruc As String = ""
        Public Property razon_social As String = ""

        ''' <summary>
        ''' Text before the first comma, trimmed: "AAA BBB, CCC" gives "AAA BBB". With no comma it
        ''' gives the whole trimmed text; a blank razon_social gives "".
        ''' </summary>
        Public ReadOnly Property vApellido As String
            Get
                If Not String.IsNullOrWhiteSpace(razon_social) Then
                    Dim arr = razon_social.Split(",")
                    If arr.Length > 0 Then
                        Return arr(0).Trim
                    End If
                End If
                Return ""
            End Get

        End Property

        ''' <summary>
        ''' Text between the first and second commas, trimmed: "AAA BBB, CCC" gives "CCC". With no
        ''' comma, or a blank razon_social, it gives "".
        ''' </summary>
        Public ReadOnly Property vNombre As String
            Get
                If Not String.IsNullOrWhiteSpace(razon_social) Then
                    Dim arr = razon_social.Split(",")
                    If arr.Length > 1 Then
                        Return arr(1).Trim
                    End If
                End If
                Return ""
            End Get
        End Property
    End Class
End Class
End Namespace
