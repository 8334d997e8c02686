' Moves files between the local machine and an FTP archive whose base URL comes from the
' "arch_url_ftp" global setting, and opens archived documents for viewing. Each FTP method appends
' its path to that base URL, applies credentials through SetCredetials and sends one
' FtpWebRequest. A failure whose message contains "(550)" or "(530)" becomes a localized text,
' except that FileExists answers False for 550; other exceptions are rethrown. GetFile and
' SaveFile wrap DownloadFile and UploadFile, and MoveFile chains CopyFile and DeleteFile.
' ShowDocument checks metadata and read rights, then picks an FTP download or a network-share
' open. Option Compare Text makes every = and <> string test here case-insensitive.
Option Compare Text
Imports System.IO
Imports System.Net
Imports RKbaseCommon
Public Class FileTransferHelper
    ''' <summary>
    ''' Request timeout in milliseconds (15 seconds), set by every FTP method except CreateDir.
    ''' </summary>
    Private Const TIMEOUT As Integer = 15000
    ''' <summary>
    ''' Chunk size for every copy loop. A read that returns fewer bytes than this marks the end of
    ''' the source stream and ends the loop.
    ''' </summary>
    Private Const BUFFER_SIZE As Integer = 32768
    ''' <summary>
    ''' DownloadFile can also throw before its own Try, for example when WebRequest.Create rejects
    ''' the URL. Such failures reach this handler with their original message, so the same
    ''' (550)/(530) screening is applied here. Messages that DownloadFile already replaced pass
    ''' through unchanged unless their text holds one of those codes.
    ''' </summary>
    Public Shared Sub GetFile(ByVal remotePath As String, ByVal localPath As String)
        Try
            DownloadFile(remotePath, localPath)

        Catch ex As Exception
            Dim str As String = ex.Message
            If str.Contains("(550)") Then
                Throw New Exception(My.Resources.CustCommon.strFileNotExist)
            ElseIf str.Contains("(530)") Then
                Throw New Exception(My.Resources.CustCommon.strWrongUsePass)
            Else
                Throw ex
            End If

        End Try
    End Sub
    ''' <summary>
    ''' Upload counterpart of GetFile, with the same message screening around UploadFile.
    ''' </summary>
    Public Shared Sub SaveFile(ByVal remotePath As String, ByVal localPath As String)
        Try
            remotePath = remotePath.Replace("\", "/")
            UploadFile(remotePath, localPath)

        Catch ex As Exception
            Dim str As String = ex.Message
            If str.Contains("(550)") Then
                Throw New Exception(My.Resources.CustCommon.strFileNotExist)
            ElseIf str.Contains("(530)") Then
                Throw New Exception(My.Resources.CustCommon.strWrongUsePass)
            Else
                Throw ex
            End If

        End Try
    End Sub

    ''' <summary>
    ''' Streams the remote file into localPath in BUFFER_SIZE chunks. FileMode.Create makes a new
    ''' file or truncates an existing one.
    ''' </summary>
    Public Shared Sub DownloadFile(ByVal remotePath As String, ByVal localPath As String)
        remotePath = remotePath.Replace("\", "/")
        Dim response As FtpWebResponse

        ' The path is appended with no separator, so the slash between base URL and path has to
        ' come from one of the two.
        Dim ftpRequest As FtpWebRequest = WebRequest.Create(CommonRES.GlobalSettings("arch_url_ftp") + remotePath)
        ftpRequest.Timeout = TIMEOUT
        SetCredetials(ftpRequest)
        ftpRequest.Method = WebRequestMethods.Ftp.DownloadFile
        Dim ftpStream As Stream, br As BinaryReader, fs As FileStream, bw As BinaryWriter

        Try
            ' The connection, the login and the 550/530 replies all surface from GetResponse, so
            ' the local file is only created once the server has accepted the download.
            response = ftpRequest.GetResponse
            ftpStream = response.GetResponseStream
            br = New BinaryReader(ftpStream)
            fs = New FileStream(localPath, FileMode.Create, FileAccess.Write)
            bw = New BinaryWriter(fs)

            Dim bytes() As Byte
            Do
                ' ReadBytes returns fewer than BUFFER_SIZE bytes only at the end of the stream. A
                ' 70000-byte file reads 32768, 32768 and then 4464, and the short chunk stops the
                ' loop. A file of exactly 65536 bytes takes one more read, which returns and
                ' writes zero bytes.
                bytes = br.ReadBytes(BUFFER_SIZE)
                bw.Write(bytes)
            Loop While bytes.Length >= BUFFER_SIZE
        Catch ex As Exception
            If ex.Message.Contains("(550)") Then
                Throw New Exception(My.Resources.CustCommon.strFileNotExistUnavailable)
            ElseIf ex.Message.Contains("(530)") Then
                Throw New Exception(My.Resources.CustCommon.strWrongUsePass)
            Else
                Throw ex
            End If


        Finally
            ' The writer and the local file are closed before the network objects, so the local
            ' data is flushed first.
            If Not bw Is Nothing Then bw.Close()
            If Not fs Is Nothing Then fs.Close()

            If Not br Is Nothing Then ftpStream.Close()
            If Not ftpStream Is Nothing Then ftpStream.Close()
            If Not response Is Nothing Then response.Close()

        End Try
    End Sub
    ''' <summary>
    ''' The local file is opened with FileMode.Open before any FTP stream exists. A missing local
    ''' file therefore fails first, and since its message carries no FTP code it is rethrown as is.
    ''' </summary>
    Public Shared Sub UploadFile(ByVal remotePath As String, ByVal localPath As String)
        remotePath = remotePath.Replace("\", "/")
        Dim ftpRequest As FtpWebRequest = WebRequest.Create(CommonRES.GlobalSettings("arch_url_ftp") + remotePath)
        SetCredetials(ftpRequest)

        ftpRequest.Method = WebRequestMethods.Ftp.UploadFile
        ftpRequest.Timeout = TIMEOUT
        Dim ftpStream As Stream, br As BinaryReader, bw As BinaryWriter
        Try
            br = New BinaryReader(New FileStream(localPath, FileMode.Open))
            ' For an upload, GetRequestStream is where the connection and login happen, so a 530
            ' arises here.
            ftpStream = ftpRequest.GetRequestStream()
            bw = New BinaryWriter(ftpStream)

            Dim bytes() As Byte
            Do
                bytes = br.ReadBytes(BUFFER_SIZE)
                bw.Write(bytes)
            Loop While (bytes.Length >= BUFFER_SIZE)
        Catch ex As Exception
            If ex.Message.Contains("(550)") Then
                Throw New Exception(My.Resources.CustCommon.strFileNotExistUnavailable)
            ElseIf ex.Message.Contains("(530)") Then
                Throw New Exception(My.Resources.CustCommon.strWrongUsePass)
            Else
                Throw ex
            End If


        Finally
            ' No response object is fetched for an upload, so closing the request stream is the
            ' last step of the transfer.
            If Not br Is Nothing Then br.Close()
            If Not bw Is Nothing Then bw.Close()

            If Not ftpStream Is Nothing Then ftpStream.Close()

        End Try
    End Sub
    ''' <summary>
    ''' Copies between two archive paths by piping the source's download response straight into the
    ''' target's upload stream, with no local file. Paths that match after slash normalization,
    ''' compared case-insensitively, are skipped.
    ''' </summary>
    Public Shared Sub CopyFile(ByVal oldPath As String, ByVal newPath As String)
        oldPath = oldPath.Replace("\", "/")
        newPath = newPath.Replace("\", "/")
        If oldPath = newPath Then Exit Sub

        Dim response As FtpWebResponse = Nothing
        Dim ftp As FtpWebRequest = WebRequest.Create(CommonRES.GlobalSettings("arch_url_ftp") + oldPath)
        ftp.Method = WebRequestMethods.Ftp.DownloadFile
        ftp.Timeout = TIMEOUT
        Dim ftpCopy As FtpWebRequest = WebRequest.Create(CommonRES.GlobalSettings("arch_url_ftp") + newPath)
        ftpCopy.Method = WebRequestMethods.Ftp.UploadFile

        ftpCopy.Timeout = TIMEOUT
        SetCredetials(ftp)
        SetCredetials(ftpCopy)


        Dim b As Byte()
        Dim reader As BinaryReader
        Dim stream As Stream
        Dim writer As BinaryWriter
        Dim copyStream As Stream
        Try
            ' The source is opened before the target stream, so a missing source fails before
            ' anything is written at newPath.
            response = ftp.GetResponse()
            copyStream = ftpCopy.GetRequestStream()
            writer = New BinaryWriter(copyStream)
            stream = response.GetResponseStream()
            reader = New BinaryReader(stream)
            Do
                b = reader.ReadBytes(BUFFER_SIZE)
                writer.Write(b)
            Loop While (b.Length >= BUFFER_SIZE)
        Catch ex As Exception
            If ex.Message.Contains("(550)") Then
                Throw New Exception(My.Resources.CustCommon.strFileNotExistUnavailable)
            ElseIf ex.Message.Contains("(530)") Then
                Throw New Exception(My.Resources.CustCommon.strWrongUsePass)
            Else
                Throw ex
            End If


        Finally
            If Not writer Is Nothing Then writer.Close()
            If Not reader Is Nothing Then reader.Close()
            If Not copyStream Is Nothing Then copyStream.Close()
            If Not stream Is Nothing Then stream.Close()
            If Not response Is Nothing Then response.Close()
        End Try
    End Sub
    Public Shared Sub MoveFile(ByVal oldPath As String, ByVal newPath As String)
        ' The copy runs first. If it throws, the source is kept. If the delete fails, the file
        ' then exists in both places. A file moved onto its own path stays.
        CopyFile(oldPath, newPath)
        ' This uses the same normalization and case-insensitive test as CopyFile's early exit. For
        ' example, "Docs\a.pdf" and "docs/A.PDF" count as one path, so nothing is copied or
        ' deleted.
        If oldPath.Replace("\", "/") <> newPath.Replace("\", "/") Then DeleteFile(oldPath)
    End Sub
    Public Shared Sub DeleteFile(ByVal fileName As String)
        fileName = fileName.Replace("\", "/")
        Dim response As FtpWebResponse = Nothing
        Dim ftpRequest As FtpWebRequest = WebRequest.Create(CommonRES.GlobalSettings("arch_url_ftp") & fileName)
        ftpRequest.Timeout = TIMEOUT
        SetCredetials(ftpRequest)
        ftpRequest.Method = WebRequestMethods.Ftp.DeleteFile
        Try
            response = ftpRequest.GetResponse()

        Catch ex As Exception

            ' An FTP 550 reply means the action was not taken because the file is unavailable,
            ' whether it is missing or cannot be removed, hence the shared "not exist or
            ' unavailable" text.
            If ex.Message.Contains("(550)") Then
                Throw New Exception(My.Resources.CustCommon.strFileNotExistUnavailable)
            ElseIf ex.Message.Contains("(530)") Then
                Throw New Exception(My.Resources.CustCommon.strWrongUsePass)
            Else
                Throw ex
            End If


        Finally
            If Not response Is Nothing Then response.Close()
        End Try
    End Sub
    ''' <summary>
    ''' Every FTP method calls this after creating its request and before sending it, because
    ''' credentials and transfer options only count if set before the request goes out.
    ''' </summary>
    Private Shared Sub SetCredetials(ByRef ftpRequest As FtpWebRequest)
        ' All companies take the user and password from the "arch_usr" and "arch_psw" settings.
        ' A new request has no credentials to fill in, so they are set as a whole.
        ftpRequest.Credentials = New NetworkCredential(CommonRES.GetStr(CommonRES.GlobalSettings("arch_usr")), CommonRES.GetStr(CommonRES.GlobalSettings("arch_psw")))
        ' One company setting uses passive binary keep-alive transfers.
        If CommonRES.SettingStr("Company") = "telraria" Then
            ftpRequest.UsePassive = True
            ftpRequest.UseBinary = True
            ftpRequest.KeepAlive = True
            ftpRequest.Timeout = TIMEOUT

        End If
    End Sub
    ''' <summary>
    ''' Probes the file with a size request. Any successful reply means it exists, and a 550 means
    ''' False. The Return inside the Try still runs the Finally, so the response is closed in both
    ''' cases.
    ''' </summary>
    Public Shared Function FileExists(ByVal fileName As String) As Boolean
        fileName = fileName.Replace("\", "/")
        Dim ftpRequest As FtpWebRequest = WebRequest.Create(CommonRES.GlobalSettings("arch_url_ftp") + fileName)
        Dim response As FtpWebResponse = Nothing
        ftpRequest.Timeout = TIMEOUT
        SetCredetials(ftpRequest)

        ftpRequest.Method = WebRequestMethods.Ftp.GetFileSize
        Try
            response = ftpRequest.GetResponse()
            Return True
        Catch ex As Exception
            If ex.Message.Contains("(550)") Then
                Return False
            ElseIf ex.Message.Contains("(530)") Then
                Throw New Exception(My.Resources.CustCommon.strWrongUsePass)
            Else
                Throw ex
            End If
        Finally
            If Not response Is Nothing Then
                response.Close()
            End If
        End Try
    End Function
    Public Shared Sub DeleteDir(ByVal dirName As String)
        dirName = dirName.Replace("\", "/")
        Dim response As FtpWebResponse = Nothing
        Dim ftpRequest As FtpWebRequest = WebRequest.Create(CommonRES.GlobalSettings("arch_url_ftp") & dirName)
        ftpRequest.Timeout = TIMEOUT
        SetCredetials(ftpRequest)

        ftpRequest.Method = WebRequestMethods.Ftp.RemoveDirectory
        Try
            response = ftpRequest.GetResponse()

        Catch ex As Exception

            ' A 550 maps to the directory message, the same one CreateDir and Rename use.
            If ex.Message.Contains("(550)") Then
                Throw New Exception(My.Resources.CustCommon.strDirNotExistUnavailable)
            ElseIf ex.Message.Contains("(530)") Then
                Throw New Exception(My.Resources.CustCommon.strWrongUsePass)
            Else
                Throw ex
            End If


        Finally
            If Not response Is Nothing Then
                response.Close()
            End If


        End Try
    End Sub
    ''' <summary>
    ''' Sets no Timeout of its own, so the request keeps the FtpWebRequest default unless
    ''' SetCredetials applies TIMEOUT for the one company setting.
    ''' </summary>
    Public Shared Sub CreateDir(ByVal dirName As String)
        dirName = dirName.Replace("\", "/")
        Dim response As FtpWebResponse = Nothing
        Dim ftpRequest As FtpWebRequest = WebRequest.Create(CommonRES.GlobalSettings("arch_url_ftp") & dirName)
        SetCredetials(ftpRequest)

        ftpRequest.Method = WebRequestMethods.Ftp.MakeDirectory
        Try
            response = ftpRequest.GetResponse()

        Catch ex As Exception

            If ex.Message.Contains("(550)") Then
                Throw New Exception(My.Resources.CustCommon.strDirNotExistUnavailable)
            ElseIf ex.Message.Contains("(530)") Then
                Throw New Exception(My.Resources.CustCommon.strWrongUsePass)
            Else
                Throw ex
            End If


        Finally
            If Not response Is Nothing Then
                response.Close()
            End If


        End Try
    End Sub
    ''' <summary>
    ''' Unlike the other methods, this works with backslashes. newName gets one "..\" prefix for
    ''' each backslash-separated part of oldName beyond two.
    ''' </summary>
    Public Shared Sub Rename(ByVal oldName As String, ByVal newName As String)
        oldName = oldName.Replace("/", "\")
        newName = newName.Replace("/", "\")
        ' For example, "a/b/c.txt" splits into 3 parts, so Space(1) turns into "..\" and "new.txt"
        ' is sent as RenameTo "..\new.txt".
        newName = Space(oldName.Split("\").Length - 2).Replace(" ", "..\") + newName
        Dim response As FtpWebResponse = Nothing
        Dim ftpRequest As FtpWebRequest = WebRequest.Create(CommonRES.GlobalSettings("arch_url_ftp") & oldName)
        ftpRequest.Timeout = TIMEOUT
        SetCredetials(ftpRequest)
        ftpRequest.Method = WebRequestMethods.Ftp.Rename
        ftpRequest.RenameTo = newName
        Try
            response = ftpRequest.GetResponse()

        Catch ex As Exception

            If ex.Message.Contains("(550)") Then
                Throw New Exception(My.Resources.CustCommon.strDirNotExistUnavailable)
            ElseIf ex.Message.Contains("(530)") Then
                Throw New Exception(My.Resources.CustCommon.strWrongUsePass)
            Else
                Throw ex
            End If


        Finally
            If Not response Is Nothing Then
                response.Close()
            End If


        End Try
    End Sub

    ''' <summary>
    ''' Looks up the document's stored file name and folder, rejects a document with no saved file,
    ''' and requires the user's Read right on that folder. Two Company settings skip the rights
    ''' check through the empty If branch.
    ''' </summary>
    Public Shared Sub ShowDocument(ByVal docID As Integer, ByVal userID As Integer)
        Dim remoteFile As String
        Dim folderID As Integer
        Dim remoteRelativeToRoot As Boolean = False
        Dim remoteFolder As String = ""

        Dim dt As DataTable
        dt = CommonDAL.GetDocumentMetaData(docID)
        If dt.Rows.Count = 0 Then Throw New Exception(My.Resources.CustCommon.strDocNotExists)

        remoteFile = dt.Rows(0).Item("Hyperlink").ToString()
        folderID = CommonRES.GetInt(dt.Rows(0).Item("FolderID"))

        If remoteFile = "" Then Throw New Exception(My.Resources.CustCommon.strNotSavedFile)
        Dim dt2 = CommonDAL.GetUserRights(userID, folderID)
        If CommonRES.InList(CommonRES.SettingStr("Company"), {"lorrobex", "dravovex"}) Then
        ElseIf dt2.Rows.Count = 0 OrElse dt2.Rows(0).Item("Read").ToString <> "Y" Then
            Throw New Exception(My.Resources.CustCommon.strNoRightsDoc)
        End If

        CommonDAL.GetDocFolderRemoteInfo(folderID, remoteFolder, remoteRelativeToRoot)
        ' Folders flagged relative-to-root are opened directly under the "arch_remote_path" share.
        ' All others are downloaded over FTP into a temp file.
        If remoteRelativeToRoot Then
            ShowRemoteDocument(remoteFile, remoteFolder)
        Else
            ShowLocalDocument(remoteFile, remoteFolder)
        End If
    End Sub

    ''' <summary>
    ''' Downloads into a temp folder beside the executable under a random name that keeps the
    ''' original extension, so Process.Start opens it with the program registered for that file
    ''' type.
    ''' </summary>
    Private Shared Sub ShowLocalDocument(ByVal remoteFile As String, ByVal remoteFolder As String)

        Dim strFolder As String = My.Application.Info.DirectoryPath & "\temp\"
        Directory.CreateDirectory(strFolder)

        Dim localFileT As String = strFolder & Path.GetRandomFileName() & Path.GetExtension(remoteFile)
        ' For example, folder "docs\inv" and file "a.pdf" become "docs\inv\a.pdf", then
        ' "docs/inv/a.pdf" for the FTP URL.
        remoteFile = Path.Combine(remoteFolder, remoteFile)
        remoteFile = remoteFile.Replace("\", "/")

        ' GetFile's exceptions are not caught here and reach the caller with their own message.
        ' Only a failure to open the file is replaced by the could-not-open text.
        GetFile(remoteFile, localFileT)

        Try
            Threading.Thread.Sleep(500)
            Process.Start(localFileT)
        Catch ex As Exception
            Throw New Exception(My.Resources.CustCommon.strCouldNotOpenFile)
        End Try

    End Sub

    ''' <summary>
    ''' Opens the file straight from the network share after connecting to it with "net use" and the
    ''' share credentials from the global settings. A failure in either step surfaces as the
    ''' could-not-open message.
    ''' </summary>
    Private Shared Sub ShowRemoteDocument(ByVal remoteFile As String, ByVal remoteFolder As String)

        remoteFile = Path.Combine(CommonRES.GlobalSettings("arch_remote_path"), remoteFolder, remoteFile)
        remoteFile = remoteFile.Replace("/", "\")

        Try
            Dim arch_remote_path As String = CommonRES.GlobalSettings("arch_remote_path")
            ' TrimEnd removes every trailing backslash, not just the last one.
            If arch_remote_path.EndsWith("\") Then arch_remote_path = arch_remote_path.TrimEnd("\")

            Dim cmd = "net use """ & arch_remote_path & """ /user:""" & CommonRES.GlobalSettings("arch_remote_usr") & """ """ & CommonRES.GlobalSettings("arch_remote_psw") & """"
            ' The command runs hidden and is waited on for up to 2000 ms. Process.Start follows
            ' whether or not the command has finished by then.
            Shell(cmd, AppWinStyle.Hide, True, 2000)
            Process.Start(remoteFile)
        Catch ex As Exception
            Throw New Exception(My.Resources.CustCommon.strCouldNotOpenFile)
        End Try
    End Sub
End Class
