' Lists label format files from the session's folders as paged preview panels, each with a cached
' thumbnail, the file name, a description and links to PrintLabel.aspx. Page_Load runs the steps
' in a fixed order. addPagingControlToPage calls totalFormats, which writes Session("allFolders")
' and returns the count used to work out totalPages. displayFormat and the dropdown builder then
' read that folder list, and setupNextLink reads totalPages. The page number comes from the Page
' query value and is also kept in Session("CurrentPage").
Imports System.IO
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports LabelInformation
Imports UtilityClass

Partial Class formatView
    Inherits System.Web.UI.Page
    ''' <summary>
    ''' Read from Session("Page_Size") on each load; while it stays 0, no paging links are added and
    ''' displayFormat builds no panels.
    ''' </summary>
    Dim pageSize As Integer = 0
    ''' <summary>
    ''' Set only by addPagingControlToPage, so it stays 0 when the page size is 0 and the next link
    ''' is then hidden.
    ''' </summary>
    Dim totalPages As Integer
    Dim currentPage As Integer = 1

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Page.Title = "EASYLABEL Net Printer Server"
        pageSize = Session("Page_Size")
        ' Must run before setupNextLink and displayFormat, because it sets totalPages and, through
        ' totalFormats, Session("allFolders").
        addPagingControlToPage()
        If Session("Demo") = "True" Then
            Response.Write(" <h2 align=center> *** " & Label_DemoVersion.Text & " ***</h2>")
            Response.Write(Label_DemoMessage.Text)
        End If
        ' With no Page parameter, or one that is not a whole number, the first page is shown.
        If Not Integer.TryParse(Request.QueryString("Page"), Nothing) Then
            currentPage = 1
        Else
            currentPage = Convert.ToInt32(Request.QueryString("Page"))
        End If
        Session("CurrentPage") = currentPage.ToString
        If Session("Signon") = "True" Then
            LoginStatus1.Visible = True
            HyperLink_ChangePWD.Visible = True
        Else
            LoginStatus1.Visible = False
            HyperLink_ChangePWD.Visible = False
        End If
        ' Both links depend on currentPage, so they are set up only after the query value has been
        ' parsed.
        setupPreviousLink()
        setupNextLink()
        displayFormat()
        ' On a postback the list keeps its items from view state.
        If Not IsPostBack Then buildFMTNameDropdownList()
    End Sub

    Public Sub displayFormat()
        Dim allFormatFiles As String() = New String(1000) {}
        Try
            getFormatFilesFromDirectories(Session("allFolders"), allFormatFiles)
        Catch ex As Exception
            Response.Write(ex.Message)
            Exit Sub
        End Try
        Dim countStart As Integer
        Dim countEnd As Integer
        ' With pageSize 10 and 25 files, page 2 covers indexes 10 to 19, and page 3 starts at 20
        ' with the end clamped to 24. With pageSize 0, countEnd becomes -1 and the loop body never
        ' runs.
        countStart = (currentPage - 1) * pageSize
        If (countStart + pageSize) < allFormatFiles.Length Then
            countEnd = countStart + pageSize - 1
        Else
            countEnd = allFormatFiles.Length - 1
        End If
        Dim count As Integer

        For count = countStart To countEnd
            Try
                Dim value As String = allFormatFiles(count)
                Dim name As String = Path.GetFileName(value)

                ' use panel to add additional formatting to page
                Dim formatPanel As New Panel
                Dim height, width As UInt32
                width = Convert.ToUInt32(Session("Priview_Width"))
                height = Convert.ToUInt32(Session("Priview_Height"))
                ' When Auto_Preview is "True" the panel gets no fixed size, and only the padding
                ' below follows the preview size.
                If Session("Auto_Preview") <> "True" Then
                    formatPanel.Width = width
                    formatPanel.Height = height
                End If
                ' VB "/" gives a Double, so a preview height of 150 yields padding-top "7.5px" and
                ' line-height "15px".
                formatPanel.Style.Item("PADDING-TOP") = (Convert.ToUInt32(Session("Priview_Height")) / 20).ToString + "px"
                formatPanel.Style.Item("line-height") = (Convert.ToUInt32(Session("Priview_Height")) / 10).ToString + "px"
                formatPanel.Style.Item("PADDING-LEFT") = (Convert.ToUInt32(Session("Priview_Width")) / 20).ToString + "px"
                formatPanel.Style.Item("PADDING-RIGHT") = (Convert.ToUInt32(Session("Priview_Width")) / 20).ToString + "px"

                formatPanel.CssClass = "previewPanel"
                formatPanel.BorderWidth = 1
                formatPanel.BorderColor = Drawing.Color.Red
                formatPanel.BackColor = Drawing.Color.Silver
                formatPanel.Wrap = True

                ' add printer icon to link
                Dim iconLink As New HyperLink
                iconLink.BackColor = Drawing.Color.Silver

                iconLink.ToolTip = name
                iconLink.Style.Item("clear") = "both"
                iconLink.NavigateUrl = "PrintLabel.aspx?FileName=" + Server.UrlEncode(value)
                ' Thumbnails are cached under FormatImage with the name lowercased and ".fmt"
                ' swapped for the session image type, so "Ship.FMT" with type png becomes
                ' "ship.png".
                Dim FullFileName As String = Request.PhysicalApplicationPath & "FormatImage\" & name.ToLower.Replace(".fmt", "." + Session("IMGType"))
                ' The thumbnail is regenerated only when it is missing or the format file was
                ' written after it; otherwise the cached image is reused.
                If Not File.Exists(FullFileName) Or File.GetLastWriteTime(value) > File.GetLastWriteTime(FullFileName) Then
                    Dim FMTPreviewSize As Drawing.Size = New Drawing.Size()
                    Dim newname As String = name.ToLower.Replace(".fmt", "." + Session("IMGType"))
                    Dim destPath As String = Request.PhysicalApplicationPath & "FormatImage\"
                    FMTPreviewSize.Width = Convert.ToUInt32(Session("Priview_Width"))
                    FMTPreviewSize.Height = Convert.ToUInt32(Session("Priview_Height"))
                    createFMTPreviewImage(value, newname, Session("IMGType"), destPath, FMTPreviewSize)
                End If
                iconLink.ImageUrl = "~/FormatImage/" & name.ToLower.Replace(".fmt", "." + Session("IMGType"))
                formatPanel.Controls.Add(iconLink)

                formatPanel.Controls.Add(New LiteralControl("<br>"))
                formatPanel.Controls.Add(New LiteralControl("<br>"))

                ' add text to link
                Dim myTextLink As New HyperLink
                myTextLink.Text = name
                myTextLink.NavigateUrl = "PrintLabel.aspx?FileName=" + Server.UrlEncode(value)
                formatPanel.Controls.Add(myTextLink)

                formatPanel.Controls.Add(New LiteralControl("<br>"))
                Dim descriptionParagraph As New HtmlGenericControl("p")
                ' Each format file is opened again here to read its description, which is placed
                ' into the paragraph as HTML.
                Dim formatInfo As New LabelInfo(value)
                descriptionParagraph.Style.Item("line-height") = "100%"
                descriptionParagraph.Style.Item("font-family") = "Courier New, Courier, monospace"
                descriptionParagraph.Style.Item("font-size") = "14px"
                descriptionParagraph.InnerHtml = formatInfo.Description
                formatPanel.Controls.Add(descriptionParagraph)

                ' The panel reaches the page only after every step above succeeds, so a failing
                ' file adds nothing.
                PlaceHolder1.Controls.Add(formatPanel)
            Catch ex As Exception
                ' A format that fails is left out, and the page goes on with the next one.
                Response.Write(ex.Message)
            End Try
        Next
    End Sub
    Protected Sub buildFMTNameDropdownList()
        Dim allFormatFiles As String() = New String(1000) {}
        Try
            getFormatFilesFromDirectories(Session("allFolders"), allFormatFiles)
        Catch ex As Exception
            Response.Write(ex.Message)
            Exit Sub
        End Try
        Dim value As String
        For Each value In allFormatFiles
            DropDownList_Format.Items.Add(Path.GetFileName(value))
            ' The item text shows only the file name, but the value holds the full path that the
            ' preview button passes on.
            DropDownList_Format.Items(DropDownList_Format.Items.Count - 1).Value = value
        Next

    End Sub

    Protected Sub Button_FMTPrevierw_Click(ByVal sender As Object, ByVal e As EventArgs) Handles Button_FMTPrevierw.Click
        Dim selectedItem As String = DropDownList_Format.SelectedValue
        If selectedItem <> Nothing Then
            ' Passing False lets the current request finish instead of ending the response at
            ' once.
            Response.Redirect("PrintLabel.aspx?FileName=" + Server.UrlEncode(selectedItem), False)
        End If
    End Sub
    Protected Sub addPagingControlToPage()
        Dim totalForms As Integer
        Dim count As Integer
        totalForms = totalFormats()
        ' Paging controls are inserted from index 2, so they follow the first two controls already
        ' in Panel_Paging.
        count = 2
        If pageSize = 0 Then Exit Sub
        ' Assigning the Double quotient to an Integer rounds to even: 25/10 gives 2, and the check
        ' below raises it to 3. 35/10 gives 4, which already covers all files, so the result is
        ' always the ceiling.
        totalPages = totalForms / pageSize
        ' add 1 to total pages if not divide evenly
        If totalPages * pageSize < totalForms Then
            totalPages = totalPages + 1
        End If
        ' A single page needs no numbered links.
        If totalPages <= 1 Then Exit Sub
        Panel_Paging.Controls.AddAt(count, New LiteralControl("&nbsp"))
        count = count + 1
        For i As Integer = 1 To totalPages
            Dim pageLink As New HyperLink
            pageLink.Text = i.ToString
            ' IDs come out as "HyperLink_1", "HyperLink_2" and so on, one per page.
            pageLink.ID = "HyperLink_" & pageLink.Text
            pageLink.NavigateUrl = "formatView.aspx?Page=" & pageLink.Text
            Panel_Paging.Controls.AddAt(count, pageLink)
            count = count + 1
            Panel_Paging.Controls.AddAt(count, New LiteralControl("&nbsp"))
            count = count + 1
        Next

    End Sub

    Protected Function totalFormats() As Integer
        Dim allFormatFiles As String() = New String(1000) {}
        Try
            Dim UserResourceDir As String = Session("UserResourceFolder")
            Dim systemResourceDir As String
            systemResourceDir = Session("Resource_Folder")
            ' If UseSystemFormatFolder is not set, Session("allFolders") keeps its earlier value.
            ' If it is "True", the user and system folders are joined with ";" and either one is
            ' used alone when the other is missing. Any other value selects the user folder only.
            If Not (Session("UseSystemFormatFolder") = Nothing) Then
                If Session("UseSystemFormatFolder").Equals("True") Then
                    If systemResourceDir <> Nothing Then Session("allFolders") = systemResourceDir
                    If UserResourceDir <> Nothing Then
                        If systemResourceDir <> Nothing Then
                            Session("allFolders") = UserResourceDir & ";" & systemResourceDir
                        Else
                            Session("allFolders") = UserResourceDir
                        End If
                    End If
                Else
                    Session("allFolders") = UserResourceDir
                End If
            End If
            getFormatFilesFromDirectories(Session("allFolders"), allFormatFiles)
        Catch ex As Exception
            Response.Write(ex.Message)
            ' A failure makes the total 0, so no paging links are built for this request.
            totalFormats = 0
            Exit Function
        End Try
        totalFormats = allFormatFiles.Length
    End Function

    Sub setupPreviousLink()
        ' Any page other than 1, including 0 or a negative number from the query, shows the
        ' previous link.
        If currentPage = 1 Then
            HyperLink_Prev.Visible = False
        Else
            HyperLink_Prev.Visible = True
            HyperLink_Prev.NavigateUrl = "formatView.aspx?Page=" & (currentPage - 1).ToString
        End If
    End Sub
    Protected Sub setupNextLink()
        ' On the last page or beyond it, and whenever totalPages is 0, the next link is hidden.
        If currentPage >= totalPages Then
            HyperLink_next.Visible = False
        Else
            HyperLink_next.Visible = True
            HyperLink_next.NavigateUrl = "formatView.aspx?Page=" & (currentPage + 1).ToString
        End If
    End Sub
    Protected Overrides Sub InitializeCulture()
        ' InitializeCulture runs before Load, so the language kept in Session("Language") applies
        ' to resource text such as Label_DemoVersion before Page_Load writes it.
        setupCulture(Session("Language"))
        MyBase.InitializeCulture()
    End Sub

End Class
