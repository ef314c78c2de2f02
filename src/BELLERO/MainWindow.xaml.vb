' Runs a fixed series of host checks and shows the results in two places: one line per finding in
' the Report list, and a detailed text log in TextBox2. Button1_Click calls the check functions in
' a set order. Each check returns 0 or 1 and writes its own section header into the shared
' TextBox2. Button1_Click then combines those flags into a status light, an optional weighted risk
' rating, a saved log file and a switch to the report tab. computemd5 and readablefilesList are
' helpers used by several checks. Most registry and WMI values are read late-bound as Object, so
' their comparisons follow the runtime's loose conversion rules.
Imports System.Text
Imports System.Security.Cryptography
Imports System.IO
Imports System.Diagnostics
Imports System.ServiceProcess
Imports System.Net
Imports System.Net.NetworkInformation
Imports Microsoft.Win32
Imports System.Security.Principal
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Imports System.Windows.Media.Imaging
Imports System.Windows.Navigation
Imports WbemScripting
Namespace BELLERO
''' <summary>
''' Main window. Report and TextBox2 are shared outputs that every check appends to, and
''' Button1_Click clears both before each run, so findings from one scan never mix with the last.
''' </summary>
Public Class MainWindow

    ' Allow the use of hyperlinks inside this window
    Private Sub Hyperlink_RequestNavigate(sender As Object, e As RequestNavigateEventArgs)
        ' Turns the link's original string into a full path, resolving a relative target against
        ' the current directory, and hands it to the shell to open.
        Process.Start(New ProcessStartInfo(Path.GetFullPath(e.Uri.OriginalString)))
        ' Marks the event handled so the window does not also try to navigate to the link itself.
        e.Handled = True
    End Sub


    ' Compute MD5 hash for files
    Public Function computemd5(ByVal filepath As String) As String
        ' Returns the file's MD5 as 32 lowercase hex characters. On any failure, such as a missing
        ' or locked file, it returns the literal text "null", so callers that compare against
        ' known hashes see a mismatch rather than an exception.
        Dim MD5 As MD5CryptoServiceProvider
        Dim fs As FileStream = Nothing
        Dim filehash() As Byte
        ' Stays "null" unless hashing and formatting both finish, because the empty Catch swallows
        ' every error.
        Dim result As String = "null"

        Try
            MD5 = New MD5CryptoServiceProvider
            ' Read-only access with FileShare.Read lets other processes keep reading the file
            ' while it is hashed; 8192 is the stream buffer size in bytes.
            fs = New FileStream(filepath, FileMode.Open, FileAccess.Read, FileShare.Read, 8192)
            filehash = MD5.ComputeHash(fs)
            fs.Close()

            Dim sb As New StringBuilder
            For i As Integer = 0 To filehash.Length - 1
                ' "x2" gives two lowercase hex digits per byte, padding with a zero, so the
                ' 16-byte digest always becomes 32 characters; for example byte 10 becomes "0a".
                sb.Append(filehash(i).ToString("x2"))
            Next
            result = sb.ToString
        Catch ex As Exception
        Finally
            ' Closes the stream on the error path too; on success it was already closed above and
            ' closing again has no effect.
            If fs IsNot Nothing Then fs.Close()
        End Try

        Return result
    End Function


    ' Check whether the hosts file is suspiciously modified
    Public Function hostsCheck() As Integer
        ' Returns 1 only when the hosts file exists, its hash matches none of the listed values
        ' and it is at least 850 bytes; a missing hosts file returns 0 with no finding.
        Dim hostsmoddetected As Integer = 0
        TextBox2.AppendText(ControlChars.CrLf & "==== Hosts file state ====" & ControlChars.CrLf)

        ' The path is built from %WINDIR%, so it follows the actual Windows folder rather than
        ' assuming a drive letter.
        Dim hostsfile As String = Environment.ExpandEnvironmentVariables("%WINDIR%\system32\drivers\etc\hosts")
        If IO.File.Exists(hostsfile) Then
            ' If hashing fails this is "null", which matches no listed hash, so the size test
            ' alone then decides.
            Dim currenthostsmd5 As String = computemd5(hostsfile)
            Dim hostssize As FileInfo = My.Computer.FileSystem.GetFileInfo(hostsfile)

            ' A known hash or a small hosts file is not reported
            If (currenthostsmd5 = "de1cbfe6c3086010af115a1f00909b01") Or (currenthostsmd5 = "01505bb3f7004537f4f2c0fbba349a1f") Or (currenthostsmd5 = "3688374325b992def12793500307566d") Or (hostssize.Length < 850) Then
                hostsmoddetected = 0
            Else
                Dim item As New ListViewItemTemplate
                item.Alert = "Hosts file modification"
                item.Description = "Suspicious Hosts file modification detected"
                Report.Items.Add(item)

                ' The log line gives the byte size so the reader can judge how far the file
                ' differs from a small one.
                TextBox2.AppendText(hostsfile & " file modification detected (size: " & hostssize.Length & " bytes)" & ControlChars.CrLf)
                hostsmoddetected = 1
            End If

        End If

        Return hostsmoddetected
    End Function


    ' Check whether common or system files appear with a different hash or version or use invalid extensions
    Public Function sysfilesCheck() As Integer
        ' One flag for five independent sub-checks; any single hit sets it to 1 and later hits
        ' leave it at 1.
        Dim suspsysfilefound As Integer = 0
        ' A wininit.exe whose hash is not one of these four values is reported, including when
        ' hashing fails and returns "null".
        Dim knownsyscmd5 As String() = New String() {"b5c5dcad3899512020d135600129d665", "94355c28c1970635a31b3fe52eb7ceba", "101ba3ea053480bb5d957ef37c06b5ed", "fe9ab232b56a12224e8a3f3f9878c9a3"}
        Dim system_file As String = Environment.ExpandEnvironmentVariables("%WINDIR%\system32\wininit.exe")
        TextBox2.AppendText(ControlChars.CrLf & "==== Suspicious files in system & removable drives ====" & ControlChars.CrLf)

        ' Compute the md5 of wininit.exe - check if it is known
        If IO.File.Exists(system_file) Then
            Dim system_file_md5 As String = computemd5(system_file)
            ' Contains on the array is an exact, case-sensitive match, which works because
            ' computemd5 always emits lowercase hex.
            If Not knownsyscmd5.Contains(system_file_md5) Then
                Dim item As New ListViewItemTemplate
                item.Alert = "File detection"
                item.Description = "Unknown signature of system file " & system_file
                Report.Items.Add(item)
                TextBox2.AppendText("Unknown hash of system file " & system_file & "  (md5: " & system_file_md5 & ")" & ControlChars.CrLf)
                suspsysfilefound = 1
            End If
        End If


        ' Check version info of common system files to see if they are from the legitimate software vendor
        Dim commonsysfiles As String() = New String() {"%WINDIR%\system32\winlogon.exe", "%WINDIR%\system32\svchost.exe", "%WINDIR%\system32\csrss.exe"}
        For Each sysfile As String In commonsysfiles
            If IO.File.Exists(Environment.ExpandEnvironmentVariables(sysfile)) Then
                ' The version resource is read from the file itself, so a file with no version
                ' data yields an empty or Nothing CompanyName and is reported below.
                Dim sysfilei As FileVersionInfo = FileVersionInfo.GetVersionInfo(Environment.ExpandEnvironmentVariables(sysfile))
                ' Exact string comparison: any other company text, including an empty one, flags
                ' the file.
                If sysfilei.CompanyName <> "Microsoft Corporation" Then
                    Dim item As New ListViewItemTemplate
                    item.Alert = "File detection"
                    item.Description = "Suspicious file (unknown version): " & Environment.ExpandEnvironmentVariables(sysfile)
                    Report.Items.Add(item)

                    ' The log adds company, product version and hash, so a flagged file can be
                    ' identified later without rescanning.
                    TextBox2.AppendText("Suspicious file (unknown version): " & sysfilei.FileName & "  (" & sysfilei.CompanyName & " - " & sysfilei.ProductVersion & " - " & computemd5(sysfilei.FileName) & ")" & ControlChars.CrLf)
                    suspsysfilefound = 1
                End If
            End If
        Next


        ' Look for common system files in user's profile, temp or root system directories
        Dim suspsysfiledirs As String() = New String() {"%LOCALAPPDATA%\csrss.exe", "%LOCALAPPDATA%\winlogon.exe", "%LOCALAPPDATA%\lsass.exe", "%AppData%\ctfmon.exe", "%AppData%\ntos.exe", "%AppData%\Kernel32.exe", "%WINDIR%\svchost.exe", "%WINDIR%\services.exe", "%WINDIR%\winlogon.exe", "%WINDIR%\csrss.exe", "%WINDIR%\spoolsv.exe", "%WINDIR%\system32\windefend.exe"}
        ' Each listed path is a system-process name in a folder where Windows does not keep it;
        ' mere existence is the finding, with no hash or version test.
        For Each sbdir As String In suspsysfiledirs
            If IO.File.Exists(Environment.ExpandEnvironmentVariables(sbdir)) Then
                Dim item As New ListViewItemTemplate
                item.Alert = "File detection"
                item.Description = "Suspicious file (invalid location): " & Environment.ExpandEnvironmentVariables(sbdir)
                Report.Items.Add(item)

                TextBox2.AppendText("Suspicious file (invalid location, appears as a system file): " & Environment.ExpandEnvironmentVariables(sbdir) & "  (" & computemd5(Environment.ExpandEnvironmentVariables(sbdir)) & ")" & ControlChars.CrLf)
                suspsysfilefound = 1
            End If
        Next

        ' Read all executables in the top level directory of %SystemDrive% - look for hidden ones
        Dim drive_ex As String() = Directory.GetFiles(Environment.ExpandEnvironmentVariables("%SystemDrive%\"), "*.exe", SearchOption.TopDirectoryOnly)

        ' Only .exe files directly in the system drive root are examined; subfolders are not
        ' searched.
        For Each oneexecutable As String In drive_ex
            Dim exfileinfo As FileInfo = New FileInfo(oneexecutable)
            ' A file must be Hidden and not Temporary to be reported; Temporary-marked hidden
            ' executables are excluded.
            If exfileinfo.Attributes.HasFlag(FileAttributes.Hidden) And Not exfileinfo.Attributes.HasFlag(FileAttributes.Temporary) Then
                Dim item As New ListViewItemTemplate
                item.Alert = "File detection"
                item.Description = "Suspicious hidden file: " & oneexecutable
                Report.Items.Add(item)

                TextBox2.AppendText("Suspicious hidden file: " & oneexecutable & "  (" & exfileinfo.CreationTime.Date & " - " & computemd5(oneexecutable) & ")" & ControlChars.CrLf)
                suspsysfilefound = 1
            End If
        Next


        ' Check driver files for missing version information
        Dim directory_sys As String() = Directory.GetFiles(Environment.ExpandEnvironmentVariables("%WINDIR%\system32\drivers\"), "*.sys", SearchOption.TopDirectoryOnly)

        ' Every .sys file directly in the drivers folder is inspected; the folder path comes from
        ' %WINDIR%.
        For Each driver_file As String In directory_sys
            Dim finfo As FileVersionInfo = FileVersionInfo.GetVersionInfo(driver_file)

            ' In VB an empty string equals Nothing here, so a driver whose company, version or
            ' description is empty or absent is reported.
            If finfo.CompanyName = Nothing Or finfo.FileVersion = Nothing Or finfo.FileDescription = Nothing Then
                Dim finfo2 As FileInfo = New FileInfo(driver_file)
                Dim item As New ListViewItemTemplate
                item.Alert = "File detection"
                item.Description = "Unknown driver file: " & driver_file
                Report.Items.Add(item)

                ' Last access time, size and hash are logged to help tell a stray driver apart
                ' from a real one.
                TextBox2.AppendText("Suspicious .sys file (unknown driver): " & finfo.FileName & "  (lastaccess: " & finfo2.LastAccessTime.Date & " - " & finfo2.Length & " bytes - " & computemd5(driver_file) & ")" & ControlChars.CrLf)
                suspsysfilefound = 1
            End If
        Next

        Return suspsysfilefound
    End Function


    ' Check for autorun.inf file
    Public Function autoruninfCheck() As Integer
        ' Writes no section header of its own, so its log lines appear under the "Suspicious
        ' files" header written by sysfilesCheck, which must run first.
        Dim autoruninf As Integer = 0

        ' Check for system drive (not common to exist, but considered suspicious)
        Dim autorun_file_in_drive As String
        ' Checks only the system drive root; the removable-drive checks follow and report
        ' separately.
        autorun_file_in_drive = Environment.ExpandEnvironmentVariables("%SystemDrive%\autorun.inf")
        If IO.File.Exists(autorun_file_in_drive) Then
            Dim item As New ListViewItemTemplate
            item.Alert = "File detection"
            item.Description = "Detected autorun.inf file on system drive"
            Report.Items.Add(item)

            TextBox2.AppendText("Autorun.inf file detected on system drive " & Environment.ExpandEnvironmentVariables("%SystemDrive%") & ControlChars.CrLf)
            autoruninf = 1
        End If


        ' Check for portable devices
        Dim hiddenfolder As String() = New String() {"Recycled", "RECYCLER"}
        For Each rdrive As DriveInfo In My.Computer.FileSystem.Drives
            ' IsReady skips removable slots with no media, whose RootDirectory and VolumeLabel
            ' would otherwise throw.
            If rdrive.DriveType = DriveType.Removable And rdrive.IsReady Then
                ' RootDirectory text already ends with a backslash, so for drive E the path
                ' becomes E:\autorun.inf.
                If IO.File.Exists(rdrive.RootDirectory.ToString & "autorun.inf") Then
                    Dim item As New ListViewItemTemplate
                    item.Alert = "File detection"
                    item.Description = "Suspicious file(s) on removable drive " & rdrive.Name.ToString
                    Report.Items.Add(item)

                    TextBox2.AppendText("Autorun.inf file detected on removable storage device: " & rdrive.VolumeLabel.ToString & " " & rdrive.RootDirectory.ToString & ControlChars.CrLf)
                    autoruninf = 1
                End If

                ' Check for fake hidden folders
                For Each hfolder As String In hiddenfolder
                    ' Reports a folder with either name at the root of a removable drive; one
                    ' drive can add several findings, one per file or folder found.
                    If IO.Directory.Exists(rdrive.RootDirectory.ToString & hfolder) Then
                        Dim item As New ListViewItemTemplate
                        item.Alert = "File detection"
                        item.Description = "Suspicious folder on removable drive " & rdrive.Name.ToString
                        Report.Items.Add(item)

                        TextBox2.AppendText(rdrive.RootDirectory.ToString & hfolder & "\ folder detected on removable storage device: " & rdrive.VolumeLabel.ToString & " " & rdrive.RootDirectory.ToString & ControlChars.CrLf)
                        autoruninf = 1
                    End If
                Next

            End If
        Next

        ' 1 if any autorun.inf or listed folder was found on the system drive or a ready removable
        ' drive.
        Return autoruninf
    End Function


    ''' <summary>
    ''' Reports the per-user proxy only when ProxyEnable reads as 1; the proxy address itself is not
    ''' judged.
    ''' </summary>
    Public Function proxyCheck() As Integer
        Dim proxychange As Integer = 0

        TextBox2.AppendText(ControlChars.CrLf & "==== Proxy settings ====" & ControlChars.CrLf)

        Dim pxenabled As Object = My.Computer.Registry.GetValue("HKEY_CURRENT_USER\Software\Microsoft\Windows\CurrentVersion\Internet Settings", "ProxyEnable", Nothing)
        ' A missing value comes back as Nothing, which compares as 0 and so is not reported.
        If pxenabled = 1 Then
            Dim pxserver As Object = My.Computer.Registry.GetValue("HKEY_CURRENT_USER\Software\Microsoft\Windows\CurrentVersion\Internet Settings", "ProxyServer", Nothing)

            Dim item As New ListViewItemTemplate
            item.Alert = "Proxy detection"
            ' If ProxyServer is absent, concatenation treats Nothing as empty text, so the
            ' description ends with no address.
            item.Description = "Proxy server enabled with address " & pxserver
            Report.Items.Add(item)

            TextBox2.AppendText("Detected enabled proxy server with address " & pxserver & " (ProxyEnable=1)" & ControlChars.CrLf)
            proxychange = 1
        End If

        Return proxychange
    End Function

    ' Check for active network connection
    Public Function netCheck() As Integer
        ' Returns 1 when either of the two fixed hosts fails to answer a ping; if the machine
        ' reports no network at all, no ping is sent and 0 is returned.
        Dim netactive As Integer = 0

        Dim security_Website1 As String = "www.avg.com"
        Dim security_Website2 As String = "www.f-secure.com"
        ' Timeout in milliseconds for each ping, so the two pings can block the UI thread for up
        ' to about 12 seconds.
        Dim networktimeout As Integer = 6000
        TextBox2.AppendText(ControlChars.CrLf & "==== Network access alerts ====" & ControlChars.CrLf)

        Dim ping1 As New Ping
        Dim ping2 As New Ping
        ' IsAvailable only reports whether any network interface is up; reachability is then
        ' tested by the pings.
        If My.Computer.Network.IsAvailable Then
            ' Try ping - should work 
            Try
                ' Send resolves the host name first, so a name lookup failure throws and is
                ' handled in the Catch the same way as a failed reply.
                Dim reply As PingReply = ping1.Send(security_Website1, networktimeout)
                If reply.Status <> IPStatus.Success Then
                    TextBox2.AppendText("Access to avg.com failed: could not get a ping reply" & ControlChars.CrLf)
                    netactive = 1
                End If
            Catch ex As Exception
                ' A thrown exception, for example from name resolution, is logged with the same
                ' text as a non-success reply.
                TextBox2.AppendText("Access to avg.com failed: could not get a ping reply" & ControlChars.CrLf)
                netactive = 1
            End Try

            Try
                Dim reply2 As PingReply = ping2.Send(security_Website2, networktimeout)
                If reply2.Status <> IPStatus.Success Then
                    TextBox2.AppendText("Access to f-secure.com failed: could not get a ping reply" & ControlChars.CrLf)
                    netactive = 1
                End If
            Catch ex As Exception
                TextBox2.AppendText("Access to f-secure.com failed: could not get a ping reply" & ControlChars.CrLf)
                netactive = 1
            End Try

        End If

        ' One Report entry covers both hosts; the log lines show which of them failed.
        If netactive = 1 Then
            Dim item As New ListViewItemTemplate
            item.Alert = "Network access"
            item.Description = "Could not get a ping reply from certain security websites"
            Report.Items.Add(item)
        End If

        Return netactive
    End Function


    ' Port check
    Public Function portCheck() As Integer
        ' Returns 1 if any active TCP connection's remote address appears in the optional
        ' blacklist file; every connection is listed in the log either way.
        Dim activeconection As Integer = 0
        ' The placeholder gives a single token "void" after splitting, which matches no IP address
        ' text, so with no file nothing is flagged.
        Dim blacklist As String = "void"

        ' Get a list of all active TCP connections
        Dim listOfConnections As TcpConnectionInformation()
        Dim propertiesOfConnections As IPGlobalProperties = IPGlobalProperties.GetIPGlobalProperties()
        ' A snapshot of current TCP connections; connections opened after this call are not seen.
        listOfConnections = propertiesOfConnections.GetActiveTcpConnections()

        TextBox2.AppendText(ControlChars.CrLf & "==== Active TCP connections ====" & ControlChars.CrLf)
        ' Can read an ip adress list form a file
        If IO.File.Exists("MDL_iplist.txt") Then
            ' The file name is relative, so it is looked up in the process's current directory.
            blacklist = My.Computer.FileSystem.ReadAllText("MDL_iplist.txt")
        End If

        ' Compare active connections against blacklist: the file lists addresses separated by
        ' spaces, commas, semicolons or line breaks, and only a whole address matches.
        For Each activeTcpConnection As TcpConnectionInformation In listOfConnections

            If blacklist.Split(New Char() {" "c, ","c, ";"c, ControlChars.Tab, ControlChars.Cr, ControlChars.Lf}, StringSplitOptions.RemoveEmptyEntries).Contains(activeTcpConnection.RemoteEndPoint.Address.ToString) Then
                ' Written with no line break, so it prefixes the connection line appended just
                ' below.
                TextBox2.AppendText("Remote IP blacklisted! ")
                activeconection = 1
            End If

            ' With CheckBox2 ticked, each remote address gets a reverse DNS lookup, which can slow
            ' the scan when many connections exist.
            If CheckBox2.IsChecked = True Then
                Try
                    ' A lookup failure drops to the Catch, which logs the same line without a host
                    ' name.
                    Dim hostreport As IPHostEntry = System.Net.Dns.GetHostEntry(activeTcpConnection.RemoteEndPoint.Address)
                    TextBox2.AppendText(activeTcpConnection.LocalEndPoint.ToString & " <==> " & activeTcpConnection.RemoteEndPoint.ToString & " -> " & hostreport.HostName & ControlChars.CrLf)
                Catch ex As Exception
                    TextBox2.AppendText(activeTcpConnection.LocalEndPoint.ToString & " <==> " & activeTcpConnection.RemoteEndPoint.ToString & ControlChars.CrLf)
                End Try
            Else
                TextBox2.AppendText(activeTcpConnection.LocalEndPoint.ToString & " <==> " & activeTcpConnection.RemoteEndPoint.ToString & ControlChars.CrLf)
            End If
        Next

        ' One Report entry no matter how many connections matched.
        If activeconection = 1 Then
            Dim item As New ListViewItemTemplate
            item.Alert = "Network connection"
            item.Description = "Active TCP connection(s) to blacklisted IP address detected"
            Report.Items.Add(item)
        End If

        Return activeconection
    End Function


    ''' <summary>
    ''' Returns 1 if WMI lists any disk partition smaller than 10,000,000 bytes. The size check is
    ''' the only test; the other properties are logged for context.
    ''' </summary>
    Public Function partitionCheck() As Integer
        Dim susppart As Integer = 0

        ' The WMI object containing all partitions
        Dim objPartitionSet As SWbemObjectSet = GetObject("winmgmts:{impersonationLevel=impersonate}").InstancesOf("Win32_DiskPartition")
        TextBox2.AppendText(ControlChars.CrLf & "==== Suspicious disk partitions ====" & ControlChars.CrLf)

        For Each objPartition As SWbemObject In objPartitionSet
            ' Size is read late-bound from WMI; 10,000,000 bytes is the decimal 10 MB stated in
            ' the message.
            If objPartition.Size < 10000000 Then
                Dim item As New ListViewItemTemplate
                item.Alert = "Suspicious disk partition"
                item.Description = "Found a very small (<10 MB) partition " & objPartition.DeviceID
                Report.Items.Add(item)

                TextBox2.AppendText("Suspicious partition (<10MB) with ID " & objPartition.DeviceID & ControlChars.CrLf)
                ' bootPartition and BootPartition name the same WMI property, because late-bound
                ' member names are case-insensitive.
                If (objPartition.bootPartition = True) Then
                    TextBox2.AppendText("Is the Boot Partition " & ControlChars.CrLf)
                End If
                TextBox2.AppendText("DeviceID: " & objPartition.DeviceID & ControlChars.CrLf)
                TextBox2.AppendText("Bootable: " & objPartition.Bootable & ControlChars.CrLf)
                TextBox2.AppendText("BootPartition: " & objPartition.BootPartition & ControlChars.CrLf)
                TextBox2.AppendText("PrimaryPartition: " & objPartition.PrimaryPartition & ControlChars.CrLf)
                ' FormatNumber with 0 decimals prints the byte count with digit grouping and no
                ' fraction.
                TextBox2.AppendText("Size: " & FormatNumber(objPartition.Size, 0) & ControlChars.CrLf)
                TextBox2.AppendText("Type: " & objPartition.[Type] & ControlChars.CrLf)
                susppart = 1
            End If
        Next

        Return susppart
    End Function


    ' Check status of selected services - Stopped is suspicious 
    Public Function servicesCheck() As Integer
        ' Returns 1 if any of three named services is Stopped or StopPending; each service is
        ' checked in its own Try, so one that can't be queried is skipped without affecting the
        ' others.
        Dim servstatus As Integer = 0
        TextBox2.AppendText(ControlChars.CrLf & "==== Services reports ====" & ControlChars.CrLf)

        ' Security Center
        Try
            Dim Serv_wscsvc As ServiceController = New System.ServiceProcess.ServiceController("wscsvc")
            ' Only these two states count; Paused, Running or StartPending are not reported.
            If Serv_wscsvc.Status.Equals(ServiceProcess.ServiceControllerStatus.Stopped) Or Serv_wscsvc.Status.Equals(ServiceProcess.ServiceControllerStatus.StopPending) Then
                Dim item As New ListViewItemTemplate
                item.Alert = "Service state"
                item.Description = "Service: " & Serv_wscsvc.DisplayName & " is not running"
                Report.Items.Add(item)

                TextBox2.AppendText("Security center service (wscsvc) is not running" & ControlChars.CrLf)
                servstatus = 1
            End If
            ' Close releases the controller's handle; it is reached only when Status could be
            ' read.
            Serv_wscsvc.Close()
        Catch ex As Exception
            ' nothing
        End Try

        ' Base filtering engine
        Try
            Dim Serv_BFE As ServiceController = New System.ServiceProcess.ServiceController("BFE")
            If Serv_BFE.Status.Equals(ServiceProcess.ServiceControllerStatus.Stopped) Or Serv_BFE.Status.Equals(ServiceProcess.ServiceControllerStatus.StopPending) Then
                Dim item As New ListViewItemTemplate
                item.Alert = "Service state"
                item.Description = "Service: " & Serv_BFE.DisplayName & " is not running"
                Report.Items.Add(item)

                TextBox2.AppendText("Base filtering engine service (BFE) is not running" & ControlChars.CrLf)
                servstatus = 1
            End If
            Serv_BFE.Close()
        Catch ex As Exception
            ' nothing
        End Try

        ' IP Helper
        Try
            Dim Serv_IPH As ServiceController = New System.ServiceProcess.ServiceController("iphlpsvc")
            If Serv_IPH.Status.Equals(ServiceProcess.ServiceControllerStatus.Stopped) Or Serv_IPH.Status.Equals(ServiceProcess.ServiceControllerStatus.StopPending) Then
                Dim item As New ListViewItemTemplate
                item.Alert = "Service state"
                item.Description = "Service: " & Serv_IPH.DisplayName & " is not running"
                Report.Items.Add(item)

                TextBox2.AppendText("IP Helper service (iphlpsvc) is not running" & ControlChars.CrLf)
                servstatus = 1
            End If
            Serv_IPH.Close()
        Catch ex As Exception
            ' nothing
        End Try
        ' 0 also covers the case where none of the services could be queried.
        Return servstatus
    End Function


    ' Check for disabled reg items - missing keys 
    Public Function registryCheck() As Integer
        ' Returns 1 if any one of the registry rules below matches. Each rule adds its own Report
        ' entry, so one scan can add many entries here.
        Dim regModified As Integer = 0
        TextBox2.AppendText(ControlChars.CrLf & "==== Suspicious registry modifications ====" & ControlChars.CrLf)

        ' Disable UAC - setting to 0
        Dim uacSetting As Object = My.Computer.Registry.GetValue("HKEY_LOCAL_MACHINE\SOFTWARE\Microsoft\Windows\CurrentVersion\Policies\System", "EnableLUA", Nothing)
        ' The IsNot Nothing test is needed because a missing value (Nothing) also compares equal
        ' to 0 in VB; without it an absent EnableLUA would be reported as disabled.
        If (uacSetting = 0) And (uacSetting IsNot Nothing) Then
            Dim item As New ListViewItemTemplate
            item.Alert = "Registry modification"
            item.Description = "User Account Control (UAC) notifications are disabled"
            Report.Items.Add(item)

            TextBox2.AppendText("User Account Control (UAC) notifications are disabled [HKLM\..\Policies\System: EnableLUA=0]" & ControlChars.CrLf)
            regModified = 1
        End If

        ' TCP connections limit
        Dim tcpnumconnection As Object = My.Computer.Registry.GetValue("HKEY_LOCAL_MACHINE\SYSTEM\CurrentControlSet\Services\Tcpip\Parameters", "TcpNumConnections", Nothing)
        ' A DWORD comes back as an Integer, and Nothing compares as 0, so the rule fires when the
        ' value exists with a nonzero number.
        If tcpnumconnection <> Nothing Then
            Dim item As New ListViewItemTemplate
            item.Alert = "Registry modification"
            item.Description = "Max number of simultaneous TCP connections is set to " & tcpnumconnection
            Report.Items.Add(item)

            TextBox2.AppendText("Max number of simultaneous TCP connections is set to " & tcpnumconnection & " [TcpNumConnections exists]" & ControlChars.CrLf)
            regModified = 1
        End If

        ' Shell is usually Explorer.exe
        Dim actshell As Object = My.Computer.Registry.GetValue("HKEY_LOCAL_MACHINE\SOFTWARE\Microsoft\Windows NT\CurrentVersion\Winlogon", "Shell", Nothing)
        ' Only the two exact spellings pass; any other text, including a path to explorer.exe or
        ' extra arguments, is reported.
        If (actshell <> "explorer.exe") And (actshell <> "Explorer.exe") Then
            Dim item As New ListViewItemTemplate
            item.Alert = "Registry modification"
            item.Description = "Winlogon Shell value is set to " & actshell & " (default: explorer.exe)"
            Report.Items.Add(item)

            TextBox2.AppendText("Winlogon Shell value is set to " & actshell & " [HKLM\..\Winlogon: Shell] (default: explorer.exe)" & ControlChars.CrLf)
            regModified = 1
        End If

        ' Restore
        Dim allowrestoresys As Object = My.Computer.Registry.GetValue("HKEY_LOCAL_MACHINE\SOFTWARE\Microsoft\Windows NT\CurrentVersion\SystemRestore", "DisableSR", Nothing)
        ' Unlike the = 0 rules, a missing value needs no extra guard here, since Nothing compares
        ' as 0 and not 1.
        If (allowrestoresys = 1) Then
            Dim item As New ListViewItemTemplate
            item.Alert = "Registry modification"
            item.Description = "System Restore is disabled (DisableSR: 1)"
            Report.Items.Add(item)

            TextBox2.AppendText("System Restore is disabled [HKLM\..\CurrentVersion\SystemRestore: DisableSR=1]" & ControlChars.CrLf)
            regModified = 1
        End If


        ' UAC promps - setting no prompt
        Dim uacprompt As Object = My.Computer.Registry.GetValue("HKEY_LOCAL_MACHINE\SOFTWARE\Microsoft\Windows\CurrentVersion\Policies\System", "ConsentPromptBehaviorAdmin", Nothing)
        ' Same guard as EnableLUA: only an existing value equal to 0 counts.
        If (uacprompt = 0) And (uacprompt IsNot Nothing) Then
            Dim item As New ListViewItemTemplate
            item.Alert = "Registry modification"
            item.Description = "An elevated action can be performed without prompting the user (ConsentPromptBehaviorAdmin: 0)"
            Report.Items.Add(item)

            TextBox2.AppendText("An elevated action can be performed without prompting the user [HKLM\..\Policies\System: ConsentPromptBehaviorAdmin=0]" & ControlChars.CrLf)
            regModified = 1
        End If

        ' Task Manager is disabled
        Dim taskmg As Object = My.Computer.Registry.GetValue("HKEY_LOCAL_MACHINE\SOFTWARE\Microsoft\Windows\CurrentVersion\Policies\System", "DisableTaskMgr", Nothing)
        ' The = 1 rules below fire only when the value exists and equals 1; a missing value reads
        ' as 0 and passes.
        If taskmg = 1 Then
            Dim item As New ListViewItemTemplate
            item.Alert = "Registry modification"
            item.Description = "Task manager is disabled (DisableTaskMgr: 1)"
            Report.Items.Add(item)

            TextBox2.AppendText("Task manager is disabled [HKLM\..\Policies\System: DisableTaskMgr=1]" & ControlChars.CrLf)
            regModified = 1
        End If

        ' Registry Tools is disabled
        Dim regtools As Object = My.Computer.Registry.GetValue("HKEY_CURRENT_USER\SOFTWARE\Microsoft\Windows\CurrentVersion\Policies\System", "DisableRegistryTools", Nothing)
        If regtools = 1 Then
            Dim item As New ListViewItemTemplate
            item.Alert = "Registry modification"
            item.Description = "Access to registry editing tools is disabled (DisableRegistryTools: 1)"
            Report.Items.Add(item)

            TextBox2.AppendText("Access to registry editing tools (regedit) is disabled [HKCU\..\Policies\System: DisableRegistryTools=1]" & ControlChars.CrLf)
            regModified = 1
        End If

        ' Explorer Folder Options is disabled
        Dim folderoptions As Object = My.Computer.Registry.GetValue("HKEY_CURRENT_USER\SOFTWARE\Microsoft\Windows\CurrentVersion\Policies\Explorer", "NoFolderOptions", Nothing)
        If folderoptions = 1 Then
            Dim item As New ListViewItemTemplate
            item.Alert = "Registry modification"
            item.Description = "Folder Options menu in Windows Explorer is disabled (NoFolderOptions: 1)"
            Report.Items.Add(item)

            TextBox2.AppendText("Folder Options menu in Windows Explorer is disabled [HKCU\..\Policies\Explorer: NoFolderOptions=1]" & ControlChars.CrLf)
            regModified = 1
        End If

        ' Balloon alert messages in taskbar is disabled
        Dim balloons As Object = My.Computer.Registry.GetValue("HKEY_CURRENT_USER\SOFTWARE\Microsoft\Windows\CurrentVersion\Explorer\Advanced", "EnableBalloonTips", Nothing)
        ' The remaining = 0 rules all pair the test with IsNot Nothing, so an absent value is
        ' never treated as 0.
        If (balloons = 0) And (balloons IsNot Nothing) Then
            Dim item As New ListViewItemTemplate
            item.Alert = "Registry modification"
            item.Description = "Taskbar's baloon notification pop-ups are disabled (EnableBalloonTips: 0)"
            Report.Items.Add(item)

            TextBox2.AppendText("Taskbar's baloon notification pop-ups are disabled [HKCU\..\Explorer\Advanced: EnableBalloonTips=0]" & ControlChars.CrLf)
            regModified = 1
        End If

        ' Show hidden files is disabled
        Dim showallfiles As Object = My.Computer.Registry.GetValue("HKEY_LOCAL_MACHINE\SOFTWARE\Microsoft\Windows\CurrentVersion\Explorer\Advanced\Folder\Hidden\SHOWALL", "CheckedValue", Nothing)
        If (showallfiles = 0) And (showallfiles IsNot Nothing) Then
            Dim item As New ListViewItemTemplate
            item.Alert = "Registry modification"
            item.Description = "Ability to view hidden files is disabled"
            Report.Items.Add(item)

            TextBox2.AppendText("Ability to view hidden files is disabled [HKLM\..\Explorer\Advanced\Folder\Hidden\SHOWALL: CheckedValue=0]" & ControlChars.CrLf)
            regModified = 1
        End If


        ' Two accepted forms: the bare name with its trailing comma, and the full expanded
        ' system32 path with the same trailing comma.
        Dim inituser1 As String = "userinit.exe,"
        Dim inituser2 As String = Environment.ExpandEnvironmentVariables("%WINDIR%\system32\userinit.exe,")
        Dim inituser As Object = My.Computer.Registry.GetValue("HKEY_LOCAL_MACHINE\SOFTWARE\Microsoft\Windows NT\CurrentVersion\Winlogon", "Userinit", Nothing)

        ' Any other value, including an added second program after the comma or a missing value,
        ' is reported.
        If (inituser <> inituser1) And (inituser <> inituser2) Then
            Dim item As New ListViewItemTemplate
            item.Alert = "Registry modification"
            item.Description = "Userinit value is set to " & inituser
            Report.Items.Add(item)

            TextBox2.AppendText("Userinit value is set to " & inituser & " [HKLM\..\Winlogon: Userinit] (default: userinit.exe,)" & ControlChars.CrLf)
            regModified = 1
        End If


        ' msconfig.exe is not accessible; it is replaced with another program
        Dim confprog As Object = My.Computer.Registry.GetValue("HKEY_LOCAL_MACHINE\SOFTWARE\Microsoft\Windows NT\CurrentVersion\Image File Execution Options\msconfig.exe", "Debugger", Nothing)
        ' Any non-empty Debugger string under the Image File Execution Options key for
        ' msconfig.exe is reported, whatever program it names.
        If confprog <> Nothing Then
            Dim item As New ListViewItemTemplate
            item.Alert = "Registry modification"
            item.Description = "The following suspicious program will run, if you try to run msconfig.exe: " & confprog
            Report.Items.Add(item)

            TextBox2.AppendText("The following suspicious program will run, if you try to run msconfig.exe (registered as a debugger): " & confprog & " [HKLM\..\Image File Execution Options\msconfig.exe: Debugger]" & ControlChars.CrLf)
            regModified = 1
        End If

        ' regedit.exe is not accessible; it is replaced with another program
        Dim regprog As Object = My.Computer.Registry.GetValue("HKEY_LOCAL_MACHINE\SOFTWARE\Microsoft\Windows NT\CurrentVersion\Image File Execution Options\regedit.exe", "Debugger", Nothing)
        ' Same rule as msconfig.exe, applied to regedit.exe.
        If regprog <> Nothing Then
            Dim item As New ListViewItemTemplate
            item.Alert = "Registry modification"
            item.Description = "The following suspicious program will run, if you try to run regedit.exe: " & regprog
            Report.Items.Add(item)

            TextBox2.AppendText("The following suspicious program will run, if you try to run regedit.exe (registered as a debugger): " & regprog & " [HKLM\..\Image File Execution Options\regedit.exe: Debugger]" & ControlChars.CrLf)
            regModified = 1
        End If

        ' No warning for bad certificates
        Dim badcertwarn As Object = My.Computer.Registry.GetValue("HKEY_LOCAL_MACHINE\SOFTWARE\Microsoft\Windows\CurrentVersion\Internet Settings", "WarnonBadCertRecving", Nothing)
        ' Read from HKLM, while the POST-redirect and phishing values below are read from HKCU.
        If (badcertwarn = 0) And (badcertwarn IsNot Nothing) Then
            Dim item As New ListViewItemTemplate
            item.Alert = "Registry modification"
            item.Description = "Warning when a website presents inappropriate certificate is disabled"
            Report.Items.Add(item)

            TextBox2.AppendText("The certificate address mismatch security warning is disabled [HKLM\..\Internet Settings: WarnonBadCertRecving=0]" & ControlChars.CrLf)
            regModified = 1
        End If


        ' No post warning 
        Dim postwarn As Object = My.Computer.Registry.GetValue("HKEY_CURRENT_USER\SOFTWARE\Microsoft\Windows\CurrentVersion\Internet Settings", "WarnOnPostRedirect", Nothing)
        If (postwarn = 0) And (postwarn IsNot Nothing) Then
            Dim item As New ListViewItemTemplate
            item.Alert = "Registry modification"
            item.Description = "Warning about a non-secure POST redirection is disabled"
            Report.Items.Add(item)

            TextBox2.AppendText("No warning if POST submittal is redirected to a zone that does not permit posts [HKCU\..\Internet Settings: WarnOnPostRedirect=0]" & ControlChars.CrLf)
            regModified = 1
        End If

        ' No IE phishing warning
        Dim iephishingwarn As Object = My.Computer.Registry.GetValue("HKEY_CURRENT_USER\SOFTWARE\Microsoft\Internet Explorer\PhishingFilter", "Enabled", Nothing)
        If (iephishingwarn = 0) And (iephishingwarn IsNot Nothing) Then
            Dim item As New ListViewItemTemplate
            item.Alert = "Registry modification"
            item.Description = "Fishing filtering in Internet Explorer may be turned off"
            Report.Items.Add(item)

            TextBox2.AppendText("Fishing filtering in Internet Explorer may be turned off [HKCU\..\Internet Explorer\PhishingFilter: Enabled=0]" & ControlChars.CrLf)
            regModified = 1
        End If


        ' Disable UAC notifications from securitycenter
        Dim uacnotifications As Object = My.Computer.Registry.GetValue("HKEY_LOCAL_MACHINE\SOFTWARE\Microsoft\Security Center", "UacDisableNotify", Nothing)
        If uacnotifications = 1 Then
            Dim item As New ListViewItemTemplate
            item.Alert = "Registry modification"
            item.Description = "Security Center notifications about UAC are disabled (UacDisableNotify: 1)"
            Report.Items.Add(item)

            TextBox2.AppendText("Security Center notifications about UAC are disabled [HKLM\..\Security Center: UacDisableNotify=1]" & ControlChars.CrLf)
            regModified = 1
        End If

        ' Safe Mode reinitiation - search for deleted reg keys
        Dim safemode1 As RegistryKey = Registry.LocalMachine.OpenSubKey("System\CurrentControlSet\Control\SafeBoot\Minimal", False)
        Dim safemode2 As RegistryKey = Registry.LocalMachine.OpenSubKey("System\CurrentControlSet\Control\SafeBoot\Network", False)
        Dim safemodeshort As RegistryKey = Registry.LocalMachine.OpenSubKey("System\ControlSet001\Control\SafeBoot", False)

        ' One or more missing keys give a single combined entry; the log does not say which key
        ' was missing.
        If (safemode1 Is Nothing) Or (safemode2 Is Nothing) Or (safemodeshort Is Nothing) Then
            Dim item As New ListViewItemTemplate
            item.Alert = "Registry modification"
            item.Description = "Possible hijack of Safe Mode (deleted reg key)"
            Report.Items.Add(item)

            TextBox2.AppendText("Entering into Safe Mode may be unavailable (relevant key(s) SafeBoot could not be found)" & ControlChars.CrLf)
            regModified = 1
        End If

        ' Only the keys that were actually opened are closed, because OpenSubKey returns Nothing
        ' for a missing key.
        If safemode1 IsNot Nothing Then safemode1.Close()
        If safemode2 IsNot Nothing Then safemode2.Close()
        If safemodeshort IsNot Nothing Then safemodeshort.Close()

        Return regModified
    End Function


    '  Check for startup items pointing to temp, profile or system locations
    Public Function startupCheck() As Integer
        ' Returns 1 if any value in the HKLM Run, HKCU Run or 32-bit HKLM Run keys contains one of
        ' the listed location strings, checked case-insensitively.
        Dim startitem As Integer = 0
        TextBox2.AppendText(ControlChars.CrLf & "==== Suspicious startup programs ====" & ControlChars.CrLf)

        ' Both the expanded paths and the literal %VAR% forms are matched below, since a Run value
        ' may store either.
        Dim temppath As String = Environment.ExpandEnvironmentVariables("%Temp%")
        Dim appdatapath As String = Environment.ExpandEnvironmentVariables("%AppData%")
        Dim userprofile As String = Environment.ExpandEnvironmentVariables("%USERPROFILE%")

        Dim temppath2 As String = "%Temp%"
        Dim appdatapath2 As String = "%AppData%"
        Dim userprofile2 As String = "%USERPROFILE%"

        ' A fixed lowercase path; because matching is case-insensitive, "C:\Windows\..." matches
        ' too. It also matches any deeper folder under it, such as system32.
        Dim windowspath As String = "c:\windows"

        Dim hklmstartglobal As RegistryKey = Registry.LocalMachine.OpenSubKey("SOFTWARE\Microsoft\Windows\CurrentVersion\Run", False)
        hklmstartglobal.GetValueNames()

        ' UBound of the name array gives the last index; an empty key gives -1, so the loop body
        ' does not run.
        For i As Integer = 0 To UBound(hklmstartglobal.GetValueNames(), 1)
            ' Each value is fetched again through My.Computer.Registry by its full key path and
            ' name, rather than through the open key.
            Dim runentry As Object = My.Computer.Registry.GetValue("HKEY_LOCAL_MACHINE\SOFTWARE\Microsoft\Windows\CurrentVersion\Run", hklmstartglobal.GetValueNames()(i), Nothing)

            ' A hit on any of the seven substrings flags the entry; LCase on both sides makes the
            ' test case-insensitive.
            If (LCase(runentry).Contains(LCase(temppath))) Or (LCase(runentry).Contains(LCase(appdatapath))) Or (LCase(runentry).Contains(LCase(userprofile))) Or (LCase(runentry).Contains(LCase(temppath2))) Or (LCase(runentry).Contains(LCase(appdatapath2))) Or (LCase(runentry).Contains(LCase(userprofile2))) Or (LCase(runentry).Contains(LCase(windowspath))) Then
                Dim item As New ListViewItemTemplate
                item.Alert = "Suspicious startup entry"
                item.Description = "HKLM\...\CurrentVersion\Run-> " & runentry
                Report.Items.Add(item)

                TextBox2.AppendText("HKLM\Software\...\CurrentVersion\Run-> " & runentry & ControlChars.CrLf)
                startitem = 1
            End If
        Next

        hklmstartglobal.Close()

        ' Same test for the per-user Run key, with its own HKCU label in the Report and log.
        Dim hkcustartglobal As RegistryKey = Registry.CurrentUser.OpenSubKey("SOFTWARE\Microsoft\Windows\CurrentVersion\Run", False)
        hkcustartglobal.GetValueNames()

        For i As Integer = 0 To UBound(hkcustartglobal.GetValueNames(), 1)
            Dim runentry As Object = My.Computer.Registry.GetValue("HKEY_CURRENT_USER\SOFTWARE\Microsoft\Windows\CurrentVersion\Run", hkcustartglobal.GetValueNames()(i), Nothing)

            If (LCase(runentry).Contains(LCase(temppath))) Or (LCase(runentry).Contains(LCase(appdatapath))) Or (LCase(runentry).Contains(LCase(userprofile))) Or (LCase(runentry).Contains(LCase(temppath2))) Or (LCase(runentry).Contains(LCase(appdatapath2))) Or (LCase(runentry).Contains(LCase(userprofile2))) Or (LCase(runentry).Contains(LCase(windowspath))) Then
                Dim item As New ListViewItemTemplate
                item.Alert = "Suspicious startup entry"
                item.Description = "HKCU\...\CurrentVersion\Run-> " & runentry
                Report.Items.Add(item)

                TextBox2.AppendText("HKCU\Software\...\CurrentVersion\Run-> " & runentry & ControlChars.CrLf)
                startitem = 1
            End If
        Next

        hkcustartglobal.Close()

        Dim hklmstartglobal32 As RegistryKey = Registry.LocalMachine.OpenSubKey("SOFTWARE\Wow6432Node\Microsoft\Windows\CurrentVersion\Run", False)

        ' The 32-bit view key exists only on 64-bit Windows, so it is skipped when it can't be
        ' opened.
        If Not (hklmstartglobal32 Is Nothing) Then
            hklmstartglobal32.GetValueNames()

            For i As Integer = 0 To UBound(hklmstartglobal32.GetValueNames(), 1)
                Dim runentry As Object = My.Computer.Registry.GetValue("HKEY_LOCAL_MACHINE\SOFTWARE\Wow6432Node\Microsoft\Windows\CurrentVersion\Run", hklmstartglobal32.GetValueNames()(i), Nothing)

                If (LCase(runentry).Contains(LCase(temppath))) Or (LCase(runentry).Contains(LCase(appdatapath))) Or (LCase(runentry).Contains(LCase(userprofile))) Or (LCase(runentry).Contains(LCase(temppath2))) Or (LCase(runentry).Contains(LCase(appdatapath2))) Or (LCase(runentry).Contains(LCase(userprofile2))) Or (LCase(runentry).Contains(LCase(windowspath))) Then
                    Dim item As New ListViewItemTemplate
                    item.Alert = "Suspicious startup entry"
                    item.Description = "HKLM\...\CurrentVersion\Run-> " & runentry
                    Report.Items.Add(item)

                    TextBox2.AppendText("HKLM\Software\Wow6432Node\...\CurrentVersion\Run-> " & runentry & ControlChars.CrLf)
                    startitem = 1
                End If
            Next

            hklmstartglobal32.Close()
        End If

        ' One flag for all three keys; each matching entry still gets its own Report line.
        Return startitem
    End Function


    ' Detect outdated applications with known exploitkit vulnerabilities 
    Public Function javaflashverCheck() As Integer
        ' Returns 1 if the plugin, the runtime, the runtime's family version or the PDF reader
        ' looks older than the thresholds set below.
        Dim suspappver As Integer = 0

        TextBox2.AppendText(ControlChars.CrLf & "==== Outdated applications ====" & ControlChars.CrLf)

        '** Flash - set here the current Flash Player version **
        Dim currFP As String = "11.7.700.169"
        '** Java - set here the current Java version **
        Dim currJ As String = "1.7"
        ' Up to 7u21 
        Dim currJ7 As String = "1.7.0_21"


        ' The 32-bit registry view is tried first, since on 64-bit Windows these 32-bit apps
        ' register under Wow6432Node.
        Dim ffvers As Object = My.Computer.Registry.GetValue("HKEY_LOCAL_MACHINE\SOFTWARE\Wow6432Node\Microsoft\Windows\CurrentVersion\Uninstall\Adobe Flash Player Plugin", "DisplayVersion", Nothing)
        Dim jvers As Object = My.Computer.Registry.GetValue("HKEY_LOCAL_MACHINE\SOFTWARE\Wow6432Node\JavaSoft\Java Runtime Environment", "CurrentVersion", Nothing)
        ' Check on 32 systems without Wow6432Node   
        If (ffvers = Nothing) And (jvers = Nothing) Then
            ' The native paths are used only when both 32-bit-view values are missing; if just one
            ' is present, the other is not retried natively.
            ffvers = My.Computer.Registry.GetValue("HKEY_LOCAL_MACHINE\SOFTWARE\Microsoft\Windows\CurrentVersion\Uninstall\Adobe Flash Player Plugin", "DisplayVersion", Nothing)
            jvers = My.Computer.Registry.GetValue("HKEY_LOCAL_MACHINE\SOFTWARE\JavaSoft\Java Runtime Environment", "CurrentVersion", Nothing)
        End If

        If (ffvers < currFP) And (ffvers <> Nothing) Then
            Dim item As New ListViewItemTemplate
            item.Alert = "Security risk"
            item.Description = "Outdated Flash Player version installed " & ffvers
            Report.Items.Add(item)

            TextBox2.AppendText("Outdated Flash Player version for Firefox, Safari & Opera installed " & ffvers & " --http://get2.adobe.com/flashplayer/" & ControlChars.CrLf)

            suspappver = 1
        End If

        ' Also a text comparison: a CurrentVersion of "1.6" sorts below "1.7" and is reported.
        If (jvers < currJ) And (jvers <> Nothing) Then
            Dim item As New ListViewItemTemplate
            item.Alert = "Security risk"
            item.Description = "Outdated Java version installed " & jvers
            Report.Items.Add(item)

            TextBox2.AppendText("Outdated Java version installed " & jvers & " --http://java.com/en/download/" & ControlChars.CrLf)
            suspappver = 1
        End If

        ' When CurrentVersion equals currJ, the family version is read under Wow6432Node first
        ' and then from the native path.
        If jvers = currJ Then
            ' Same lookup order as above: the 32-bit view first, then the native path only when
            ' nothing was found.
            Dim jvers7 As Object = My.Computer.Registry.GetValue("HKEY_LOCAL_MACHINE\SOFTWARE\Wow6432Node\JavaSoft\Java Runtime Environment", "Java7FamilyVersion", Nothing)
            If jvers7 = Nothing Then
                jvers7 = My.Computer.Registry.GetValue("HKEY_LOCAL_MACHINE\SOFTWARE\JavaSoft\Java Runtime Environment", "Java7FamilyVersion", Nothing)
            End If

            ' Text comparison against "1.7.0_21"; for example "1.7.0_17" sorts lower, since '1'
            ' comes before '2' at the first differing character.
            If jvers7 < currJ7 Then
                Dim item As New ListViewItemTemplate
                item.Alert = "Security risk"
                item.Description = "Outdated Java version installed " & jvers7
                Report.Items.Add(item)

                TextBox2.AppendText("Outdated Java version installed " & jvers7 & " --http://java.com/en/download/" & ControlChars.CrLf)
                suspappver = 1
            End If
        End If

        ' Check for Adobe Reader version keys in the registry
        Dim readerpath As RegistryKey
        ' The 64-bit OS test decides which single registry view is opened; the other view is not
        ' checked.
        If System.Environment.Is64BitOperatingSystem Then
            ' In a 64 bit system but reader is installed as a 32 bit app
            readerpath = Registry.LocalMachine.OpenSubKey("SOFTWARE\Wow6432Node\Adobe\Acrobat Reader", False)
        Else
            ' In a 32 bit sytem
            readerpath = Registry.LocalMachine.OpenSubKey("SOFTWARE\Adobe\Acrobat Reader", False)
        End If

        If Not (readerpath Is Nothing) Then
            Dim adoreader11 As RegistryKey = readerpath.OpenSubKey("11.0", False)
            Dim adoreader10 As RegistryKey = readerpath.OpenSubKey("10.0", False)

            ' Neither Reader 11.0 nor 10.0 is installed
            If (adoreader11 Is Nothing) And (adoreader10 Is Nothing) Then
                ' Reported only when the reader's base key exists but neither the 11.0 nor the
                ' 10.0 subkey is under it; with no base key there is no finding.
                Dim item As New ListViewItemTemplate
                item.Alert = "Security risk"
                item.Description = "Outdated Adobe Reader version detected"
                Report.Items.Add(item)

                TextBox2.AppendText("Outdated Adobe Reader version detected --http://get.adobe.com/reader/" & ControlChars.CrLf)
                suspappver = 1
            End If
        End If

        ' 1 if any of the version rules above fired.
        Return suspappver
    End Function


    ' Files of a folder and of its subfolders. A folder that can't be read, and what it holds, is
    ' left out, so one locked subfolder does not stop the scan.
    Public Function readablefilesList(ByVal folder As String) As List(Of String)
        ' Recurses depth first. A folder's own files are added before its subfolders are visited.
        Dim files As New List(Of String)
        Try
            ' If GetFiles throws, nothing from this folder is added; if only GetDirectories
            ' throws, the files already added are kept.
            files.AddRange(Directory.GetFiles(folder))
            For Each subfolder As String In Directory.GetDirectories(folder)
                ' Each recursive call has its own Catch, so an unreadable subfolder returns an
                ' empty or partial list and the loop goes on to its siblings.
                files.AddRange(readablefilesList(subfolder))
            Next
        Catch ex As UnauthorizedAccessException
        End Try
        ' Only UnauthorizedAccessException is caught; other IO errors reach the caller.
        Return files
    End Function


    ' Search for very big TEMP size and stray executables
    Public Function tempfilesCheck() As Integer
        ' Returns 1 only for the file count rule; small executables found in TEMP are logged but
        ' never change the result.
        Dim tempsize As Integer = 0

        TextBox2.AppendText(ControlChars.CrLf & "==== TEMP folder state and executables ====" & ControlChars.CrLf)

        ' Files in all readable subdirectories of TEMP are counted, and the alert needs more than 1500.
        Dim tempfiles As String() = readablefilesList(Environment.ExpandEnvironmentVariables("%TEMP%")).ToArray
        ' The count covers every readable file at any depth under %TEMP%, not just the top folder.
        TextBox2.AppendText("Total number of files in TEMP folder: " & tempfiles.Count & ControlChars.CrLf)

        ' More than 1500 is required; exactly 1500 files does not trigger the finding.
        If tempfiles.Count > 1500 Then
            Dim item As New ListViewItemTemplate
            item.Alert = "Security risk"
            item.Description = "There is a large number of files in the TEMP folder"
            Report.Items.Add(item)

            TextBox2.AppendText("For performance and security reasons you must empty the TEMP folder" & ControlChars.CrLf)
            tempsize = 1
        End If

        For Each suspexe As String In tempfiles
            Dim d As New FileInfo(suspexe)

            ' The extension test is case-sensitive, so ".EXE" files are not listed; files of
            ' 2,000,000 bytes or more are skipped as well.
            If (d.Extension = ".exe") And (d.Length < 2000000) Then
                ' filesize < 2mb
                TextBox2.AppendText("EXE in TEMP: " & suspexe & ControlChars.CrLf)
            End If
        Next


        ' Writes the END marker only when the extra lists are off; otherwise useraccountsList
        ' writes it last, so the log ends with END exactly once.
        If CheckBox1.IsChecked = False Then
            TextBox2.AppendText(ControlChars.CrLf & "____" & ControlChars.CrLf & "END")
        End If

        Return tempsize
    End Function


    ''' <summary>
    ''' Logs the ID, name and main-module path of each running process and returns 1; it reports no
    ''' finding.
    ''' </summary>
    Public Function runningprocessesList()

        TextBox2.AppendText(ControlChars.CrLf & "==== Additional Info: List of running processes ====" & ControlChars.CrLf)
        ' A snapshot; processes that exit before their module is read simply fall into the N/A
        ' branch.
        Dim allProSe As Process() = Process.GetProcesses

        For Each s As Process In allProSe
            Dim modulepath As String
            Try
                ' Reading MainModule throws for processes this process can't open, such as
                ' protected system processes or ones of a different bitness.
                modulepath = s.MainModule.FileName.ToString
            Catch ex As Exception
                modulepath = "N/A"
            End Try

            ' Processes whose path could not be read are left out of the log rather than listed
            ' with N/A.
            If modulepath <> "N/A" Then
                TextBox2.AppendText(s.Id.ToString & " - [" & s.ProcessName.ToString & "] - " & modulepath & ControlChars.CrLf)
            End If
        Next
        Return 1

    End Function

    ''' <summary>
    ''' Logs each scheduled task's name, command and last run time and returns 1. For OS version 6.0
    ''' and later it uses the Task Scheduler COM service; for earlier versions it lists .job files
    ''' under %WINDIR%\Tasks.
    ''' </summary>
    Public Function schedtasksList()

        TextBox2.AppendText(ControlChars.CrLf & "==== Additional Info: List of scheduled tasks ====" & ControlChars.CrLf)

        ' OSVersion is parsed as a Version, so any 6.x or later build takes the COM path.
        If New Version(My.Computer.Info.OSVersion) >= New Version(6, 0) Then
            ' Late-bound COM; connect with no arguments attaches to the local scheduler as the
            ' current user.
            Dim service = CreateObject("Schedule.Service")
            service.connect()
            Dim rootFolder = service.getfolder("\")
            ' Only tasks directly in the root folder are returned; tasks in subfolders are not
            ' listed.
            Dim taskCollection = rootFolder.GetTasks(0)
            Dim taskcount As Object = taskCollection.count

            If taskcount = 0 Then
            Else
                For Each uaTask In taskCollection
                    Dim uaxml As String = uaTask.XML
                    Dim i As Integer = 0
                    Dim j As Integer = 0
                    ' Locates the first Command element in the task's XML definition; tasks with
                    ' several actions show only the first.
                    i = uaxml.IndexOf("<Command>")
                    j = uaxml.IndexOf("</Command>")

                    Try
                        ' 9 is the length of "<Command>". If neither tag exists, i and j are -1,
                        ' so Substring(8, -9) throws and the text becomes "unidentified path".
                        uaxml = uaxml.Substring(i + 9, j - (i + 9))
                    Catch ex As Exception
                        uaxml = "unidentified path"
                    End Try
                    TextBox2.AppendText("Name: " & uaTask.Name & " - " & uaxml & " - (last run " & uaTask.LastRunTime & ")" & ControlChars.CrLf)
                Next

            End If

        Else
            Dim path_task As String = Environment.ExpandEnvironmentVariables("%WINDIR%\Tasks")
            ' The older path searches subfolders too and shows only each file's name and creation
            ' date, with no command.
            Dim drive_task As String() = Directory.GetFiles(path_task, "*.job", SearchOption.AllDirectories)

            For Each sysfile As String In drive_task
                Dim taskfile As New FileInfo(sysfile)

                TextBox2.AppendText("Name: " & sysfile & " - (created " & taskfile.CreationTime.Date & ")" & ControlChars.CrLf)
            Next
        End If

        Return 1
    End Function

    ''' <summary>
    ''' Logs files directly in system32 whose creation date is 30 or fewer days before now, and
    ''' returns 1.
    ''' </summary>
    Public Function lastcreatedfilesList()
        TextBox2.AppendText(ControlChars.CrLf & "==== Additional Info: List of system32 files created last 30 days ====" & ControlChars.CrLf)

        ' Only the top level of system32 is read; files in its subfolders are not listed.
        Dim drive_sys As String() = Directory.GetFiles(Environment.ExpandEnvironmentVariables("%WINDIR%\system32"), "*.*", SearchOption.TopDirectoryOnly)

        For Each sysfile As String In drive_sys
            Dim sysfileinfo As New FileInfo(sysfile)
            ' Subtracting the creation date at midnight from the current time means a file created
            ' yesterday at any hour shows Days = 1.
            Dim daysdif As System.TimeSpan = Date.Now.Subtract(sysfileinfo.CreationTime.Date)

            If daysdif.Days <= 30 Then
                TextBox2.AppendText(sysfileinfo.CreationTime.Date & " - " & sysfile & ControlChars.CrLf)
            End If
        Next
        Return 1
    End Function

    ''' <summary>
    ''' Logs local user accounts from WMI with their password-required and disabled flags, then
    ''' writes the END marker that closes the log when the extra lists are on.
    ''' </summary>
    Public Function useraccountsList()
        TextBox2.AppendText(ControlChars.CrLf & "==== Additional Info: List of user accounts ====" & ControlChars.CrLf)


        ' The same late-bound WMI query style as partitionCheck, here over user accounts.
        Dim objUserSet As SWbemObjectSet = GetObject("winmgmts:{impersonationLevel=impersonate}").InstancesOf("Win32_UserAccount")
        For Each objUser As SWbemObject In objUserSet
            ' Domain accounts that WMI also returns are skipped; only local ones are logged.
            If objUser.LocalAccount = True Then
                TextBox2.AppendText(objUser.Caption & "   [Requires Password:" & objUser.PasswordRequired & " - IsDisabled:" & objUser.Disabled & "]" & ControlChars.CrLf)
            End If
        Next

        ' Ends the log text; it runs only when CheckBox1 is ticked, which pairs with the END guard
        ' in tempfilesCheck.
        TextBox2.AppendText(ControlChars.CrLf & "____" & ControlChars.CrLf & "END")

        Return 1
    End Function


    ''' <summary>
    ''' Saves a header followed by the whole TextBox2 text to a timestamped file in the current
    ''' directory, and shows that name in TextBlock4.
    ''' </summary>
    Public Function createlogfile()
        ' The name joins day, month, year, hour and minute with no padding or separators, so two
        ' scans in the same minute use the same file.
        Dim logfile As String = "msilog_" & Now.Day.ToString & Now.Month.ToString & Now.Year.ToString & Now.Hour.ToString & Now.Minute.ToString & ".txt"

        ' Opened in append mode, so a name that already exists is extended rather than replaced.
        Dim systemlog As System.IO.StreamWriter = My.Computer.FileSystem.OpenTextFileWriter(logfile, True)
        systemlog.WriteLine("Malware Scene Investigator Log File")
        systemlog.WriteLine("Created: " & DateTime.Now & ControlChars.CrLf)
        systemlog.WriteLine("OS:   " & My.Computer.Info.OSFullName & " " & My.Computer.Info.OSVersion & " x64:" & Environment.Is64BitOperatingSystem)
        systemlog.WriteLine("User: " & WindowsIdentity.GetCurrent().Name & ControlChars.CrLf)
        systemlog.Close()
        ' The header writer must be closed first, because this call opens the same file again to
        ' append the log text after the header.
        My.Computer.FileSystem.WriteAllText(logfile, TextBox2.Text, True)

        TextBlock4.Text = "The following detailed log has been saved in a file as " & logfile
        Return 1
    End Function

    ' ==== Main function ====
    Private Sub Button1_Click(sender As Object, e As RoutedEventArgs) Handles Button1.Click
        ' Each check's 0/1 result is kept in its own variable, because the status light and the
        ' risk rating below weight them differently.
        Dim hostchangedetected As Integer
        Dim sysfileschange As Integer
        Dim autoruninffile As Integer
        Dim proxychangedetected As Integer
        Dim netactivedetected As Integer
        Dim activeconectiondetected As Integer
        Dim suspiciouspartition As Integer
        Dim servicestate As Integer
        Dim regitem As Integer
        Dim startitemfound As Integer
        Dim appoutdated As Integer
        Dim tempfilesstate As Integer

        ' Clearing both outputs first matters because every check only appends to them.
        Report.Items.Clear()
        TextBox2.Clear()

        ' Security checks
        hostchangedetected = hostsCheck()
        ' The order matters for the log: autoruninfCheck writes no header, so it must directly
        ' follow sysfilesCheck to appear under its section.
        sysfileschange = sysfilesCheck()
        autoruninffile = autoruninfCheck()
        proxychangedetected = proxyCheck()
        netactivedetected = netCheck()
        activeconectiondetected = portCheck()
        suspiciouspartition = partitionCheck()
        servicestate = servicesCheck()
        regitem = registryCheck()
        startitemfound = startupCheck()
        appoutdated = javaflashverCheck()
        tempfilesstate = tempfilesCheck()

        ' Additional info - detailed system analysis
        If CheckBox1.IsChecked = True Then
            ' Optional lists that add log detail only; their return values are ignored and they
            ' never affect the light or the rating.
            runningprocessesList()
            schedtasksList()
            lastcreatedfilesList()
            useraccountsList()
        End If

        ' Color code the overall infosec state   
        If (appoutdated = 1) Or (tempfilesstate = 1) Then
            ' The plugin/runtime and TEMP results alone give the orange light with an ATTENTION
            ' tooltip.
            Dim myBitmapImage As New BitmapImage(New Uri("/Images/led_orange.png", UriKind.Relative))
            Image2.Source = myBitmapImage
            Image2.ToolTip = "ATTENTION"
        Else
            Dim myBitmapImage As New BitmapImage(New Uri("/Images/led_green.png", UriKind.Relative))
            Image2.Source = myBitmapImage
            Image2.ToolTip = "OK"
        End If

        ' Any other check result also uses the orange image but sets the tooltip to ALERT,
        ' replacing ATTENTION when both apply.
        If (hostchangedetected = 1) Or (sysfileschange = 1) Or (autoruninffile = 1) Or (proxychangedetected = 1) Or (netactivedetected = 1) Or (activeconectiondetected = 1) Or (suspiciouspartition = 1) Or (servicestate = 1) Or (regitem = 1) Or (startitemfound = 1) Then
            Dim myBitmapImage As New BitmapImage(New Uri("/Images/led_orange.png", UriKind.Relative))
            Image2.Source = myBitmapImage
            Image2.ToolTip = "ALERT"
        End If

        ' The tooltip doubles as the overall state: OK means all twelve results were 0, and only
        ' then is the OK line added to the Report.
        If Image2.ToolTip = "OK" Then
            Dim item As New ListViewItemTemplate
            item.Alert = "OK"
            item.Description = "Nothing suspicious found. Check Log for more details."
            Report.Items.Add(item)
        End If

        ' Compute risk rating
        If CheckBox3.IsChecked = True Then
            Dim rating As Integer = 0
            ' Weights: 1 for the TEMP and outdated-app results, 4 for partitions and blacklisted
            ' connections, 2 for the rest, giving at most 26. For example, registry plus startup
            ' gives 2 + 2 = 4.
            rating = (1 * tempfilesstate) + (1 * appoutdated) + (2 * startitemfound) + (2 * regitem) + (2 * servicestate) + (4 * suspiciouspartition) + (4 * activeconectiondetected) + (2 * netactivedetected) + (2 * proxychangedetected) + (2 * autoruninffile) + (2 * sysfileschange) + (2 * hostchangedetected)

            ' The three ranges do not overlap: 0 to 2 is Low, 3 to 6 Medium, 7 or more High. The
            ' example total of 4 lands on Medium.
            If (rating <= 2) Then
                labelrisk.Content = "Risk Rating: Low"
                labelrisk.Background = Brushes.LightGreen
            End If

            If (rating > 2) And (rating <= 6) Then
                labelrisk.Content = "Risk Rating: Medium"
                labelrisk.Background = Brushes.Yellow
            End If

            If (rating > 6) Then
                labelrisk.Content = "Risk Rating: High"
                labelrisk.Background = Brushes.DarkOrange
            End If

        Else
            ' With CheckBox3 off, the label is reset so a rating from an earlier run is not left
            ' showing.
            labelrisk.Content = "Risk Rating: Not Available"
            labelrisk.Background = Brushes.Transparent
        End If

        ' Create log file
        createlogfile()

        ' The log is already saved when this modal message appears; the report tab is selected
        ' after the user dismisses it.
        MessageBox.Show("Scan finished and a Log file has been saved. The 'Report' tab will be opened now.", "Malware Scene Investigator", MessageBoxButton.OK, MessageBoxImage.Information)
        TabItem4.IsSelected = True
    End Sub

    ' ==== show info and basic os info ====
    Private Sub Window_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        ' Fills the info box once, when the window loads.
        TextBox1.Text = "OS: " & My.Computer.Info.OSFullName & " " & My.Computer.Info.OSVersion
        ' TotalPhysicalMemory is in bytes and 1073741824 is 2^30, so the figure is in GiB rounded
        ' to two places; 8589934592 bytes shows as 8.
        TextBox1.AppendText(ControlChars.CrLf & "Memory: " & Math.Round((My.Computer.Info.TotalPhysicalMemory / 1073741824), 2) & " GB")

        ' The role check uses the current process token, so without elevation the Administrators
        ' role is not active even for an admin user.
        Dim securityprincipal As WindowsPrincipal = New WindowsPrincipal(WindowsIdentity.GetCurrent())
        If securityprincipal.IsInRole(WindowsBuiltInRole.Administrator) Then
            TextBox1.AppendText(ControlChars.CrLf & "Admin rights: YES")
        Else
            TextBox1.AppendText(ControlChars.CrLf & "Admin rights: NO")
            ' Disabling the scan button means the checks only ever run with administrator rights.
            Button1.IsEnabled = False
        End If
    End Sub

End Class
End Namespace
