Imports System.Runtime.InteropServices

Namespace ExcelMerge
Public Class PhysicalDrive
#Region "   WIN32 API definitions"
    ' Constants
    Private Const GENERIC_READ As Integer = &H80000000
    Private Const GENERIC_WRITE As Integer = &H40000000
    Private Const FILE_SHARE_READ As Integer = &H1
    Private Const FILE_SHARE_WRITE As Integer = &H2
    Private Const OPEN_EXISTING As Integer = &H3
    Private Const INVALID_HANDLE_VALUE As Integer = &HFFFFFFFF
    Private Const DFP_GET_VERSION As Integer = &H74080
    Private Const IDE_ATAPI_IDENTIFY As Integer = &HA1     '  Returns ID sector for ATAPI.
    Private Const IDE_ATA_IDENTIFY As Integer = &HEC       '  Returns ID sector for ATA.
    Private Const IDENTIFY_BUFFER_SIZE As Integer = 512
    Private Const DFP_RECEIVE_DRIVE_DATA As Integer = &H7C088

    ' Structures for Win32 API calls
    Friend Structure GETVERSIONOUTPARAMS
        Dim bVersion As Byte    ' Binary driver version.
        Dim bRevision As Byte   ' Binary driver revision.
        Dim bReserved As Byte   ' Not used.
        Dim bIDEDeviceMap As Byte ' Bit map of IDE devices.
        Dim fCapabilities As Integer  ' Bit mask of driver capabilities.
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=4)> Dim dwReserved() As Integer ' For future use.
    End Structure

    Friend Structure IDEREGS
        Dim bFeaturesReg As Byte       ' Used for specifying SMART "commands".
        Dim bSectorCountReg As Byte        ' IDE sector count register
        Dim bSectorNumberReg As Byte       ' IDE sector number register
        Dim bCylLowReg As Byte             ' IDE low order cylinder value
        Dim bCylHighReg As Byte        ' IDE high order cylinder value
        Dim bDriveHeadReg As Byte          ' IDE drive/head register
        Dim bCommandReg As Byte            ' Actual IDE command.
        Dim bReserved As Byte          ' reserved for future use.  Must be zero.
    End Structure

    Friend Structure SENDCMDINPARAMS
        Dim cBufferSize As Integer             ' Buffer size in bytes
        Dim irDriveRegs As IDEREGS         ' Structure with drive register values.
        Dim bDriveNumber As Byte           ' Physical drive number to send command to (0,1,2,3).
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=3)> Dim bReserved() As Byte    ' Bytes reserved
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=4)> Dim dwReserved() As Integer    ' DWords reseved
        Dim bBuffer As Byte    ' Input buffer.
    End Structure

    Friend Structure DRIVERSTATUS
        Dim bDriverError As Byte            ' Error code from driver, or 0 if no error.
        Dim bIDEStatus As Byte              ' Contents of IDE Error register.  Only valid when bDriverError is SMART_IDE_ERROR.
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=2)> Dim bReserved() As Byte     ' Reserved for future expansion.
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=2)> Dim dwReserved() As Integer ' Reserved for future expansion.
    End Structure

    Friend Structure SENDCMDOUTPARAMS
        Dim cBufferSize As Integer ' Size of bBuffer in bytes
        Dim DriverStatus As DRIVERSTATUS  ' Driver status structure.
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=512 + 1)> Dim bBuffer() As Byte ' Buffer of arbitrary length in which to store the data read from the  drive.
    End Structure

    Friend Structure IDSECTOR
        Dim wGenConfig As Short
        Dim wNumCyls As Short
        Dim wReserved As Short
        Dim wNumHeads As Short
        Dim wBytesPerTrack As Short
        Dim wBytesPerSector As Short
        Dim wSectorsPerTrack As Short
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=3)> Dim wVendorUnique() As Short
        <MarshalAs(UnmanagedType.ByValTStr, SizeConst:=20)> Dim sSerialNumber As String
        Dim wBufferType As Short
        Dim wBufferSize As Short
        Dim wECCSize As Short
        <MarshalAs(UnmanagedType.ByValTStr, SizeConst:=8)> Dim sFirmwareRev As String
        <MarshalAs(UnmanagedType.ByValTStr, SizeConst:=40)> Dim sModelNumber As String
        Dim wMoreVendorUnique As Short
        Dim wDoubleWordIO As Short
        Dim wCapabilities As Short
        Dim wReserved1 As Short
        Dim wPIOTiming As Short
        Dim wDMATiming As Short
        Dim wBS As Short
        Dim wNumCurrentCyls As Short
        Dim wNumCurrentHeads As Short
        Dim wNumCurrentSectorsPerTrack As Short
        Dim ulCurrentSectorCapacity As Integer
        Dim wMultSectorStuff As Short
        Dim ulTotalAddressableSectors As Integer
        Dim wSingleWordDMA As Short
        Dim wMultiWordDMA As Short
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=128)> Dim bReserved() As Byte
    End Structure

    Friend Structure SRB_IO_CONTROL
        Dim HeaderLength As Integer
        <MarshalAs(UnmanagedType.ByValTStr, SizeConst:=8)> Dim Signature As String
        Dim Timeout As Integer
        Dim ControlCode As Integer
        Dim ReturnCode As Integer
        Dim Length As Integer
    End Structure

    ' Win32 API function calls
    <DllImport("kernel32.dll", SetLastError:=True)> Private Shared Function CloseHandle(ByVal hObject As Int32) As Int32
    End Function
    <DllImport("kernel32.dll")> Private Shared Function DeviceIoControl( _
       ByVal hDevice As Integer, _
       ByVal dwIoControlCode As Integer, _
       ByRef lpInBuffer As SENDCMDINPARAMS, _
       ByVal nInBufferSize As Integer, _
       ByRef lpOutBuffer As SENDCMDOUTPARAMS, _
       ByVal nOutBufferSize As Integer, _
       ByRef lpbytesReturned As Integer, _
       ByVal lpOverlapped As Integer) As Integer
    End Function
    <DllImport("kernel32.dll")> Private Shared Function DeviceIoControl( _
       ByVal hDevice As Integer, _
       ByVal dwIoControlCode As Integer, _
       ByVal lpInBuffer As Integer, _
       ByVal nInBufferSize As Integer, _
       ByRef lpOutBuffer As GETVERSIONOUTPARAMS, _
       ByVal nOutBufferSize As Integer, _
       ByRef lpbytesReturned As Integer, _
       ByVal lpOverlapped As Integer) As Integer
    End Function
    <DllImport("kernel32.dll")> Private Shared Function CreateFile( _
       ByVal lpFileName As String, _
       ByVal dwDesiredAccess As Integer, _
       ByVal dwShareMode As Integer, _
       ByVal lpSecurityAttributes As Integer, _
       ByVal dwCreationDisposition As Integer, _
       ByVal dwFlagsAndAttributes As Integer, _
       ByVal hTemplateFile As Integer) As Integer
    End Function
#End Region

    Public Sub New()
    End Sub
    Public Shared Function GetSerialNumber(ByVal id As Byte) As String
        ' Get the 0..3 serial number.
        Dim osinfo As OperatingSystem = Environment.OSVersion
        If osinfo.Platform <> PlatformID.Win32NT Then
            Throw New NotSupportedException("仅支持2000/XP/2003")
        End If
        If osinfo.Version.Major < 5 Then
            Throw New NotSupportedException("仅支持2000/XP/2003")
        End If
        Return Read(id)
    End Function

    Public Shared Function getcpuid() As String
        Dim processorid As String
        Dim oquery As System.Management.ManagementObjectSearcher = New System.Management.ManagementObjectSearcher("SELECT * FROM Win32_Processor")
        For Each moitem As System.Management.ManagementObject In oquery.Get
            processorid = CStr(moitem("ProcessorId"))
        Next
        getcpuid = processorid
    End Function

    Private Shared Function Read(ByVal drive As Byte) As String
        Dim pHandle As Integer
        Dim cbBytesReturned As Integer
        Dim drivefileName As String = "\\.\PhysicalDrive" & drive.ToString

        ' Get disks driver version.
        ' 1. Open the file.
        pHandle = CreateFile(drivefileName,
           GENERIC_READ Or GENERIC_WRITE,
           FILE_SHARE_READ Or FILE_SHARE_WRITE,
           0,
           OPEN_EXISTING,
           0, 0)

        ' If the handle is valid, try to get the serial number.
        If pHandle <> INVALID_HANDLE_VALUE Then

            Dim serialNumber As System.Text.StringBuilder
            Dim j As Integer
            ' 2. Get the version.
            Dim oVersionOutParams As New GETVERSIONOUTPARAMS
            cbBytesReturned = 0
            If DeviceIoControl(pHandle,
                              DFP_GET_VERSION,
                              0, 0,
                              oVersionOutParams,
                              Marshal.SizeOf(oVersionOutParams),
                              cbBytesReturned, 0) Then

                If oVersionOutParams.bIDEDeviceMap > 0 Then
                    Dim bIDCmd As Byte
                    bIDCmd = CByte(IIf((((oVersionOutParams.bIDEDeviceMap >> (drive And &H7))) And &H10) <> 0, IDE_ATAPI_IDENTIFY, IDE_ATA_IDENTIFY))

                    Dim oIDESector As New IDSECTOR
                    Dim oSendCmdInParams As New SENDCMDINPARAMS
                    Dim oSendCmdOutParams As New SENDCMDOUTPARAMS

                    ' Now, get the ID sector for all IDE devices in the system.
                    ' If the device is an ATAPI device use the IDE_ATAPI_IDENTIFY command,
                    ' otherwise use the IDE_ATA_IDENTIFY command
                    oSendCmdInParams.cBufferSize = IDENTIFY_BUFFER_SIZE
                    oSendCmdInParams.bDriveNumber = drive
                    oSendCmdInParams.irDriveRegs.bFeaturesReg = 0
                    oSendCmdInParams.irDriveRegs.bSectorCountReg = 1
                    oSendCmdInParams.irDriveRegs.bCylLowReg = 0
                    oSendCmdInParams.irDriveRegs.bCylHighReg = 0
                    oSendCmdInParams.irDriveRegs.bDriveHeadReg = CByte(&HA0 Or (((drive And 1) << 4)))
                    oSendCmdInParams.irDriveRegs.bCommandReg = bIDCmd
                    ' 3. perform the ID sector command.
                    If DeviceIoControl(pHandle,
                                      DFP_RECEIVE_DRIVE_DATA,
                                      oSendCmdInParams,
                                      Marshal.SizeOf(oSendCmdInParams),
                                      oSendCmdOutParams,
                                      Marshal.SizeOf(oSendCmdOutParams),
                                      cbBytesReturned, 0) Then

                        ' 4. Identify sector data is returned.
                        ' 5. Work out the serial number in a string.
                        ' The serial number in ASCII is in the id sector from byte 20 to 39.
                        ' Each ASCII character is stored in reverse order. Swap each pair.
                        serialNumber = New System.Text.StringBuilder
                        For j = 20 To 38 Step 2
                            serialNumber.Append(ChrW(oSendCmdOutParams.bBuffer(j + 1)))
                            serialNumber.Append(ChrW(oSendCmdOutParams.bBuffer(j)))
                        Next

                        ' 6. Close the handle and return the serial number.
                        CloseHandle(pHandle)
                        Return serialNumber.ToString.Trim

                    End If
                End If

            End If

        End If
        ' Error. Tidy up and return zero.
        CloseHandle(pHandle)
        Return ""
    End Function

    Public Shared Function EnumNetworkAdapters() As String
        Dim macstr As String
        Dim macs As System.Management.ManagementObjectSearcher = New System.Management.ManagementObjectSearcher("SELECT * FROM Win32_NetworkAdapterConfiguration")
        For Each mac As System.Management.ManagementObject In macs.Get
            If CBool(mac("IPEnabled")) Then
                macstr += mac("MACAddress")
            End If
        Next
        EnumNetworkAdapters = macstr
    End Function
End Class
End Namespace
