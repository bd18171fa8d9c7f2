Imports System.Drawing
Imports System.Drawing.Imaging
Imports System.IO
Imports System.Text
Imports modEntities
Imports modWebServices

''' <summary>
''' Checks ClsFoto's round trip of files through the SOAP image service whose URL the constructor
''' stores in a parameter. NuevaFoto inserts a foto row carrying NOMBRE and PATH as extras and hands
''' back a new foto holding only that id and the bytes to send. Each later call therefore has to
''' find name and folder from the database. SetWsFoto uploads. GetWsFoto fills foto with a thumbnail
''' whose width comes from ANCHO THUMB IMAGENES, and GetWsFotoReal fills fotoReal with the whole
''' file.
''' </summary>
<Collection("db")>
Public Class FotoTests

    Public Sub New()
        ' Limpiar also drops the cached parameters; with no thumbnail width set, the listing test
        ' expects thumbnails 100 wide.
        Db.Limpiar("parametro", "foto", "adicional")
        parametro.SetValor("FOTOS API ZENTANIX", Db.Stubs & "/fotos/servicio_web/ws_imagen.php", "URL Para la API SOAP de Fotos", 0, ClsEnumerados.Acceso.SYS_ADMIN, "SISTEMA")
    End Sub

    ''' <summary>A photo stored in the database with its name and folder; read back by its id alone.</summary>
    Private Shared Function NuevaFoto(nombre As String, Optional archivo As Byte() = Nothing) As foto
        Dim f As New foto With {.producto_id = 12}
        f.setAdicional("NOMBRE", nombre)
        f.setAdicional("PATH", "/tmp/prod/12/")
        f.Insert(ClsVariablesSesion.Instancia.getConn, Nothing)
        Return New foto With {.id = f.id, .vArchivoAGuardar = archivo}
    End Function

    ''' <summary>A 400x200 PNG: red on the left half, blue on the right.</summary>
    Private Shared Function Imagen() As Byte()
        Using bmp As New Bitmap(400, 200)
            Using g = Graphics.FromImage(bmp)
                g.Clear(Color.Red)
                g.FillRectangle(Brushes.Blue, 200, 0, 200, 200)
            End Using
            Using ms As New MemoryStream
                bmp.Save(ms, ImageFormat.Png)
                Return ms.ToArray
            End Using
        End Using
    End Function

    <Fact>
    Public Sub UploadedPhotoComesBackWholeAndAsThumbnailOfTheParameterWidth()
        parametro.SetValor("ANCHO THUMB IMAGENES", "80", "", 0, ClsEnumerados.Acceso.SYS_ADMIN, "IMAGENES")
        ' The file is uploaded with this capitalisation and fetched below in lower case, and the
        ' test expects that lookup to find it.
        Dim subida = NuevaFoto("Producto Rojo.PNG", Imagen())

        ClsFoto.SetWsFoto(subida)
        ' A successful upload clears the pending bytes; a refused one keeps them.
        Assert.Null(subida.vArchivoAGuardar)

        Dim f = ClsFoto.GetWsFoto(NuevaFoto("producto rojo.png"))
        ClsFoto.GetWsFotoReal(f)
        Using thumb = ImagenDe(f.foto), real = ImagenDe(f.fotoReal)
            ' 80 of 400 is a fifth, so the height of 200 becomes 40.
            Assert.Equal(New Size(80, 40), thumb.Size)
            Assert.Equal(New Size(400, 200), real.Size)
            ' Pixels near each end show the whole image comes back unscaled and the right way
            ' round.
            Assert.Equal(Color.Red.ToArgb, real.GetPixel(10, 100).ToArgb)
            Assert.Equal(Color.Blue.ToArgb, real.GetPixel(390, 100).ToArgb)
        End Using
    End Sub

    <Fact>
    Public Sub UploadedFileComesBackByteForByteWithAnIconAsThumbnail()
        Dim pdf = Encoding.UTF8.GetBytes("%PDF-1.4 factura 0001-00000042")
        ClsFoto.SetWsFoto(NuevaFoto("Factura.pdf", pdf))

        Dim f = NuevaFoto("factura.pdf")
        ' The two fetches run in the opposite order from the first test; the file's bytes return
        ' unchanged, and the thumbnail is a 64-wide image.
        ClsFoto.GetWsFotoReal(f)
        ClsFoto.GetWsFoto(f)

        Assert.Equal(pdf, f.fotoReal)
        Assert.Equal(64, ImagenDe(f.foto).Width)
    End Sub

    <Fact>
    Public Sub ListingFetchesEveryPhotoOnlyWhenTheServiceIsInUse()
        ClsFoto.SetWsFoto(NuevaFoto("uno.png", Imagen()))
        ClsFoto.SetWsFoto(NuevaFoto("dos.txt", {65, 66}))
        Dim lista = New List(Of foto) From {NuevaFoto("uno.png"), NuevaFoto("dos.txt")}

        ClsFoto.GetWsFotos(lista, False)
        ClsFoto.GetWsFotosReales(lista, False)
        ' Without USA_WEBSERVICE_FOTOS, both listing calls leave every foto untouched.
        Assert.True(lista.All(Function(x) x.foto Is Nothing AndAlso x.fotoReal Is Nothing))

        parametro.SetValor("USA_WEBSERVICE_FOTOS", "1", "", 0, ClsEnumerados.Acceso.SYS_ADMIN, "IMAGENES")
        ClsFoto.GetWsFotos(lista, False)
        ClsFoto.GetWsFotosReales(lista, False)
        Assert.Equal(100, ImagenDe(lista(0).foto).Width)
        Assert.Equal(400, ImagenDe(lista(0).fotoReal).Width)
        ' A text file's bytes come back exactly as they were sent.
        Assert.Equal(New Byte() {65, 66}, lista(1).fotoReal)
    End Sub

    <Fact>
    Public Sub DeletedPhotoNoLongerExists()
        Dim f = NuevaFoto("borrar.png", Imagen())
        Assert.False(ClsFoto.ExisteWsFoto(f))
        ClsFoto.SetWsFoto(f)
        Assert.True(ClsFoto.ExisteWsFoto(f))

        Assert.False(ClsFoto.EliminarWsFoto(f))

        Assert.False(ClsFoto.ExisteWsFoto(f))
        ' After deletion the thumbnail is an empty array, not Nothing.
        Assert.Empty(ClsFoto.GetWsFoto(f).foto)
        ' The table was emptied, so id + 1 has no foto row, and the call is expected to return
        ' True for it.
        Assert.True(ClsFoto.EliminarWsFoto(New foto With {.id = f.id + 1}))
    End Sub

    <Fact>
    Public Sub ServiceIsAvailable()
        Assert.True(ClsFoto.WebServiceAvailable())
    End Sub

    <Fact>
    Public Sub UploadThatTheServiceRefusesThrowsAndKeepsTheFile()
        parametro.SetValor("ANCHO THUMB IMAGENES", "0", "", 0, ClsEnumerados.Acceso.SYS_ADMIN, "IMAGENES")
        Dim f = NuevaFoto("rechazada.png", Imagen())

        Dim ex = Assert.Throws(Of Exception)(Sub() ClsFoto.SetWsFoto(f))
        ' A width of 0 makes the service refuse the upload; the message joins the folder, the name
        ' without its extension and the server's own text.
        Assert.Equal("El servidor de imágenes no pudo guardar '/tmp/prod/12/rechazada': Ancho de miniatura invalido: 0", ex.Message)
        Assert.NotNull(f.vArchivoAGuardar)
        Assert.False(ClsFoto.ExisteWsFoto(f))

        ' An empty file is refused too, with a message that zero bytes were stored.
        Dim vacio = NuevaFoto("vacio.txt", New Byte() {})
        ex = Assert.Throws(Of Exception)(Sub() ClsFoto.SetWsFoto(vacio))
        Assert.Contains("se guardó con 0 bytes", ex.Message)
    End Sub

    Private Shared Function ImagenDe(bytes As Byte()) As Bitmap
        ' The stream stays open because a Bitmap built from a stream needs that stream for its
        ' whole lifetime.
        Return New Bitmap(New MemoryStream(bytes))
    End Function
End Class
