Imports System.Drawing

Public Class editor_builder_captcha
    Inherits System.Web.UI.Page
    Implements System.Web.SessionState.IRequiresSessionState

    Protected ReadOnly Property Profile() As System.Web.Profile.DefaultProfile
        Get
            Return CType(Context.Profile, System.Web.Profile.DefaultProfile)
        End Get
    End Property

    Protected ReadOnly Property ApplicationInstance() As ASP.global_asax
        Get
            Return CType(Context.ApplicationInstance, ASP.global_asax)
        End Get
    End Property

    Protected Sub Page_Init(sender As Object, e As System.EventArgs) Handles Me.Init

        ' A query value is used only when it is numeric and its absolute value is below
        ' Integer.MaxValue; otherwise the defaults of 64 by 24 apply. For example, w=120 gives 120
        ' and w=abc gives 64.
        Dim intWidth As Integer = CType(IIf(IsNumeric(Request.QueryString("w")) AndAlso Math.Abs(CDbl(Request.QueryString("w"))) < Integer.MaxValue, Request.QueryString("w"), 64), Integer)
        Dim intHeight As Integer = CType(IIf(IsNumeric(Request.QueryString("h")) AndAlso Math.Abs(CDbl(Request.QueryString("h"))) < Integer.MaxValue, Request.QueryString("h"), 24), Integer)

        ' The session value "SessionLoginCaptcha" is passed together with the size and fixed
        ' colours. IRequiresSessionState makes Session available to this handler.
        HelpersBrileVia.Common.Captcha(Session("SessionLoginCaptcha"), intWidth, intHeight, 96, ColorTranslator.FromHtml("#ddd"), ColorTranslator.FromHtml("#ddd"), ColorTranslator.FromHtml("#ddd"), Color.LightSteelBlue)

    End Sub

End Class
