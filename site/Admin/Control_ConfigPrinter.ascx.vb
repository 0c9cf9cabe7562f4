' Lets an administrator choose which configured printers are served, up to a quota set by the
' feature flags. On first load, the Selected_Printers list is read from the XML file named by
' Application("GenConfigFile") and trimmed or seeded to the quota. The configured printers are
' then split between the selected and available list boxes. The transfer and remove buttons only
' move items between the two boxes on the page, and nothing is written until Save clears the XML
' list and appends each selected name back. The quota and the printer source are rebuilt on every
' request, because both click handlers and the client-side click script depend on them.
Imports UtilityClass

Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports System.Xml

Partial Class Admin_Control_ConfigPrinter
    Inherits System.Web.UI.UserControl

    ''' <summary>
    ''' Quota of selectable printers. It is an instance field, so it resets each request and
    ''' SetPrinterNumber must run before any handler reads it.
    ''' </summary>
    Dim numberOfPrinters As Integer = 0
    Dim ConfigedPrt As ConfigedPrinter
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        Try

            ' Created again on each request so that isPrinterConfiged and loadSelectedPrinter have
            ' a printer source during postbacks too.
            ConfigedPrt = New ConfigedPrinter()
            Dim prtInfo As New UtilityClass.PrinterInfo

            Dim printerCount As Short = CShort(ConfigedPrt.PrinterCounts)

            SetPrinterNumber()

            If Not IsPostBack Then

                ' The selected box is filled first so the loop below can leave already-selected
                ' printers out of the available box.
                Call loadSelectedPrinter()


                For i As Integer = 0 To printerCount - 1


                    ConfigedPrt.GetPrinterInfo(CUShort(i), prtInfo)
                    ' ListItem equality compares Text and Value, and both boxes hold items whose
                    ' Value equals their Text, so Contains matches by printer name.
                    Dim prtItem As New ListItem(prtInfo.PrinterName)
                    'If not configed
                    If Not ListBox_SelectedPrinter.Items.Contains(prtItem) Then

                        ListBox_Printers.Items.Add(prtInfo.PrinterName)
                    End If

                Next
                Label_Number.Text = numberOfPrinters.ToString()
            End If


        Catch ex As Exception
            Response.Write("In function Page_Load: " & ex.Message)
        End Try

        ' This runs on every request, before the postback click handlers, so the buttons reflect
        ' the posted selection; the handlers may change them afterwards.
        If ListBox_SelectedPrinter.GetSelectedIndices().Length = 0 Then
            Button_removePrt.Enabled = False

        Else
            Button_removePrt.Enabled = True
        End If
        If ListBox_Printers.GetSelectedIndices().Length = 0 Then
            Button_Transfer.Enabled = False

        Else
            Button_Transfer.Enabled = True
        End If
        ' Passes the quota to the client-side onClickPrinterList handler.
        ListBox_Printers.Attributes.Add("onClick", "onClickPrinterList(" & numberOfPrinters.ToString() & " )")
        ListBox_SelectedPrinter.Attributes.Add("onClick", "onClickSelectedPrinters()")

    End Sub


    ''' <summary>
    ''' Scans the configured printers linearly for an exact name match, so selected entries whose
    ''' printer is no longer configured can be dropped.
    ''' </summary>
    Protected Function isPrinterConfiged(printName As String) As Boolean
        'GetPrinterCount of Config by ConfigUtilityClass.

        Dim printerCount As Short = CShort(ConfigedPrt.PrinterCounts)
        Dim prtInfo As New PrinterInfo

        For i As Integer = 0 To printerCount - 1

            ConfigedPrt.GetPrinterInfo(CUShort(i), prtInfo)

            If prtInfo.PrinterName = printName Then
                Return True
            End If

        Next

        Return False
    End Function

    ''' <summary>
    ''' When the net print server feature is off, the quota is zero; loadSelectedPrinter then keeps
    ''' nothing and PrinterAllowToSelect rejects every printer.
    ''' </summary>
    Protected Sub SetPrinterNumber()

        Dim features As New Tharo.Easylabel.Features.EasylabelFeatures(False)

        If features.AllowNetPrintServer Then
            numberOfPrinters = features.NetPrintServerPrinterCount
        Else
            numberOfPrinters = 0
        End If

    End Sub


    ''' <summary>
    ''' Load Selecte Printer from Session["GenConfigFile"]
    ''' Native Printers (selectedPrinter) won't Select from ListBox (Printers)
    ''' </summary>
    ''' <remarks></remarks>
    Protected Sub loadSelectedPrinter()
        Dim xmlDoc As New XmlDocument
        Dim index As Integer = 0
        Dim xnode_Printers As System.Xml.XmlNode
        Dim removeBySize As Boolean = False

        Try
            xmlDoc.Load(Request.PhysicalApplicationPath + Application("GenConfigFile"))
            ' SelectSingleNode returns Nothing when the element is absent, so the next access
            ' throws and the Catch writes the message into the response.
            xnode_Printers = xmlDoc.SelectSingleNode("//Selected_Printers")

            'No Data in Selected_Prtinters
            If xnode_Printers.HasChildNodes = False Then

                Dim printerCount As Short = CShort(ConfigedPrt.PrinterCounts)
                Dim prtInfo As New PrinterInfo


                ' With an empty stored list, configured printers are selected in order up to the
                ' quota and written back. For example, five configured printers and a quota of 2
                ' seed the first two.
                For i As Integer = 0 To printerCount - 1

                    'Stop at i == numberOfPrinters, since PrinterCount is [0 , numberOfPrinters -1]
                    If i >= numberOfPrinters Then
                        Exit For
                    End If

                    Dim xnode_Printer As System.Xml.XmlElement = xmlDoc.CreateElement("Selected_Printer")

                    ConfigedPrt.GetPrinterInfo(CUShort(i), prtInfo)
                    ListBox_SelectedPrinter.Items.Add(prtInfo.PrinterName)
                    xnode_Printer.InnerText = prtInfo.PrinterName
                    xnode_Printers.AppendChild(xnode_Printer)
                Next
                xmlDoc.Save(Request.PhysicalApplicationPath + Application("GenConfigFile"))
            Else

                ' Select Printer from Native Printers
                For Each eleXnode As XmlNode In xnode_Printers.ChildNodes.Cast(Of XmlNode)().ToList()

                    'Only add the first N < NumberOfprinter to Selected Printer
                    ' If number of Printers exceeds quota, then removed it from Selected Printer
                    If index < numberOfPrinters And isPrinterConfiged(eleXnode.InnerText) Then

                        ListBox_SelectedPrinter.Items.Add(eleXnode.InnerText)

                    Else
                        ' Removing inside the loop works because it walks a copied list rather
                        ' than the live ChildNodes collection, which would shift as nodes are
                        ' removed.
                        xnode_Printers.RemoveChild(eleXnode)
                        removeBySize = True
                    End If

                    ' index advances for kept and removed entries alike, so the quota counts
                    ' position in the file. With a quota of 2 and entries A (not configured), B,
                    ' C, only B stays.
                    index += 1

                Next
            End If

            ' The file is rewritten only when entries were dropped.
            If removeBySize Then
                xmlDoc.Save(Request.PhysicalApplicationPath + Application("GenConfigFile"))
            End If

        Catch ex As Exception

            Response.Write("In Function loadSelectedPrinter: " & ex.Message)

        End Try


    End Sub

    ''' <summary>
    ''' Returns False when the quota is already met or the name is already selected. The count is
    ''' read on each call, so it grows as Button_Transfer_Click adds items.
    ''' </summary>
    Protected Function PrinterAllowToSelect(itemValue As String) As Boolean

        If ListBox_SelectedPrinter.Items.Count >= numberOfPrinters Then
            Return False
        Else
            For Each item As ListItem In ListBox_SelectedPrinter.Items
                If item.Text = itemValue Then

                    Return False
                End If
            Next

            Return True
        End If

    End Function

    Protected Sub Button_Transfer_Click(sender As Object, e As System.EventArgs) Handles Button_Transfer.Click

        Dim length As Integer = ListBox_Printers.GetSelectedIndices().Length

        ' Sized for every highlighted item, with slots for rejected items left empty; a zero count
        ' gives an empty array.
        Dim selectTo(0 To length - 1) As String
        Dim i As Integer = 0

        For index As Integer = 0 To ListBox_Printers.GetSelectedIndices().Length - 1
            ' With a quota of 3, one printer already selected and four highlighted, the first two
            ' move and the other two stay in the available box.
            If PrinterAllowToSelect(ListBox_Printers.Items(ListBox_Printers.GetSelectedIndices()(index)).Text) Then
                ' Add Selected_printer
                ListBox_SelectedPrinter.Items.Add(ListBox_Printers.Items(ListBox_Printers.GetSelectedIndices()(index)))

                selectTo(i) = ListBox_Printers.Items(ListBox_Printers.GetSelectedIndices()(index)).Text
                i = i + 1

            End If

        Next

        ' Removal waits for this second loop so the selected indices read above stay valid during
        ' the first loop.
        For j As Integer = 0 To selectTo.Length - 1

            Dim removeItem As New ListItem(selectTo(j))

            ' Remove from Printers
            If ListBox_Printers.Items.Contains(removeItem) Then
                ListBox_Printers.Items.Remove(removeItem.Text)
            End If


        Next

        ' The moved ListItem objects are the same instances and are still marked selected, so both
        ' boxes are cleared.
        ListBox_Printers.ClearSelection()
        ListBox_SelectedPrinter.ClearSelection()
    End Sub


    Protected Sub Button_removePrt_Click(sender As Object, e As EventArgs) Handles Button_removePrt.Click

        Dim indexs As Integer() = ListBox_SelectedPrinter.GetSelectedIndices()

        If indexs.Length < 1 Then
            Exit Sub
        End If

        ' Names are captured first because removing by position would shift the remaining indices.
        Dim removeFrom_Selected(0 To indexs.Length - 1) As String
        Dim index As Integer

        For index = 0 To indexs.Length - 1

            removeFrom_Selected(index) = ListBox_SelectedPrinter.Items(indexs(index)).Text

        Next

        For index = 0 To indexs.Length - 1

            ListBox_SelectedPrinter.Items.Remove(removeFrom_Selected(index))
            ' Returned names go to the end of the available box, not back to their earlier
            ' position.
            ListBox_Printers.Items.Add(removeFrom_Selected(index))
        Next

        ListBox_SelectedPrinter.ClearSelection()
        Button_removePrt.Enabled = False

    End Sub

    ' Save Selected_Printer to Session["GenConfigFile"]
    Protected Sub saveSelectedPrinter(ByVal printerName As String)

        Dim xmlDoc As New System.Xml.XmlDocument

        Try
            ' Each call loads and saves the whole file to append a single name.
            xmlDoc.Load(Request.PhysicalApplicationPath + Application("GenConfigFile"))
            Dim xnode_Printers As System.Xml.XmlNode = xmlDoc.SelectSingleNode("//Selected_Printers")

            Dim xnode_Printer As System.Xml.XmlElement = xmlDoc.CreateElement("Selected_Printer")

            xnode_Printer.InnerText = printerName
            xnode_Printers.AppendChild(xnode_Printer)

            xmlDoc.Save(Request.PhysicalApplicationPath + Application("GenConfigFile"))

        Catch ex As Exception
            Response.Write(ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Removes every entry whose text equals the name, then saves even when nothing matched.
    ''' </summary>
    Protected Sub deleteSelectedPrinter(ByVal printerName As String)

        Dim xmlDoc As New XmlDocument

        Try
            xmlDoc.Load(Request.PhysicalApplicationPath + Application("GenConfigFile"))
            Dim xnode_Printers As XmlNode
            xnode_Printers = xmlDoc.SelectSingleNode("//Selected_Printers")

            If xnode_Printers.HasChildNodes Then
                For Each eleXnode As XmlNode In xnode_Printers.ChildNodes.Cast(Of XmlNode)().ToList()
                    If eleXnode.InnerText = printerName Then
                        xnode_Printers.RemoveChild(eleXnode)
                    End If
                Next
            End If

            xmlDoc.Save(Request.PhysicalApplicationPath + Application("GenConfigFile"))


        Catch ex As Exception

            Response.Write("In function deleteSelectedPrinter: " & ex.Message)
        End Try

    End Sub
    'Delete ALL config printer!!!
    Protected Sub deleteAllSelectedPrinters()

        Dim xmlDoc As New XmlDocument

        Try


            xmlDoc.Load(Request.PhysicalApplicationPath + Application("GenConfigFile"))
            Dim xnode_Printers As System.Xml.XmlNode = xmlDoc.SelectSingleNode("//Selected_Printers")

            If xnode_Printers.HasChildNodes Then
                ' RemoveAll also drops any attributes on the Selected_Printers element; the file
                ' is saved only when it had entries.
                xnode_Printers.RemoveAll()
                xmlDoc.Save(Request.PhysicalApplicationPath + Application("GenConfigFile"))
            End If

        Catch ex As Exception

            Response.Write("In Function deleteAllSelectedPrinters: " & ex.Message)
        End Try


    End Sub


    Protected Sub ButtonSave_Click(sender As Object, e As EventArgs) Handles ButtonSave.Click

        ' The stored list is cleared and refilled from the selected box in its order, so the file
        ' mirrors the box; each name costs its own load and save.
        deleteAllSelectedPrinters()

        For Each item As ListItem In ListBox_SelectedPrinter.Items

            saveSelectedPrinter(item.Text)

        Next

    End Sub

    Protected Sub Page_Unload(sender As Object, e As EventArgs) Handles Me.Unload

        GC.Collect()
    End Sub
End Class
