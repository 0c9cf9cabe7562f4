Partial Public Class MasterPage
	Inherits System.Web.UI.MasterPage


	Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
		'Find the page language.
		Dim strLanguage As String
		' A missing session value becomes an empty string, so the file checked is then
		' Printing_.GIF.
		strLanguage = CStr(Session("Language"))
		'Auto language means the user does not force the language.
		If strLanguage = "Auto" Then
			' A culture name such as en-US gives Printing_en-US.GIF; the match with "Auto" is
			' case-sensitive.
			strLanguage = System.Threading.Thread.CurrentThread.CurrentCulture.ToString()
		End If

		'Control the "Printing" image link to make sure it works perfect.
		If System.IO.File.Exists(Request.PhysicalApplicationPath & "Image\Printing_" & strLanguage & ".GIF") Then
			HyperLink_Printing.ImageUrl = "~/Image/Printing_" & strLanguage & ".GIF"
		Else
			HyperLink_Printing.ImageUrl = "~/Image/Printing.GIF"
		End If

		'Control the "Admin" image link to make sure it works perfect.
		If System.IO.File.Exists(Request.PhysicalApplicationPath & "Image\Admin_" & strLanguage & ".GIF") Then
			HyperLink_Admin.ImageUrl = "~/Image/Admin_" & strLanguage & ".GIF"
		Else
			HyperLink_Admin.ImageUrl = "~/Image/Admin.GIF"
		End If

		'Control the "Help" image link to make sure it works perfect.
		If System.IO.File.Exists(Request.PhysicalApplicationPath & "Image\Help_" & strLanguage & ".GIF") Then
			HyperLink_Help.ImageUrl = "~/Image/Help_" & strLanguage & ".GIF"
		Else
			HyperLink_Help.ImageUrl = "~/Image/Help.GIF"
		End If
	End Sub

	Protected ReadOnly Property Profile() As System.Web.Profile.DefaultProfile
		Get
			' DirectCast throws if the profile is of another type.
			Return DirectCast(Context.Profile, System.Web.Profile.DefaultProfile)
		End Get
	End Property

	Protected ReadOnly Property ApplicationInstance() As ASP.global_asax
		Get
			Return DirectCast(Context.ApplicationInstance, ASP.global_asax)
		End Get
	End Property

End Class
