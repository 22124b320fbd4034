Imports System.Collections.Specialized
Imports System.Net
Imports System.Text.RegularExpressions
Imports System.Web
Imports Xunit

' Starts the example site with the README's start command and stops it when the tests end.
Public Class Sitio
    Implements IDisposable

    ''' <summary>
    ''' The page address that every request in these tests targets; the tests read label spans from
    ''' what it returns.
    ''' </summary>
    Public Const Pagina As String = "http://127.0.0.1:8086/modulos/demo/Default.aspx"
    Private ReadOnly servidor As Process

    Public Sub New()
        ' Four levels up from the test binaries' directory is taken as the repository root, where
        ' example/serve is run from.
        Dim raiz As String = IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "..", "..", "..")
        servidor = Process.Start(New ProcessStartInfo("bash", "example/serve") With {.WorkingDirectory = raiz, .UseShellExecute = False})
        ' Polls once a second for up to 180 tries, giving the site about three minutes to start; a
        ' WebException means it is not answering yet, and any other exception escapes the
        ' constructor.
        For intento As Integer = 1 To 180
            Try
                Leer()
                Return
            Catch ex As WebException
                Threading.Thread.Sleep(1000)
            End Try
        Next
        Throw New TimeoutException("the example site did not answer at " & Pagina)
    End Sub

    ''' <summary>
    ''' Fetches the page with a GET and HTML-decodes it, so encoded label text comes back as plain
    ''' characters for comparison.
    ''' </summary>
    Public Function Leer() As String
        Return HttpUtility.HtmlDecode(New WebClient().DownloadString(Pagina))
    End Function

    ' Posts the page back as a click on btnGuardar with the three text boxes.
    Public Function Guardar(ByVal opciones As String, ByVal nombre As String, ByVal titulo As String) As String
        ' A fresh GET supplies the hidden fields for the post; the .x and .y pairs are the click
        ' coordinates an image button submits, which is how ASP.NET recognises btnGuardar as
        ' clicked.
        Return Enviar(Leer(), New NameValueCollection From {{"txtOpciones", opciones}, {"txtNombre", nombre}, {"txtTitulo", titulo}, {"btnGuardar.x", "3"}, {"btnGuardar.y", "4"}})
    End Function

    ' Posts back the page that html holds as a click on btnBorrar.
    Public Function Borrar(ByVal html As String) As String
        ' The html should be a page returned by Guardar, because btnBorrar is disabled in the
        ' markup and only btnGuardar_Click enables it.
        Return Enviar(html, New NameValueCollection From {{"btnBorrar.x", "3"}, {"btnBorrar.y", "4"}})
    End Function

    Private Function Enviar(ByVal html As String, ByVal campos As NameValueCollection) As String
        ' Copies each hidden field whose name starts with two underscores, such as the view state,
        ' into the post; the pattern needs name, id and value in that order, and setting by key
        ' replaces rather than duplicates a value.
        For Each oculto As Match In Regex.Matches(html, "name=""(__\w+)"" id=""\w+"" value=""([^""]*)""")
            campos(oculto.Groups(1).Value) = oculto.Groups(2).Value
        Next
        ' UploadValues sends a form POST; the response bytes are read as UTF-8 and decoded the
        ' same way as in Leer.
        Return HttpUtility.HtmlDecode(Text.Encoding.UTF8.GetString(New WebClient().UploadValues(Pagina, campos)))
    End Function

    Public Shared Function Etiqueta(ByVal html As String, ByVal id As String) As String
        ' Returns the span's text, or an empty string when no span with that id matches, since a
        ' failed Match has empty groups.
        Return Regex.Match(html, "<span id=""" & id & """>([^<]*)</span>").Groups(1).Value
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Sends SIGTERM through the kill command, then waits for the server process itself to end.
        Process.Start("kill", "-TERM " & servidor.Id).WaitForExit()
        servidor.WaitForExit()
    End Sub
End Class

''' <summary>
''' The class fixture makes xUnit create one Sitio for all these tests and dispose it after the last
''' one, so the site starts only once.
''' </summary>
Public Class PaginaTests
    Implements IClassFixture(Of Sitio)

    Private ReadOnly sitio As Sitio

    Public Sub New(ByVal sitio As Sitio)
        Me.sitio = sitio
    End Sub

    <Fact>
    Public Sub BotonHabilitadoCambiaDeImagenYTomaElTooltipDeRes_botones()
        ' Cuts out only btnGuardar's input tag, so each attribute check cannot match another
        ' button.
        Dim boton As String = Regex.Match(sitio.Leer(), "<input type=""image"" name=""btnGuardar""[^>]*>").Value
        Assert.Contains("onmouseover=""MM_swapImage('btnGuardar','','../../img/botones_rol/guardar.gif',1);""", boton)
        Assert.Contains("onmouseout=""MM_swapImgRestore();""", boton)
        Assert.Contains("onmousedown=""MM_swapImage('btnGuardar','','../../img/botones_cli/guardar.gif',1);""", boton)
        Assert.Contains("alt=""-""", boton)
        Assert.Contains("title=""Guardar los cambios""", boton)
        Assert.Contains("onclick=""document.body.style.cursor='wait';return custompb('','btnGuardar','btnGuardar');""", boton)
    End Sub

    <Fact>
    Public Sub BotonDeshabilitadoUsaBotones_disSinCambioYTomaSuNombreComoTooltip()
        Dim boton As String = Regex.Match(sitio.Leer(), "<input type=""image"" name=""btnBorrar""[^>]*>").Value
        Assert.Contains("src=""../../img/botones_dis/Borrar.gif""", boton)
        Assert.Contains("cursor:default", boton)
        Assert.Contains("title=""borrar""", boton)
        Assert.DoesNotContain("onmouse", boton)
    End Sub

    <Fact>
    Public Sub ClicEnGuardarLlegaAlManejadorQueMuestraReporteImagen()
        Dim html As String = sitio.Guardar("", "uno", "")
        ' Only btnGuardar_Click fills lblImagen, so this URL shows the click reached the handler.
        Assert.Equal("http://127.0.0.1:8086/images/reportes/logo.jpg", Sitio.Etiqueta(html, "lblImagen"))
    End Sub

    <Fact>
    Public Sub OpcionesDaLaPrimeraEntradaDelNombreOMenosUno()
        ' With the name "uno", the expected value is "tw", taken from "uno.tw", the first entry
        ' for that name; "dos" has no entry and gets "-1".
        Assert.Equal("tw", Sitio.Etiqueta(sitio.Guardar("comercial.GL|uno.tw|uno.xx", "uno", ""), "lblOpcion"))
        Assert.Equal("-1", Sitio.Etiqueta(sitio.Guardar("comercial.GL|uno.tw", "dos", ""), "lblOpcion"))
    End Sub

    <Fact>
    Public Sub BotonDeshabilitadoEnElMarcadoYHabilitadoEnCodigoLlegaASuManejador()
        Dim html As String = sitio.Guardar("comercial.GL|uno.tw", "uno", "")
        ' The Borrar click should remove the options from the session, so opciones for "uno" is
        ' expected to give "-1".
        Assert.Equal("-1", Sitio.Etiqueta(sitio.Borrar(html), "lblOpcion"))
    End Sub

    <Fact>
    Public Sub GetItemValueNoPasaElTituloDeUnaPeticionALaSiguiente()
        ' Two posts in a row; the second must show its own title rather than the first.
        Assert.Equal("Primero", Sitio.Etiqueta(sitio.Guardar("", "uno", "Primero"), "lblTitulo"))
        Assert.Equal("Segundo", Sitio.Etiqueta(sitio.Guardar("", "uno", "Segundo"), "lblTitulo"))
    End Sub
End Class
