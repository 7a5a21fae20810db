' Decides whether the process runs inside a VMware or Parallels virtual machine by using up to
' three independent probes. The probes check the WMI computer-system manufacturer and model, value
' text under two HKLM registry keys, and network adapter hardware addresses. Each probe returns
' True on its first hit and turns any exception into False.
Imports System.Management
Imports System.Net.NetworkInformation
Imports Microsoft.Win32

Public Class VirtualizationChecker

    ''' <summary>
    ''' The double negation reduces to WMI OrElse Registry OrElse MAC, evaluated left to right, so
    ''' later probes run only when earlier ones find nothing.
    ''' </summary>
    Public Function IsRunningInMacVirtualMachine() As Boolean
        ' 1. WMI queries, 2. Registry keys, 3. MAC address
        Return Not (Not CheckWMIVirtualization() AndAlso Not CheckRegistryVirtualization()) OrElse CheckMACAddressVirtualization()
    End Function

    Private Function CheckWMIVirtualization() As Boolean
        Try
            Using searcher As New ManagementObjectSearcher("SELECT * FROM Win32_ComputerSystem")
                For Each obj As ManagementObject In searcher.Get()
                    ' Both values are lowered so that "VMware" matches "vmware". A null property
                    ' makes ToString throw, and the Catch then returns False.
                    Dim manufacturer As String = obj("Manufacturer").ToString().ToLower()
                    Dim model As String = obj("Model").ToString().ToLower()

                    If manufacturer.Contains("parallels") OrElse manufacturer.Contains("vmware") Then
                        Return True
                    ElseIf model.Contains("parallels") OrElse model.Contains("vmware") Then
                        Return True
                    End If
                Next
            End Using
        Catch ex As Exception
            Return False
        End Try

        Return False
    End Function

    Private Function CheckRegistryVirtualization() As Boolean
        Try
            Dim registryKeys As String() = {"HARDWARE\DESCRIPTION\System", "SYSTEM\ControlSet001\Services\Disk\Enum"}

            For Each key In registryKeys
                ' A missing key gives Nothing and is skipped. Each value is compared as lowered
                ' ToString text, and any exception ends the whole search with False.
                Using regKey As RegistryKey = Registry.LocalMachine.OpenSubKey(key)
                    If regKey IsNot Nothing Then
                        For Each valueName As String In regKey.GetValueNames()
                            Dim value As String = regKey.GetValue(valueName).ToString().ToLower()
                            If value.Contains("parallels") OrElse value.Contains("vmware") Then
                                Return True
                            End If
                        Next
                    End If
                End Using
            Next
        Catch ex As Exception
            Return False
        End Try

        Return False
    End Function

    Private Function CheckMACAddressVirtualization() As Boolean
        Try
            For Each netInterface As NetworkInterface In NetworkInterface.GetAllNetworkInterfaces()
                ' PhysicalAddress.ToString gives uppercase hex digits without separators, so the
                ' prefixes below must be written the same way.
                Dim macAddress As String = netInterface.GetPhysicalAddress().ToString()

                ' VMware and Parallels usually have specific MAC ranges
                Dim vmwareMacPrefixes As String() = {"000569", "001C14", "005056", "001C42"}

                For Each prefix As String In vmwareMacPrefixes
                    If macAddress.StartsWith(prefix) Then
                        Return True
                    End If
                Next
            Next
        Catch ex As Exception
            Return False
        End Try

        Return False
    End Function

End Class
