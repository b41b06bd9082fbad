' Stand-in for DotNetNuke's provider configuration: the <dotnetnuke><data> section of web.config.
Imports System.Collections.Specialized
Imports System.Configuration
Imports System.Xml

Namespace DotNetNuke.Framework.Providers
    Public Class ProviderConfiguration
        Public Property DefaultProvider As String
        Public ReadOnly Property Providers As New Hashtable

        Public Shared Function GetProviderConfiguration(ByVal strProvider As String) As ProviderConfiguration
            Return CType(ConfigurationManager.GetSection("dotnetnuke/" & strProvider), ProviderConfiguration)
        End Function
    End Class

    Public Class Provider
        Public ReadOnly Property Attributes As New NameValueCollection
    End Class

    ''' <summary>Reads defaultProvider and each providers/add element with its attributes.</summary>
    Public Class ProviderConfigurationHandler
        Implements IConfigurationSectionHandler

        Public Function Create(ByVal parent As Object, ByVal configContext As Object, ByVal section As XmlNode) As Object Implements IConfigurationSectionHandler.Create
            Dim config As New ProviderConfiguration With {.DefaultProvider = section.Attributes("defaultProvider").Value}
            ' Only add elements are read; remove and clear under providers are ignored here,
            ' whereas DotNetNuke's configuration also handles them, removing a named provider or
            ' all earlier ones.
            For Each node As XmlNode In section.SelectNodes("providers/add")
                Dim objProvider As New Provider
                For Each attribute As XmlAttribute In node.Attributes
                    objProvider.Attributes.Add(attribute.Name, attribute.Value)
                Next
                config.Providers.Add(objProvider.Attributes("name"), objProvider)
            Next
            Return config
        End Function
    End Class
End Namespace

Namespace DotNetNuke.Data
    ''' <summary>Runs the portal stand-in's own parameterized SQL on its tables; "{t}" stands for the table prefix.</summary>
    Friend Module PortalData
        Private Function Prefix() As String
            Dim config As DotNetNuke.Framework.Providers.ProviderConfiguration = DotNetNuke.Framework.Providers.ProviderConfiguration.GetProviderConfiguration("data")
            Dim attributes As NameValueCollection = CType(config.Providers(config.DefaultProvider), DotNetNuke.Framework.Providers.Provider).Attributes
            Return attributes("databaseOwner") & "." & attributes("objectQualifier") & "_"
        End Function

        Public Function Rows(ByVal sql As String, ByVal ParamArray values As Object()) As System.Data.DataTable
            Dim table As New System.Data.DataTable
            Using cmd As MySqlConnector.MySqlCommand = Microsoft.ApplicationBlocks.Data.SqlHelper.CreateCommand(DotNetNuke.Common.Utilities.Config.GetConnectionString(), sql.Replace("{t}", Prefix()), values), cn As MySqlConnector.MySqlConnection = cmd.Connection
                table.Load(cmd.ExecuteReader())
            End Using
            Return table
        End Function
    End Module
End Namespace
