Imports Rad.Extension.RaldeNix.Commands

Namespace Entries

Public Class VaultExplorer
    Inherits Rad.Common.Extension.Entries.VaultExplorer

    ''' <summary>
    ''' Holds the commands object; it stays Nothing until Load runs.
    ''' </summary>
    Private Property _commands As VaultExplorerCommands

    Public Overrides Sub Load(ByRef loader As Object)
        ' The base loader runs first, before the commands are created.
        MyBase.Load(loader)
        ' Each Load call replaces any earlier commands instance.
        _commands = New VaultExplorerCommands()
    End Sub
End Class
End Namespace
