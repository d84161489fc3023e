' Stand-in for the maker's settings library Expand.Core.Setting, which can't be had: only the
' members that Expand.Diag calls, kept in memory.
Namespace Expand.Core.Setting

    Public Interface IProxySetting
        Property UseWebProxy As Boolean
    End Interface

    ''' <summary>Where one service of the remote server listens.</summary>
    Public Interface IBasicServiceSetting
        ''' <summary>A host name or an IP address.</summary>
        Property Address As String
        Property Port As Integer
    End Interface

    Public Interface IRemoteSiteSetting
        ReadOnly Property LiteHttp As IBasicServiceSetting
        ReadOnly Property Http As IBasicServiceSetting
    End Interface

    Public Class MemoryBasicServiceSetting
        Implements IBasicServiceSetting, IProxySetting

        Property Address As String Implements IBasicServiceSetting.Address
        Property Port As Integer Implements IBasicServiceSetting.Port
        Property UseWebProxy As Boolean Implements IProxySetting.UseWebProxy
    End Class

    Public Class MemoryRemoteSiteSetting
        Implements IRemoteSiteSetting

        ReadOnly Property LiteHttp As IBasicServiceSetting = New MemoryBasicServiceSetting Implements IRemoteSiteSetting.LiteHttp
        ReadOnly Property Http As IBasicServiceSetting = New MemoryBasicServiceSetting Implements IRemoteSiteSetting.Http
    End Class

End Namespace
