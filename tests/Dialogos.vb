Imports System.Windows.Forms

''' <summary>
''' Answers the modal boxes that a call opens (MessageBox, dialogs): a timer on the test's thread
''' ticks inside their message loop and closes each one with the given answer.
''' </summary>
Public Module Dialogos
    ''' <summary>The control of that name on the form, wherever it sits.</summary>
    Public Function Buscar(Of T As Control)(frm As Form, nombre As String) As T
        Return CType(frm.Controls.Find(nombre, True).Single, T)
    End Function

    ''' <summary>Runs the call, answering every box it opens; returns the titles of the boxes.</summary>
    Public Function Responder(llamada As Action, Optional respuesta As DialogResult = DialogResult.OK) As List(Of String)
        Dim titulos As New List(Of String)
        Dim abiertos = Application.OpenForms.Cast(Of Form).ToList()
        Using reloj As New Timer With {.Interval = 200}
            AddHandler reloj.Tick,
                Sub()
                    For Each f In Application.OpenForms.Cast(Of Form).Where(Function(x) x.Modal AndAlso Not abiertos.Contains(x)).ToList()
                        titulos.Add(f.Text)
                        f.DialogResult = respuesta
                        f.Close()
                    Next
                End Sub
            reloj.Start()
            llamada()
        End Using
        Return titulos
    End Function

    ''' <summary>
    ''' Answers the boxes of that title that another thread opens (a window's polling); adds their
    ''' titles to the list.
    ''' </summary>
    Public Sub ResponderAvisos(titulo As String, respuesta As DialogResult, titulos As List(Of String))
        For Each f In Application.OpenForms.Cast(Of Form).Where(Function(x) x.Text = titulo).ToList()
            titulos.Add(f.Text)
            f.BeginInvoke(Sub() f.DialogResult = respuesta)
        Next
    End Sub

    ''' <summary>Pumps the window messages until the condition holds.</summary>
    Public Sub Esperar(condicion As Func(Of Boolean), Optional segundos As Integer = 40)
        Dim fin = DateTime.Now.AddSeconds(segundos)
        While Not condicion() AndAlso DateTime.Now < fin
            Application.DoEvents()
            Threading.Thread.Sleep(20)
        End While
        Assert.True(condicion(), "timed out")
    End Sub
End Module
