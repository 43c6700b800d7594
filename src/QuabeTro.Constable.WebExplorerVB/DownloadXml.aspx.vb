Option Compare Text

Public Class DownloadXml
    Inherits System.Web.UI.Page
    Private _XmlSource As String = String.Empty

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    'NOTE: The following placeholder declaration is required by the Web Form Designer.
    'Do not delete or move it.
    Private designerPlaceholderDeclaration As System.Object

    'NOTE: The following procedure is required by the Web Form Designer
    'Do not modify it using the code editor.
    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region

    ''' <summary>
    ''' The XML is sent only on the first GET. A postback returns the normal page without it.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'Put user code to initialize the page here
        If Page.IsPostBack Then
            Exit Sub
        End If
        LoadXml()

        WriteXml()
    End Sub

    Private Sub LoadXml()
        ' With no stored XML, _XmlSource stays empty and an empty text/xml body is sent.
        If Not Session.Item("Xml") Is Nothing Then
            _XmlSource = Session.Item("Xml")
            ' The XML is cleared after one read, so a refresh or second request gets an empty
            ' document.
            Session.Item("Xml") = Nothing

        End If
    End Sub

    Private Sub WriteXml()
        ' Discard any buffered output so only the XML is returned.
        Response.Clear()
        Response.ContentType = "text/xml"
        Response.Write(_XmlSource)
        ' End stops the rest of the page from rendering after the XML.
        Response.End()
    End Sub

End Class
