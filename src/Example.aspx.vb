Imports System.Web.UI.WebControls

''' <summary>
''' README example: a page calls a handler inside the session that Global.Session_Start began
''' and shows the rows it returns.
''' </summary>
Public Class Example
    Inherits System.Web.UI.Page
    Protected grdCategories As GridView

    Private Sub Page_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
        Dim handler As New clsCategoryMasterHandler
        grdCategories.DataSource = handler.listDataNew()
        grdCategories.DataBind()
    End Sub
End Class
