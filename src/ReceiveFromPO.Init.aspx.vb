' Prepares the receive-from-purchase-order page during initialization. Typed accessors expose the
' request's profile and application object. Page_Init fills the start and end year fields for the
' year combo from the app settings.
Imports System.Data.SqlClient
Imports System.Web
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports ClsWebInventory
Imports System.Web.UI
Imports System.Drawing.Color
Imports pRoMiSeLanguage.Common

Partial Public Class Inventory_ReceiveFromPO
    Inherits System.Web.UI.Page

    Protected ReadOnly Property Profile() As Global.System.Web.Profile.DefaultProfile
        Get
            ' The cast throws if the configured profile is not the default profile type.
            Return CType(Me.Context.Profile, Global.System.Web.Profile.DefaultProfile)
        End Get
    End Property

    Protected ReadOnly Property ApplicationInstance() As Global.System.Web.HttpApplication
        Get
            Return Me.Context.ApplicationInstance
        End Get
    End Property

    Protected Sub Page_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Init
        'Read StartYearInCombo from web.config
        If IsNumeric(System.Configuration.ConfigurationManager.AppSettings("StartYearInCombo")) Then
            startYearInCombo = System.Configuration.ConfigurationManager.AppSettings("StartYearInCombo")
        Else
            ' A missing key or a non-numeric value such as "abc" fails IsNumeric, so the field
            ' gets 5.
            startYearInCombo = 5
        End If

        'Read EndYearInCombo from web.config
        If IsNumeric(System.Configuration.ConfigurationManager.AppSettings("EndYearInCombo")) Then
            endYearInCombo = System.Configuration.ConfigurationManager.AppSettings("EndYearInCombo")
        Else
            ' Falls back to 5 independently of the start-year setting.
            endYearInCombo = 5
        End If
    End Sub

End Class
