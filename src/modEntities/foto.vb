Imports System.Drawing.Drawing2D
Imports MySql.Data.MySqlClient

Namespace modEntities
    ''' <summary>
    ''' A photo or file of a product. The file itself lives on the photo service (ClsFoto): its name
    ''' and folder there are the extra values NOMBRE and PATH, and its id on the web store is ID_WEB.
    ''' foto (thumbnail) and fotoReal (original) hold the bytes fetched from the service, and
    ''' vArchivoAGuardar the bytes still to be uploaded.
    ''' </summary>
    Public Class foto
        Inherits ClsAdicionales
        Public Property producto_id As Integer
        ''' <summary>The photo was taken off the product (column baja).</summary>
        Public Property vBaja As Boolean
        ''' <summary>The state of the row in the list being edited: "D" when it is to be deleted.</summary>
        Public Property EstadoFila As String = ""

        Public Property foto As Byte()
        Public Property fotoReal As Byte()
        Public Property vArchivoAGuardar As Byte()

        Private Shared ReadOnly ExtensionesImagen As String() = {"jpg", "jpeg", "png", "gif", "bmp"}

        Public ReadOnly Property vAdicNombreArchivo As String
            Get
                Return getAdicional("NOMBRE")
            End Get
        End Property

        Public Property vIdWebAdic As Integer
            Get
                Dim idWeb As Integer
                Integer.TryParse(getAdicional("ID_WEB"), idWeb)
                Return idWeb
            End Get
            Set(value As Integer)
                setAdicional("ID_WEB", value)
            End Set
        End Property

        ''' <summary>True when the file's name has the extension of an image.</summary>
        Public ReadOnly Property vEsImagen As Boolean
            Get
                Return ExtensionesImagen.Contains(modFunciones.FuncUtiles.GetExtensionFromPath(vAdicNombreArchivo).ToLower)
            End Get
        End Property

        ''' <summary>The icon of a file that is not an image: a page with the file's extension on it.</summary>
        Public Function vIconoArchivo(nombreArchivo As String) As Image
            Dim icono As New Bitmap(64, 64)
            Using g = Graphics.FromImage(icono)
                g.SmoothingMode = SmoothingMode.AntiAlias
                g.Clear(Color.Transparent)
                Dim hoja = {New Point(12, 4), New Point(40, 4), New Point(52, 16), New Point(52, 60), New Point(12, 60)}
                g.FillPolygon(Brushes.White, hoja)
                g.DrawPolygon(Pens.DimGray, hoja)
                g.DrawLines(Pens.DimGray, {New Point(40, 4), New Point(40, 16), New Point(52, 16)})
                Using fuente As New Font(FontFamily.GenericSansSerif, 9, FontStyle.Bold)
                    g.DrawString(modFunciones.FuncUtiles.GetExtensionFromPath(nombreArchivo).ToUpper, fuente, Brushes.SteelBlue,
                                 New RectangleF(12, 24, 40, 24), New StringFormat With {.Alignment = StringAlignment.Center})
                End Using
            End Using
            Return icono
        End Function

        Private Sub CargarParametros(cmd As MySqlCommand)
            cmd.Parameters.AddWithValue("@producto_id", producto_id)
            cmd.Parameters.AddWithValue("@baja", vBaja)
        End Sub

        Public Function Insert(conn As MySqlConnection, trn As MySqlTransaction) As Integer
            Using cmd As New MySqlCommand("INSERT INTO foto (producto_id, baja) VALUES (@producto_id, @baja)", conn, trn)
                CargarParametros(cmd)
                cmd.ExecuteNonQuery()
                id = CInt(cmd.LastInsertedId)
            End Using
            GuardarAdicionales(conn, trn)
            Return id
        End Function

        Public Sub Update(conn As MySqlConnection, Optional trn As MySqlTransaction = Nothing)
            Using cmd As New MySqlCommand("UPDATE foto SET producto_id = @producto_id, baja = @baja WHERE id = @id", conn, trn)
                CargarParametros(cmd)
                cmd.Parameters.AddWithValue("@id", id)
                cmd.ExecuteNonQuery()
            End Using
            GuardarAdicionales(conn, trn)
        End Sub
    End Class
End Namespace
