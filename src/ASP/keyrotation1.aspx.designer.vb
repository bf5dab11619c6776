Imports System.Web.UI

Namespace ASP
    Public Class admin_encryptionkeys_keyrotation1_aspx
        Inherits Global.admin_encryptionkeys_keyrotation1
        Implements IRequiresSessionState

        Public Sub New()
            Me.AppRelativeVirtualPath = "~/admin/encryptionkeys/keyrotation1.aspx"
            Server.ScriptTimeout = 30000000
        End Sub

        Protected Overrides ReadOnly Property SupportAutoEvents As Boolean
            Get
                Return False
            End Get
        End Property

        Private Shared Function BuildLiteral(ByVal text As String) As LiteralControl
            Return New LiteralControl(text)
        End Function

        Private Function BuildHead1() As HtmlControls.HtmlHead
            Dim head As New HtmlControls.HtmlHead("head")
            Head1 = head
            head.ID = "Head1"

            Dim link As New HtmlControls.HtmlLink()
            link.Href = "~/App_Themes/stylesheet-8000.css"
            CType(link, IAttributeAccessor).SetAttribute("rel", "stylesheet")
            CType(link, IAttributeAccessor).SetAttribute("type", "text/css")

            Dim title As New HtmlControls.HtmlTitle()

            Dim headLiteral As New WebControls.Literal()
            litHead = headLiteral
            headLiteral.ID = "litHead"

            Dim styleText As String = String.Join(vbCrLf, New String() {
                "",
                "<style type=""text/css"">",
                "    .rdContent:hover",
                "    {",
                "        background-color: #f0f8ff;",
                "        cursor: pointer;",
                "    }",
                "",
                "    .rdLeft, .rdRight, .rdBottom",
                "    {",
                "        display: none !important;",
                "    }",
                "    .RadDock",
                "    {",
                "        border: 1px solid #b7d2e6;",
                "        border-top: 0px;",
                "    }",
                "    ",
                "    .rdTitleBar",
                "    {",
                "         display: block;",
                "         padding-left: 10px; ",
                "    }",
                "",
                "    .style3",
                "    {",
                "        width: 111px;",
                "        height: 10px;",
                "    }",
                "    .style4",
                "    {",
                "        width: 420px;",
                "    }",
                "    .style5",
                "    {",
                "        width: 5px;",
                "    }",
                "    .style7",
                "    {",
                "        text-align: left;",
                "        width: 12px;",
                "    }",
                "    .style8",
                "    {",
                "        text-align: left;",
                "        width: 10px;",
                "    }",
                "    .style9",
                "    {",
                "        width: 179px;",
                "        height: 10px;",
                "    }",
                "    .style10",
                "    {",
                "        width: 179px;",
                "        height: 10px;",
                "        font-weight: bold;",
                "    }",
                "    .style12",
                "    {",
                "        text-align: left;",
                "        width: 12px;",
                "        height: 10px;",
                "    }",
                "    .style13",
                "    {",
                "        height: 10px;",
                "    }",
                "    .style14",
                "    {",
                "        width: 179px;",
                "        height: 10px;",
                "    }",
                "    .style15",
                "    {",
                "        width: 100%;",
                "    }",
                "    .style16",
                "    {",
                "        width: 108%;",
                "        vertical-align: top;",
                "    }",
                "    .style17",
                "    {",
                "        width: 355px;",
                "    }",
                "</style>",
                "    <script type=""text/javascript"">",
                "           ",
                "    function ExportKeys() {",
                "        document.getElementById('ExportButton').click();",
                "    }",
                "",
                "</script>",
                "",
                ""})

            Dim parser As IParserAccessor = head
            parser.AddParsedSubObject(link)
            parser.AddParsedSubObject(BuildLiteral(vbCrLf & "<script type=""text/javascript"" src=""/App_JScript/jquery-1.12.4.min.js""></script>" & vbCrLf & "<script type=""text/javascript"" src=""/App_JScript/cs_library-8692.min.js""></script>" & vbCrLf))
            parser.AddParsedSubObject(title)
            parser.AddParsedSubObject(headLiteral)
            parser.AddParsedSubObject(BuildLiteral(styleText))
            Return head
        End Function

        Private Function BuildRadStyleSheetManager1() As Global.Telerik.Web.UI.RadStyleSheetManager
            Dim manager As New Global.Telerik.Web.UI.RadStyleSheetManager()
            RadStyleSheetManager1 = manager
            manager.ID = "RadStyleSheetManager1"
            Return manager
        End Function

        Private Function BuildRadScriptManager1() As Global.Telerik.Web.UI.RadScriptManager
            Dim manager As New Global.Telerik.Web.UI.RadScriptManager()
            RadScriptManager1 = manager
            manager.ID = "RadScriptManager1"
            manager.AsyncPostBackTimeout = 3600
            Return manager
        End Function

        Private Function BuildRadAjaxManager1() As Global.Telerik.Web.UI.RadAjaxManager
            Dim manager As New Global.Telerik.Web.UI.RadAjaxManager()
            RadAjaxManager1 = manager
            manager.ApplyStyleSheetSkin(Me)
            manager.ID = "RadAjaxManager1"
            CType(manager, IAttributeAccessor).SetAttribute("AsyncPostBackTimeout", "3600")
            Return manager
        End Function

        Private Function BuildImage1() As WebControls.Image
            Dim img As New WebControls.Image()
            Image1 = img
            img.ApplyStyleSheetSkin(Me)
            img.ID = "Image1"
            img.ImageUrl = "~/images/black-keyrotation-16.png"
            img.ImageAlign = WebControls.ImageAlign.Baseline
            Return img
        End Function

        Private Function BuildAppSettingsEncrypted1() As WebControls.Label
            Dim lbl As New WebControls.Label()
            AppSettingsEncrypted1 = lbl
            lbl.ApplyStyleSheetSkin(Me)
            lbl.ID = "AppSettingsEncrypted1"
            lbl.Visible = False
            lbl.ForeColor = System.Drawing.Color.Red
            Dim parser As IParserAccessor = lbl
            parser.AddParsedSubObject(BuildLiteral(" (currently it is encrypted)"))
            Return lbl
        End Function

        Private Function BuildAppSettingsEncrypted2() As WebControls.Label
            Dim lbl As New WebControls.Label()
            AppSettingsEncrypted2 = lbl
            lbl.ApplyStyleSheetSkin(Me)
            lbl.ID = "AppSettingsEncrypted2"
            lbl.Visible = False
            lbl.ForeColor = System.Drawing.Color.Green
            Dim parser As IParserAccessor = lbl
            parser.AddParsedSubObject(BuildLiteral(" (currently it is not encrypted)"))
            Return lbl
        End Function

        Private Function BuildIAgreeCheckbox() As WebControls.CheckBox
            Dim chk As New WebControls.CheckBox()
            IAgreeCheckbox = chk
            chk.ApplyStyleSheetSkin(Me)
            chk.ID = "IAgreeCheckbox"
            chk.AutoPostBack = True
            chk.Text = "I have read the Notifications above and understand some action is required of me before and after the key rotation"
            Return chk
        End Function

        Private Function BuildIAgreeSpan() As HtmlControls.HtmlGenericControl
            Dim span As New HtmlControls.HtmlGenericControl("span")
            IAgreeSpan = span
            span.ID = "IAgreeSpan"
            span.Visible = False
            Dim parser As IParserAccessor = span
            parser.AddParsedSubObject(BuildLiteral(vbCrLf & "            "))
            parser.AddParsedSubObject(BuildIAgreeCheckbox())
            parser.AddParsedSubObject(BuildLiteral("<br /><br />" & vbCrLf & "            "))
            Return span
        End Function

        Private Function BuildMaintenanceButton() As WebControls.LinkButton
            Dim btn As New WebControls.LinkButton()
            MaintenanceButton = btn
            btn.ApplyStyleSheetSkin(Me)
            btn.ID = "MaintenanceButton"
            btn.CssClass = "stLink2"
            btn.CausesValidation = False
            btn.Height = New WebControls.Unit(22.0R, WebControls.UnitType.Pixel)
            Dim parser As IParserAccessor = btn
            parser.AddParsedSubObject(BuildLiteral("<img src=""/images/black-system-settings-16.png"" alt="""" style=""vertical-align: text-bottom; padding-right: 8px; padding-top: 4px; border-style: none;"" />Enable Maintenance Mode"))
            Return btn
        End Function

        Private Function BuildKeyRotationButton() As WebControls.LinkButton
            Dim btn As New WebControls.LinkButton()
            KeyRotationButton = btn
            btn.ApplyStyleSheetSkin(Me)
            btn.ID = "KeyRotationButton"
            btn.CssClass = "stLink2"
            btn.CausesValidation = False
            btn.Height = New WebControls.Unit(22.0R, WebControls.UnitType.Pixel)
            Dim parser As IParserAccessor = btn
            parser.AddParsedSubObject(BuildLiteral("<img src=""/images/black-exportkeys-16.png"" alt="""" style=""vertical-align: text-bottom; padding-right: 8px; padding-top: 4px; border-style: none;"" />Begin Key Rotation"))
            Return btn
        End Function

        Private Function BuildMainPanel() As Global.Telerik.Web.UI.RadAjaxPanel
            Dim panel As New Global.Telerik.Web.UI.RadAjaxPanel()
            MainPanel = panel
            panel.ApplyStyleSheetSkin(Me)
            panel.ID = "MainPanel"
            panel.CssClass = "mainPanel"

            Dim parser As IParserAccessor = panel
            parser.AddParsedSubObject(BuildLiteral(vbCrLf & "        <div id=""innerPageContainer"" class=""innerPageContainer"" style=""overflow: visible;"">" & vbCrLf & "            <div id=""paddingContainer"" class=""paddingContainer"">" & vbCrLf & "    <div class=""title"">"))
            parser.AddParsedSubObject(BuildImage1())
            parser.AddParsedSubObject(BuildLiteral("&nbsp;Encryption Key Rotation</div> " & vbCrLf &
                "    <div class=""line"" style=""width: 285px;""></div>   " & vbCrLf &
                "        <div style=""padding-bottom: 50px;"">" & vbCrLf &
                "            In order to perform encryption key rotation, it is recommended you take the following steps to mitigate against any issues with re-encrypting your data:" & vbCrLf &
                "            <br />" & vbCrLf &
                "            <ul>" & vbCrLf &
                "                <li><strong>Ensure you have a backup of your web.config file and database before starting</strong></li>" & vbCrLf &
                "                <li><strong>Once you start the key rotation process, do not navigate away from the screen by clicking elsewhere</strong></li>" & vbCrLf &
                "                <li><strong>Please ensure your web.config file has Modify NTFS Permissions for the NETWORK SERVICE account</strong></li>" & vbCrLf &
                "                <li>Place Passwordstate in Maintenance Mode, and ensure there are no other users currently using Passwordstate</li>" & vbCrLf &
                "                <li>Ensure the AppSettings section in your web.config file is not encrypted "))
            parser.AddParsedSubObject(BuildAppSettingsEncrypted1())
            parser.AddParsedSubObject(BuildLiteral(" "))
            parser.AddParsedSubObject(BuildAppSettingsEncrypted2())
            parser.AddParsedSubObject(BuildLiteral("</li>" & vbCrLf &
                "                <li>Stop the Passwordstate Windows Service</li>" & vbCrLf &
                "                <li>Peform the Key Rotation by clicking on the button below</li>" & vbCrLf &
                "                <li>Once the key rotation is complete, restart the Passwordstate Windows Service</li>" & vbCrLf &
                "                <li>Export your new encryption keys again for safe offline storage</li>" & vbCrLf &
                "                <li>If using the High Availability module, copy the new Secret1 and Secret2 values from your primary site's web.config file, to your HA site's web.config file</li>" & vbCrLf &
                "                <li>Re-encrypt the AppSettings section in your web.config file if required</li>" & vbCrLf &
                "                <li>And perform another backup of your database</li>" & vbCrLf &
                "            </ul>" & vbCrLf &
                "            <br />" & vbCrLf &
                "            "))
            parser.AddParsedSubObject(BuildIAgreeSpan())
            parser.AddParsedSubObject(BuildLiteral(vbCrLf & "            "))
            parser.AddParsedSubObject(BuildMaintenanceButton())
            parser.AddParsedSubObject(BuildLiteral(vbCrLf & "            "))
            parser.AddParsedSubObject(BuildKeyRotationButton())
            parser.AddParsedSubObject(BuildLiteral(vbCrLf & "                        " & vbCrLf &
                "            <br /><br /><br />" & vbCrLf &
                "        </div>" & vbCrLf &
                "        " & vbCrLf &
                "        </div>" & vbCrLf &
                "            </div>" & vbCrLf &
                "        "))
            Return panel
        End Function

        Private Function BuildForm1() As HtmlControls.HtmlForm
            Dim frm As New HtmlControls.HtmlForm()
            form1 = frm
            frm.ID = "form1"

            Dim parser As IParserAccessor = frm
            parser.AddParsedSubObject(BuildLiteral(vbCrLf & "        "))
            parser.AddParsedSubObject(BuildRadStyleSheetManager1())
            parser.AddParsedSubObject(BuildLiteral(vbCrLf & "        "))
            parser.AddParsedSubObject(BuildRadScriptManager1())
            parser.AddParsedSubObject(BuildLiteral(vbCrLf & "    "))
            parser.AddParsedSubObject(BuildRadAjaxManager1())
            parser.AddParsedSubObject(BuildLiteral(vbCrLf & "       <div id=""outerPageContainer"" class=""outerPageContainer"">" & vbCrLf & "        "))
            parser.AddParsedSubObject(BuildMainPanel())
            parser.AddParsedSubObject(BuildLiteral(vbCrLf & "        </div>" & vbCrLf & "    "))
            Return frm
        End Function

        Private Sub BuildControlTree(ByVal ctrl As admin_encryptionkeys_keyrotation1_aspx)
            ctrl.ViewStateEncryptionMode = ViewStateEncryptionMode.Always
            InitializeCulture()

            Dim parser As IParserAccessor = ctrl
            parser.AddParsedSubObject(BuildLiteral(vbCrLf & vbCrLf & "<!DOCTYPE html>" & vbCrLf & vbCrLf & "<html xmlns=""http://www.w3.org/1999/xhtml"">" & vbCrLf))
            parser.AddParsedSubObject(BuildHead1())
            parser.AddParsedSubObject(BuildLiteral(vbCrLf & "<body>" & vbCrLf & "    "))
            parser.AddParsedSubObject(BuildForm1())
            parser.AddParsedSubObject(BuildLiteral(vbCrLf & "</body>" & vbCrLf & "</html>" & vbCrLf))
        End Sub

        Protected Overrides Sub FrameworkInitialize()
            MyBase.FrameworkInitialize()
            BuildControlTree(Me)
            Request.ValidateInput()
        End Sub

        Public Overrides Function GetTypeHashCode() As Integer
            Return -390168240
        End Function

        Public Overrides Sub ProcessRequest(ByVal context As System.Web.HttpContext)
            MyBase.ProcessRequest(context)
        End Sub
    End Class
End Namespace
