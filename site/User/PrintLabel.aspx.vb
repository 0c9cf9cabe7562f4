Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.IO
Imports System.Drawing
Imports System.Text
Imports System.Xml
Imports UtilityClass
Imports LabelInformation

Partial Class PrintLabel
    Inherits Page
    Implements System.Web.SessionState.IRequiresSessionState

#Region "Private Variable"
    ''' <summary>
    ''' Path of the label format, read from the FileName query value on every request rather than
    ''' kept in view state. It feeds the preview caption, the preview image URL and the file name
    ''' handed to CreateJob.
    ''' </summary>
    Private format As String
    ''' <summary>
    ''' The three panels are new with each page instance and are filled during Page_Load. They go
    ''' into PlaceHolder1 in the order preview, variable fields, print request, which fixes their
    ''' order on screen; an error panel from showError lands after them.
    ''' </summary>
    Private previewPanel As New Panel
    Private variablePanel As New Panel
    Private printRequestPanel As New Panel
    ' the preview image panel itself has Id named with GUID
    ' need a constant Id to skim the Image object inside the panel
    Const PREVIEWPANELID As String = "Format Preview Image"

    ' To identify the PreviewUpdateBtn in the iterateControls()
    ' then to enable/disable this button depends on user hide or show preview image.
    Const PREVIEWUPDATEBTNID As String = "PreviewUpdateBtn"

    ''' <summary>
    ''' Source of the printers offered in the print request table; its PrinterCounts and
    ''' GetPrinterInfo drive the loop in addPrinterListBoxToTableCell.
    ''' </summary>
    Private EZPrinters As New ConfigedPrinter
    ''' <summary>
    ''' Label state for the format. It is built once on the first request and then carried across
    ''' postbacks through Session("LabelInfo"), so field values and the LabelFilePtr set in one
    ''' request are what later requests read.
    ''' </summary>
    Private EZLabelInfo As LabelInfo

    ' When no available printers, display warning on screen
    Private requireFieldValidatorCtrl As RequiredFieldValidator
    ''' <summary>
    ''' Taken from Request in Page_Load; deleteFMTPreviewFile builds its FormatImage folder path
    ''' from it.
    ''' </summary>
    Private physicalApplicationPath As String

    ''' <summary>
    ''' Starts True and is cleared by addPrinterListBoxToTableCell when no printer qualifies.
    ''' addPrintRequestPanel reads it only after the table is built, to disable the Print button and
    ''' add the no-printer label, so that order inside addPrintRequestPanel must stay.
    ''' </summary>
    Private labelPrinterExisted As Boolean = True
#End Region

#Region "Private Field for Key Drop Down List"
    ''' <summary>
    ''' One key dropdown per key level for the whole page. displayVariableField gives each an ID
    ''' made of the M field's name plus "@#Key1", "@#Key2" or "@#Key3", and updateLabelFieldValue
    ''' finds them again by exactly those IDs.
    ''' </summary>
    Private key1DropDown As New DropDownList
    Private key2DropDown As New DropDownList
    Private key3DropDown As New DropDownList
    ''' <summary>
    ''' Index of the M field whose key lists are being refilled. The key handlers set it and then
    ''' read that field's option width through it; it is -1 until a handler finds a field, and a new
    ''' page instance starts at -1 again.
    ''' </summary>
    Private fieldIndexWithSearchFields As Integer = -1
    ''' <summary>
    ''' One slot per field index, holding a dropdown only for fields shown with when-printed
    ''' choices. A slot left Nothing tells updateLabelFieldValue to read that field's text box
    ''' instead.
    ''' </summary>
    Private whenPrintedDropDowns() As DropDownList
    ' When selected key is $ALL, the key values will be more than 4096, in this case, try 10 lists = 51200 key values
    Dim MAXKEYLIST As Integer = 51200
#End Region

    ''' <summary>
    ''' All dynamic controls are rebuilt here on every request, postbacks included. Because the
    ''' controls, their IDs and their AddHandler wiring exist again before ASP.NET raises postback
    ''' events, the posted values are restored into them and the click and selection handlers below
    ''' can fire.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Me.Page.Title = "EASYLABEL Net Print Server"
        ' The demo banner and message are written straight into the response, ahead of the page's
        ' own markup.
        If Session("Demo") = "True" Then
            Response.Write(" <h2 align=center> *** " + Me.Label_DemoVersion.Text + " ***</h2>")
            Response.Write(Me.Label_DemoMessage.Text)
        End If

        physicalApplicationPath = Request.PhysicalApplicationPath

        format = Request.QueryString("FileName")

        ' With no FileName in the query string only a message is written; no panels are built and
        ' no session state is touched.
        If format Is Nothing Then
            Response.Write("Format name is invalid!")
        Else
            Try
                ' A first request builds a fresh LabelInfo and stores it in the session. A
                ' postback reuses the stored object so values set by earlier handlers survive; if
                ' the session lost it, the user is sent back to the format list.
                If Not IsPostBack Then
                    EZLabelInfo = New LabelInfo(format)
                    Session("LabelInfo") = EZLabelInfo
                Else
                    If Session("LabelInfo") Is Nothing Then
                        Response.Write("Page Session expired")
                        ' Redirect with False does not end the response, so the Return below is
                        ' what stops Page_Load from going on with no LabelInfo.
                        Response.Redirect("~/User/formatView.aspx", False)
                        Return
                    End If
                    EZLabelInfo = CType(Session("LabelInfo"), LabelInfo)
                End If

                ' ReDim takes an upper bound, so a label with 5 fields gets slots 0 to 5. Each
                ' slot stays Nothing until displayVariableField puts a dropdown there.
                ReDim whenPrintedDropDowns(EZLabelInfo.FieldCount)

                ' These calls must stay inside Load: the update, show/hide, key and print handlers
                ' all look up the preview image or the update button by ID, and they run after
                ' Load, so the controls must already exist.
                showFMTPReview(format)
                displayVariableField(format)
                addPrintRequestPanel()

                ' The back link returns the user to the page of the format list recorded in
                ' Session("CurrentPage").
                Me.HyperLink_backToFMTSelection.NavigateUrl = "formatView.aspx?Page=" + Session("CurrentPage")

                If Session("Signon") = "True" Then
                    Me.LoginStatus1.Visible = True
                    Me.HyperLink_ChangePassword.Visible = True
                Else
                    Me.LoginStatus1.Visible = False
                    Me.HyperLink_ChangePassword.Visible = False
                End If
            Catch ex As Exception
                ' Any exception while building the page is written into the response with its
                ' stack trace, and the rest of the build is skipped.
                Response.Write("In Page_Load second try: " & ex.Message & "Stack: " & ex.StackTrace)
            End Try
        End If
    End Sub

#Region "Setup Preview Image"
    Sub initFMTPreviewPanel()

        ' Only styling; called at the start of showFMTPReview before anything is added to the
        ' panel.
        Me.previewPanel.CssClass = "printPreviewPanel"
        Me.previewPanel.BackColor = Color.Silver
        Me.previewPanel.BorderWidth = 1
        Me.previewPanel.BorderColor = Color.Red
        Me.previewPanel.HorizontalAlign = HorizontalAlign.Center

    End Sub

    ' Each try this subroutine is invoked, page-postBack is true (everytime one label fields' text changed)
    ' This postback caused the flick in preview image. In order to fix the flick
    ' Set the Preview image handler url adding a parameter by "isPreviewUpdate" to identify
    Sub addFMTPreviewImagToPanel(ByVal index As Integer, ByVal formatName As String, ByVal isPreviewUpdate As Boolean)
        ' A new Image control is built on each call instead of changing the old one. The URL
        ' carries the URL-encoded format name, the LabelFilePtr from LabelInfo and the
        ' isPreviewUpdate flag as Test; showFMTPReview passes True, the update, show and print
        ' handlers pass False.
        Dim previewImage As New System.Web.UI.WebControls.Image

        ' removeFMTPreviewImageFromPanel and ShowOrHideCommandBtn_Click find the image only by
        ' this ID, so no other control in the panel may carry it.
        previewImage.ID = PREVIEWPANELID
        previewImage.ImageUrl = "printPreviewImage.aspx?FormatName=" + Server.UrlEncode(formatName) + "&fp=" + Me.EZLabelInfo.LabelFilePtr.ToString + "&Test=" + isPreviewUpdate.ToString

        previewImage.BackColor = Color.Silver
        previewImage.BorderColor = Color.Black
        previewImage.BorderStyle = BorderStyle.Solid
        previewImage.BorderWidth = 1

        ' -1 appends at the end, which is used on the first build. Any other index reinserts at
        ' the position the old image held, so the image stays between the caption and the
        ' show/hide button.
        If index = -1 Then
            Me.previewPanel.Controls.Add(previewImage)
        Else
            Me.previewPanel.Controls.AddAt(index, previewImage)
        End If

    End Sub

    ''' <summary>
    ''' Removes the first control carrying the preview ID and returns the position it held, or -1
    ''' when none is found. With the layout built by showFMTPReview (caption, two breaks, image) the
    ''' image sits at index 3, so 3 is returned and the caller reinserts there.
    ''' </summary>
    Function removeFMTPreviewImageFromPanel() As Integer
        ' Remove Image Control From Panel
        Dim index As Integer = 0

        While (index <= Me.previewPanel.Controls.Count - 1)

            If Me.previewPanel.Controls.Item(index).ID = PREVIEWPANELID Then
                Me.previewPanel.Controls.RemoveAt(index)
                Return index
            End If
            index += 1
        End While

        Return -1

    End Function

    Sub showFMTPReview(ByVal formatName As String)
        Me.initFMTPreviewPanel()

        Dim previewCaption As New Label
        ' Only the file-name part of the format path is shown, so "labels\box.fmt" gives the
        ' caption "box.fmt Preview".
        previewCaption.Text = Path.GetFileName(format) & " Preview"
        Me.previewPanel.Controls.Add(previewCaption)
        Me.previewPanel.Controls.Add(New LiteralControl("<br>"))
        Me.previewPanel.Controls.Add(New LiteralControl("<br>"))

        ' Layout after this call: caption, two breaks, image, then two more breaks and the
        ' show/hide button added below.
        addFMTPreviewImagToPanel(-1, formatName, True)

        Me.addBreakLine(Me.previewPanel, 2)

        ' Process Show / Hide Button
        Dim showOrHideButton As New Button
        showOrHideButton.ID = "showorHideBtn"
        ' The button starts with the Hide text because the image is visible when built;
        ' ShowOrHideCommandBtn_Click swaps it between the Hide and Show hidden-label texts.
        showOrHideButton.Text = HiddenLabel_BtnHide.Text
        AddHandler showOrHideButton.Click, AddressOf Me.ShowOrHideCommandBtn_Click

        Me.previewPanel.Controls.Add(showOrHideButton)
        ' Pressing Enter inside the preview panel submits through the show/hide button.
        Me.previewPanel.DefaultButton = showOrHideButton.ID

        Me.PlaceHolder1.Controls.Add(previewPanel)

    End Sub

    ''' <summary>
    ''' Appends numOfbreak "&lt;br&gt;" literals to the panel; a count of zero or less adds nothing.
    ''' </summary>
    Sub addBreakLine(ByVal thePanel As Panel, ByVal numOfbreak As Integer)
        Dim index As Integer = 0
        While index <= (numOfbreak - 1)
            thePanel.Controls.Add(New LiteralControl("<br>"))
            index += 1
        End While
    End Sub
#End Region
#Region "Setup Variable Fields"
    ''' <summary>
    ''' Builds one table row, or two on mobile devices, per prompted field. Fields with Source "W"
    ''' or "N" get a text box or a when-printed dropdown; fields with Source "M" get up to three key
    ''' dropdowns. The IDs given here are the ones updateLabelFieldValue searches for, so the two
    ''' methods must build them the same way.
    ''' </summary>
    Sub displayVariableField(ByVal formatName As String)
        Dim index As Integer
        Dim fieldCounter As Integer = 0
        Dim fieldNumbers As Integer = EZLabelInfo.FieldCount
        Dim id As String
        Dim row1 As TableRow
        Dim cell As TableCell
        Dim label1 As Label
        Dim variableTable As New Table

        variablePanel.CssClass = "variableFieldPanel"
        variablePanel.BorderColor = Color.Red
        variablePanel.BorderWidth = 1
        variablePanel.BackColor = Color.Silver
        variablePanel.HorizontalAlign = HorizontalAlign.Center

        label1 = New Label
        label1.Text = HiddenLabel_FillInVariables.Text
        label1.BackColor = Color.Silver
        variablePanel.Controls.Add(label1)
        Me.addBreakLine(Me.variablePanel, 2)

        Try
            For index = 0 To fieldNumbers - 1

                If EZLabelInfo.Fields(index).Source = "W" Or EZLabelInfo.Fields(index).Source = "N" Then

                    row1 = New TableRow
                    addPromptTextCellToTableRow(row1, EZLabelInfo.Fields(index).PromptLine1, "left")
                    ' The text box ID is the field name, an underscore and the field index, for
                    ' example "Qty_2" for field 2 named Qty; the index keeps IDs distinct even if
                    ' two fields share a name.
                    id = EZLabelInfo.Fields(index).FieldName + "_" + index.ToString
                    ' On a mobile device the prompt row is added at once and the input goes into a
                    ' new centered row below it; otherwise prompt and input share one row with the
                    ' input left-aligned.
                    If CType(Session("isMobileDevice"), Boolean) Then
                        variableTable.Rows.Add(row1)
                        row1 = New TableRow
                        cell = New TableCell
                        cell.Style("text-align") = "center"
                    Else
                        cell = New TableCell
                        cell.Style("text-align") = "left"
                    End If
                    ' A dropdown replaces the text box only when DataType is 8 and the field has
                    ' an option array. Options that are empty after trimming trailing spaces are
                    ' skipped, and the kept ones are added trimmed, so the first kept option is
                    ' selected by default.
                    If EZLabelInfo.Fields(index).DataType = 8 And EZLabelInfo.Fields(index).WhenPrintedValueOptions IsNot Nothing Then
                        whenPrintedDropDowns(index) = New DropDownList
                        For i As Integer = 0 To EZLabelInfo.Fields(index).WhenPrintedValueOptions.Length - 1
                            If Not EZLabelInfo.Fields(index).WhenPrintedValueOptions(i).TrimEnd().Equals(String.Empty) Then
                                whenPrintedDropDowns(index).Items.Add(EZLabelInfo.Fields(index).WhenPrintedValueOptions(i).TrimEnd())
                            End If
                        Next
                        cell.Controls.Add(whenPrintedDropDowns(index))
                        cell.Style("text-align") = "Right"
                    Else
                        ' No default text is given, and the field's MaxFieldLength caps input when
                        ' it is above zero.
                        addPromptEditBoxToCell(cell, id, "", Me.EZLabelInfo.Fields(index).MaxFieldLength)
                    End If
                    row1.Cells.Add(cell)
                    variableTable.Rows.Add(row1)
                    ' Counts every W, N or M field shown; the total decides below whether the
                    ' panel is added at all.
                    fieldCounter += 1
                End If

                If EZLabelInfo.Fields(index).Source = "M" Then
                    ' NumberOfKeys picks how many key rows appear: 1 shows key 1 only, 2 adds key
                    ' 2, 3 adds key 3, and anything higher still shows three.
                    If EZLabelInfo.Fields(index).NumberOfKeys > 0 Then
                        row1 = New TableRow
                        addPromptTextCellToTableRow(row1, EZLabelInfo.Fields(index).PromptLine1, "left")
                        If CType(Session("isMobileDevice"), Boolean) Then
                            variableTable.Rows.Add(row1)
                            row1 = New TableRow
                            cell = New TableCell
                            cell.Style("text-align") = "center"
                        Else
                            cell = New TableCell
                            cell.Style("text-align") = "left"
                        End If

                        Me.key1DropDown.AutoPostBack = False
                        ' "$ALL" is the first entry of key 1, so it is selected when the list is
                        ' first built; the key handlers treat it as no key filter and keep the
                        ' preview button enabled.
                        Me.key1DropDown.Items.Add("$ALL")

                        For i As Integer = 0 To EZLabelInfo.Fields(index).Key1Options.Length - 1
                            Me.key1DropDown.Items.Add(EZLabelInfo.Fields(index).Key1Options(i).TrimEnd())
                        Next

                        ' This ID is what updateLabelFieldValue rebuilds to find the key 1 list.
                        Me.key1DropDown.ID = EZLabelInfo.Fields(index).FieldName + "@#Key1"
                        cell.Controls.Add(Me.key1DropDown)
                        row1.Cells.Add(cell)
                        variableTable.Rows.Add(row1)
                    End If

                    If EZLabelInfo.Fields(index).NumberOfKeys > 1 Then
                        row1 = New TableRow
                        addPromptTextCellToTableRow(row1, EZLabelInfo.Fields(index).PromptLine2, "left")
                        If CType(Session("isMobileDevice"), Boolean) Then
                            variableTable.Rows.Add(row1)
                            row1 = New TableRow
                            cell = New TableCell
                            cell.Style("text-align") = "center"
                        Else
                            cell = New TableCell
                            cell.Style("text-align") = "left"
                        End If
                        ' Key 1 posts back on change only when a key 2 list exists to refill, and
                        ' key 2 only when key 3 exists; the last list in the chain never posts
                        ' back.
                        Me.key1DropDown.AutoPostBack = True
                        Me.key2DropDown.AutoPostBack = False
                        ' the ID is old EZ style, cannot change, or "iterateControl" will be cracked.
                        Me.key2DropDown.ID = EZLabelInfo.Fields(index).FieldName + "@#Key2"
                        cell.Controls.Add(Me.key2DropDown)
                        row1.Cells.Add(cell)
                        variableTable.Rows.Add(row1)
                    End If

                    If EZLabelInfo.Fields(index).NumberOfKeys > 2 Then
                        row1 = New TableRow
                        addPromptTextCellToTableRow(row1, EZLabelInfo.Fields(index).PromptLine3, "left")
                        If CType(Session("isMobileDevice"), Boolean) Then
                            variableTable.Rows.Add(row1)
                            row1 = New TableRow
                            cell = New TableCell
                            cell.Style("text-align") = "left"
                        Else
                            cell = New TableCell
                            cell.Style("text-align") = "left"
                        End If
                        Me.key2DropDown.AutoPostBack = True
                        Me.key3DropDown.AutoPostBack = False
                        ' the ID is old EZ style, cannot change, or "iterateControl" will be cracked.
                        Me.key3DropDown.ID = EZLabelInfo.Fields(index).FieldName + "@#Key3"
                        ' Key 2 and key 3 are added empty here; only the key change handlers fill
                        ' them.
                        cell.Controls.Add(Me.key3DropDown)
                        row1.Cells.Add(cell)
                        variableTable.Rows.Add(row1)
                    End If

                    ' An M field is counted even when it has no keys and therefore added no rows.
                    fieldCounter += 1
                End If
            Next

            ' If M type file not exist, its myField.numberkey = 0
            ' it will not put the key dropdown into table
            ' M type field is not count on FieldNumber
            If fieldCounter = 0 Then
                ' With nothing counted the method leaves before adding the table, the update
                ' button or the panel, so later lookups for PREVIEWUPDATEBTNID return Nothing.
                Return
            End If

        Catch ex As Exception
            ' After an exception the message is written and the build goes on with whatever rows
            ' were already added.
            Response.Write("In Function DispalyVariableField: " + ex.Message)
        End Try

        variablePanel.Controls.Add(variableTable)
        Me.addBreakLine(Me.variablePanel, 2)

        Dim updatePreviewButton As New Button
        ' The fixed ID is how the key handlers and ShowOrHideCommandBtn_Click find this button to
        ' enable or disable it.
        updatePreviewButton.ID = PREVIEWUPDATEBTNID
        updatePreviewButton.Text = HiddenLabel_UpdatePreview.Text
        AddHandler updatePreviewButton.Click, AddressOf Me.updatePreviewCommandBtn_Click
        updatePreviewButton.Enabled = True

        ' The selection handlers are attached on every request so SelectedIndexChanged can fire on
        ' the postback; key 3 needs none because no list depends on it.
        AddHandler key1DropDown.SelectedIndexChanged, AddressOf Me.key1DropDown_SelectedIndexChanged
        AddHandler key2DropDown.SelectedIndexChanged, AddressOf Me.key2DropDown_SelectedIndexChanged

        ' Pressing Enter inside the variable panel submits through Update Preview.
        variablePanel.DefaultButton = PREVIEWUPDATEBTNID
        variablePanel.Controls.Add(updatePreviewButton)

        Me.PlaceHolder1.Controls.Add(Me.variablePanel)

    End Sub

    Sub updatePreviewCommandBtn_Click(ByVal sender As Object, ByVal e As EventArgs)
        Dim index As Integer

        Try
            ' Copies the current form values into LabelInfo first, so the new image URL is
            ' requested after the label holds them; a failure here is written out and the image is
            ' still replaced.
            updateLabelFieldValue()
        Catch ex As Exception
            Response.Write("Function updatePreviewCommandBtn_Click:" & ex.Message)
        End Try

        ' If the image cannot be found, nothing is reinserted; otherwise a new image with Test
        ' False goes back into the same position.
        index = removeFMTPreviewImageFromPanel()
        If index = -1 Then
            Return
        End If
        addFMTPreviewImagToPanel(index, format, False)

    End Sub
#End Region

#Region "Key1DropDownList Selected Index Changed"
    Sub key1DropDown_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs)

        Dim keyBuffer As Byte()
        Dim subFileNumber As Integer
        Dim cache As Byte()
        Dim cacheOffset, key2values As Integer

        ' The update button is looked up by ID inside the variable panel.
        Dim previewButton As Button = CType(iteralSearchControl(PREVIEWUPDATEBTNID, variablePanel), Button)
        ReDim cache(0)
        subFileNumber = 0

        Dim index, optionNumber, adjIndex, index1 As Integer

        ' Get the Key 2 File Number
        For index = 0 To EZLabelInfo.FieldCount - 1
            ' Only the first M field with at least two keys is used, together with its
            ' SubFileNumber; any later M field is ignored here.
            If EZLabelInfo.Fields(index).NumberOfKeys > 1 And EZLabelInfo.Fields(index).Source = "M" Then
                fieldIndexWithSearchFields = index
                subFileNumber = EZLabelInfo.Fields(index).SubFileNumber
                Exit For
            End If
        Next

        If subFileNumber > 0 Then
            optionNumber = 0
            If key1DropDown.SelectedValue <> "$ALL" Then
                ' The sub-file is selected with lbset, then the chosen key 1 value and a "%" are
                ' stored with lbsavestr against the LabelFilePtr, before TListKeyOptions is asked
                ' for the options of key index 1.
                LabelInfo.lbset(EZLabelInfo.LabelFilePtr, subFileNumber)
                LabelInfo.lbsavestr(EZLabelInfo.LabelFilePtr, 2010, Encoding.ASCII.GetBytes(key1DropDown.SelectedValue))
                LabelInfo.lbsavestr(EZLabelInfo.LabelFilePtr, 2011, Encoding.ASCII.GetBytes("%"))
                key2values = 0
                cacheOffset = 0
                ' Options are read in batches: each call starts at the count already read and
                ' writes into a buffer of MAXKEYLIST*256+1 bytes. Each option takes width+1 bytes,
                ' so the buffer is cut to that size times the count returned and appended to
                ' cache. A batch of exactly MAXKEYLIST means more may follow; any other count ends
                ' the loop.
                Do
                    ReDim keyBuffer(MAXKEYLIST * 256)
                    optionNumber = LabelInfo.TListKeyOptions(EZLabelInfo.LabelFilePtr, key2values, keyBuffer, 1)
                    Array.Resize(keyBuffer, (EZLabelInfo.Fields(fieldIndexWithSearchFields).SearchField2OptionWidth + 1) * optionNumber)
                    Array.Resize(cache, cache.Length + keyBuffer.Length)
                    Array.Copy(keyBuffer, 0, cache, cacheOffset, keyBuffer.Length)
                    cacheOffset = cacheOffset + keyBuffer.Length
                    key2values = key2values + optionNumber
                Loop Until optionNumber <> MAXKEYLIST

                ' With SearchField2OptionWidth 10 and 3 options, the cache holds 33 data bytes
                ' after the one byte from ReDim cache(0). Items are read at offsets 0, 11 and 22,
                ' 10 bytes each, trimming trailing spaces and then NULs; the extra byte at the end
                ' is never read.
                adjIndex = 0
                key2DropDown.Items.Clear()
                ' The blank first entry is the no-selection marker that
                ' key2DropDown_SelectedIndexChanged checks for.
                key2DropDown.Items.Add(" ")
                For index1 = 0 To key2values - 1
                    key2DropDown.Items.Add(Encoding.ASCII.GetString(cache, adjIndex, EZLabelInfo.Fields(fieldIndexWithSearchFields).SearchField2OptionWidth).TrimEnd().TrimEnd(Chr(0)))
                    adjIndex = adjIndex + EZLabelInfo.Fields(fieldIndexWithSearchFields).SearchField2OptionWidth + 1
                Next
            Else
                key2DropDown.Items.Clear()
            End If

            ' Key 3 is always emptied because its options depend on key 2. An emptied list has
            ' SelectedValue "", so for a specific key 1 the preview button stays disabled until a
            ' key 2 choice fills key 3.
            key3DropDown.Items.Clear()
            If key1DropDown.SelectedValue = "$ALL" Or key3DropDown.SelectedValue <> "" Then
                previewButton.Enabled = True
            Else
                previewButton.Enabled = False
            End If
        Else
            ' With no M field holding two or more keys there is nothing to refill, and the preview
            ' button stays usable.
            previewButton.Enabled = True
        End If

    End Sub
#End Region

#Region "Key2DropDownList Selected Index Changed"
    Sub key2DropDown_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs)

        Dim keyBuffer As Byte()
        Dim subFileNumber As Integer
        Dim cache As Byte()
        Dim cacheOffset, key3values As Integer

        ' Same lookup and batch-read scheme as the key 1 handler, one level down: it refills key 3
        ' from the key 2 choice.
        Dim previewButton As Button = CType(iteralSearchControl(PREVIEWUPDATEBTNID, variablePanel), Button)
        ReDim cache(0)
        subFileNumber = 0

        Dim index, optionNumber, adjIndex, index1 As Integer

        ' Get the Key 3 File Number
        For index = 0 To EZLabelInfo.FieldCount - 1
            ' Needs an M field with at least three keys; the first one found is used.
            If EZLabelInfo.Fields(index).NumberOfKeys > 2 And EZLabelInfo.Fields(index).Source = "M" Then
                fieldIndexWithSearchFields = index
                subFileNumber = EZLabelInfo.Fields(index).SubFileNumber
                Exit For
            End If
        Next

        If subFileNumber > 0 Then
            optionNumber = 0
            ' Choosing the blank entry of key 2 only clears key 3 and reads nothing.
            If key2DropDown.SelectedValue <> " " Then
                LabelInfo.lbset(EZLabelInfo.LabelFilePtr, subFileNumber)
                ' Only the key 2 value and "%" are stored here, in the next pair of slots; the key
                ' 1 slot is not rewritten, so it keeps what the key 1 handler last stored.
                LabelInfo.lbsavestr(EZLabelInfo.LabelFilePtr, 2011, Encoding.ASCII.GetBytes(key2DropDown.SelectedValue))
                LabelInfo.lbsavestr(EZLabelInfo.LabelFilePtr, 2012, Encoding.ASCII.GetBytes("%"))
                key3values = 0
                cacheOffset = 0
                Do
                    ReDim keyBuffer(MAXKEYLIST * 256)
                    optionNumber = LabelInfo.TListKeyOptions(EZLabelInfo.LabelFilePtr, key3values, keyBuffer, 2)
                    Array.Resize(keyBuffer, (EZLabelInfo.Fields(fieldIndexWithSearchFields).SearchField3OptionWidth + 1) * optionNumber)
                    Array.Resize(cache, cache.Length + keyBuffer.Length)
                    Array.Copy(keyBuffer, 0, cache, cacheOffset, keyBuffer.Length)
                    cacheOffset = cacheOffset + keyBuffer.Length
                    key3values = key3values + optionNumber
                Loop Until optionNumber <> MAXKEYLIST

                adjIndex = 0
                ' Unlike key 2, key 3 gets no blank entry, so after a fill its first option is
                ' selected and SelectedValue is non-empty, which enables the preview button. An
                ' empty result leaves it disabled unless key 1 is "$ALL".
                key3DropDown.Items.Clear()
                For index1 = 0 To key3values - 1
                    key3DropDown.Items.Add(Encoding.ASCII.GetString(cache, adjIndex, EZLabelInfo.Fields(fieldIndexWithSearchFields).SearchField3OptionWidth).TrimEnd().TrimEnd(Chr(0)))
                    adjIndex = adjIndex + EZLabelInfo.Fields(fieldIndexWithSearchFields).SearchField3OptionWidth + 1
                Next
            Else
                key3DropDown.Items.Clear()
            End If

            If key1DropDown.SelectedValue = "$ALL" Or key3DropDown.SelectedValue <> "" Then
                previewButton.Enabled = True
            Else
                previewButton.Enabled = False
            End If
        Else
            previewButton.Enabled = True
        End If

    End Sub
#End Region

    Protected Sub deleteFMTPreviewFile()
        Dim formatPrewImage As String
        Dim physicalImageFilePath As String = Me.physicalApplicationPath + "FormatImage\"

        ' The lowercased file name has ".fmt" replaced by the session's temp name, a dot and the
        ' image type. For "Box.FMT", MobileTempPrevewFile "_7" and IMGType "png" the target is
        ' "box_7.png" inside FormatImage; a missing file is just skipped.
        formatPrewImage = Path.GetFileName(format).ToLower.Replace(".fmt", Session("MobileTempPrevewFile") + "." + Session("IMGType"))

        'Delete FMT Preview File
        Try
            If File.Exists(physicalImageFilePath + formatPrewImage) Then
                File.Delete(physicalImageFilePath + formatPrewImage)
            End If
        Catch ex As Exception
            Response.Write(ex.Message)
        End Try
    End Sub

    Protected Sub changePreviewImageFileName()
        Dim uniqueName As String = Session("MobileTempPrevewFile")
        ' The number after the last underscore is raised by one, so "prev_41" becomes "prev_42".
        ' With no underscore, LastIndexOf gives -1 and the whole value is parsed as the number;
        ' text that is not a number throws.
        Dim uIndex As Integer = uniqueName.LastIndexOf("_")
        Dim fileSuffix As String = uniqueName.Substring(uIndex + 1)
        Dim nextFileSuffixIndex As UInteger

        nextFileSuffixIndex = Convert.ToUInt32(fileSuffix) + 1
        Session("MobileTempPrevewFile") = uniqueName.Substring(0, uIndex + 1) + nextFileSuffixIndex.ToString
    End Sub

    Sub ShowOrHideCommandBtn_Click(ByVal sender As Object, ByVal e As EventArgs)

        Dim index As Integer
        Dim ctrlIndex As Integer
        Dim updatePreviewButton As New Control

        ' May be Nothing when displayVariableField left early, which is why each use below checks
        ' it first.
        updatePreviewButton = iteralSearchControl(PREVIEWUPDATEBTNID, variablePanel)

        index = 0
        ' Only the first control with the preview ID is toggled; the loop stops as soon as it is
        ' handled.
        While index <= (previewPanel.Controls.Count - 1)
            If previewPanel.Controls.Item(index).ID = PREVIEWPANELID Then
                If previewPanel.Controls.Item(index).Visible = False Then

                    ' Showing the image again re-enables Update Preview and swaps the button text
                    ' back to Hide.
                    previewPanel.Controls.Item(index).Visible = True
                    CType(sender, Button).Text = HiddenLabel_BtnHide.Text
                    If updatePreviewButton IsNot Nothing Then
                        CType(updatePreviewButton, Button).Enabled = True
                    End If

                    ' ShowUp Preview means need form data from user to update the Lable Fields Value
                    If updateLabelFieldValue() = True Then
                        ctrlIndex = removeFMTPreviewImageFromPanel()
                        addFMTPreviewImagToPanel(ctrlIndex, format, False)
                    End If

                Else
                    ' Hiding also disables Update Preview, so the image cannot be refreshed while
                    ' it is hidden.
                    Me.previewPanel.Controls.Item(index).Visible = False
                    CType(sender, Button).Text = HiddenLabel_BtnShow.Text
                    If updatePreviewButton IsNot Nothing Then
                        CType(updatePreviewButton, Button).Enabled = False
                    End If
                End If
                Exit While
            End If
            index += 1
        End While

    End Sub

#Region "Update Label Field Value"

    ''' <summary>
    ''' Walks all fields and pushes the form values into LabelInfo through setFieldValue, returning
    ''' True when any value read is non-empty. Text boxes and dropdowns are found by the same IDs
    ''' displayVariableField gave them.
    ''' </summary>
    Function updateLabelFieldValue() As Boolean
        Dim index As Integer
        Dim fieldNo As Integer = EZLabelInfo.FieldCount
        Dim id As String
        Dim isValchange As Boolean = False
        Dim fieldTextBox As New TextBox
        Dim dropDown As New DropDownList
        Dim needSubmitRequest As Boolean

        ' in order to update controls find back the old label value, the old and the current display controls
        '  for the update should have same ID property
        ' to raise Label's Value must compose old style

        Try
            ' index starts at 0 because Visual Basic zero-initialises locals.
            While index <= (fieldNo - 1)
                If EZLabelInfo.Fields(index).Source = "W" Or EZLabelInfo.Fields(index).Source = "N" Then
                    id = EZLabelInfo.Fields(index).FieldName + "_" + index.ToString
                    fieldTextBox = CType(iteralSearchControl(id, variablePanel), TextBox)
                    ' A when-printed dropdown in the slot wins over the text box; when neither is
                    ' found the field keeps its old value.
                    If Not whenPrintedDropDowns(index) Is Nothing Then
                        EZLabelInfo.setFieldValue(EZLabelInfo.Fields(index).FieldName, whenPrintedDropDowns(index).SelectedValue)
                        If whenPrintedDropDowns(index).SelectedValue <> "" Then
                            isValchange = True
                        End If
                    ElseIf fieldTextBox IsNot Nothing Then
                        EZLabelInfo.setFieldValue(EZLabelInfo.Fields(index).FieldName, fieldTextBox.Text)
                        If fieldTextBox.Text <> "" Then
                            isValchange = True
                        End If
                    End If
                End If
                ' M file set the label value at the here
                ' it is possible that M file has no field between other S and W fields
                ' Can not put M file handler into above " If myField(index).Source = "W" Or myField(index).Source = "N" Then"
                If EZLabelInfo.Fields(index).Source = "M" Then
                    ' The key values are joined as quoted, comma-separated text: key 1 "A" and key
                    ' 2 "B" give the value "A","B" with the quotes included, and "$ALL" is passed
                    ' the same way as "$ALL".
                    needSubmitRequest = False
                    Dim mKey As String = ""

                    If EZLabelInfo.Fields(index).NumberOfKeys > 0 Then
                        needSubmitRequest = True
                        dropDown = CType(iteralSearchControl(EZLabelInfo.Fields(index).FieldName + "@#Key1", variablePanel), DropDownList)
                        If dropDown IsNot Nothing Then
                            mKey += """"
                            mKey += dropDown.SelectedValue
                            mKey += """"
                            ' A DropDownList's Text returns its selected value, so this is the
                            ' same non-empty test as on SelectedValue.
                            If dropDown.Text <> "" Then
                                isValchange = True
                            End If
                        End If
                    End If
                    If EZLabelInfo.Fields(index).NumberOfKeys > 1 Then
                        dropDown = CType(iteralSearchControl(EZLabelInfo.Fields(index).FieldName + "@#Key2", variablePanel), DropDownList)
                        If dropDown IsNot Nothing Then
                            mKey += ","""
                            mKey += dropDown.SelectedValue
                            mKey += """"
                            If dropDown.Text <> "" Then
                                isValchange = True
                            End If
                        End If
                    End If
                    If EZLabelInfo.Fields(index).NumberOfKeys > 2 Then
                        dropDown = CType(iteralSearchControl(EZLabelInfo.Fields(index).FieldName + "@#Key3", variablePanel), DropDownList)
                        If dropDown IsNot Nothing Then
                            mKey += ","""
                            mKey += dropDown.SelectedValue
                            mKey += """"
                            If dropDown.Text <> "" Then
                                isValchange = True
                            End If
                        End If
                    End If
                    ' An M field with no keys never gets setFieldValue, so its value is left as it
                    ' was.
                    If needSubmitRequest Then
                        EZLabelInfo.setFieldValue(EZLabelInfo.Fields(index).FieldName, mKey)
                    End If
                End If
                index = index + 1
            End While
        Catch ex As Exception
            ' An exception stops the walk at the current field; the flag gathered so far is still
            ' returned.
            Response.Write("Function updateLabelFieldValue: " + ex.Message)
        End Try
        Return isValchange

    End Function
#End Region

#Region "Add Prompte TextBox and DropDownList to Table"
    Sub addPromptEditBoxToCell(ByVal theCell As TableCell, ByVal editBoxId As String, ByVal defaultVal As String, ByVal maxLen As Integer)

        Dim editBox As New TextBox
        editBox.ID = editBoxId
        editBox.Text = defaultVal
        ' Zero or a negative maxLen leaves MaxLength at its default, which puts no limit on input.
        If maxLen > 0 Then
            editBox.MaxLength = maxLen
        End If
        theCell.Controls.Add(editBox)

    End Sub

    ''' <summary>
    ''' Returns True when the printer name equals the inner text of any child of the first
    ''' Selected_Printers node in the configuration file named by Application("GenConfigFile"). The
    ''' file is loaded afresh on every call.
    ''' </summary>
    Function isPrinterInPreselectionList(ByVal printer As String) As Boolean
        Dim doc As XmlDocument = New XmlDocument()
        ' With no resolver, loading the file fetches no external entities or DTDs.
        doc.XmlResolver = Nothing

        Try
            doc.Load(Request.PhysicalApplicationPath + Application("GenConfigFile"))

            Dim selected_Printers As XmlNode = doc.SelectSingleNode("//Selected_Printers")

            ' A file without a Selected_Printers node makes SelectSingleNode return Nothing, so
            ' HasChildNodes throws; the catch writes the message and False is returned.
            If selected_Printers.HasChildNodes Then
                For Each node As XmlNode In selected_Printers.ChildNodes
                    If (node.InnerText = printer) Then
                        Return True
                    End If
                Next
            End If
        Catch ex As Exception
            Response.Write("In function isPrinterInConfigSelection: " + ex.Message)
        End Try
        Return False
    End Function

    Sub addPromptTextCellToTableRow(ByVal TheRow As TableRow, ByVal prompt As String, ByVal alignment As String)
        Dim cell As New TableCell

        cell.Style("text-align") = alignment
        cell.Text = prompt
        TheRow.Cells.Add(cell)

    End Sub
    Sub addPrinterListBoxToTableCell(ByVal theCell As TableCell, ByVal controlId As String)

        ' Each printer index from 0 to PrinterCounts-1 is tried; indexes for which GetPrinterInfo
        ' fails are skipped.
        Dim printerCounts As Int16 = CType(EZPrinters.PrinterCounts, Int16)
        Dim printerListBox As New DropDownList
        Dim printerChooseFlag As Boolean = False
        Dim prtInfo As New PrinterInfo
        Dim index As Integer
        Dim selectedPrinter As String = Nothing

        Try
            printerListBox.ID = controlId
            While index <= printerCounts - 1
                printerChooseFlag = False
                If EZPrinters.GetPrinterInfo(index, prtInfo) Then
                    ' Three match rules, each comparing one byte field turned into a string:
                    ' family "P" needs only the driver byte to match; with no vendor code, family
                    ' and model must match; otherwise vendor, family and model must all match.
                    If EZLabelInfo.PrtFamilyCode = "P" Then
                        If ByteToString(prtInfo.prdriver) = EZLabelInfo.PrtFamilyCode Then
                            printerChooseFlag = True
                        End If
                    ElseIf EZLabelInfo.PrtVenderCode Is Nothing Then
                        If EZLabelInfo.PrtFamilyCode = ByteToString(prtInfo.prdriver) And EZLabelInfo.PrtModel = ByteToString(prtInfo.prtr) Then
                            printerChooseFlag = True
                        End If
                    Else
                        If EZLabelInfo.PrtVenderCode = ByteToString(prtInfo.prvend) And EZLabelInfo.PrtFamilyCode = ByteToString(prtInfo.prdriver) And EZLabelInfo.PrtModel = ByteToString(prtInfo.prtr) Then
                            printerChooseFlag = True
                        End If
                    End If

                    ' A printer is listed only when it matches and is also in the preselection
                    ' list; AndAlso skips reading the file for printers that did not match.
                    If printerChooseFlag AndAlso isPrinterInPreselectionList(prtInfo.PrinterName) Then
                        printerListBox.Items.Add(prtInfo.PrinterName)
                        ' The label's default printer is preselected when listed; otherwise the
                        ' list keeps its first entry selected.
                        If EZLabelInfo.DefaultPrinter = prtInfo.PrinterName Then
                            printerListBox.SelectedValue = prtInfo.PrinterName
                        End If
                    End If
                End If
                index += 1
            End While
        Catch ex As Exception
            Response.Write(ex.Message)
        End Try

        ' An empty list gets a "0 - NONE" entry and clears labelPrinterExisted, which later
        ' disables the Print button.
        If printerListBox.Items.Count = 0 Then
            printerListBox.Items.Add("0 - NONE")
            Me.labelPrinterExisted = False
        End If
        theCell.Controls.Add(printerListBox)

    End Sub

#End Region

#Region "Setup Print Request Section"
    ''' <summary>
    ''' Builds the desktop print request table. The IDs Batches, BatchSize, PrinterIndex,
    ''' JobDescription and "SQL Where Clause" are the ones the validators and printCommandBtn_Click
    ''' look for, so they must not change.
    ''' </summary>
    Sub addPrintRequestTable(ByVal prtRequestPanel As Panel)
        Dim theRow As TableRow
        Dim theCell As TableCell
        Dim printRequestTable As New Table
        Dim needRequestWhere As Boolean = False
        Dim index As Integer

        theRow = New TableRow
        addPromptTextCellToTableRow(theRow, HiddenLabel_NumOfFormats.Text, "left")
        theCell = New TableCell
        theCell.Style("text-align") = "left"
        ' Batches and BatchSize both start at "1" with no length limit.
        addPromptEditBoxToCell(theCell, "Batches", "1", 0)
        theRow.Cells.Add(theCell)
        printRequestTable.Rows.Add(theRow)

        theRow = New TableRow
        addPromptTextCellToTableRow(theRow, HiddenLabel_BatchSize.Text, "left")
        theCell = New TableCell
        theCell.Style("text-align") = "left"
        addPromptEditBoxToCell(theCell, "BatchSize", "1", 0)
        theRow.Cells.Add(theCell)
        printRequestTable.Rows.Add(theRow)

        theRow = New TableRow
        addPromptTextCellToTableRow(theRow, HiddenLabel_PrinterNumber.Text, "left")
        theCell = New TableCell
        theCell.Style("text-align") = "left"
        addPrinterListBoxToTableCell(theCell, "PrinterIndex")
        theRow.Cells.Add(theCell)
        printRequestTable.Rows.Add(theRow)

        theRow = New TableRow
        addPromptTextCellToTableRow(theRow, HiddenLabel_Description.Text, "left")
        theCell = New TableCell
        theCell.Style("text-align") = "left"
        addPromptEditBoxToCell(theCell, "JobDescription", "", 0)
        theRow.Cells.Add(theCell)
        printRequestTable.Rows.Add(theRow)

        needRequestWhere = False
        ' The where-clause row appears only when at least one field has Source "M".
        For index = 0 To EZLabelInfo.FieldCount - 1
            If EZLabelInfo.Fields(index).Source = "M" Then
                needRequestWhere = True
            End If
        Next

        If needRequestWhere Then
            theRow = New TableRow
            addPromptTextCellToTableRow(theRow, HiddenLabel_WhereClause.Text, "left")
            theCell = New TableCell
            theCell.Style("text-align") = "left"
            addPromptEditBoxToCell(theCell, "SQL Where Clause", "", 0)
            theRow.Cells.Add(theCell)
            printRequestTable.Rows.Add(theRow)
        End If
        prtRequestPanel.Controls.Add(printRequestTable)
    End Sub

    ''' <summary>
    ''' Mobile layout puts each prompt and each input on its own centered row. It has no
    ''' where-clause box, so printCommandBtn_Click finds none there and stores no where clause.
    ''' </summary>
    Sub addPrintRequestTableForMobile(ByVal prtRequestPanel As Panel)
        Dim theRow As TableRow
        Dim theCell As TableCell
        Dim printRequestTable As New Table

        '---List Label num' label
        theRow = New TableRow
        addPromptTextCellToTableRow(theRow, HiddenLabel_NumOfFormats.Text, "Center")
        printRequestTable.Rows.Add(theRow)

        '---List Label num TextBox
        theRow = New TableRow
        theCell = New TableCell
        theCell.Style("text-align") = "center"
        addPromptEditBoxToCell(theCell, "Batches", "1", 0)
        theRow.Cells.Add(theCell)
        printRequestTable.Rows.Add(theRow)

        '---BatchSize Label
        theRow = New TableRow
        addPromptTextCellToTableRow(theRow, HiddenLabel_BatchSize.Text, "Center")
        printRequestTable.Rows.Add(theRow)

        '---BatchSize Textbox
        theRow = New TableRow
        theCell = New TableCell
        theCell.Style("text-align") = "center"
        addPromptEditBoxToCell(theCell, "BatchSize", "1", 0)
        theRow.Cells.Add(theCell)
        printRequestTable.Rows.Add(theRow)

        '---PrinterIndex Label
        theRow = New TableRow
        addPromptTextCellToTableRow(theRow, HiddenLabel_PrinterNumber.Text, "Center")
        printRequestTable.Rows.Add(theRow)

        '---PrinterIndex DropdownList
        theRow = New TableRow
        theCell = New TableCell
        theCell.Style("text-align") = "center"
        addPrinterListBoxToTableCell(theCell, "PrinterIndex")
        theRow.Cells.Add(theCell)
        printRequestTable.Rows.Add(theRow)

        '---Description Label
        theRow = New TableRow
        addPromptTextCellToTableRow(theRow, HiddenLabel_Description.Text, "Center")
        printRequestTable.Rows.Add(theRow)

        '---Description Textbox
        theRow = New TableRow
        theCell = New TableCell
        theCell.Style("text-align") = "center"
        addPromptEditBoxToCell(theCell, "JobDescription", "", 0)
        theRow.Cells.Add(theCell)
        printRequestTable.Rows.Add(theRow)


        prtRequestPanel.Controls.Add(printRequestTable)
    End Sub


    Sub addPrintRequestPanel()

        ' Builds the print request panel: heading, request table, validators, the no-printer
        ' notice when needed, and the Print button.
        Me.printRequestPanel.CssClass = "printRequestPanel"
        Me.printRequestPanel.BorderColor = Color.Red
        Me.printRequestPanel.BorderWidth = 1
        Me.printRequestPanel.BackColor = Color.Silver
        ' This setting couldn't control Validator and Label centered
        ' this setting will align the table every controls listed in the request panel
        ' when using mobile device, the result is good visualized when not using this alignment
        Me.printRequestPanel.HorizontalAlign = HorizontalAlign.Center

        Dim printHeadLbl As New Label
        printHeadLbl.Text = HiddenLabel_PrintRequest.Text
        printRequestPanel.Controls.Add(printHeadLbl)
        Me.addBreakLine(printRequestPanel, 2)

        'Create Table for Print Request Panel 
        If CType(Session("isMobileDevice"), Boolean) Then
            Me.addPrintRequestTableForMobile(Me.printRequestPanel)
        Else
            Me.addPrintRequestTable(Me.printRequestPanel)
        End If

        Me.addBreakLine(printRequestPanel, 1)

        'Create RequiredFieldValidator  for Print Request Panel 
        Me.requireFieldValidatorCtrl = New RequiredFieldValidator
        ' Only Batches is required. The compare validators below skip empty input, so an empty
        ' BatchSize passes and printCommandBtn_Click then uses 1.
        Me.requireFieldValidatorCtrl.ControlToValidate = "Batches"
        Me.requireFieldValidatorCtrl.ErrorMessage = HiddenLabel_RequireValidation.Text
        Me.requireFieldValidatorCtrl.Display = ValidatorDisplay.Dynamic
        printRequestPanel.Controls.Add(Me.requireFieldValidatorCtrl)
        Me.addBreakLine(printRequestPanel, 1)


        Dim theValidator As CompareValidator
        theValidator = New CompareValidator
        ' Batches must be an integer greater than 0; "0", "-3" or "abc" fail before the click
        ' handler runs.
        theValidator.Operator = ValidationCompareOperator.GreaterThan
        theValidator.ValueToCompare = "0"
        theValidator.Type = ValidationDataType.Integer
        theValidator.ErrorMessage = HiddenLabel_CompareValidation.Text
        theValidator.ControlToValidate = "Batches"
        theValidator.Display = ValidatorDisplay.Dynamic
        printRequestPanel.Controls.Add(theValidator)
        Me.addBreakLine(printRequestPanel, 1)

        Dim theValidator2 As CompareValidator
        theValidator2 = New CompareValidator
        theValidator2.Operator = ValidationCompareOperator.GreaterThan
        theValidator2.ValueToCompare = "0"
        theValidator2.Type = ValidationDataType.Integer
        theValidator2.ErrorMessage = HiddenLabel_CompareNumberValidation.Text
        ' Same check for BatchSize, with its own message.
        theValidator2.ControlToValidate = "BatchSize"
        theValidator2.Display = ValidatorDisplay.Dynamic
        printRequestPanel.Controls.Add(theValidator2)


        ' This reads the flag set while the table was built just above, so this block must stay
        ' after the table calls.
        If Not Me.labelPrinterExisted Then
            Me.addBreakLine(printRequestPanel, 1)
            Dim errLbl As New Label
            errLbl.Text = HiddenLabel_NoPrinter.Text
            errLbl.ForeColor = Color.Red
            errLbl.ID = "Label_Printer_Error"
            Me.printRequestPanel.Controls.Add(errLbl)
        End If
        Me.addBreakLine(printRequestPanel, 2)

        'Create PrinBtn  for Print Request Panel 
        Dim prtButton As New Button

        prtButton.ID = "printBtn"
        prtButton.Text = HiddenLabel_Print.Text
        ' The client-side call runs in the browser before the postback is sent.
        prtButton.OnClientClick = "setHiddenValue()"
        If Not Me.labelPrinterExisted Then
            prtButton.Enabled = False
        End If
        ' With no printer the button is disabled but still wired, so the handler stays in place
        ' for requests where a printer exists.
        AddHandler prtButton.Click, AddressOf Me.printCommandBtn_Click

        Me.printRequestPanel.Controls.Add(prtButton)
        ' Pressing Enter inside the request panel submits through Print.
        Me.printRequestPanel.DefaultButton = prtButton.ID
        Me.PlaceHolder1.Controls.Add(Me.printRequestPanel)

    End Sub
#End Region

#Region "Find Control By Control Name In Placeholder"
    ''' <summary>
    ''' Depth-first search by ID: each child is checked, then searched inside, before moving to its
    ''' next sibling, so the first match in that order is returned. Nothing comes back for a missing
    ''' name, a missing container or no match.
    ''' </summary>
    Function iteralSearchControl(ByVal ctrlName As String, ByVal ctrlContainer As Control) As Control

        Dim tmpControl As New Control
        Dim index As Integer

        If ctrlName Is Nothing Or ctrlContainer Is Nothing Then
            Return Nothing
        End If
        If Not ctrlContainer.HasControls Then
            Return Nothing
        End If

        ' Searching conatiner's controls container
        While index <= ctrlContainer.Controls.Count - 1
            If ctrlContainer.Controls.Item(index).ID = ctrlName Then
                Return ctrlContainer.Controls.Item(index)
            End If
            tmpControl = iteralSearchControl(ctrlName, ctrlContainer.Controls.Item(index))
            If Not tmpControl Is Nothing Then
                Return tmpControl
            End If
            index += 1
        End While
        Return Nothing
    End Function
#End Region

    ''' <summary>
    ''' Reads the request fields, stores any where clause, pushes the form values into LabelInfo,
    ''' creates the job, shows an error panel when needed and finally replaces the preview image.
    ''' </summary>
    Sub printCommandBtn_Click(ByVal sender As Object, ByVal e As EventArgs)
        Dim batchOfPrinted As Integer
        Dim labelPerBatch As Integer
        Dim jobDescript As String = ""
        Dim whereClause As String = ""
        Dim selectedPrinter As String = ""
        Dim returncode As Integer

        Dim requestTextBox As New TextBox
        Dim printerDropDown As New DropDownList
        Dim objFeatureEnabled As New Tharo.Easylabel.Features.EasylabelFeatures(False)
        Dim maxBatchOfPrinted As Int32
        Dim maxLabelsPerBatch As Int32

        ' Without the print server feature the user is redirected and nothing else runs.
        If Not objFeatureEnabled.AllowNetPrintServer Then
            Response.Redirect("../NoKey.aspx")
            Return
        End If

        Try
            'Get reuest form
            requestTextBox = CType(Me.iteralSearchControl("Batches", printRequestPanel), TextBox)
            If Not requestTextBox Is Nothing Then
                If objFeatureEnabled.NumberofBatchesIsLimited(maxBatchOfPrinted) Then
                    batchOfPrinted = CInt(Math.Min(Convert.ToUInt32(requestTextBox.Text), maxBatchOfPrinted))
                Else
                    batchOfPrinted = CInt(Convert.ToUInt32(requestTextBox.Text))
                End If
            End If

            requestTextBox = CType(Me.iteralSearchControl("BatchSize", printRequestPanel), TextBox)
            If Not requestTextBox Is Nothing Then
                ' An empty BatchSize means one label per batch; a limit caps it the same way as
                ' Batches.
                If Not String.IsNullOrEmpty(requestTextBox.Text) Then
                    If objFeatureEnabled.NumberofLabelsPrintedIsLimited(maxLabelsPerBatch) Then
                        labelPerBatch = CInt(Math.Min(maxLabelsPerBatch, Convert.ToUInt32(requestTextBox.Text)))
                    Else
                        labelPerBatch = CInt(Convert.ToUInt32(requestTextBox.Text))
                    End If
                Else
                    labelPerBatch = 1
                End If
            End If

            requestTextBox = CType(Me.iteralSearchControl("JobDescription", printRequestPanel), TextBox)
            If Not requestTextBox Is Nothing Then
                jobDescript = requestTextBox.Text
            End If

            'Get Where Clause information
            requestTextBox = CType(Me.iteralSearchControl("SQL Where Clause", printRequestPanel), TextBox)
            ' The lowercased clause is tested for the listed words and characters as substrings,
            ' so any text containing one of them, even inside a longer word, is refused. A refusal
            ' puts a message into the box and returns, skipping the job and the image refresh.
            If Not requestTextBox Is Nothing Then
                whereClause = requestTextBox.Text
                Dim checkClause As String = whereClause.ToLowerInvariant()
                If checkClause.Contains("drop") Or checkClause.Contains("delete") Or checkClause.Contains("update") Or checkClause.Contains("insert") Or checkClause.Contains("union") Or checkClause.Contains(";") Or checkClause.Contains("--") Then
                    requestTextBox.Text = "Invalid Where Clause"
                    Return
                End If
                ' lbset with 0 comes first, then lbsavestr stores the clause bytes against the
                ' LabelFilePtr before the job is created.
                LabelInfo.lbset(Me.EZLabelInfo.LabelFilePtr, 0)
                LabelInfo.lbsavestr(Me.EZLabelInfo.LabelFilePtr, 2105, Utility.ConvertToByteArray(whereClause))
            End If

            'GetPrinter List Information
            printerDropDown = CType(Me.iteralSearchControl("PrinterIndex", printRequestPanel), DropDownList)
            If Not printerDropDown Is Nothing Then
                selectedPrinter = printerDropDown.SelectedValue
            End If

            ' update the fields value of label
            Me.updateLabelFieldValue()
            ' The job gets the file-name part of the format and the session's UserName; if the
            ' Batches box were not found, batchOfPrinted would still be 0.
            returncode = EZLabelInfo.CreateJob(jobDescript, selectedPrinter, batchOfPrinted, labelPerBatch, _
                                               Path.GetFileName(format), CType(Session("UserName"), String))

            ' Only zero or negative return codes add an error panel.
            showError(returncode)
        Catch ex As Exception
            Response.Write("Function printCommandBtn_Click: " + ex.Message)
        End Try

        ' Since debug version lable Printing bar display far more slowly then the release version
        ' the printing process is later when we remove the label image. So it will not flick.
        ' But in release version displaying progressing bar is much faster, so it is more obvious to
        ' make the prview image flick during lable printing            
        Dim ctrlIndex As Integer = removeFMTPreviewImageFromPanel()
        If ctrlIndex = -1 Then
            Return
        End If

        addFMTPreviewImagToPanel(ctrlIndex, format, False)

    End Sub

#Region "Error Message"

    ''' <summary>
    ''' A positive code adds nothing; zero or a negative code adds a panel after the other panels
    ''' showing the raw number, so -6 shows "Error code: -6".
    ''' </summary>
    Sub showError(ByVal errCode As Integer)
        Dim errorPanel As New Panel

        If errCode > 0 Then
            Return
        End If
        errorPanel.CssClass = "errorPanel"
        errorPanel.BorderColor = Color.Red
        errorPanel.BorderWidth = 1
        errorPanel.BackColor = Color.Silver
        ' This setting couldn't control Validator and Label centered
        ' this setting will align the table every controls listed in the request panel
        ' when using mobile device, the result is good visualized when not using this alignment
        errorPanel.HorizontalAlign = HorizontalAlign.Center


        Dim errMessage As Label
        Dim errLabel As New Label

        errLabel.Text = "Print Error:"
        errLabel.ForeColor = Color.Red
        errorPanel.Controls.Add(errLabel)
        Me.addBreakLine(errorPanel, 2)

        errMessage = New Label
        errMessage.Text = "Unable to print label format. Error code: " + errCode.ToString
        errMessage.ForeColor = Color.Black
        errorPanel.Controls.Add(errMessage)

        Me.PlaceHolder1.Controls.Add(errorPanel)

    End Sub

    Function errorMessage(ByVal errCode As Integer) As String
        Dim errMsg As String = ""

        ' Maps codes -1 to -17 to fixed texts; any other code gives an empty string.
        Select Case errCode
            Case -1
                errMsg = "Format file not found."
            Case -2
                errMsg = "Format created for another printer controller."
            Case -3
                errMsg = "No valid format name found."
            Case -4
                errMsg = "Undefined field name."
            Case -5
                errMsg = "Database error."
            Case -6
                errMsg = "Can’t find printer."
            Case -7
                errMsg = "Can’t select printer."
            Case -8
                errMsg = "ODBC SELECT error."
            Case -9
                errMsg = "Can’t create job data."
            Case -10
                errMsg = "Format saved with demo version."
            Case -11
                errMsg = "Destination file not allowed in demo."
            Case -12
                errMsg = "Invalid format count."
            Case -13
                errMsg = "Database is empty."
            Case -14
                errMsg = "Out of memory."
            Case -15
                errMsg = "No formats selected for printing."
            Case -16
                errMsg = "Can’t find report file."
            Case -17
                errMsg = "Can’t find external file."
        End Select
        errorMessage = errMsg
    End Function
#End Region


    Protected Overrides Sub InitializeCulture()
        ' Culture is set from Session("Language") before the base call, early in the page
        ' lifecycle, so the hidden-label texts read while building controls come in that language.
        Utility.setupCulture(CType(Session("Language"), String))
        MyBase.InitializeCulture()
    End Sub

    Protected Sub Page_Unload(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Unload
        ' Forces a full garbage collection at the end of every request.
        GC.Collect()
    End Sub

#Region "Convert Byte to String"

    ''' <summary>
    ''' Turns one byte into a one-character ASCII string, so a byte holding the ASCII code of "P"
    ''' gives "P" and can be compared with PrtFamilyCode. Bytes above 127 come out as "?"; only the
    ''' first element of the two-byte array is used.
    ''' </summary>
    Protected Function ByteToString(ByVal byteValue As Byte) As String
        Dim valueString As String
        Dim ChrValue(1) As Byte

        ChrValue(0) = byteValue
        valueString = System.Text.Encoding.ASCII.GetString(ChrValue, 0, 1)

        Return valueString
    End Function

#End Region

End Class
