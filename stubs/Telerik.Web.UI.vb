' Stand-in for the vendor's Telerik.Web.UI controls, whose package is not served here:
' only the controls and members that the key rotation page uses, rendering as the plain
' framework controls they build on.
Namespace Telerik.Web.UI
    Public Class RadStyleSheetManager
        Inherits Control
    End Class

    Public Class RadScriptManager
        Inherits ScriptManager
    End Class

    Public Class RadAjaxManager
        Inherits WebControl
    End Class

    Public Class RadAjaxPanel
        Inherits Panel
    End Class
End Namespace
