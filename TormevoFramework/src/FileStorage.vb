' Moves bytes between disk files and a machine-scoped isolated store, which every store operation
' reaches through GetIsolatedStorageFile. The import methods write under a timestamp name from
' GetUniqeFileName and return a full disk path, built from the store's RootDirectory read through
' reflection. The Local methods accept either a disk path or a store-relative path and try the
' disk first. Cleanup deletes a store folder's files, and for any file that fails it asks Windows
' through MoveFileEx to delete it at the next restart.
Imports System.IO
Imports System.IO.IsolatedStorage
Imports System.Reflection
Imports System.Runtime.InteropServices
Imports System.Runtime.Serialization.Formatters.Binary
Imports System.Windows.Forms
Imports System.Windows.Interop
Public Class FileStorage
    ''' <summary>
    ''' These are bit flags that may be combined with Or; this class passes only the
    ''' delay-until-reboot flag.
    ''' </summary>
    Enum MoveFileFlags As Integer
        MOVEFILE_REPLACE_EXISTING = &H1
        MOVEFILE_COPY_ALLOWED = &H2
        MOVEFILE_DELAY_UNTIL_REBOOT = &H4
        MOVEFILE_WRITE_THROUGH = &H8
    End Enum

    ''' <summary>
    ''' With a null target and the delay-until-reboot flag, Windows deletes the source at the next
    ''' restart instead of moving it.
    ''' </summary>
    <DllImport("kernel32.dll", EntryPoint:="MoveFileEx", CharSet:=CharSet.Unicode, SetLastError:=True)>
    Public Shared Function MoveFileEx(lpExistingFileName As String, lpNewFileName As String, dwFlags As MoveFileFlags) As Boolean
    End Function

    ''' <summary>
    ''' Copies a disk file into the root of the store, always as a BinaryFormatter-serialized byte
    ''' array whatever the extension, and returns the full disk path of the copy. On an
    ''' IsolatedStorageException the partial copy is deleted and an empty string is returned; other
    ''' exceptions propagate to the caller.
    ''' </summary>
    Public Function ImportFiletoIsolatedStorage(ByVal filePath As String) As String
        Dim NewFilePath As String
        Dim isoStoreFile As IsolatedStorageFile
        isoStoreFile = GetIsolatedStorageFile()
        Dim FileExt As String
        FileExt = System.IO.Path.GetExtension(filePath)
        Dim uniqueFileName As String
        uniqueFileName = GetUniqeFileName(FileExt)
        ' The target stream is opened before the Try, so a failure while creating it is not caught
        ' here.
        Dim newfle As New IsolatedStorageFileStream(uniqueFileName, FileMode.Create, FileAccess.ReadWrite, isoStoreFile)

        Dim fInfo As FileInfo = New FileInfo(filePath)
        Dim fLen As Long = fInfo.Length
        ' The buffer is sized from the file length, so an empty file gives a zero-length array,
        ' and a file above Integer.MaxValue bytes makes CInt throw.
        Dim buff(CInt(fLen) - 1) As Byte
        Try

            Dim currFle As New FileStream(filePath, FileMode.Open, FileAccess.Read)
            currFle.Read(buff, 0, buff.Length)

            Dim bfor As New BinaryFormatter
            bfor.Serialize(newfle, buff)

            currFle.Close()
            newfle.Close()
            ' The returned path is the store's root directory, read by reflection with non-public
            ' flags included, with the unique name appended as is.
            Dim propInfo As PropertyInfo = isoStoreFile.GetType().GetProperty("RootDirectory", BindingFlags.NonPublic Or BindingFlags.Public Or BindingFlags.Instance Or BindingFlags.GetProperty)
            NewFilePath = propInfo.GetValue(isoStoreFile, Nothing).ToString & uniqueFileName
        Catch ex As IsolatedStorageException
            If newfle IsNot Nothing Then
                newfle.Close()
                isoStoreFile.DeleteFile(uniqueFileName)
                newfle = Nothing
            End If
            NewFilePath = String.Empty
        End Try
        Return NewFilePath
    End Function
    ''' <summary>
    ''' Concatenates the local year, month, day, hour, minute, second and millisecond, each
    ''' zero-padded, then appends the extension unchanged. Two calls within the same millisecond
    ''' therefore produce the same name.
    ''' </summary>
    Public Function GetUniqeFileName(ByVal FileExt As String) As String

        Dim fileName As String = CStr(Today.Year) & Today.Month.ToString.PadLeft(2, "0"c) & Today.Day.ToString.PadLeft(2, "0"c)
        fileName = fileName & Now.Hour.ToString.PadLeft(2, "0"c) & Now.Minute.ToString.PadLeft(2, "0"c) & Now.Second.ToString.PadLeft(2, "0"c) & Now.Millisecond.ToString.PadLeft(3, "0"c)
        fileName = fileName & FileExt
        Return fileName
    End Function
    ''' <summary>
    ''' Opens a save dialog at the desktop with the given name suggested. The path is returned only
    ''' when the user confirms and the chosen name ends with the given extension, compared
    ''' case-sensitively. Cancelling or choosing a different ending returns an empty string, as does
    ''' any exception, after a beep.
    ''' </summary>
    Public Shared Function SavetoSelectedFileLocation(ByVal fileext As String, ByVal filename As String, ByVal title As String) As String
        Try
            Dim desktopFolder As String = Environment.GetFolderPath(Environment.SpecialFolder.DesktopDirectory)
            Dim saveFile As New SaveFileDialog
            With saveFile
                .DefaultExt = fileext
                .FileName = IO.Path.Combine(desktopFolder, filename)
                .Filter = fileext & "All files (*.*)|*.*"
                .FilterIndex = 1
                .OverwritePrompt = True
                .Title = title

            End With
            If saveFile.ShowDialog() = DialogResult.OK Then
                If saveFile.FileName.EndsWith(fileext) Then Return saveFile.FileName

            End If
        Catch ex As Exception
            Beep()
        End Try
        Return String.Empty
    End Function
    Public Shared Function IsImageExtension(ByVal _FileExt As String) As Boolean
        ' Prefixing String.Empty turns Nothing into an empty string, and GetExtension accepts a
        ' full path or a dotted extension. So photo.JPG gives .JPG and matches after ToUpper,
        ' while png without a dot yields no extension and returns False.
        _FileExt = System.IO.Path.GetExtension(String.Empty & _FileExt)
        Select Case _FileExt.ToUpper
            Case ".BMP", ".JPG", ".JPEG", ".TIF", ".TIFF", ".PNG", ".GIF"
                Return True
            Case Else

        End Select
        Return False
    End Function
    Public Shared Function IsBinaryExtension(ByVal _FileExt As String) As Boolean
        _FileExt = System.IO.Path.GetExtension(String.Empty & _FileExt)
        ' Every image extension counts as binary, and the list below adds document and archive
        ' types.
        If FileStorage.IsImageExtension(_FileExt) = True Then Return True
        Select Case _FileExt.ToUpper
            Case ".DOC", ".DOCX", ".XLS", ".XLSX", ".XPS", ".ZIP", ".PDF"
                Return True
            Case Else

        End Select
        Return False
    End Function
    ''' <summary>
    ''' Writes into the "Tormevo" subfolder, creating it first if needed. Binary extensions are
    ''' written raw; any other extension is written as a serialized array. A Nothing buffer still
    ''' creates an empty file and returns its path.
    ''' </summary>
    Public Overloads Function ImportBytesToIsolatedStorageFile(ByVal _Buffer() As Byte, ByVal _FileExt As String) As String
        Dim NewFilePath As String
        Dim isoStoreFile As IsolatedStorageFile
        isoStoreFile = GetIsolatedStorageFile()
        ' The subfolder must exist before a stream can be created inside it.
        If isoStoreFile.DirectoryExists("Tormevo") = False Then isoStoreFile.CreateDirectory("Tormevo")
        Dim uniqueFileName As String
        uniqueFileName = GetUniqeFileName(_FileExt)
        uniqueFileName = System.IO.Path.Combine("Tormevo", uniqueFileName)
        ' The stream is opened before the Try, so a failure while creating it escapes to the
        ' caller.
        Dim newfle As IsolatedStorageFileStream = New IsolatedStorageFileStream(uniqueFileName, FileMode.Create, FileAccess.ReadWrite, isoStoreFile)

        Try

            If _Buffer IsNot Nothing Then
                If FileStorage.IsBinaryExtension(_FileExt) = True Then

                    newfle.Write(_Buffer, 0, _Buffer.Count)
                Else
                    Dim bfor As New BinaryFormatter
                    bfor.Serialize(newfle, _Buffer, Nothing)
                End If
            End If
            newfle.Close()
            Dim propInfo As PropertyInfo = isoStoreFile.GetType().GetProperty("RootDirectory", BindingFlags.NonPublic Or BindingFlags.Public Or BindingFlags.Instance Or BindingFlags.GetProperty)
            NewFilePath = propInfo.GetValue(isoStoreFile, Nothing).ToString & uniqueFileName
        Catch ex As IsolatedStorageException
            If newfle IsNot Nothing Then
                newfle.Close()
                isoStoreFile.DeleteFile(uniqueFileName)
                newfle = Nothing
            End If

            NewFilePath = String.Empty
        End Try
        Return NewFilePath
    End Function
    ''' <summary>
    ''' Deletes each file directly inside the given store folder, leaving any subfolders and the
    ''' folder itself in place; if the folder does not exist, nothing happens.
    ''' </summary>
    Public Shared Sub DeleteFilesInUserStoreForAssemblyFiles(Optional _Folder As String = "Tormevo")
        Dim IsoFle As IsolatedStorageFile = GetIsolatedStorageFile()
        Dim pth As String = String.Format("{0}/*", _Folder)
        If IsoFle.DirectoryExists(_Folder) = True Then
            ' GetFileNames returns bare names without the folder, so each path is rebuilt before
            ' use.
            Dim filenames() As String = IsoFle.GetFileNames(pth)
            For Each fle As String In filenames
                Try
                    Dim pFle As String = String.Format("{0}/{1}", _Folder, fle)
                    If IsoFle.FileExists(pFle) Then IsoFle.DeleteFile(pFle)
                Catch ex As System.IO.IsolatedStorage.IsolatedStorageException
                    Dim failedFle As String = String.Format("{0}/{1}", _Folder, fle)
                    If IsoFle.FileExists(failedFle) Then
                        ' A file that cannot be deleted now is scheduled for deletion at restart,
                        ' using its full disk path built from RootDirectory and the
                        ' folder-relative name.
                        Dim propInfo As PropertyInfo = IsoFle.GetType().GetProperty("RootDirectory", BindingFlags.NonPublic Or BindingFlags.Public Or BindingFlags.Instance Or BindingFlags.GetProperty)
                        Dim delfle As String = IO.Path.Combine(propInfo.GetValue(IsoFle, Nothing).ToString(), failedFle)
                        MoveFileEx(delfle, Nothing, MoveFileFlags.MOVEFILE_DELAY_UNTIL_REBOOT)
                    End If
                End Try

            Next
        End If

    End Sub
    ''' <summary>
    ''' Reads a whole disk file and throws ArgumentNullException for a null or empty path. Any other
    ''' failure returns Nothing instead of throwing, including a missing file or a length too large
    ''' for Convert.ToInt32.
    ''' </summary>
    Public Shared Function ReadFile(ByVal FilePath As String) As Byte()

        Dim imageBytes As Byte() = Nothing
        If String.IsNullOrEmpty(FilePath) Then
            Throw New ArgumentNullException("File Name Cannot be Null or Empty", "ImageFilePath")
        End If
        Try
            Dim inputFileLngth As Long
            Dim finfo As FileInfo = New FileInfo(FilePath)
            inputFileLngth = finfo.Length

            Dim inputStrem As New FileStream(FilePath, FileMode.Open, FileAccess.Read)
            Dim bnreader As New BinaryReader(inputStrem)
            imageBytes = bnreader.ReadBytes(Convert.ToInt32(inputFileLngth))
            inputStrem.Close()
            inputStrem.Dispose()
            bnreader.Close()
            Return imageBytes
        Catch ex As Exception
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' Every store operation here goes through this method, so all of them share one machine-wide
    ''' store. It is scoped to the application when hosted in a browser and to the assembly
    ''' otherwise.
    ''' </summary>
    Public Shared Function GetIsolatedStorageFile() As IsolatedStorageFile
        If BrowserInteropHelper.IsBrowserHosted Then
            Return IsolatedStorageFile.GetMachineStoreForApplication()
        Else
            Return IsolatedStorageFile.GetMachineStoreForAssembly()
        End If
    End Function
    ''' <summary>
    ''' A disk file is checked first, and the same string is then tried as a path relative to the
    ''' store root.
    ''' </summary>
    Public Shared Function LocalFileExists(ByVal FilePath As String) As Boolean
        If IO.File.Exists(FilePath) Then
            Return True
        Else
            Dim ISOFle As IsolatedStorageFile = GetIsolatedStorageFile()
            If ISOFle.FileExists(FilePath) Then

                Return True
            Else
                Return False
            End If


        End If
    End Function
    ''' <summary>
    ''' Uses the same disk-then-store lookup as LocalFileExists; a path found in neither place, or
    ''' any read error, returns Nothing.
    ''' </summary>
    Public Shared Function ReadLocalFile(ByVal FilePath As String) As Byte()

        If IO.File.Exists(FilePath) Then
            Try
                Return IO.File.ReadAllBytes(FilePath)
            Catch
                Return Nothing
            End Try
        Else
            Dim ISOFle As IsolatedStorageFile = GetIsolatedStorageFile()
            If ISOFle.FileExists(FilePath) Then
                Try
                    Using fle = ISOFle.OpenFile(FilePath, FileMode.Open, FileAccess.Read)
                        Using stream = New MemoryStream()
                            fle.CopyTo(stream)
                            stream.Seek(0, SeekOrigin.Begin)
                            Return stream.ToArray()
                        End Using
                    End Using

                Catch
                    Return Nothing
                End Try
            Else
                Return Nothing
            End If
        End If
    End Function

    ''' <summary>
    ''' Deletes from the disk when the path exists there and from the store otherwise; returns True
    ''' only when a file was found and deleted.
    ''' </summary>
    Public Shared Function DeleteLocalFile(ByVal filePath As String) As Boolean

        If IO.File.Exists(filePath) Then
            Try
                IO.File.Delete(filePath)
                Return True
            Catch
                Return False
            End Try
        Else
            Dim isoStore As IsolatedStorageFile = GetIsolatedStorageFile()
            If isoStore.FileExists(filePath) Then
                Try
                    isoStore.DeleteFile(filePath)
                    Return True
                Catch
                    Return False
                End Try
            Else
                Return False
            End If
        End If
    End Function
    ''' <summary>
    ''' The target is always a disk file, while the source may be on disk or in the store. The
    ''' target is deleted first so that OpenOrCreate cannot keep trailing bytes from a longer old
    ''' file. An unreadable or empty source leaves an empty target; the result is whether the source
    ''' was read and copied.
    ''' </summary>
    Public Shared Function CopyToLocalFile(ByVal sourceFilePath As String, ByVal outputFilePath As String) As Boolean
        DeleteLocalFile(outputFilePath)
        Using fle = IO.File.Open(outputFilePath, FileMode.OpenOrCreate, FileAccess.Write)
            Dim data() As Byte = ReadLocalFile(sourceFilePath)
            If data IsNot Nothing AndAlso data.Any Then
                fle.Write(data, 0, data.Length)
            End If
            ' A readable but empty source still returns True.
            Return data IsNot Nothing
        End Using
    End Function
    ''' <summary>
    ''' Writes into the store at a store-relative path, and Nothing or an empty array leaves any
    ''' existing file untouched. The old file is removed first so that OpenOrCreate cannot keep
    ''' trailing bytes from a longer one.
    ''' </summary>
    Public Shared Sub SaveToStoredFile(ByVal outputFilePath As String, ByVal Data() As Byte)
        If Data IsNot Nothing AndAlso Data.Any Then
            FileStorage.DeleteLocalFile(outputFilePath)
            Dim isoStore As IsolatedStorageFile = GetIsolatedStorageFile()
            Using fle = isoStore.OpenFile(outputFilePath, FileMode.OpenOrCreate, FileAccess.Write)
                fle.Write(Data, 0, Data.Length)
            End Using
        End If
    End Sub
End Class
