Imports MySql.Data.MySqlClient

Namespace modEntities
    ''' <summary>
    ''' A photo or file of a product. Its extra values NOMBRE and PATH name the file and its folder
    ''' (on the photo service, when the ERP uses it); foto is the thumbnail and fotoReal the whole file,
    ''' and vArchivoAGuardar the bytes still to be uploaded.
    ''' </summary>
    Public Class foto
        Inherits ClsAdicionales
        Public Property producto_id As Integer
        Public Property orden As Integer
        Public Property foto As Byte()
        Public Property fotoReal As Byte()
        ''' <summary>The photo was removed from the product (column baja).</summary>
        Public Property vBaja As Boolean
        ''' <summary>The row's state in a screen's list ("D": deleted there); not stored.</summary>
        Public Property EstadoFila As Char
        ''' <summary>The bytes of a file chosen to be stored, until they are uploaded (not stored here).</summary>
        Public Property vArchivoAGuardar As Byte()

        Private Const COLUMNAS As String = "id, producto_id, orden, foto, foto_real, baja"

        Private Sub Cargar(dr As IDataRecord)
            id = CInt(dr("id"))
            producto_id = CInt(dr("producto_id"))
            orden = CInt(dr("orden"))
            foto = If(IsDBNull(dr("foto")), Nothing, CType(dr("foto"), Byte()))
            fotoReal = If(IsDBNull(dr("foto_real")), Nothing, CType(dr("foto_real"), Byte()))
            vBaja = CBool(dr("baja"))
        End Sub

        Public Shared Function FillListByProducto(producto_id As Integer, conn As MySqlConnection, Optional trn As MySqlTransaction = Nothing) As List(Of foto)
            Return ClsBaseDatos.Lista(Of foto)("SELECT " & COLUMNAS & " FROM foto WHERE producto_id = @p0 ORDER BY orden, id", conn, trn, Sub(o, dr) o.Cargar(dr), producto_id)
        End Function

        Public Function Insert(conn As MySqlConnection, trn As MySqlTransaction) As Integer
            id = ClsBaseDatos.Ejecutar("INSERT INTO foto (producto_id, orden, foto, foto_real, baja) VALUES (@p0, @p1, @p2, @p3, @p4)",
                                       conn, trn, producto_id, orden, foto, fotoReal, vBaja)
            GuardarAdicionales(conn, trn)
            Return id
        End Function

        ''' <summary>Saves the row; bytes set to Nothing (not held in memory) keep what is stored.</summary>
        Public Sub Update(conn As MySqlConnection, Optional trn As MySqlTransaction = Nothing)
            ClsBaseDatos.Ejecutar("UPDATE foto SET producto_id = @p0, orden = @p1, foto = COALESCE(@p2, foto), foto_real = COALESCE(@p3, foto_real), baja = @p4 WHERE id = @p5",
                                  conn, trn, producto_id, orden, foto, fotoReal, vBaja, id)
            GuardarAdicionales(conn, trn)
        End Sub

        ''' <summary>The file's name (extra value NOMBRE).</summary>
        Public ReadOnly Property vAdicNombreArchivo As String
            Get
                Return getAdicional("NOMBRE")
            End Get
        End Property

        ''' <summary>The file is an image, by the extension of its name.</summary>
        Public ReadOnly Property vEsImagen As Boolean
            Get
                Return {"jpg", "jpeg", "png", "gif", "bmp", "webp"}.Contains(IO.Path.GetExtension(vAdicNombreArchivo).TrimStart("."c).ToLower)
            End Get
        End Property

        ''' <summary>The icon that stands for a file that is not an image: a page with the file's extension.</summary>
        Public Function vIconoArchivo(nombreArchivo As String) As Image
            Dim bmp As New Bitmap(64, 64)
            Using g = Graphics.FromImage(bmp), letra As New Font(FontFamily.GenericSansSerif, 11, FontStyle.Bold)
                g.Clear(Color.White)
                g.DrawRectangle(Pens.Gray, 8, 2, 47, 59)
                g.DrawString(IO.Path.GetExtension(If(nombreArchivo, "")).TrimStart("."c).ToUpper, letra, Brushes.DarkBlue, New RectangleF(8, 22, 48, 20),
                             New StringFormat With {.Alignment = StringAlignment.Center})
            End Using
            Return bmp
        End Function
    End Class
End Namespace
