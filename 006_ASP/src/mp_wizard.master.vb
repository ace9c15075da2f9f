' Master page for wizard pages that, on Init, registers two scripts and the common stylesheet, and
' exposes the request's profile and application instance as typed objects.
Imports Telerik.Web.UI
Imports HelpersBrileVia

Partial Class editor_builder_mp_wizard
	Inherits System.Web.UI.MasterPage


	Protected ReadOnly Property Profile() As System.Web.Profile.DefaultProfile
		Get
			' CType throws InvalidCastException if the profile is of another type.
			Return CType(Context.Profile, System.Web.Profile.DefaultProfile)
		End Get
	End Property

	Protected ReadOnly Property ApplicationInstance() As ASP.global_asax
		Get
			Return CType(Context.ApplicationInstance, ASP.global_asax)
		End Get
	End Property

    Protected Sub Page_Init(sender As Object, e As System.EventArgs) Handles Me.Init
        ' These paths are relative, two folders above the page.
        Scripts.RegisterFileHeader("../../js/jquery-1.8.2.min.js", "")
        Scripts.RegisterFileHeader("../../js/jquery.ak.js", "")

        Styles.RegisterStyleFile(Consts.URLs.CSS.Common, "")
    End Sub
End Class
