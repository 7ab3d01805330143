Namespace DiskSector
''' <summary>
''' Builds Windows device I/O control codes for volume and file-system requests (logical-to-physical
''' mapping, volume bitmap, retrieval pointers, file move) by packing device type, access, function
''' number and transfer method into one 32-bit value.
''' </summary>
Friend Class FSConstants

    Private Const FILE_DEVICE_FILE_SYSTEM As UInt32 = &H9
    Private Const IOCTL_VOLUME_BASE As UInt32 = &H56
    Private Const METHOD_NEITHER As UInt32 = 3
    Private Const METHOD_BUFFERED As UInt32 = 0
    Private Const FILE_ANY_ACCESS As UInt32 = 0
    Private Const FILE_SPECIAL_ACCESS As UInt32 = (FILE_ANY_ACCESS)


    Private Shared Function CTL_CODE(DeviceType As UInt32, [Function] As UInt32, Method As UInt32, Access As UInt32) As UInt32
        ' Bits 16 and up hold the device type, bits 14–15 the access, bits 2–13 the function and
        ' bits 0–1 the method; for example, 9, 27 and method 3 give &H90000 Or &H6C Or 3 =
        ' &H9006F.
        Return ((DeviceType << 16) Or (Access << 14) Or ([Function] << 2) Or Method)
    End Function

    Public Shared IOCTL_VOLUME_LOGICAL_TO_PHYSICAL As UInt32 = CTL_CODE(IOCTL_VOLUME_BASE, 8, METHOD_BUFFERED, FILE_ANY_ACCESS)
    Public Shared FSCTL_GET_VOLUME_BITMAP As UInt32 = CTL_CODE(FILE_DEVICE_FILE_SYSTEM, 27, METHOD_NEITHER, FILE_ANY_ACCESS)
    Public Shared FSCTL_GET_RETRIEVAL_POINTERS As UInt32 = CTL_CODE(FILE_DEVICE_FILE_SYSTEM, 28, METHOD_NEITHER, FILE_ANY_ACCESS)
    ''' <summary>
    ''' FILE_SPECIAL_ACCESS equals FILE_ANY_ACCESS, so the access bits here are zero.
    ''' </summary>
    Public Shared FSCTL_MOVE_FILE As UInt32 = CTL_CODE(FILE_DEVICE_FILE_SYSTEM, 29, METHOD_BUFFERED, FILE_SPECIAL_ACCESS)
End Class

End Namespace
