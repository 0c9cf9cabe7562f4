' Settings page for the general configuration, backed by an XML file and by session values. On a
' first request DisplayConfig copies session values into the form. On Update the input is
' validated and the file is rewritten. Only after a successful write are the same values copied
' into session and the User folder's Web.config sign-on rule changed. The format image folder is
' then rebuilt and the page redirects to the progress page. Session keys, XML element names and
' the fixed auto-preview size must stay in step across the load, file and session methods.
Imports System.Xml
Imports UtilityClass.Utility

Public Class Admin_Admin
    Inherits System.Web.UI.Page

    Protected WithEvents Label_NoSystemFormatFolder As Global.System.Web.UI.WebControls.Label
    Protected WithEvents Label_Management As Global.System.Web.UI.WebControls.Label
    Protected WithEvents HyperLink_adddUser As Global.System.Web.UI.WebControls.HyperLink
    Protected WithEvents HyperLink_manageUser As Global.System.Web.UI.WebControls.HyperLink
    Protected WithEvents HyperLink_ChangePWD As Global.System.Web.UI.WebControls.HyperLink
    Protected WithEvents HyperLink_PrinterCFG As Global.System.Web.UI.WebControls.HyperLink
    Protected WithEvents LoginStatus1 As Global.System.Web.UI.WebControls.LoginStatus
    Protected WithEvents Label_GenConfig As Global.System.Web.UI.WebControls.Label
    Protected WithEvents Label_Resource As Global.System.Web.UI.WebControls.Label
    Protected WithEvents TextBox_ResourcePath As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents Label_PreviewSize As Global.System.Web.UI.WebControls.Label
    Protected WithEvents CheckBox_AutoPreview As Global.System.Web.UI.WebControls.CheckBox
    Protected WithEvents Label_PreviewWidth As Global.System.Web.UI.WebControls.Label
    Protected WithEvents TextBox_PreviewWidth As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents Label_PreviewHeight As Global.System.Web.UI.WebControls.Label
    Protected WithEvents TextBox_PreviewHeight As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents Label_PageSize As Global.System.Web.UI.WebControls.Label
    Protected WithEvents TextBox_PageSize As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents Label_ImageType As Global.System.Web.UI.WebControls.Label
    Protected WithEvents DropDownList_IMGType As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents Label_Culture As Global.System.Web.UI.WebControls.Label
    Protected WithEvents DropDownList_Culture As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents CheckBox_SignOn As Global.System.Web.UI.WebControls.CheckBox
    Protected WithEvents Label_Error As Global.System.Web.UI.WebControls.Label
    Protected WithEvents Button_Update As Global.System.Web.UI.WebControls.Button
    Protected WithEvents Button_Cancel As Global.System.Web.UI.WebControls.Button
    Protected WithEvents Localize_NeedSpecified As Global.System.Web.UI.WebControls.Localize
    Protected WithEvents Localize_NeedInteger As Global.System.Web.UI.WebControls.Localize
    Protected WithEvents Localize_LargeThan0 As Global.System.Web.UI.WebControls.Localize

    ''' <summary>
    ''' The preview size that Auto preview saves: the size GeneralConfig.xml comes with.
    ''' </summary>
    Dim auto_Preview_Size As New System.Drawing.Size(200, 150)

    ''' <summary>
    ''' The form is filled only on a first request; on postback the controls already hold the posted
    ''' edits, and refilling them would overwrite what the user typed.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs)
        If Not Page.IsPostBack Then
            DisplayConfig()

            ' add the code to slow thread
            If Request.QueryString("from") = "Process" Then
                ' Blocks this request thread for two seconds, only on a first load whose query
                ' string has from=Process.
                System.Threading.Thread.Sleep(2000)
            End If
        End If
    End Sub

    ''' <summary>
    ''' The image type is matched by item text and the culture by item value, because the session
    ''' holds the culture's value under Language. If nothing matches, the list keeps its current
    ''' selection.
    ''' </summary>
    Protected Sub DisplayConfig()
        Dim i As Integer

        ' fill the text boxes from configuration.
        For i = 0 To DropDownList_IMGType.Items.Count - 1
            If DropDownList_IMGType.Items(i).Text = Session("IMGType") Then
                DropDownList_IMGType.SelectedIndex = i
                Exit For
            End If
        Next i

        TextBox_ResourcePath.Text = Session("Resource_Folder")

        For i = 0 To DropDownList_Culture.Items.Count - 1
            If DropDownList_Culture.Items(i).Value = Session("Language") Then
                DropDownList_Culture.SelectedIndex = i
                Exit For
            End If
        Next i

        ' Only the exact string "True" checks the box; a missing or differently cased value leaves
        ' it unchecked.
        CheckBox_AutoPreview.Checked = (Session("Auto_Preview") = "True")
        TextBox_PreviewWidth.Enabled = (Not CheckBox_AutoPreview.Checked)
        TextBox_PreviewHeight.Enabled = (Not CheckBox_AutoPreview.Checked)
        ' With auto preview on, the size boxes are disabled and left unfilled, since the saved
        ' size is the fixed one, not what they show.
        If Not CheckBox_AutoPreview.Checked Then
            TextBox_PreviewWidth.Text = Session("Priview_Width")
            TextBox_PreviewHeight.Text = Session("Priview_Height")
        End If

        If Session("Signon") = "True" Then
            CheckBox_SignOn.Checked = True
        Else
            CheckBox_SignOn.Checked = False
        End If

        TextBox_PageSize.Text = Session("Page_size")

    End Sub

    ''' <summary>
    ''' Returns True only when every setting was written and the file saved. Any exception, such as
    ''' an element that is missing from the file, puts its message in Label_Error and returns False.
    ''' The file path is the physical application path joined with the relative name in
    ''' Application("GenConfigFile").
    ''' </summary>
    Protected Function UpdateConfigFile() As Boolean
        Dim ConfigFile As String
        Dim objXMLDoc As System.Xml.XmlDocument
        Dim nodelist As System.Xml.XmlNodeList

        Dim XmlWriter As System.Xml.XmlTextWriter = Nothing
        Dim previewsize_width, previewsize_height As String

        ConfigFile = Application("GenConfigFile")

        objXMLDoc = New XmlDocument
        ' With no resolver, external resources referenced by the document are not fetched while
        ' loading.
        objXMLDoc.XmlResolver = Nothing
        Dim blnReturnValue As Boolean = False
        previewsize_width = ""
        previewsize_height = ""

        Try

            objXMLDoc.Load(Request.PhysicalApplicationPath & ConfigFile)
            nodelist = objXMLDoc.SelectNodes("//Resource_Folder")
            ' In Visual Basic an empty string equals Nothing, so a blank path box leaves the
            ' stored Resource_Folder unchanged.
            If TextBox_ResourcePath.Text <> Nothing Then
                ' Each SelectNodes call updates only the first matching element anywhere in the
                ' document; later duplicates keep their old text.
                nodelist.Item(0).InnerText = TextBox_ResourcePath.Text
            End If

            nodelist = objXMLDoc.SelectNodes("//Culture")
            ' Culture gets the item's display text and Language its value, both from the same
            ' selected item, so the two stay paired.
            nodelist.Item(0).InnerText = DropDownList_Culture.SelectedItem.Text

            nodelist = objXMLDoc.SelectNodes("//Language")
            nodelist.Item(0).InnerText = DropDownList_Culture.SelectedItem.Value

            nodelist = objXMLDoc.SelectNodes("//IMGType")
            nodelist.Item(0).InnerText = DropDownList_IMGType.SelectedItem.Text
            If CheckBox_AutoPreview.Checked = False Then
                previewsize_width = TextBox_PreviewWidth.Text
                previewsize_height = TextBox_PreviewHeight.Text
            Else
                ' Auto preview always stores 200 by 150 from auto_Preview_Size, ignoring whatever
                ' the disabled boxes contain.
                previewsize_width = auto_Preview_Size.Width.ToString
                previewsize_height = auto_Preview_Size.Height.ToString
            End If
            nodelist = objXMLDoc.SelectNodes("//Preview_Width")
            nodelist.Item(0).InnerText = previewsize_width

            nodelist = objXMLDoc.SelectNodes("//Preview_Height")
            nodelist.Item(0).InnerText = previewsize_height

            nodelist = objXMLDoc.SelectNodes("//Auto_Preview")
            If CheckBox_AutoPreview.Checked Then
                nodelist.Item(0).InnerText = "True"
            Else
                nodelist.Item(0).InnerText = "False"
            End If

            nodelist = objXMLDoc.SelectNodes("//Signon")
            If CheckBox_SignOn.Checked Then
                nodelist.Item(0).InnerText = "True"
            Else
                nodelist.Item(0).InnerText = "False"
            End If

            nodelist = objXMLDoc.SelectNodes("//Page_Size")
            nodelist.Item(0).InnerText = TextBox_PageSize.Text

            objXMLDoc.PreserveWhitespace = True
            ' The writer opens the file it was loaded from and overwrites it with the whole
            ' document, indented and UTF-8 encoded.
            XmlWriter = New XmlTextWriter(Request.PhysicalApplicationPath & ConfigFile, System.Text.Encoding.UTF8)
            XmlWriter.Formatting = System.Xml.Formatting.Indented
            objXMLDoc.WriteTo(XmlWriter)
            XmlWriter.Close()
            blnReturnValue = True
        Catch ex As Exception
            blnReturnValue = False
            Label_Error.Visible = True
            Label_Error.Text = ex.Message
        Finally
            ' Releases the file handle when an exception occurs after the writer was created.
            If XmlWriter IsNot Nothing Then
                XmlWriter.Close()
            End If

        End Try

        UpdateConfigFile = blnReturnValue

    End Function

    ''' <summary>
    ''' Mirrors the values just written to the file into session. Call it only after
    ''' UpdateConfigFile succeeds, so that session and file do not disagree.
    ''' </summary>
    Protected Sub UpdateConfigSessionVariable()
        Dim allFolders As String
        Dim userDefinedFolder As String

        Session("Resource_Folder") = TextBox_ResourcePath.Text

        userDefinedFolder = Session("UserResourceFolder")
        allFolders = Session("Resource_Folder")

        ' A user folder list takes priority. For example, UserResourceFolder "D:\A" with
        ' UseSystemFormatFolder "True" and resource folder "D:\Sys" gives allFolders
        ' "D:\A;D:\Sys". With no user folder and an empty resource folder, allFolders keeps its
        ' old value.
        If userDefinedFolder <> Nothing Then
            Session("allFolders") = Session("UserResourceFolder")
            ' check if user need add system format in the setting
            If Session("UseSystemFormatFolder").Equals("True") Then
                Session("allFolders") += ";" + Session("Resource_Folder")
            End If
        ElseIf allFolders <> Nothing Then
            Session("allFolders") = allFolders
        End If

        Session("Culture") = DropDownList_Culture.SelectedItem.Text
        Session("Language") = DropDownList_Culture.SelectedItem.Value
        Session("IMGType") = DropDownList_IMGType.SelectedItem.Text
        ' The User folder's Web.config is rewritten on every save, even when the sign-on setting
        ' did not change.
        If CheckBox_SignOn.Checked Then
            Session("Signon") = "True"
            changeUserAuthentication(True)
        Else
            Session("Signon") = "False"
            changeUserAuthentication(False)
        End If

        Session("Page_size") = TextBox_PageSize.Text

        If CheckBox_AutoPreview.Checked Then
            Session("Auto_Preview") = "True"
            ' The session width and height match what UpdateConfigFile wrote, so the image size
            ' used afterwards equals the stored one.
            Session("Priview_Width") = auto_Preview_Size.Width.ToString
            Session("Priview_Height") = auto_Preview_Size.Height.ToString
        Else
            Session("Auto_Preview") = "False"
            Session("Priview_Width") = TextBox_PreviewWidth.Text
            Session("Priview_Height") = TextBox_PreviewHeight.Text
        End If

    End Sub

    ''' <summary>
    ''' Directory.Exists returns False rather than throwing for an empty or malformed path, so those
    ''' cases show the no-folder message taken from Label_NoSystemFormatFolder.
    ''' </summary>
    Protected Function Validate_ResourceFolder() As Boolean
        Dim blnReturnValue As Boolean = False

        Try
            blnReturnValue = IO.Directory.Exists(TextBox_ResourcePath.Text)

            If Not blnReturnValue Then
                Label_Error.Visible = True
                Label_Error.Text = Label_NoSystemFormatFolder.Text
            Else
                blnReturnValue = True
            End If
        Catch Err As Exception
            Label_Error.Visible = True
            Label_Error.Text = Err.Message
        End Try

        Validate_ResourceFolder = blnReturnValue

    End Function

    Protected Sub Button_Update_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Button_Update.Click
        ' update the config file and save it.
        Dim vReturn As Boolean
        Dim previewSize As New System.Drawing.Size

        ' And does not short-circuit, so Validate_Input runs and sets Label_Error even when page
        ' validators have already failed.
        If Page.IsValid And Validate_Input() Then

            ' The session is updated only after the file has been written, so a failed write
            ' leaves both unchanged and shows its message.
            vReturn = UpdateConfigFile()
            If vReturn Then
                UpdateConfigSessionVariable()
                ' These conversions succeed because the values are either validated positive
                ' integers or the fixed 200 and 150.
                previewSize.Width = Convert.ToUInt32(Session("Priview_Width"))
                previewSize.Height = Convert.ToUInt32(Session("Priview_Height"))
                Try
                    ' Old images are removed before new ones are generated. An error from either
                    ' step is shown on the page, which then stays.
                    cleanFormatImageFolder(Request.PhysicalApplicationPath & "FormatImage\")
                    prepareFormatImage(Session("IMGType"), Session("Resource_Folder"), Request.PhysicalApplicationPath & "FormatImage\", previewSize)
                Catch Err As Exception
                    Label_Error.Visible = True
                    Label_Error.Text = Err.Message
                    Exit Sub
                End Try
                ' Passing False does not end the response at once, so the rest of the request
                ' still runs before the browser follows the redirect.
                Response.Redirect("~/Admin/Progress.aspx", False)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Changes the third child of the first authorization element in User\Web.config to deny
    ''' users="?" (anonymous users) when sign-on is required, and to allow users="?" otherwise.
    ''' Comments count as child nodes, so any element that does not have exactly three children is
    ''' left alone. Errors go straight to the response, not to Label_Error.
    ''' </summary>
    Protected Sub changeUserAuthentication(ByVal signonRequired As Boolean)
        Dim webcfg As String = Request.PhysicalApplicationPath & "User\Web.config"
        Dim A_Tag As String = "allow"
        Dim D_Tag As String = "deny"

        Dim webcfgDoc As New System.Xml.XmlDocument()
        Dim webcfgRoot As System.Xml.XmlNode
        Dim authentNode As System.Xml.XmlNode
        Dim modeNode As System.Xml.XmlNode

        webcfgDoc.XmlResolver = Nothing

        Try
            webcfgDoc.Load(webcfg)
            webcfgRoot = webcfgDoc.DocumentElement

            ' If no authorization element exists this yields Nothing, and the next line throws
            ' into the Catch.
            authentNode = webcfgRoot.SelectSingleNode("//authorization")
            If authentNode.ChildNodes.Count <> 3 Then
                Return
            End If

            ' Index 2 is the third child; the first two are kept as they are.
            modeNode = authentNode.ChildNodes(2)

            If signonRequired Then
                Dim myElement As System.Xml.XmlElement = webcfgDoc.CreateElement(D_Tag)
                myElement.SetAttribute("users", "?")
                authentNode.ReplaceChild(myElement, modeNode)
            Else
                Dim myElement As System.Xml.XmlElement = webcfgDoc.CreateElement(A_Tag)
                myElement.SetAttribute("users", "?")
                authentNode.ReplaceChild(myElement, modeNode)
            End If
            ' The file is saved only when the replacement succeeded; an early Return or an
            ' exception leaves it untouched.
            webcfgDoc.Save(webcfg)

        Catch Err As Exception
            Response.Write(Err.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Restores the form from session, discarding unsaved edits; the file is not read or written.
    ''' </summary>
    Protected Sub Button_Cancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Button_Cancel.Click
        DisplayConfig()
    End Sub

    ''' <summary>
    ''' Keeps the size boxes editable only for a manual size, the same rule DisplayConfig applies.
    ''' </summary>
    Protected Sub CheckBox_AutoPreview_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles CheckBox_AutoPreview.CheckedChanged
        TextBox_PreviewWidth.Enabled = (Not CheckBox_AutoPreview.Checked)
        TextBox_PreviewHeight.Enabled = (Not CheckBox_AutoPreview.Checked)
    End Sub

    ''' <summary>
    ''' Checks page size, then width and height only for a manual size, then the resource folder. It
    ''' stops at the first failure, so Label_Error shows one message. Field names come from the
    ''' labels with trailing colons trimmed, so "Page Size:" becomes "Page Size".
    ''' </summary>
    Protected Function Validate_Input() As Boolean
        Dim FieldName As String = Label_PageSize.Text.TrimEnd(":")

        If Not Validate_TextBoxField(FieldName, TextBox_PageSize.Text) Then
            Validate_Input = False
            Exit Function
        End If

        If Not CheckBox_AutoPreview.Checked Then

            FieldName = Label_PreviewWidth.Text.TrimEnd(":")
            If Not Validate_TextBoxField(FieldName, TextBox_PreviewWidth.Text) Then
                Validate_Input = False
                Exit Function
            End If

            FieldName = Label_PreviewHeight.Text.TrimEnd(":")
            If Not Validate_TextBoxField(FieldName, TextBox_PreviewHeight.Text) Then
                Validate_Input = False
                Exit Function
            End If

        End If

        If Not Validate_ResourceFolder() Then
            Validate_Input = False
            Exit Function
        End If

        ' all validate pass, set the error message invisible
        Label_Error.Visible = False

        Validate_Input = True
    End Function

    ''' <summary>
    ''' Accepts only a positive Int32. For example, "" gives the specified message, while "1.5" and
    ''' "1e3" pass IsNumeric but fail TryParse and give the integer message. "0" and "-3" give the
    ''' greater-than-zero message, and "12" passes.
    ''' </summary>
    Protected Function Validate_TextBoxField(ByVal FieldName As String, ByVal TextBoxValue As String) As Boolean
        Dim parsedValue As Integer

        If TextBoxValue.Length = 0 Then
            Label_Error.Visible = True
            Label_Error.Text = FieldName & Localize_NeedSpecified.Text
            Validate_TextBoxField = False
        ElseIf Not IsNumeric(TextBoxValue) OrElse Not Integer.TryParse(TextBoxValue, parsedValue) Then
            Label_Error.Visible = True
            Label_Error.Text = FieldName & Localize_NeedInteger.Text
            Validate_TextBoxField = False
        ElseIf Convert.ToInt32(TextBoxValue) <= 0 Then
            Label_Error.Visible = True
            Label_Error.Text = FieldName & Localize_LargeThan0.Text
            Validate_TextBoxField = False
        Else
            Validate_TextBoxField = True
        End If

    End Function

    ''' <summary>
    ''' Runs before the page's controls are built, so the culture from the session's Language
    ''' applies to localized text on this request; it is set before the base call.
    ''' </summary>
    Protected Overrides Sub InitializeCulture()

        setupCulture(Session("Language"))

        MyBase.InitializeCulture()

    End Sub

End Class
