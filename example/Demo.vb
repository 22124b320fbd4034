' The class of modulos/demo/Default.aspx: Mono has no compiler for Visual Basic pages.
Public Class Demo
    Inherits System.Web.UI.Page

    Protected txtOpciones, txtNombre, txtTitulo As System.Web.UI.WebControls.TextBox
    Protected lblOpcion, lblTitulo, lblImagen As System.Web.UI.WebControls.Label
    Protected btnBorrar As controles.BotonImagen

    Protected Sub btnGuardar_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs)
        ' As a site does before it opens a report.
        Session("samm_opcionReporte") = txtOpciones.Text
        Dim items As New ReportItems
        items.Add("txtTitulo", New ReportItem With {.Value = txtTitulo.Text})
        lblOpcion.Text = Server.HtmlEncode(controles.Reporte.opciones(txtNombre.Text))
        lblTitulo.Text = Server.HtmlEncode(controles.Reporte.GetItemValue(items, "txtTitulo"))
        lblImagen.Text = Server.HtmlEncode(controles.Reporte.imagen("logo"))
        ' Once there are options, btnBorrar (disabled in the markup) may delete them.
        btnBorrar.Enabled = True
    End Sub

    Protected Sub btnBorrar_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs)
        Session.Remove("samm_opcionReporte")
        lblOpcion.Text = Server.HtmlEncode(controles.Reporte.opciones(txtNombre.Text))
    End Sub
End Class
