' Mono's ListBox.GetSelectedIndices throws NullReferenceException on a list without items, where
' .NET returns no indices. Web.config maps every asp:ListBox of the site to this class.
Public Class MonoListBox
    Inherits System.Web.UI.WebControls.ListBox

    Public Overrides Function GetSelectedIndices() As Integer()
        If Items.Count = 0 Then
            Return New Integer() {}
        End If
        Return MyBase.GetSelectedIndices()
    End Function

End Class
