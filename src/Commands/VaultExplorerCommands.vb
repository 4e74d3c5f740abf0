' Connects the configuration service to the Vault Explorer configuration events. Through these
' events the parts-list export is listed as a job, gets default new configurations, and is
' restored from stored JSON.
Imports Rad.Common.Vault
Imports Rad.Extension.RaldeNix.Services
Imports Rad.Extension.iTools.Commands
Imports Rad.Extension.iTools

Namespace Commands

    Public Class VaultExplorerCommands
        Inherits VaultExplorerCommandsBase


#Region "Properties"

        Private Property ConfigurationService As New ConfigurationService

#End Region


#Region "VaultExplorerCommands functions"

        Sub New()
            AddHandler Rad.Common.Vault.Services.VaultConfigurationService.OnToCommonConfiguration, AddressOf ConfigurationService.OnToCommonConfiguration
            AddHandler Rad.Common.Vault.Services.VaultConfigurationService.OnToCommonConfigurationControls, AddressOf ConfigurationService.OnToCommonConfigurationControls
            ' The handlers bind to the Shadows methods of ConfigurationService rather than the
            ' base versions, because the property is typed as ConfigurationService.
            AddHandler iTools.Services.VaultConfigurationService.OnLoadiToolsConfigurations, AddressOf ConfigurationService.OnLoadiToolsConfigurations
            AddHandler Rad.Common.Vault.Services.VaultConfigurationService.OnToNewCommonConfiguration, AddressOf ConfigurationService.OnToNewCommonConfiguration
            AddHandler Rad.Common.Vault.Services.VaultConfigurationService.OnGetJobsList, AddressOf ConfigurationService.OnGetJobsList
        End Sub

#End Region

    End Class

End Namespace
