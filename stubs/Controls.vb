' Stand-in for Telerik's script manager, skin manager and code block: plain controls that do the
' plain form of their work on this site.
Imports System.Web.UI

Namespace Telerik.Web.UI

    Public Enum RenderMode
        Lightweight
    End Enum

    Public Class RadScriptManager
        Inherits ScriptManager
    End Class

    Public Class RadSkinManager
        Inherits Control

        Public Property ShowChooser As Boolean
    End Class

    Public Class RadCodeBlock
        Inherits Control
    End Class

End Namespace
