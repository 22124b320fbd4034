Imports System.Text
Imports System.Web

Public Class BotonImagen
    Inherits System.Web.UI.WebControls.ImageButton

#Region "Campos"

    Private Enum m_enu_semaforo As Integer
        Peticion = 1
        Procesando = 2
        Ocupado = 3
        Terminado = 4
    End Enum

    Const evento_hover As String = "onmouseover"
    Const evento_out As String = "onmouseout"
    Const evento_down As String = "onmousedown"
    Dim esHabilitado As Boolean = True

#End Region


#Region "Propiedades"


    Private Property m_estado() As m_enu_semaforo
        Get
            If HttpContext.Current.Session.SessionID Is Nothing Then
                Return m_enu_semaforo.Peticion
            ElseIf HttpContext.Current.Session(Me.UniqueID + HttpContext.Current.Session.SessionID) Is Nothing Then
                Return m_enu_semaforo.Peticion
            Else
                Return CType(CInt(HttpContext.Current.Session(Me.UniqueID + HttpContext.Current.Session.SessionID)), m_enu_semaforo)
            End If
        End Get
        Set(ByVal Value As m_enu_semaforo)
            If Not HttpContext.Current.Session.SessionID Is Nothing Then
                HttpContext.Current.Session(Me.UniqueID + HttpContext.Current.Session.SessionID) = Value
            End If
        End Set
    End Property

#End Region


#Region "Metodos"

    Protected Overrides Sub Render(ByVal writer As System.Web.UI.HtmlTextWriter)

        Dim strImg As String
        Dim objResourceManager As Resources.ResourceManager

        ' The hover script receives a path relative to the page, so it resolves only for pages two
        ' folders below the application root.
        strImg = Me.ImageUrl.Replace("~/", "../../")
        Me.AlternateText = "-"

        '------------------------------------------------------------------------------------------------
        If Me.Enabled Then
            ' Replace changes every "botones" in the path, so "~/img/botones/guardar.gif" hovers
            ' with "../../img/botones_rol/guardar.gif".
            strImg = strImg.Replace("botones", "botones_rol")
            Me.Attributes(evento_hover) = "MM_swapImage('" & Me.ClientID & "','','" & strImg & "',1);"
            Me.Attributes(evento_out) = "MM_swapImgRestore();"
            strImg = strImg.Replace("botones_rol", "botones_cli")
            Me.Attributes(evento_down) = "MM_swapImage('" & Me.ClientID & "','','" & strImg & "',1);"
        Else
            ' A disabled button renders the image from the "botones_dis" folder and loses the
            ' hover handlers.
            Me.ImageUrl = Me.ImageUrl.Replace("botones", "botones_dis")
            Me.Style("cursor") = "default"
        End If
        '------------------------------------------------------------------------------------------------

        'Si la propiedad ToolTip no se ha definido, se toma la imagen del botón
        If Me.ToolTip = "" Then
            ' The tooltip key is the file name up to its first dot, so
            ' ".../botones_dis/Guardar.png" looks up "guardar".
            Dim strVecImg() As String = Me.ImageUrl.Split(CChar("/"))
            Dim strUrlImg As String = strVecImg(strVecImg.Length - 1)
            strImg = strUrlImg.Split(CChar("."))(0)
            ' Assembly.Load throws if the site has no App_GlobalResources assembly.
            objResourceManager = New Resources.ResourceManager("Resources.res_botones", System.Reflection.Assembly.Load("App_GlobalResources"))
            Me.ToolTip = objResourceManager.GetString(strImg.ToLower())
            ' GetString returns Nothing for a missing key, and Nothing equals "" here, so the key
            ' itself becomes the tooltip.
            If Me.ToolTip = "" Then
                Me.ToolTip = strImg.ToLower
            End If

        End If

        'Se instala la petición Doble Clicks
        Me.OnClientClick = IIf(Me.OnClientClick = "", "", Me.OnClientClick & ";") & "return custompb('" & Me.ValidationGroup & "','" & Me.ID & "','" & Me.ClientID & "');"

        MyBase.Render(writer)

    End Sub

#End Region


#Region "Eventos"

    '*******************************************************************************************************
    'Se controla con una variable de clase si el botón está habilitado porque es el paso de la petición, de
    'tal manera, que si está habilitado ya se puede ejecutar el evento del servidor, si no se cancela
    '*******************************************************************************************************

    Private Sub BotonImagen_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles MyBase.Click

        ' Load runs after view state is restored, so esHabilitado holds the state that the page
        ' left the button in. A disabled button ends the response before other handlers or
        ' rendering run.
        Me.Enabled = esHabilitado
        If Not esHabilitado Then
            HttpContext.Current.Response.End()
        End If

    End Sub

    Private Sub BotonImagen_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        esHabilitado = Me.Enabled

    End Sub
#End Region

End Class
