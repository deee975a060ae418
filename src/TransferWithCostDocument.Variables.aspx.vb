' Declares the per-request state of the transfer-with-cost document page: references to its server
' controls, database and formatting helpers, and default values for inventory, language, staff,
' year-range and message fields. ASP.NET builds a new page instance for each request, so every
' field starts again from its initializer on each postback.
Imports System.Globalization
Imports System.Convert
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports MySql.Data.MySqlClient
Imports POSMySQL.POSControl
Imports pRoMiSeLanguage.pRoMiSeLanguage
Imports POSInventoryPOROModule

Partial Public Class Inventory_TransferWithCostDocument
    Inherits System.Web.UI.Page

#Region "Declare Variable"

    ''' <summary>
    ''' Declaring these as Protected WithEvents lets event handlers attach to the controls through
    ''' Handles clauses.
    ''' </summary>
    Protected WithEvents menu As UserControl_Menu
    Protected WithEvents btnTemplate As System.Web.UI.HtmlControls.HtmlButton
    Protected WithEvents btnPreview As System.Web.UI.HtmlControls.HtmlButton
    Protected WithEvents lbDocumentName As System.Web.UI.WebControls.Label
    Protected WithEvents lbDocumentStatus As Label
    Protected WithEvents lbDocumentNumber As Label
    Protected WithEvents RequiredFieldValidator1 As RequiredFieldValidator

    Dim objDB As CDBUtil = New CDBUtil
    Dim objCnn As New MySqlConnection
    Dim xUtilsFunc As UtilityFunction = New UtilityFunction
    Dim formatObject As FormatClass = New FormatClass

    ''' <summary>
    ''' New Decimal() produces the value 0.
    ''' </summary>
    Dim Zero As Decimal = New Decimal()

    ''' <summary>
    ''' The invariant culture formats and parses numbers and dates the same way whatever the
    ''' server's regional settings are.
    ''' </summary>
    Dim InvC As CultureInfo = CultureInfo.InvariantCulture
    Dim InvId As Integer = 1
    Dim toInvID As Integer = 0
    Dim langID As Integer = 2
    Dim staffID As Integer = 2
    Dim staffRoleID As Integer = 2
    Dim startYearInCombo As Integer
    Dim endYearInCombo As Integer
    Dim ListLangData As New List(Of pRoMiSeLanguage.Language_Data)
    Dim pms_url As String = ""
    Dim msgSave As String = ""
    Dim msgApprove As String = ""
    Dim msgCancel As String = ""
    Dim msgDelete As String = ""
    Dim msgCheckMaterial As String = ""
    Dim msgTransferUpToAmount As String = ""
    Dim DocumentTypeID As Integer = DocumentType.TransferWithCostDocument
    Dim RequestDocumentTypeID As Integer = 17
    Dim headHQOrBranch As Integer = 0
    Dim checkConHQ As Boolean = True
    Dim IPServer As String = ""
    Dim DBName As String = ""
    Dim ReceiveSetting As New ClsWebInventory.PropertyValue_Data
    Dim propertyAuthoizeWindows As Integer = 0

#End Region

End Class
