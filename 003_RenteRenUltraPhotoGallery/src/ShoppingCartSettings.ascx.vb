' Lets an editor change the sales agreement shown at checkout. It edits the TermsDetail.Text entry
' inside ShoppingCartConfirm's local resource file. BindData fills the textbox on the first visit.
' btnUpdate_Click writes the textbox back into the same XML node, saves the file and leaves the
' page. Cancel leaves without saving.
Imports System.Xml
Imports System.Web
Imports System.Web.UI.WebControls
Imports DotNetNuke
Imports DotNetNuke.Services.Exceptions
Imports DotNetNuke.Services.Localization


Public MustInherit Class ShoppingCartSettings
    Inherits UPGControlBase

#Region " Web Form Designer Generated Code "

    'The Web Form Designer requires this call.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    'NOTE: The following placeholder declaration is required by the Web Form Designer.
    'Do not delete or move it.
    Private designerPlaceholderDeclaration As System.Object

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: The Web Form Designer requires this call.
        InitializeComponent()
    End Sub

#End Region

    ''' <summary>
    ''' The XPath selects the value element of the TermsDetail.Text entry. If that entry is absent,
    ''' InnerText throws, and Page_Load reports the exception.
    ''' </summary>
    Private Sub BindData()

        Dim xmlFilePath As String = Server.MapPath(ModulePath & "App_LocalResources/ShoppingCartConfirm.ascx.resx")
        Dim xmlDoc As XmlDocument = Utility.ReadXML(xmlFilePath)
        Dim oNodeList As XmlElement
        oNodeList = xmlDoc.SelectSingleNode("//root/data[@name='TermsDetail.Text']/value")
        txtSalesAgreement.Text = oNodeList.InnerText

    End Sub

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Try
            If Not Page.IsPostBack Then
                BindData()
            End If

        Catch ex As Exception
            ProcessModuleLoadException(Me, ex)
        End Try

    End Sub

    Private Sub btnUpdate_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnUpdate.Click
        Try
            ' Nothing is written while any validator on the page fails.
            If Not Page.IsValid Then Exit Sub
            Dim xmlFilePath As String = Server.MapPath(ModulePath & "App_LocalResources/ShoppingCartConfirm.ascx.resx")
            Dim xmlDoc As XmlDocument = Utility.ReadXML(xmlFilePath)
            Dim oNodeList As XmlElement
            oNodeList = xmlDoc.SelectSingleNode("//root/data[@name='TermsDetail.Text']/value")
            ' Only this one entry changes. The rest of the resource file is written back as it was
            ' read.
            oNodeList.InnerText = txtSalesAgreement.Text
            Utility.WriteXml(xmlFilePath, xmlDoc)
            Response.Redirect(DotNetNuke.Common.Globals.NavigateURL())
        Catch ex As Exception
            ProcessModuleLoadException(Me, ex)
        End Try
    End Sub

    Private Sub btnCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Try
            ' Passing True ends the response right after the redirect.
            Response.Redirect(DotNetNuke.Common.Globals.NavigateURL(), True)
        Catch ex As Exception
            ProcessModuleLoadException(Me, ex)
        End Try
    End Sub

End Class
