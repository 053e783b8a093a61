Imports System.Text
Imports FENRIZALib
Imports FENRIZA.Excise.Remoting
''' <summary>
''' Builds a plain-text diagnostics report and shows it in the txtVersionInfo text box. Page_Load
''' builds the report only on the first request, not on postbacks, and turns on support mode on any
''' request whose query string has a "support" key when IsEmployee returns True. LoadVersionInfo
''' appends, in order, the assembly version, the identities the request runs under, the temp path
''' and client IP, then DataLayer settings, database, user and clock readings, and the ABCpdf
''' licence text. As a side effect it sets ExciseWebGlobal.LastGlobalLoadTime when the DataLayer
''' section finishes.
''' </summary>
Public Class Version
    Inherits ExcisePage

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    'NOTE: The following placeholder declaration is required by the Web Form Designer.
    'Do not delete or move it.
    Private designerPlaceholderDeclaration As System.Object

    Private Sub Page_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Init
        '
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        '
        InitializeComponent()

    End Sub

#End Region

    Private Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'Put user code to initialize the page here
        If Not IsPostBack Then LoadVersionInfo()

        ' This check runs on postbacks too, and InSupportMode is only ever set True here, never
        ' cleared.
        If Request.QueryString("support") IsNot Nothing AndAlso IsEmployee() Then
            InSupportMode = True
        End If
    End Sub

    Private Sub LoadVersionInfo()

        Dim version As New StringBuilder
        version.Append(FENRIZALib.FENRIZASystemInfo.GetVersionInfo(System.Reflection.Assembly.GetExecutingAssembly))
        version.Append(vbNewLine)
        version.Append("Version Release Postfix: ")
        version.Append(vbNewLine)

        version.Append("PageUser: ")
        version.Append(Page.User.Identity.Name)
        version.Append(vbNewLine)

        version.Append("WindowsIdentity: ")
        version.Append(System.Security.Principal.WindowsIdentity.GetCurrent.Name)
        version.Append(vbNewLine)

        version.Append("ThreadCurrentPrincipal: ")
        version.Append(System.Threading.Thread.CurrentPrincipal.Identity.Name)
        version.Append(vbNewLine)

        version.Append("TempPath: ")
        version.AppendLine(System.IO.Path.GetTempPath())

        version.Append("Your IP Address: ")
        version.AppendLine(Request.UserHostAddress.ToString)
        version.Append(vbNewLine)

        ' An exception anywhere in this block stops the remaining DataLayer lines. The full
        ' exception text is appended after the lines already written, and the report is still
        ' shown.
        Try

            With DataLayer
                version.Append("DataLayer Context: " & .GetDatalayerRuntimeContext())
                version.Append(vbNewLine)

                version.Append("Active Settings Group: " & .SettingsGroup)
                version.Append(vbNewLine)

                version.Append("Database: ")
                version.Append(.GetConnectionStringSafe())
                version.Append(vbNewLine)

                version.Append("DataLayer Tag: ")
                version.Append(FENRIZALib.StringUtils.GetString(.Tag, ""))
                version.Append(vbNewLine)


                version.Append("DataLayer InstanceID: ")
                version.Append(FENRIZALib.StringUtils.GetString(.InstanceID.ToString, ""))
                version.Append(vbNewLine)

                version.Append("Database Type: ")
                version.Append(.DataBase.DBPlatform.ToString)
                version.Append(vbNewLine)


                version.Append("Excise Database Version: ")
                version.Append(.DataBase.DBVersion.VersionString)
                version.Append(vbNewLine)

                version.Append("FENRIZA User: " & .CurrentUser.UserID.ToString & " - " & .CurrentUser.UserCode)
                version.Append(vbNewLine)

                version.Append("FENRIZA Role: " & .CurrentUser.RoleID & " (" & .CurrentUser.Rights.RoleName & ")")
                version.Append(vbNewLine)

                ' These lines set the configured offset beside database UTC and adjusted time, and
                ' server local, adjusted and UTC time, so the values can be compared when reading
                ' the report.
                version.Append("Configured UTC TimeZoneOffset: " & ExciseWebGlobal.TimeZoneoffset.ToString)
                version.Append(vbNewLine)
                version.Append("Database UTC Time: " & .CurrentUTCDate.ToString)
                version.Append(vbNewLine)

                version.Append("Database Adjusted (to Timezoneoffset) Time: " & .CurrentDate.ToString)
                version.Append(vbNewLine)

                version.Append("System Time: " & DateAndTime.Now.ToString)
                version.Append(vbNewLine)

                version.Append("Web Config Adjusted Time: " & FENRIZATime.Now.ToString)
                version.Append(vbNewLine)

                version.Append("System UTC Time: " & Date.UtcNow.ToString)
                version.Append(vbNewLine)

                version.Append("System TimeZone: " & System.TimeZone.CurrentTimeZone.StandardName)
                version.Append(vbNewLine)

                version.Append("Globals Last Reset: " & .LastGlobalLoadTime.ToString)
                version.Append(vbNewLine)
                version.Append(Globals.GetGlobalStats)
                version.Append(vbNewLine)
                ' The settings group is set to a suffixed name and then straight back to the
                ' original, so it ends unchanged.
                Dim OrigGroup As String = .SettingsGroup
                .SettingsGroup = OrigGroup & "TEST_"
                .SettingsGroup = OrigGroup

                ' This is reached only if every DataLayer line above succeeded, and the time is
                ' taken after "Globals Last Reset" was printed. The report therefore shows the
                ' previous value.
                ExciseWebGlobal.LastGlobalLoadTime = FENRIZATime.Now


            End With
        Catch ex As Exception
            version.Append("Failure Attempting to connect to Datalayer: " & ex.ToString())
        End Try
        version.Append(vbNewLine)
        ' This line is outside the Try, so an exception from ABCPDFLicense is not caught here, and
        ' the text box is then left unset.
        version.Append("ABCpdf: " & DataLayer.ABCPDFLicense())

        txtVersionInfo.Text = version.ToString
    End Sub

End Class
