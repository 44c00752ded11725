Partial Public Class FormReader
    Partial Public Class clsFileListBox
        ''' <summary>
        ''' Result of the last remote-folder (FTP, Dropbox) command; FTP_Err starts at Success (0),
        ''' and FTP_ShowError turns each value into its message.
        ''' </summary>
        Friend Enum enFTPerror As Integer
            Success = 0
            UserAborted
            NetworkNotAvailable
            ServerNotFound
            ServerNotResponding
            ConnectionError
            FTPconnectionLost
            LoginFailed
            LoginWithParamFailed
            AccessDenied
            NoDataConn
            Busy
            UnknownError
            FolderNotFound
            BadFolderName
            FolderAlreadyExists
            CreateFolderFailed
            ListFolderFailed
            ChangeFolderFailed
            DeleteFolderFailed
            CopyFolderFailed
            CopyFileFailed
            CopyFilesFailed
            DeleteFileFailed
            RenameFailed
            DownloadFailed
            UploadFailed
            NotEnoughFreeSpace
            InvalidDestination
        End Enum
    End Class
End Class
