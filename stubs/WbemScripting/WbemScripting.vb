' Stand-in for the WbemScripting COM library (WMI), which can't be had on this machine.
' It holds only what MainWindow.xaml.vb calls: GetObject("winmgmts:...").InstancesOf(class)
' gives an SWbemObjectSet of SWbemObject. Win32_DiskPartition is read from the machine's
' drives (System.IO.DriveInfo), Win32_UserAccount from the account that runs the program;
' other classes give an empty set.
Imports System.IO

Namespace WbemScripting

    Public Module WbemMoniker
        ' Found before Interaction.GetObject: a file's Imports come before the project's.
        Public Function GetObject(ByVal PathName As String) As SWbemServices
            Return New SWbemServices()
        End Function
    End Module

    Public Class SWbemServices
        Public Function InstancesOf(ByVal strClass As String) As SWbemObjectSet
            Dim objects As New SWbemObjectSet()
            If strClass = "Win32_DiskPartition" Then
                Dim systemRoot As String = Path.GetPathRoot(Environment.SystemDirectory)
                For Each drive As DriveInfo In DriveInfo.GetDrives()
                    If drive.IsReady AndAlso drive.DriveType = DriveType.Fixed Then
                        Dim partition As New SWbemObject()
                        partition.DeviceID = drive.Name
                        partition.Size = drive.TotalSize
                        partition.BootPartition = (drive.Name = systemRoot)
                        partition.Bootable = partition.BootPartition
                        partition.PrimaryPartition = True
                        partition.Type = drive.DriveFormat
                        objects.Add(partition)
                    End If
                Next
            ElseIf strClass = "Win32_UserAccount" Then
                Dim account As New SWbemObject()
                account.Caption = Environment.UserDomainName & "\" & Environment.UserName
                account.LocalAccount = (Environment.UserDomainName = Environment.MachineName)
                account.Disabled = False
                objects.Add(account)
            End If
            Return objects
        End Function
    End Class

    Public Class SWbemObjectSet
        Inherits List(Of SWbemObject)
    End Class

    Public Class SWbemObject
        Public Property Size As Long
        Public Property DeviceID As String
        Public Property BootPartition As Boolean
        Public Property Bootable As Boolean
        Public Property PrimaryPartition As Boolean
        Public Property [Type] As String
        Public Property LocalAccount As Boolean
        Public Property Caption As String
        Public Property PasswordRequired As Boolean
        Public Property Disabled As Boolean
    End Class

End Namespace
