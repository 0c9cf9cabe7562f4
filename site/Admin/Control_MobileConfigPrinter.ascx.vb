' Lets an admin choose which configured printers are offered, up to a cap taken from the feature
' settings, and keeps that choice as Selected_Printer elements under Selected_Printers in the XML
' file named by the GenConfigFile application item. On the first load, loadSelectedPrinter reads,
' prunes and saves the stored selection, and every configured printer not already chosen fills the
' available list. On postbacks the transfer and remove buttons only move names between the two
' list boxes. Nothing reaches the file until Save, which clears the section and then appends each
' selected name in list order.
Imports Tharo
Imports Tharo.Easylabel.Features
Imports System.Web.HttpContext
Imports System.Web.HttpRequest
Imports System.Collections.Generic
Imports System.IO
Imports System.Xml
Imports UtilityClass
Imports System.Web.UI
Imports System.Web.HttpServerUtility
Imports System.Web.UI.WebControls
Imports System.Web
Imports System.Drawing.Color

Partial Class Admin_Control_MobileConfigPrinter
    Inherits System.Web.UI.UserControl
    ''' <summary>
    ''' The initial 3 is replaced by SetPrinterNumber on every load before any code reads it, so it
    ''' is the cap on how many printers may be selected.
    ''' </summary>
    Dim numberOfPrinters As Integer = 3
    ''' <summary>
    ''' Created anew on each request in Page_Load, and isPrinterConfiged relies on that having
    ''' happened first.
    ''' </summary>
    Dim ConfigedPrt As UtilityClass.ConfigedPrinter

#Region "Laden und intialisieren von Seitenstrukturen"
    ''' <summary>
    ''' SetPrinterNumber runs on postbacks too, so PrinterAllowToSelect in later button handlers
    ''' sees the current cap. The list filling happens only on the first load; afterwards the lists
    ''' come from view state.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        Try
            ' Get Printer info from the config
            ConfigedPrt = New UtilityClass.ConfigedPrinter()
            Dim Prtinfo As New PrinterInfo()

            ' Count the printers existing
            Dim nPrinters As Short = CShort(ConfigedPrt.PrinterCounts)

            'set the maximun printer number
            SetPrinterNumber()

            If Not (IsPostBack) Then
                ' This runs before the available list is built, so the Contains check below can
                ' skip names that are already selected.
                loadSelectedPrinter()

                'verhindert, dass
                ' wenn nummer der Drucker groesser 1 ist und ein und derselbe Drucker ausgewählt wird
                ' das nur 1 x ausgewählt werden kann, und 2. malige auswählen vom gleichem Drucker unterdrückt wird
                'anhand vom Namen vom Drucker ermittelt wird
                For i As Integer = 0 To nPrinters - 1
                    ConfigedPrt.GetPrinterInfo(i, Prtinfo)
                    Dim myItem As New ListItem(Prtinfo.PrinterName)
                    If Not (ListBox_SelectedPrinter.Items.Contains(myItem)) Then
                        ListBox_Printers.Items.Add(Prtinfo.PrinterName)

                    End If
                Next

                ' Shows the cap and also passes it to the client-side click handler, so the page
                ' script knows the limit.
                Label_Number.Text = numberOfPrinters.ToString

                ListBox_Printers.Attributes.Add("onClick", "onClickPrinterList(" + numberOfPrinters.ToString() + " )")
                ListBox_SelectedPrinter.Attributes.Add("onClick", "onClickSelectedPrinters()")


            End If
        Catch ex As Exception
            ' Errors are written into the page output rather than raised, so the control still
            ' renders.
            Response.Write("In Function Page_Load: " + ex.Message)
        End Try
    End Sub
#End Region

#Region "Benutzerdefinierte Funktionen "

    ''' <summary>
    ''' Scans the configured printers in order and compares names exactly, so a stored name that
    ''' differs only in case counts as not configured.
    ''' </summary>
    Protected Function isPrinterConfiged(printName As String) As Boolean
        ' Count the printers existing
        Dim nPrinters As Short = CShort(ConfigedPrt.PrinterCounts)
        ' Get Printer info from the config
        Dim Prtinfo As New PrinterInfo()
        For i As Integer = 0 To nPrinters - 1
            ConfigedPrt.GetPrinterInfo(i, Prtinfo)
            If Prtinfo.PrinterName = printName Then
                Return True
            End If
        Next

        Return False
    End Function
    ' Read the number of printers from the features
    Protected Sub SetPrinterNumber()
        ' With the net print server feature off the cap becomes 0, and the next first load then
        ' strips every stored selection.
        Dim ef As New EasylabelFeatures(False)
        If ef.AllowNetPrintServer Then
            numberOfPrinters = ef.NetPrintServerPrinterCount
        Else
            numberOfPrinters = 0
        End If
    End Sub

#Region "Datum übernehmen, Daten bearbeiten, modifizieren, Printer laden"

    ' Load the configured printer to the list
    Protected Sub loadSelectedPrinter()

        ' Uses one of two branches. A non-empty stored selection is pruned. An empty one is seeded
        ' with the first configured printers. If the Selected_Printers node is missing, the
        ' NullReferenceException is caught and reported like any other error.
        Dim XmlDoc As New XmlDocument()
        Dim nodePrts As XmlNode


        Dim index As Integer = 0
        Dim needSave As Boolean = False
        Try

            XmlDoc.Load(Request.PhysicalApplicationPath + Application.Item("GenConfigFile"))
            nodePrts = XmlDoc.SelectSingleNode("//Selected_Printers")
            If (nodePrts.HasChildNodes) Then
                ' The children are copied to a list first, because removing nodes from the live
                ' ChildNodes collection while enumerating it would skip entries.
                For Each node As XmlNode In nodePrts.ChildNodes().Cast(Of XmlNode)().ToList()

                    ' The index counts removed entries too. With a cap of 2 and stored [Unknown,
                    ' B, C], Unknown is dropped at index 0, B is kept at index 1 and C is dropped
                    ' at index 2, leaving only B.
                    If (index < numberOfPrinters) And isPrinterConfiged(node.InnerText) Then
                        ListBox_SelectedPrinter.Items.Add(node.InnerText)
                    Else
                        nodePrts.RemoveChild(node)
                        needSave = True
                    End If
                    index = index + 1
                Next
            Else
                ' This branch is also reached after Save with an empty list, so an emptied
                ' selection is refilled on the next first load.
                Dim nPrinters As Short = CShort(ConfigedPrt.PrinterCounts)
                Dim Prtinfo As New UtilityClass.PrinterInfo()


                For i As Integer = 0 To nPrinters - 1
                    ' Seeds at most the cap: with 5 configured printers and a cap of 3, the first
                    ' three are selected and written.
                    If i >= numberOfPrinters Then
                        Exit For
                    End If
                    Dim selectedPrinter As XmlElement = XmlDoc.CreateElement("Selected_Printer")
                    ConfigedPrt.GetPrinterInfo(i, Prtinfo)
                    ListBox_SelectedPrinter.Items.Add(Prtinfo.PrinterName)

                    selectedPrinter.InnerText = Prtinfo.PrinterName

                    nodePrts.AppendChild(selectedPrinter)
                Next
                XmlDoc.Save(Request.PhysicalApplicationPath + Application.Item("GenConfigFile"))


            End If

            If needSave Then
                XmlDoc.Save(Request.PhysicalApplicationPath + Application.Item("GenConfigFile"))
            End If
        Catch ex As Exception
            Response.Write("In Function loadSelectedPrinter: " + ex.Message)
        End Try

    End Sub
    ' check the if the Printer is in the different list to avoid the redundandcy
    Protected Function PrinterAllowToSelect(ByVal itemValue As String) As Boolean

        ' The check reads the live list count, so during a multi-item transfer each accepted
        ' printer shrinks the room left for the next one.
        If (ListBox_SelectedPrinter.Items.Count >= numberOfPrinters) Then
            Return False
        End If
        For Each item As ListItem In ListBox_SelectedPrinter.Items
            If item.Text = itemValue Then
                Return False
            End If

        Next
        Return True
    End Function
    ' delete the selected Printer from the listbox
    Protected Sub Button_removePrt_Click(ByVal sender As Object, ByVal e As EventArgs) Handles Button_removePrt.Click

        ' Names are captured before any removal because removing items shifts the later indices.
        ' Items.Remove with a string takes the first item whose text matches.
        Dim index() As Integer = ListBox_SelectedPrinter.GetSelectedIndices()
        If (index.Length < 1) Then
            Return
        End If

        Dim removedPrinters(index.Length - 1) As String

        Dim i As Integer
        For i = 0 To index.Length - 1
            removedPrinters(i) = ListBox_SelectedPrinter.Items(index(i)).Text
        Next

        For j As Integer = 0 To index.Length - 1
            ListBox_SelectedPrinter.Items.Remove(removedPrinters(j))
            ' Removed printers go back to the end of the available list, not to their original
            ' position.
            ListBox_Printers.Items.Add(removedPrinters(j))
        Next
        ListBox_SelectedPrinter.ClearSelection()
        Button_removePrt.Enabled = False
    End Sub

    ' save the config ListBox_SelectedPrinters to the config file
    Protected Sub saveSelectedPrinter(ByVal printerName As String)
        ' Each call loads, appends and saves the whole file, so saving n printers rewrites the
        ' file n times.
        Dim XmlDoc As New XmlDocument()
        Try

            XmlDoc.Load(Request.PhysicalApplicationPath + Application.Item("GenConfigFile"))

            Dim nodePrts As XmlNode = XmlDoc.SelectSingleNode("//Selected_Printers")

            Dim selectedPrinter As XmlElement = XmlDoc.CreateElement("Selected_Printer")
            selectedPrinter.InnerText = printerName

            nodePrts.AppendChild(selectedPrinter)
            XmlDoc.Save(Request.PhysicalApplicationPath + Application.Item("GenConfigFile"))


        Catch ex As Exception
            Response.Write(ex.Message)
        End Try
    End Sub

    ' Delete the selected Printers from the config file
    Protected Sub deleteSelectedPrinter(ByVal printerName As String)
        Dim XmlDoc As New XmlDocument()
        Dim nodePrts As XmlNode
        Try

            XmlDoc.Load(Request.PhysicalApplicationPath + Application.Item("GenConfigFile"))

            nodePrts = XmlDoc.SelectSingleNode("//Selected_Printers")
            ' Removes every child whose text matches, not just the first. The file is saved even
            ' when nothing matched.
            If (nodePrts.HasChildNodes) Then
                For Each node As XmlNode In nodePrts.ChildNodes().Cast(Of XmlNode)().ToList()
                    If node.InnerText = printerName Then
                        nodePrts.RemoveChild(node)
                    End If
                Next
            End If


            XmlDoc.Save(Request.PhysicalApplicationPath + Application.Item("GenConfigFile"))
        Catch ex As Exception
            Response.Write("In function deleteSelectedPrinter: " + ex.Message)
        End Try
    End Sub

    ' Delete all the selected Printers from the config file
    Protected Sub deleteAllSelectedPrinters()
        Dim XmlDoc As New XmlDocument()
        Dim nodePrts As XmlNode
        Try

            XmlDoc.Load(Request.PhysicalApplicationPath + Application.Item("GenConfigFile"))

            nodePrts = XmlDoc.SelectSingleNode("//Selected_Printers")
            If (nodePrts.HasChildNodes) Then
                ' RemoveAll also drops any attributes on Selected_Printers. The file is saved only
                ' when there was something to remove.
                nodePrts.RemoveAll()

                XmlDoc.Save(Request.PhysicalApplicationPath + Application.Item("GenConfigFile"))
            End If
        Catch ex As Exception
            Response.Write("In Function deleteAllSelectedPrinters: " + ex.Message)
        End Try
    End Sub

#End Region


#End Region

#Region "Aktionen des Controls"


    ''' <summary>
    ''' Replaces the whole stored selection with the list box contents in their current order. If
    ''' the list is empty, the section ends up empty.
    ''' </summary>
    Protected Sub ButtonSave_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ButtonSave.Click
        'delete all the items in the config file
        deleteAllSelectedPrinters()
        'Save all the items in the config file
        For Each item As ListItem In ListBox_SelectedPrinter.Items
            saveSelectedPrinter(item.Text)
        Next

    End Sub
    ''' <summary>
    ''' Example: with a cap of 3, two printers already selected and three chosen, only the first
    ''' chosen one moves and the other two stay selected in neither list.
    ''' </summary>
    Protected Sub Button_Transfer_Click(ByVal sender As Object, ByVal e As EventArgs) Handles Button_Transfer.Click
        Dim transfer As Integer = ListBox_Printers.GetSelectedIndices.Length

        ' With no selection, transfer is 0 and movedPrinters(-1) is an empty array, so neither loop
        ' runs. Slots past movedCount stay Nothing when a printer is refused.
        Dim movedPrinters(transfer - 1) As String
        Dim movedCount As Integer = 0
        For i As Integer = 0 To ListBox_Printers.GetSelectedIndices.Length - 1
            If PrinterAllowToSelect(ListBox_Printers.Items(ListBox_Printers.GetSelectedIndices(i)).Text) Then
                ' The same ListItem object is added to the selected list, and it is then taken out
                ' of the available list by text in the loop below.
                ListBox_SelectedPrinter.Items.Add(ListBox_Printers.Items(ListBox_Printers.GetSelectedIndices(i)))
                movedPrinters(movedCount) = ListBox_Printers.Items(ListBox_Printers.GetSelectedIndices(i)).Text
                movedCount = movedCount + 1
            End If
        Next
        For j As Integer = 0 To movedPrinters.Length - 1
            Dim item As New ListItem(movedPrinters(j))
            If (ListBox_Printers.Items.Contains(item)) Then
                ListBox_Printers.Items.Remove(item.Text)
            End If
        Next
        ListBox_Printers.ClearSelection()
        ListBox_SelectedPrinter.ClearSelection()
    End Sub
#End Region

    Protected Sub Page_Unload(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Unload
        ' Forces a full garbage collection at the end of every request that renders this control.
        System.GC.Collect()
    End Sub

End Class
