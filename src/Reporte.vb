' Shared helpers for report expressions. opciones looks up one name in a pipe-separated session
' string of "name.value" pairs, GetItemValue reads a report item once per request and then serves
' it from the request cache, and imagen builds an absolute image URL from the current request.
Imports Microsoft.VisualBasic
Imports System.Web
Imports System.Web.Security
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.WebControls.WebControl
Imports System.Web.UI.HtmlControls
Imports System.Resources

Public Class Reporte
    ' GetItemValue keeps each item's value in HttpContext.Items under this prefix, so a value lasts
    ' for the request that read it and is never handed to another report or user.
    Private Const TextoOTCabecera As String = "controles.Reporte.TextoOTCabecera."
    Public Shared Function opciones(ByVal p_str_opcion As String) As String

        Dim str_variableSesion As String = CStr(HttpContext.Current.Session("samm_opcionReporte"))
        If Not str_variableSesion Is Nothing Then

            If str_variableSesion = "" Then
            Else

                'Descompongo el string: comercial.GL~uno.tw~
                Dim vec_variableSesion() As String = str_variableSesion.Split("|")

                ' The first pair whose name matches wins. For "a.GL|b.tw" and option "b", the
                ' value returned is "tw"; only the text between the first and second dot is kept.
                For i As Integer = 0 To vec_variableSesion.Length - 1

                    Dim str_parametro As String = vec_variableSesion(i)

                    'Recupero si es el parámetro que me interesa
                    If p_str_opcion.ToString = str_parametro.Split(".")(0) Then
                        Return str_parametro.Split(".")(1)
                    End If
                Next

            End If

        End If

        Return "-1"

    End Function
    Public Shared Function GetItemValue(ByVal ReportItems As Object, ByVal item As String) As String
        Dim str_valor As String = CStr(HttpContext.Current.Items(TextoOTCabecera & item))
        ' An empty cached value counts as missing, so items whose value is empty are read from
        ' ReportItems again on each call.
        If str_valor = "" Then
            str_valor = ReportItems(item).Value.ToString()
            HttpContext.Current.Items(TextoOTCabecera & item) = str_valor
        End If
        Return str_valor

    End Function

    Public Shared Function imagen(ByVal p As String) As String
        Return f_str_sitioWeb() & "/images/reportes/" & p & ".jpg"
    End Function

    Private Shared Function f_str_sitioWeb() As String
        Dim req As HttpRequest = HttpContext.Current.Request
        If req.IsSecureConnection Then
            Return "https://" & req.Url.Host & ":" & req.Url.Port & CStr(IIf(req.ApplicationPath = "/", "", req.ApplicationPath))
        Else
            Return "http://" & req.Url.Host & ":" & req.Url.Port & CStr(IIf(req.ApplicationPath = "/", "", req.ApplicationPath))
        End If
    End Function
End Class
