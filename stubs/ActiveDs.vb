' Stand-in for the Active Directory system information (ActiveDs): the computer's name from
' COMPUTERNAME and the domain's DNS name from USERDNSDOMAIN, else the machine's own names.
Namespace ActiveDs

    Public Enum ADS_SCOPEENUM
        ADS_SCOPE_SUBTREE = 2
    End Enum

    Public Enum ADS_CHASE_REFERRALS_ENUM
        ADS_CHASE_REFERRALS_ALWAYS = &H60
    End Enum

    Public Class WinNTSystemInfo
        Public ReadOnly Property ComputerName As String
            Get
                Dim name As String = Environment.GetEnvironmentVariable("COMPUTERNAME")
                Return If(String.IsNullOrEmpty(name), Environment.MachineName, name)
            End Get
        End Property
    End Class

    Public Class ADSystemInfo
        Public ReadOnly Property DomainDNSName As String
            Get
                Dim name As String = Environment.GetEnvironmentVariable("USERDNSDOMAIN")
                Return If(String.IsNullOrEmpty(name), Net.NetworkInformation.IPGlobalProperties.GetIPGlobalProperties().DomainName, name)
            End Get
        End Property
    End Class

End Namespace
