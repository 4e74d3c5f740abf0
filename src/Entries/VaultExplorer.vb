Imports Rad.Extension.RaldeNix.Commands

Namespace Entries

Public Class VaultExplorer
    Inherits Rad.Common.Extension.Entries.VaultExplorer

    Private Property _commands As VaultExplorerCommands

    ''' <summary>
    ''' Shadows rather than Overrides, so this runs only when called through this type.
    ''' </summary>
    Public Shadows Sub Load(ByRef loader As Object)
        MyBase.Load(loader)
        _commands = New VaultExplorerCommands()
    End Sub
End Class
End Namespace
