Option Strict Off
Option Explicit On
Imports System.Web
Imports POSMySQL
Imports MySql
Imports MySql.Data
Imports MySql.Data.MySqlClient
Imports System.Web.UI
Imports System.Text
Imports System.Text.RegularExpressions

''' <summary>
''' Page that reads the rows for one invoice and batch number from an import table named in the
''' query string, and writes them as an HTML table into resultdata; rows whose material code has no
''' match in materials are shown in dark red.
''' </summary>
Public Class Inventory_ImportReceiveFromOrderDetail : Inherits System.Web.UI.Page : Implements System.Web.SessionState.IRequiresSessionState

    Protected WithEvents resultdata As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents form1 As Global.System.Web.UI.HtmlControls.HtmlForm

    ''' <summary>
    ''' objDB opens the connection and runs queries; objCnn is kept as a field so that Page_Unload
    ''' can close the connection that Page_Load opened.
    ''' </summary>
    Private objDB As New POSControl.CDBUtil
    Private objCnn As New MySqlConnection

    Protected ReadOnly Property Profile() As Global.System.Web.Profile.DefaultProfile
        Get
            Return CType(Context.Profile, Global.System.Web.Profile.DefaultProfile)
        End Get
    End Property

    Protected ReadOnly Property ApplicationInstance() As Global.System.Web.HttpApplication
        Get
            Return Context.ApplicationInstance
        End Get
    End Property

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        objCnn = objDB.EstablishConnection()

        Dim dt As New DataTable
        Dim i As Integer
        Dim tablename As String = ""
        Dim sql As String = ""
        Dim invoice_no As String = ""
        Dim batch_no As String = ""
        Dim rowClass, strVat As String
        ' A query string value that is missing comes back as Nothing; EscapeString and the If
        ' below turn these into text.
        tablename = Request.QueryString("tablename")
        batch_no = Request.QueryString("batchnumber")
        invoice_no = Request.QueryString("invoiceNumber")

        ' The table name goes straight into the FROM clause, so everything except letters, digits,
        ' underscore and dot is removed, e.g. "imp_po;x" becomes "imp_pox". A missing parameter
        ' becomes an empty string, which leaves FROM with no table name.
        tablename = Regex.Replace(If(tablename, ""), "[^A-Za-z0-9_.]", "")

        Dim strList As New StringBuilder
        strList.Append(" <table class=""adminlist"" cellspacing=""1"">")
        strList.Append("<thead>")
        strList.Append("<tr>")
        strList.Append("<th nowrap=""nowrap"" style=""width: 2%; height: 25px;"">")
        strList.Append("#")
        strList.Append("</th>")
        strList.Append("<th nowrap=""nowrap"" style=""width:5%;"">#RECEIVE NO.")
        strList.Append("</th>")
        strList.Append("<th nowrap=""nowrap"" style=""width:5%;"">PO NO.")
        strList.Append("</th>")
        strList.Append("<th nowrap=""nowrap"" style=""width:5%;"">INVOICE NO.")
        strList.Append("</th>")
        strList.Append("<th nowrap=""nowrap"" style=""width: 5%;"">INVOICE DATE")
        strList.Append("</th>")

        strList.Append("<th nowrap=""nowrap"" style=""width: 5%;"">VENDOR CODE")
        strList.Append("</th>")
        strList.Append("<th nowrap=""nowrap"" style=""width: 5%;"">VENDOR NAME")
        strList.Append("</th>")
        strList.Append("<th nowrap=""nowrap"" style=""width: 5%;"">MATERIAL CODE")
        strList.Append("</th>")

        strList.Append("<th nowrap=""nowrap"" style=""width: 5%;"">QTY.")
        strList.Append("</th>")
        strList.Append("<th nowrap=""nowrap"" style=""width: 5%;"">NETPRICE.")
        strList.Append("</th>")
        strList.Append("<th nowrap=""nowrap"" style=""width: 5%;"">VAT.")
        strList.Append("</th>")
        strList.Append("</tr>")
        strList.Append("</thead>")
        strList.Append("<tbody>")

        ' The invoice and batch values are escaped and quoted. The LEFT JOIN keeps every import
        ' row even when its materialcode is not in materials; for those rows materialid comes back
        ' NULL, which the loop uses to pick the row colour.
        sql = "SELECT mtp.*,mm.materialid FROM  " & tablename & "  mtp LEFT JOIN materials mm ON mtp.materialcode=mm.materialcode WHERE mtp.invoice_no='" _
              & MySqlHelper.EscapeString(invoice_no) & "' and batch_no='" & MySqlHelper.EscapeString(batch_no) & "'"

        dt = objDB.List(sql, objCnn)
        rowClass = "#fff;"
        strVat = ""
        ' When nothing matches, only the header and the empty footer are written.
        If dt.Rows.Count > 0 Then
            For i = 0 To dt.Rows.Count - 1

                ' rowClass is set again on every row, so one unknown material colours only its own
                ' row: dark red background with white text.
                If IsDBNull(dt.Rows(i).Item("materialId")) Then
                    rowClass = "#B60808;" & "color:#fff;"
                Else
                    rowClass = "#fff;"
                End If

                ' vattype 1 shows as E and 2 as V; every other value, including 0, shows as N. The
                ' late-bound comparison relies on Option Strict Off.
                If dt.Rows(i).Item("vattype") = 1 Then
                    strVat = "E"
                ElseIf dt.Rows(i).Item("vattype") = 2 Then
                    strVat = "V"
                Else
                    strVat = "N"
                End If

                strList.Append("<tr>")

                ' The row number is one-based: the first row (i = 0) shows "1.".
                strList.Append(" <td style=""text-align:center;background-color:" + rowClass + """>" & i + 1 & ".</td>")
                ' Text fields go through HtmlCell, so any markup stored in the data appears as
                ' text in the cell.
                strList.Append(" <td style=""text-align:left;background-color:" + rowClass + """>" & HtmlCell(dt.Rows(i).Item("po_date")) & "</td>")
                strList.Append(" <td style=""text-align:left;background-color:" + rowClass + """>" & HtmlCell(dt.Rows(i).Item("po_no")) & "</td>")
                strList.Append(" <td style=""text-align:left;background-color:" + rowClass + """>" & HtmlCell(dt.Rows(i).Item("invoice_no")) & "</td>")
                strList.Append(" <td style=""text-align:left;background-color:" + rowClass + """>" & HtmlCell(dt.Rows(i).Item("invoice_date")) & "</td>")

                strList.Append(" <td style=""text-align:left;background-color:" + rowClass + """>" & HtmlCell(dt.Rows(i).Item("vendor_code")) & "</td>")
                strList.Append(" <td style=""text-align:left;background-color:" + rowClass + """>" & HtmlCell(dt.Rows(i).Item("vendor_name")) & "</td>")
                strList.Append(" <td style=""text-align:left;background-color:" + rowClass + """>" & HtmlCell(dt.Rows(i).Item("materialcode_ext")) & "</td>")

                ' "#,##0.00" adds thousands separators and two decimals, e.g. 1234.5 is shown as
                ' "1,234.50".
                strList.Append(" <td style=""text-align:right;background-color:" + rowClass + """>" & Format(dt.Rows(i).Item("qty"), "#,##0.00") & "</td>")
                strList.Append(" <td style=""text-align:right;background-color:" + rowClass + """>" & Format(dt.Rows(i).Item("netprice"), "#,##0.00") & "</td>")
                strList.Append(" <td style=""text-align:left;background-color:" + rowClass + """>" & strVat & "</td>")
                strList.Append("</tr>")
            Next
        End If


        strList.Append("<tfoot>")
        strList.Append("<tr style=""height:25px;"">")
        ' A colspan of 11 makes the footer span all eleven header columns.
        strList.Append("<td colspan=""11"">")
        strList.Append("<div class=""pagination""><h3>")
        strList.Append("</h3></div>")
        strList.Append("</td>")
        strList.Append("</tr>")
        strList.Append("</tfoot>")
        strList.Append("</table>")

        ' The finished table replaces whatever resultdata held before.
        resultdata.InnerHtml = strList.ToString()

    End Sub
    Protected Sub Page_Unload(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Unload
        ' Unload runs after the page has rendered, so the connection stays open for the whole of
        ' Page_Load.
        objCnn.Close()
    End Sub

    ''' <summary>
    ''' Concatenating with "" turns Nothing or a DB null into an empty string before encoding, so a
    ''' null field gives an empty cell instead of an error.
    ''' </summary>
    Private Shared Function HtmlCell(ByVal value As Object) As String
        Return HttpUtility.HtmlEncode("" & value)
    End Function

End Class
