Imports System.Web.SessionState
Imports System.Web
Imports System.Web.Security
Imports System.Security.Principal
Imports System.IO
Imports System.Xml
Imports Tharo.Easylabel.Features
Imports Tharo.Easylabel.CSharpLibrary
Imports System.Drawing
Imports UtilityClass

Namespace ASP
Public Class Global_asax
    Inherits HttpApplication
    'NOTE: Global program usually used for declaring a variable is value which used on variety of program
    Sub Application_Start(ByVal sender As Object, ByVal e As EventArgs)
        'This is useful when user have to authenticated by user name and password
        Application("UsersDataFile") = "Users.xml"
        ' These are the element and attribute names looked up in Users.xml by findUserRole and
        ' getUserFormatFolder.
        Application("UserNode") = "User"
        Application("UserNameAttribute") = "User_name"
        Application("UserPWDAttribute") = "Password"
        Application("UserRoleAttribute") = "Role"
        Application("FormatFolderAttribute") = "FormatFolder"
        Application("UseSystemFormatFolderAttribute") = "UseSystemFormatFolder"
        Application("PasswordFormat") = "SHA1" ' SHA1, MD5 , Clear
        Application("GenConfigFile") = "GeneralConfig.xml"


    End Sub

    Sub Application_End(ByVal sender As Object, ByVal e As EventArgs)

    End Sub

    Sub Application_Error(ByVal sender As Object, ByVal e As EventArgs)
        ' Fires when an error occurs
        Dim objErr As Exception = Server.GetLastError().GetBaseException()
        Dim ErrorInfo As String

        ErrorInfo = objErr.Message.ToString() & vbCrLf & _
            "Stack Trace:" & objErr.StackTrace.ToString()


        ' GetBaseException unwraps to the innermost exception, so the log shows the real cause
        ' rather than the page wrapper.
        Dim exc As Exception = Server.GetLastError.GetBaseException
        System.Diagnostics.EventLog.WriteEntry("Test Web", "MESSAGE: " & exc.Message & vbCrLf &
                                               "SOURCE: " & exc.Source & vbCrLf &
                                               "TARGETSITE: " & exc.TargetSite.ToString & vbCrLf &
                                               "STACKTRACE: " & exc.StackTrace, EventLogEntryType.Error)

    End Sub


    'NOTE: Session start is global function that needs to be called once
    Sub Session_Start(ByVal sender As Object, ByVal e As EventArgs)

        Try

            'Variable Declaration
            Dim features As EasylabelFeatures
            Dim imgSize As Size
            Dim userName As String

            'Check if easylabel have been installed on the OS
            If Utility.isEasyLabelInstalled() = False Then
                Try
                    Server.Transfer("~/EasyNotInstalled.aspx")
                    Exit Sub
                Catch threadAbort As System.Threading.ThreadAbortException
                End Try
                ' Mono does not always raise the abort again at the end of the Catch, so the request
                ' is completed here and the requested page does not run after the transfer.
                CompleteRequest()
                Exit Sub
            End If

            ' GIC (Check Key)
            features = New EasylabelFeatures(False)
            imgSize = New Size
            Session("Demo") = "False"

            ' If allow printserver not valid
            If Not features.AllowNetPrintServer Then
                ' CompleteRequest ends the request after the redirect, so the requested page does not
                ' run, and the session keys below stay unset for this session.
                Response.Redirect("~/NoKey.aspx", False)
                CompleteRequest()
                Exit Sub
            End If

            If features.TheEasylabelProgramType = ProgramType.DEMO Then
                Session("Demo") = "True"
            End If

            'Get the user name
            userName = System.Web.HttpContext.Current.User.Identity.Name

            'Store in the session
            Session("UserName") = "default"
            If Not userName = "" Then
                'Set new service id
                Session("UserName") = userName

                Session("UserResourceFolder") = getUserFormatFolder(userName)
            End If

            'Server path for the label set folder ( this is not actual storage path and it will be worthy if it load from DB)
            Session("Resource_Folder") = getConfigSet("Resource_Folder")

            'Culture info
            Session("Culture") = getConfigSet("Culture")

            'Language internal
            Session("Language") = getConfigSet("Language")

            'Display image type
            Session("IMGType") = getConfigSet("IMGType")

            'Signon type
            Session("Signon") = getConfigSet("Signon")

            'Size of printer listing
            Session("Page_Size") = getConfigSet("Page_Size")

            Session("CurrentPage") = "1"
            Session("Auto_Preview") = getConfigSet("Auto_Preview")
            ' The session keys are spelled differently from the config elements. The conversions
            ' below read the session spelling.
            Session("Priview_Width") = getConfigSet("Preview_Width")
            Session("Priview_Height") = getConfigSet("Preview_Height")

            ' Suffix masile image file
            Session("MobileTempPrevewFile") = Session.SessionID & "_0"

            ' Session_End runs without a request, so the physical path is kept here for
            ' DeletePreviewFile to read later.
            Session("PhysicalApplicationPath") = Request.PhysicalApplicationPath

            'Check device type
            Session("isMobileDevice") = isMobileDevice()

            'NOTE: don't remove below valuable
            If Session("Signon").Equals("False") Then
                ' This runs after getUserFormatFolder so it overrides both values that call set.
                ' With sign-on off, every user shares the system format folder.
                Session("UseSystemFormatFolder") = "True"
                Session("UserResourceFolder") = ""
            End If

            ' A missing or non-numeric preview size comes back as "", which makes ToUInt32 throw.
            ' The catch below then writes the message.
            imgSize.Width = Convert.ToUInt32(Session("Priview_Width"))
            imgSize.Height = Convert.ToUInt32(Session("Priview_Height"))
            Utility.prepareFormatImage(Session("IMGType"), Session("Resource_Folder"), Request.PhysicalApplicationPath & "FormatImage\", imgSize)

        Catch ex As Exception
            ' A ThreadAbortException from Server.Transfer is rethrown at the
            ' end of every catch block, so it arrives here as well. It is skipped so that no
            ' message is written to the response.
            If (TypeOf (ex) Is Threading.ThreadAbortException) Then
                ' Must ignore ThreadAbortException which .net thorws internally and cannot be fixed
            Else
                Response.Write(ex.Message)
            End If

        End Try

    End Sub

    'NOTE: Session end is global function that needs to be called once
    Sub Session_End(ByVal sender As Object, ByVal e As EventArgs)

        ' Session_End is raised only for in-process session state, on timeout or Abandon.
        DeletePreviewFile()

        'Free unused heap memory
        GC.Collect()

    End Sub

    Sub Application_AuthenticateRequest(ByVal sender As [Object], ByVal e As EventArgs)
        If Not (System.Web.HttpContext.Current.User) Is Nothing Then
            ' Only forms-authenticated users get their roles from Users.xml. Any other principal
            ' is left unchanged.
            If System.Web.HttpContext.Current.User.Identity.AuthenticationType = "Forms" Then
                Dim id As System.Web.Security.FormsIdentity = CType(System.Web.HttpContext.Current.User.Identity, System.Web.Security.FormsIdentity)
                Dim roles As String() = New String(1) {}
                ' The role defaults to "User" when there is no match or the file cannot be read.
                roles(0) = findUserRole(System.Web.HttpContext.Current.User.Identity.Name)
                System.Web.HttpContext.Current.User = New System.Security.Principal.GenericPrincipal(id, roles)
            End If
        End If
    End Sub

    Public Function findUserRole(ByVal userName As String) As String
        Dim users As New XmlDocument
        ' This is returned when no entry matches or when loading or searching throws.
        Dim role As String = "User"
        Dim userRoot As XmlElement
        Dim userNode As Integer

        Try
            ' External resolution is off, so loading Users.xml never fetches DTDs or entities that
            ' the file references.
            users.XmlResolver = Nothing

            'Load the user related information
            users.Load(Request.PhysicalApplicationPath + Application("UsersDataFile"))

            'Searching the current user role field from XML
            'Select the User root
            userRoot = users.DocumentElement

            If userRoot.HasChildNodes Then

                ' The first entry with a matching name wins. An entry without the name attribute
                ' throws, which ends the search with the default role.
                For userNode = 0 To userRoot.ChildNodes.Count - 1

                    If userRoot.ChildNodes(userNode).Attributes.ItemOf(Application("UserNameAttribute")).Value = userName Then
                        role = userRoot.ChildNodes(userNode).Attributes.ItemOf(Application("UserRoleAttribute")).Value
                        Exit For
                    End If

                Next

            End If

        Catch ex As Exception

        End Try

        Return role

    End Function

    ''' <summary>
    ''' Reads the file again on every call. Returns "" when no element has that name, and rethrows
    ''' load or XPath errors.
    ''' </summary>
    Public Function getConfigSet(ByVal CFGName As String) As String

        Dim MyConfigFile As String = Application("GenConfigFile")
        Dim configset As New XmlDocument
        Dim node As XmlNode
        Dim configList As XmlNodeList
        Dim Settingfield As String = ""
        Try
            configset.XmlResolver = Nothing

            configset.Load(Request.PhysicalApplicationPath + MyConfigFile)

            ' The "//" form matches the element at any depth. CFGName must be a valid XPath name.
            configList = configset.SelectNodes("//" + CFGName)

            For Each node In configList
                If node.Name = CFGName Then
                    Settingfield = node.InnerText
                    Exit For
                End If
            Next

        Catch myException As Exception
            Settingfield = ""
            Throw myException
        End Try

        getConfigSet = Settingfield

    End Function

    Public Sub DeletePreviewFile()

        Try

            Dim strFileName As String
            Dim strFileArray As String()
            Dim FormatImageDirectory As String
            Dim strFileNameOnly As String

            ' Any failure, such as a missing folder, is swallowed, so ending a session never
            ' throws.
            FormatImageDirectory = Session("PhysicalApplicationPath") + "\FormatImage"

            strFileNameOnly = Session("MobileTempPrevewFile")

            If Not FormatImageDirectory Is Nothing Then

                strFileNameOnly = strFileNameOnly.Remove(strFileNameOnly.LastIndexOf("_"))

                strFileNameOnly = "*" + strFileNameOnly + "*.*"

                strFileArray = Directory.GetFiles(FormatImageDirectory, strFileNameOnly)

                For Each strFileName In strFileArray
                    System.IO.File.Delete(strFileName)
                Next

            End If

        Catch myException As Exception
            'Nothing to do
        End Try

    End Sub

    ''' <summary>
    ''' Browser capabilities are checked first. The user-agent substrings only cover devices those
    ''' capabilities do not flag.
    ''' </summary>
    Function isMobileDevice() As Boolean
        Dim useragent As String
        Dim isMobile As Boolean = False
        Dim browser As System.Web.HttpBrowserCapabilities

        browser = Request.Browser

        'Pick up mobile browsing from Apache Cordova
        If browser.IsMobileDevice Then
            isMobile = True
        Else
            useragent = If(Request.ServerVariables("HTTP_USER_AGENT"), "")
            ' Get mobile devices that return Palm profile (Blackberry Torch)
            If useragent.Contains("Palm") Then
                isMobile = True
            End If
            ' Get mobile device running a Webkit profile
            If useragent.Contains("BlackBerry") Then
                isMobile = True
            End If

        End If
        Return isMobile
    End Function


    ''' <summary>
    ''' Returns Nothing when the user is not listed. As a side effect it stores the
    ''' UseSystemFormatFolder attribute in the session, and errors are written to the response
    ''' instead of thrown.
    ''' </summary>
    Protected Function getUserFormatFolder(ByVal username As String) As String

        Dim formatFolder As String = Nothing
        Dim users As New XmlDocument
        Dim userRoot As XmlElement
        Dim userNode As Integer


        Try
            users.XmlResolver = Nothing

            'Load the user related information
            users.Load(Request.PhysicalApplicationPath + Application("UsersDataFile"))

            'Searching the current user role field from XML
            'Select the User root
            userRoot = users.DocumentElement

            If userRoot.HasChildNodes Then

                For userNode = 0 To userRoot.ChildNodes.Count - 1

                    If userRoot.ChildNodes(userNode).Attributes.ItemOf(Application("UserNameAttribute")).Value = username Then
                        formatFolder = userRoot.ChildNodes(userNode).Attributes.ItemOf(Application("FormatFolderAttribute")).Value
                        Session("UseSystemFormatFolder") = userRoot.ChildNodes(userNode).Attributes.ItemOf(Application("UseSystemFormatFolderAttribute")).Value
                        Exit For
                    End If
                Next


            End If

        Catch myException As Exception
            Response.Write(myException.Message)
        End Try


        Return formatFolder

    End Function

End Class
End Namespace
