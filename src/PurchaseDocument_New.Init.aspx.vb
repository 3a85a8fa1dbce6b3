Imports System.Data.SqlClient
Imports System.Configuration
Imports pRoMiSe.Web.POSMySql
Imports pRoMiSe.Language
Imports pRoMiSe.Web.inventory
Imports System.Web.UI

Partial Public Class Inventory_PurchaseDocument_New
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Runs on every request, postbacks included, and before view state is restored. The year range
    ''' is therefore read from configuration afresh each time and is in place before any later stage
    ''' of the page uses it.
    ''' </summary>
    Protected Sub Page_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Init
        ' A missing StartYearInCombo key gives Nothing, which IsNumeric rejects, so an absent
        ' setting falls back to the default instead of throwing. A blank or non-numeric value
        ' takes the same path.
        If IsNumeric(ConfigurationManager.AppSettings.Item("StartYearInCombo")) Then
            ' IsNumeric also accepts decimal text, and CType then rounds it to a whole year count.
            ' For example, "3.7" becomes 4 and "2.5" becomes 2, since midpoints round to even. A
            ' numeric value beyond the Integer range passes the check and makes this conversion
            ' throw.
            startYearInCombo = CType(ConfigurationManager.AppSettings.Item("StartYearInCombo"), Integer)
        Else
            ' Each end falls back on its own, so a bad start setting leaves a valid end setting
            ' untouched.
            startYearInCombo = 5
        End If

        ' EndYearInCombo is checked independently under the same rules as the start value, so the
        ' two settings may differ.
        If IsNumeric(ConfigurationManager.AppSettings.Item("EndYearInCombo")) Then
            endYearInCombo = CType(ConfigurationManager.AppSettings.Item("EndYearInCombo"), Integer)
        Else
            ' Both defaults are 5, so with neither key set the range is symmetric in size.
            endYearInCombo = 5
        End If
    End Sub

End Class
