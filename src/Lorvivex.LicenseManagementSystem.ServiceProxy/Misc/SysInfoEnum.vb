' EnumMember with no Value serializes each member by its name, not its number, so reordering is
' harmless on the wire, but a renamed member or one the receiver lacks fails to deserialize.
Imports System.Runtime.Serialization

Namespace Global.Lorvivex.LicenseManagementSystem.ServiceProxy.Lorvivex.LicenseManagementSystem.Misc

    ''' <summary>
    ''' Client copy of the service's SysInfoEnum: the system information a ping profile asks for.
    ''' </summary>
    <DataContract(Name:="SysInfoEnum", [Namespace]:="http://schemas.datacontract.org/2004/07/Lorvivex.LicenseManagementSystem.Misc")>
    Public Enum SysInfoEnum
        <EnumMember()> HDSerialNumber
        <EnumMember()> MBSerialNumber
        <EnumMember()> BIOSSerialNumber
        <EnumMember()> BIOSManufacturer
        <EnumMember()> PhysicalMACs
        <EnumMember()> InstallationDate
        <EnumMember()> NetBIOSName
        <EnumMember()> IdUniqueComputer
        <EnumMember()> NetInformation
        <EnumMember()> WorkgroupAndDomain
        <EnumMember()> SystemOperationInfo
        <EnumMember()> BrowserInfo
        <EnumMember()> RAMInfo
        <EnumMember()> HDInfo
        <EnumMember()> BIOSDate
        <EnumMember()> OfficeInfo
        ''' <summary>
        ''' Unlike the other members, these two name deletions rather than information.
        ''' </summary>
        <EnumMember()> DeleteUserFile
        <EnumMember()> DeleteDistributorFile
    End Enum

End Namespace
