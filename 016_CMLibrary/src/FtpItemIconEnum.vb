''' <summary>
''' Five icon states for FTP tree items: closed and opened folders and links, and plain files.
''' </summary>
Public Enum FtpItemIconEnum
    ClosedFolder
    OpenedFolder
    File
    ClosedLink
    OpenedLink
End Enum
