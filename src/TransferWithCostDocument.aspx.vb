' A Web Forms page class holds the server controls for a document form: two dates, each split into
' day, month and year drop-downs, a note box, an editor row for one material line with amount,
' unit, price, discount and VAT inputs, and footer cells for document totals. The runtime binds
' the WithEvents fields to the markup controls with matching IDs, so other page code can use them
' directly. Page_Init runs on every request, including postbacks. It reads two numeric application
' settings into startYearInCombo and endYearInCombo, defaulting each to 5.
Imports System.Data.SqlClient
Imports System.Configuration
Imports ClsWebInventory
Imports pRoMiSeLanguage

Partial Class Inventory_TransferWithCostDocument
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Each WithEvents field lets Handles clauses attach event handlers to that control. A field
    ''' only receives a control if the markup has a server control with the same ID and a compatible
    ''' type.
    ''' </summary>
    Protected WithEvents RequiredFieldValidator2 As System.Web.UI.WebControls.RequiredFieldValidator
    Protected WithEvents lb8 As System.Web.UI.WebControls.Label
    ''' <summary>
    ''' Each date is entered as three separate drop-downs. The RdoDues_ group and the RdoDocs_ group
    ''' each need all three lists read together to form one date.
    ''' </summary>
    Protected WithEvents RdoDues_DdlDay As System.Web.UI.WebControls.DropDownList
    Protected WithEvents RdoDues_DdlMonth As System.Web.UI.WebControls.DropDownList
    Protected WithEvents RdoDues_DdlYear As System.Web.UI.WebControls.DropDownList
    Protected WithEvents lb5 As System.Web.UI.WebControls.Label
    Protected WithEvents RdoDocs_DdlDay As System.Web.UI.WebControls.DropDownList
    Protected WithEvents RdoDocs_DdlMonth As System.Web.UI.WebControls.DropDownList
    Protected WithEvents RdoDocs_DdlYear As System.Web.UI.WebControls.DropDownList
    Protected WithEvents lb7 As System.Web.UI.WebControls.Label
    Protected WithEvents txtNote As System.Web.UI.WebControls.TextBox
    Protected WithEvents cmdEditMultipleDocDetail As System.Web.UI.HtmlControls.HtmlButton
    Protected WithEvents chk As System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents lh1 As System.Web.UI.WebControls.Label
    Protected WithEvents lh2 As System.Web.UI.WebControls.Label
    Protected WithEvents lblRequestOriginalAmount As System.Web.UI.WebControls.Label
    Protected WithEvents thRequestOriginalAmount As System.Web.UI.HtmlControls.HtmlTableCell
    Protected WithEvents lblRequestAmount As System.Web.UI.WebControls.Label
    Protected WithEvents thRequestAmount As System.Web.UI.HtmlControls.HtmlTableCell
    Protected WithEvents lblCurrentStock As System.Web.UI.WebControls.Label
    Protected WithEvents lblAmount As System.Web.UI.WebControls.Label
    Protected WithEvents lh5 As System.Web.UI.WebControls.Label
    Protected WithEvents lh4 As System.Web.UI.WebControls.Label
    Protected WithEvents lh6 As System.Web.UI.WebControls.Label
    Protected WithEvents lh7 As System.Web.UI.WebControls.Label
    Protected WithEvents lh8 As System.Web.UI.WebControls.Label
    Protected WithEvents tr1 As System.Web.UI.WebControls.Label
    Protected WithEvents btnDelete As System.Web.UI.HtmlControls.HtmlButton
    Protected WithEvents btnCancelMaterial As System.Web.UI.HtmlControls.HtmlButton
    Protected WithEvents txtCode As System.Web.UI.WebControls.TextBox
    Protected WithEvents btnSearchMaterial As System.Web.UI.HtmlControls.HtmlButton
    Protected WithEvents lbMaterialName As System.Web.UI.WebControls.Label
    Protected WithEvents lblOriginalRequestAmount As System.Web.UI.WebControls.Label
    Protected WithEvents tdRequestOriginalAmount As System.Web.UI.HtmlControls.HtmlTableCell
    Protected WithEvents lbRequestAmount As System.Web.UI.WebControls.Label
    ''' <summary>
    ''' Hidden fields keep their values in the rendered form across postbacks, and their values come
    ''' back as strings. Code that reads them must convert the text before using it as a number or
    ''' ID.
    ''' </summary>
    Protected WithEvents hdfCompareRequestAmount As System.Web.UI.WebControls.HiddenField
    Protected WithEvents tdRequestAmount As System.Web.UI.HtmlControls.HtmlTableCell
    Protected WithEvents lbMaterialStock As System.Web.UI.WebControls.Label
    Protected WithEvents txtAmount As System.Web.UI.WebControls.TextBox
    Protected WithEvents ddlUnit As System.Web.UI.WebControls.DropDownList
    Protected WithEvents txtPricePerUnit As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtDiscount As System.Web.UI.WebControls.TextBox
    Protected WithEvents ddlDiscount As System.Web.UI.WebControls.DropDownList
    Protected WithEvents ddlVAT As System.Web.UI.WebControls.DropDownList
    Protected WithEvents lbTotal As System.Web.UI.WebControls.Label
    Protected WithEvents btnSaveMaterial As System.Web.UI.HtmlControls.HtmlButton
    ''' <summary>
    ''' These hidden fields hold the material ID, unit ID, detail ID and stock on hand for the line
    ''' shown in the editor row. They keep those values between the postbacks of the edit.
    ''' </summary>
    Protected WithEvents hdfMaterialID As System.Web.UI.WebControls.HiddenField
    Protected WithEvents hdfMaterialUnitID As System.Web.UI.WebControls.HiddenField
    Protected WithEvents hdfDocDetailID As System.Web.UI.WebControls.HiddenField
    Protected WithEvents hdfStockOnHand As System.Web.UI.WebControls.HiddenField
    Protected WithEvents trEdit As System.Web.UI.HtmlControls.HtmlTableRow
    Protected WithEvents tr2 As System.Web.UI.WebControls.Label
    Protected WithEvents lf1 As System.Web.UI.WebControls.Label
    ''' <summary>
    ''' Each footer total has a table cell for layout and a label for the value: subtotal, discount,
    ''' net price, VAT and grand total.
    ''' </summary>
    Protected WithEvents tdDocumentSubTotal As System.Web.UI.HtmlControls.HtmlTableCell
    Protected WithEvents lbSubTotal As System.Web.UI.WebControls.Label
    Protected WithEvents lf2 As System.Web.UI.WebControls.Label
    Protected WithEvents tdDocumentDiscount As System.Web.UI.HtmlControls.HtmlTableCell
    Protected WithEvents lbDiscount As System.Web.UI.WebControls.Label
    Protected WithEvents lf3 As System.Web.UI.WebControls.Label
    Protected WithEvents tdDocumentNetPrice As System.Web.UI.HtmlControls.HtmlTableCell
    Protected WithEvents lbNetPrice As System.Web.UI.WebControls.Label
    Protected WithEvents lf4 As System.Web.UI.WebControls.Label
    Protected WithEvents tdDocumentTotalVAT As System.Web.UI.HtmlControls.HtmlTableCell
    Protected WithEvents lbTotalVAT As System.Web.UI.WebControls.Label
    Protected WithEvents lf5 As System.Web.UI.WebControls.Label
    Protected WithEvents tdDocumentGrandTotal As System.Web.UI.HtmlControls.HtmlTableCell
    Protected WithEvents lbGrandTotal As System.Web.UI.WebControls.Label
    Protected WithEvents ft As System.Web.UI.WebControls.Label
    Protected WithEvents responseText As System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents msgResponse As System.Web.UI.WebControls.Label
    ''' <summary>
    ''' A hidden field travels with each postback, so a value written into it on the client is
    ''' visible to the server.
    ''' </summary>
    Protected WithEvents hfd_action_button As System.Web.UI.WebControls.HiddenField
    Protected WithEvents Footer1 As UserControl_Footer
    Protected WithEvents form1 As System.Web.UI.HtmlControls.HtmlForm

    ''' <summary>
    ''' Init runs before view state is restored and before Load. Values set here are ready for Load
    ''' and for every control event handler on each request.
    ''' </summary>
    Protected Sub Page_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Init


        ' IsNumeric screens the setting before CInt, so an absent or non-numeric value falls back
        ' instead of throwing. AppSettings returns Nothing for a missing key, and
        ' IsNumeric(Nothing) is False. For example, "10" gives 10, while a missing key or "abc"
        ' gives 5. A decimal such as "2.5" passes IsNumeric, and CInt rounds it to the even value
        ' 2.
        If IsNumeric(ConfigurationManager.AppSettings("StartYearInCombo")) Then
            startYearInCombo = CInt(ConfigurationManager.AppSettings("StartYearInCombo"))
        Else
            startYearInCombo = 5
        End If
        ' The end value is checked on its own, so one setting can be valid while the other falls
        ' back to 5.
        If IsNumeric(ConfigurationManager.AppSettings("EndYearInCombo")) Then
            endYearInCombo = CInt(ConfigurationManager.AppSettings("EndYearInCombo"))
        Else
            endYearInCombo = 5
        End If

    End Sub

End Class
