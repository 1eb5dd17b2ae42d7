' Manages a password-protected zip archive of XSD files grouped into version subfolders, stored as
' entries like "V5030/scl.xsd". The constructor copies the bank file into a temp folder, and all
' work is done on that copy; ApplyChanges copies it back over the original. On disk the copy
' carries a header and every byte XORed: OpenBank strips this before opening the zip, and
' CloseBank reapplies it after closing. Calls therefore run New, then OpenBank (or CreateBlankBank
' first), then queries or edits, then CloseBank or Dispose. Dispose also deletes the temp folder.
Imports System.IO
Imports ICSharpCode.SharpZipLib.Zip
Imports CommonsLib

Public Class cSchema
    Implements IDisposable

    ''' <summary>
    ''' The same password is applied when creating a blank bank and when opening one, so both must
    ''' use this constant.
    ''' </summary>
    Private Const SCL_BANK_PW As String = "SCL_BANK_PASSWORD_PLACEHOLDER"

    ''' <summary>
    ''' Every byte after the header is XORed with this value. Applying XOR twice restores a byte,
    ''' which is why EncryptBank and DecryptBank share the constant.
    ''' </summary>
    Private Const PRIVACY_BYTE As Byte = &H11

    ''' <summary>
    ''' Marker written in front of the XORed content; DecryptBank transforms a file only when its
    ''' first bytes equal this array.
    ''' </summary>
    Dim header() As Byte = {&H53, &H43, &H4C, &H20, &H42, &H41, &H4E, &H4B}

    ''' <summary>
    ''' Path of the working copy inside the temp folder; every operation except ApplyChanges reads
    ''' and writes this file, not originalBank.
    ''' </summary>
    Dim SCLBank As String = String.Empty
    Dim tempFolderForSCLBank As String = String.Empty
    Dim originalBank As String = String.Empty

    ''' <summary>
    ''' The open archive over the decoded working copy. Nothing means closed, and every "No SCL Bank
    ''' open" check relies on that.
    ''' </summary>
    Dim zipper As ZipFile = Nothing

    Public Const SCHEMAS_PATH As String = "\Schemas\"
    Public Const SCL_SCHEMA_BANK_FILE As String = "SCL_Bank.bin"
    Public Const SCL_SCHEMA_BANK_FILE_ED2 As String = "SCL_Bank_Ed2.bin"

    Public Const SCHEMA_VERSION_UNKNOWN As String = "Unknown"

    Public Const SCL_SCHEMA_FILE As String = "scl.xsd"

    ''' <summary>
    ''' When the original file does not exist, the temp folder is not created and nothing is copied.
    ''' OpenBank then throws until CreateBlankBank has built a bank.
    ''' </summary>
    Public Sub New(ByVal bankFilename As String)

        originalBank = bankFilename

        tempFolderForSCLBank = PathUtils.GetUniqueTempFolder
        SCLBank = Path.Combine(tempFolderForSCLBank, "SCLBank.bin")

        If File.Exists(originalBank) Then
            Directory.CreateDirectory(tempFolderForSCLBank)
            File.Copy(originalBank, SCLBank)
        Else
            ' nothing to do yet...
        End If

    End Sub

    ''' <summary>
    ''' Closes any open bank, wipes and recreates the temp folder, then builds an empty
    ''' password-protected zip at the working path and XORs it into the on-disk form OpenBank
    ''' expects. Any exception is swallowed, so a failure is not reported here.
    ''' </summary>
    Public Sub CreateBlankBank()
        Try

            CloseBank()

            If Directory.Exists(tempFolderForSCLBank) Then Directory.Delete(tempFolderForSCLBank, True)
            Directory.CreateDirectory(tempFolderForSCLBank)

            Dim zipper As New FastZip()
            zipper.Password = SCL_BANK_PW

            ' The source folder was emptied just above and the search is not recursive, so the
            ' archive is created with no entries.
            zipper.CreateZip(SCLBank, Path.GetDirectoryName(SCLBank), False, "FIND_NOTHING")

            EncryptBank(SCLBank)

        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Decodes the working copy in place and opens it as a zip. If a bank is already open the call
    ''' does nothing. From here until CloseBank, the file on disk is a plain zip.
    ''' </summary>
    Public Sub OpenBank()
        If Not File.Exists(SCLBank) Then Throw New Exception("SCL Bank file not found...")

        If zipper Is Nothing Then
            Dim fileEncrypted As Boolean = False
            Try
                ' First try to decrypt it with new encryption 
                fileEncrypted = DecryptBank(SCLBank)

                zipper = New ZipFile(SCLBank, Nothing)
                zipper.Password = SCL_BANK_PW
            Catch ex As Exception
                ' A failure on a file without the header, or while decoding, gives this
                ' message.
                If Not fileEncrypted Then
                    Throw New Exception("SCL Bank could not be decrypted")
                Else
                    ' Reached when decoding succeeded but opening the zip failed. The original
                    ' message is kept, but the exception type and inner details are not.
                    Throw New Exception(ex.Message)
                End If
            End Try
        End If
    End Sub

    ''' <summary>
    ''' The zip must be closed first so its file handle is released before EncryptBank deletes and
    ''' replaces the file. Resetting zipper makes the next OpenBank decode again. Calling this when
    ''' no bank is open does nothing.
    ''' </summary>
    Public Sub CloseBank()
        If Not zipper Is Nothing Then
            zipper.Close()
            EncryptBank(SCLBank)
            zipper = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Closing first puts the working copy back into its encoded form before it overwrites the
    ''' original, and the bank is reopened afterwards. If access is denied, the exception leaves the
    ''' bank closed, because OpenBank is never reached.
    ''' </summary>
    Public Sub ApplyChanges()
        CloseBank()

        Try
            File.Copy(SCLBank, originalBank, True)
        Catch ex As System.UnauthorizedAccessException
            Throw New Exception(String.Format(My.Resources.ERROR_ACCESS_TO_PATH_DENIED, originalBank))
        End Try

        OpenBank()
    End Sub

    ''' <summary>
    ''' Each entry name has both separator kinds replaced by sparator, is then split on backslash,
    ''' and its first segment is compared to bankItem, so a whole version folder is removed. For
    ''' example, "V1/scl.xsd" with sparator "\" becomes "V1\scl.xsd", whose first segment is "V1".
    ''' With any other sparator, the whole name is compared.
    ''' </summary>
    Public Sub DeleteFromBank(ByVal bankItem As String, ByVal sparator As String)
        If zipper Is Nothing Then Throw New Exception("No SCL Bank open...")

        Dim toBeDeleted As New ArrayList

        ' Matches are collected first so the archive is not modified while it is being enumerated.
        ' The update is committed only when at least one entry matched.
        For Each I As ZipEntry In zipper
            If I.Name.Replace("\", sparator).Replace("/", sparator).Split("\")(0) = bankItem Then
                toBeDeleted.Add(I)
            End If
        Next

        If toBeDeleted.Count > 0 Then
            zipper.BeginUpdate()
            For Each I As ZipEntry In toBeDeleted
                zipper.Delete(I)
            Next
            zipper.CommitUpdate()
        End If
    End Sub

    ''' <summary>
    ''' The folder's own name must pass the version check. The name transform is rooted at the
    ''' parent directory, so C:\x\V1\scl.xsd is stored as "V1/scl.xsd". That is the two-level layout
    ''' SchemaVersions and FindSchemaFilesInBank look for. Only .xsd files directly inside the
    ''' folder are added.
    ''' </summary>
    Public Sub AddToBank(ByVal subfolder As String)
        If zipper Is Nothing Then Throw New Exception("No SCL Bank open...")
        If Not IsSchemaVersionValid(Path.GetFileName(subfolder)) Then Throw New Exception("Invalid Schema version passed...")

        zipper.NameTransform = New ZipNameTransform(Path.GetDirectoryName(subfolder))
        zipper.BeginUpdate()

        ' Add all XSD files in a Schema version
        Dim files As IO.FileInfo() = My.Computer.FileSystem.GetDirectoryInfo(subfolder).GetFiles("*.xsd")
        For Each foundFile As FileInfo In files
            zipper.Add(foundFile.FullName)
        Next

        zipper.CommitUpdate()
    End Sub

    Public Function IsSchemaVersionValid(ByVal subfolder As String) As Boolean
        Return cRegExpressions.IsVersionString(subfolder)
    End Function

    ''' <summary>
    ''' Each matching entry is written to destFolder under its bare file name, overwriting any
    ''' existing file, so destFolder must already exist.
    ''' </summary>
    Public Sub Extract(ByVal srcSubfolder As String, ByVal destFolder As String)
        If zipper Is Nothing Then Throw New Exception("No SCL Bank open...")

        Dim files As ZipEntry() = FindSchemaFilesInBank(srcSubfolder)

        For Each file As ZipEntry In files
            Using unzipper As ICSharpCode.SharpZipLib.Zip.Compression.Streams.InflaterInputStream = zipper.GetInputStream(file)
                Using destStream As FileStream = New FileStream(Path.Combine(destFolder, Path.GetFileName(file.Name)), FileMode.Create)
                    ' In VB, buf(2048) holds 2049 bytes. The loop copies until Read returns 0, and
                    ' that final zero-length write has no effect.
                    Dim buf(2048) As Byte
                    Dim blen As Integer = 0
                    Do
                        blen = unzipper.Read(buf, 0, buf.Length)
                        destStream.Write(buf, 0, blen)
                    Loop Until blen = 0
                    destStream.Flush()
                    destStream.Close()
                End Using
            End Using
        Next

    End Sub

    ''' <summary>
    ''' Edition 1 or 2 selects the bank file. With any other edition binPath stays Nothing,
    ''' File.Exists returns False, nothing is copied, and OpenBank throws "not found". The result is
    ''' a new temp folder holding the newest version's files, or an empty string when the bank has
    ''' no version folders. Using removes the bank's temp folder, but the extraction folder remains
    ''' for the caller.
    ''' </summary>
    Public Shared Function ExtractLatestSchema(ByVal edition As Integer, ByVal appPath As String) As String
        ' Added to extract only the most recent Schema
        Dim latestJaguarSchema As String = String.Empty

        Dim schemaPath As String = appPath & cSchema.SCHEMAS_PATH
        Dim binPath As String = Nothing
        If edition = 1 Then
            binPath = Path.Combine(schemaPath, cSchema.SCL_SCHEMA_BANK_FILE)
        ElseIf edition = 2 Then
            binPath = Path.Combine(schemaPath, cSchema.SCL_SCHEMA_BANK_FILE_ED2)
        End If
        Using schema As New cSchema(binPath)
            schema.OpenBank()

            Dim LatestSchemaVersion As String = schema.LatestSchemaVersion
            If String.IsNullOrEmpty(LatestSchemaVersion) Then
                LatestSchemaVersion = cSchema.SCHEMA_VERSION_UNKNOWN
            Else
                ' Then extract latest version
                latestJaguarSchema = PathUtils.GetUniqueTempFolder
                Directory.CreateDirectory(latestJaguarSchema)
                schema.Extract(LatestSchemaVersion, latestJaguarSchema)
            End If
            schema.CloseBank()
        End Using

        Return latestJaguarSchema
    End Function

    ''' <summary>
    ''' Returns the working copy's path in the temp folder, not the original bank path.
    ''' </summary>
    Public ReadOnly Property BankFilename As String
        Get
            Return SCLBank
        End Get
    End Property

    Public ReadOnly Property BankExists As Boolean
        Get
            Return File.Exists(SCLBank)
        End Get
    End Property

    ''' <summary>
    ''' Builds an array of clones of every entry, growing it by one element per entry.
    ''' </summary>
    Public ReadOnly Property AllFilesEntries() As ZipEntry()
        Get
            Dim allEntries As ZipEntry() = {}

            If zipper Is Nothing Then Throw New Exception("No SCL Bank open...")

            For Each zEntry As ZipEntry In zipper
                Dim s As Integer = allEntries.Length
                Array.Resize(allEntries, s + 1)
                allEntries(s) = zEntry.Clone
            Next

            Return allEntries
        End Get
    End Property

    ''' <summary>
    ''' Both separator kinds in each entry name are converted to the platform separator before an
    ''' exact, case-sensitive comparison. On Windows, "V1/scl.xsd" therefore matches "V1\scl.xsd".
    ''' Returns the live entry rather than a clone, or Nothing when no entry matches.
    ''' </summary>
    Default Public ReadOnly Property FileEntryDetails(ByVal Filename As String) As ZipEntry
        Get
            If zipper Is Nothing Then Throw New Exception("No SCL Bank open...")

            For Each zEntry As ZipEntry In zipper
                If zEntry.Name.Replace("\", Path.DirectorySeparatorChar).Replace("/", Path.DirectorySeparatorChar).Equals(Filename) Then
                    Return zEntry
                End If
            Next

            Return Nothing
        End Get
    End Property

    ''' <summary>
    ''' Only entries exactly two segments deep, split on either slash, count. Each first segment is
    ''' added once, in archive order, and root-level or deeper entries are ignored. For example,
    ''' "V5024-0092/scl.xsd" contributes "V5024-0092".
    ''' </summary>
    Public ReadOnly Property SchemaVersions() As String()
        Get
            Dim schemas() As String = {}
            If zipper Is Nothing Then Throw New Exception("No SCL Bank open...")

            For Each zEntry As ZipEntry In zipper
                Dim tmpArray() As String = zEntry.Name.Split("\"c, "/"c)
                If tmpArray.Length = 2 Then
                    ' Expected
                    Dim canAdd As Boolean = True
                    For Each item As String In schemas
                        If item.Equals(tmpArray(0)) Then
                            ' Already present
                            canAdd = False
                            Exit For
                        End If
                    Next
                    If canAdd Then
                        Dim i As Integer = schemas.Length
                        Array.Resize(schemas, i + 1)
                        schemas(i) = tmpArray(0)
                    End If
                End If
            Next

            Return schemas
        End Get
    End Property

    ''' <summary>
    ''' Returns names as stored in the archive, including the folder prefix, such as "V1/scl.xsd".
    ''' </summary>
    Public ReadOnly Property SchemaFiles(ByVal schema As String) As String()
        Get
            If zipper Is Nothing Then Throw New Exception("No SCL Bank open...")

            Dim fileNames() As String = {}

            For Each I As ZipEntry In FindSchemaFilesInBank(schema)
                Dim J As Integer = fileNames.Length
                Array.Resize(fileNames, J + 1)
                fileNames(J) = I.Name
            Next

            Return fileNames
        End Get
    End Property

    ''' <summary>
    ''' Adds up the entries' uncompressed sizes. The Long sizes are summed into an Integer, so a
    ''' total above Integer.MaxValue throws an overflow exception.
    ''' </summary>
    Public ReadOnly Property SchemaSize(ByVal schema As String) As Integer
        Get
            If zipper Is Nothing Then Throw New Exception("No SCL Bank open...")

            Dim zipEntries() As ZipEntry = FindSchemaFilesInBank(schema)
            Dim totalSize As Integer = 0

            For Each zEntry As ZipEntry In zipEntries
                totalSize += zEntry.Size
            Next

            Return totalSize
        End Get
    End Property

    ''' <summary>
    ''' True when at least one file sits directly inside the given version folder.
    ''' </summary>
    Public ReadOnly Property SchemaExists(ByVal schema As String) As Boolean
        Get
            Return SchemaFiles(schema).Length > 0
        End Get
    End Property

    ''' <summary>
    ''' GetSchemaVersions rebuilds its numbers from SchemaVersions, so index Ind refers to the same
    ''' folder in both arrays. The loop keeps the first strictly greatest number. For folders
    ''' "V5024-0092" and "V5030", the numbers are 5024 and 5030, and "V5030" is returned. If no
    ''' number exceeds 0, the first folder is returned; with no folders, the result is an empty
    ''' string.
    ''' </summary>
    Public ReadOnly Property LatestSchemaVersion() As String
        Get
            Dim Latest_version_file As String
            Dim Latest_version_number As Double = 0
            Dim Latest_version_number_index As Integer = 0

            ' Get all SCL files available
            Dim Sub_folder_version_repository() As String = SchemaVersions
            Dim Sub_folder_numbers() As Double = GetSchemaVersions()

            For Ind = 0 To Sub_folder_numbers.GetUpperBound(0)

                If Sub_folder_numbers(Ind) > Latest_version_number Then
                    Latest_version_number = Sub_folder_numbers(Ind)
                    Latest_version_number_index = Ind
                End If
            Next

            If Sub_folder_version_repository.Length = 0 Then
                Latest_version_file = String.Empty
            Else
                Latest_version_file = Sub_folder_version_repository(Latest_version_number_index)
            End If

            Return Latest_version_file
        End Get
    End Property

    ''' <summary>
    ''' The current version's number is its text after the first character, cut at the first dash if
    ''' any. The result is the folder with the largest number strictly below it, or an empty string.
    ''' With current "V5030" and bank folders "V5024-0092" and "V5030", the result is "V5024-0092".
    ''' </summary>
    Public ReadOnly Property PreviousSchemaVersion(ByVal currentSchemaVersion As String) As String
        Get
            ' For a currentSchemaVersion, find an older one
            Dim Previous_version_file As String
            Dim Previous_version_number As Double = 0
            Dim Previous_version_number_index As Integer = -1
            Dim Sub_folder_version_number As Double

            If currentSchemaVersion.Contains("-") Then
                ' then it is a length 2 string,
                ' do dome trimming before splitting it
                '               V5024-0092-0030-0030-0031
                '
                Dim Splitted_string() As String = currentSchemaVersion.Remove(0, 1).Split("-")
                ' The loop body runs once and takes element 0; it accepts any number of dash
                ' parts, whereas GetSchemaVersions requires exactly two.
                For i = 0 To Splitted_string.Length - 1
                    ' the major number you need
                    Sub_folder_version_number = Splitted_string(0)
                    Exit For
                Next
            Else
                ' then it is one complete string
                Sub_folder_version_number = currentSchemaVersion.Remove(0, 1)
            End If

            ' Get all SCL files available
            Dim Sub_folder_version_repository() As String = SchemaVersions
            Dim Sub_folder_numbers() As Double = GetSchemaVersions()

            For Ind = 0 To Sub_folder_numbers.GetUpperBound(0)
                If Sub_folder_numbers(Ind) > Previous_version_number AndAlso
                        Sub_folder_numbers(Ind) < Sub_folder_version_number Then
                    Previous_version_number = Sub_folder_numbers(Ind)
                    Previous_version_number_index = Ind
                End If
            Next

            If Previous_version_number_index = -1 Then
                Previous_version_file = String.Empty
            Else
                Previous_version_file = Sub_folder_version_repository(Previous_version_number_index)
            End If

            Return Previous_version_file
        End Get
    End Property

    ''' <summary>
    ''' Writes the header followed by every byte XORed into a fresh temp file, then deletes the
    ''' source and moves the temp file into its place. Each call adds a header, so it must only run
    ''' on a decoded file; CloseBank and CreateBlankBank each call it once per decode.
    ''' </summary>
    Private Sub EncryptBank(ByVal pathToBank As String)
        Dim newDBFile As String = Path.GetTempFileName
        Dim sourceFile As BinaryReader = New BinaryReader(New FileStream(pathToBank, FileMode.Open))
        Dim destFile As BinaryWriter = New BinaryWriter(New FileStream(newDBFile, FileMode.OpenOrCreate))

        ' Add header (to check if encrypted)
        destFile.Write(header)
        ' Do the encryption
        While sourceFile.BaseStream.Position < sourceFile.BaseStream.Length
            Dim currentByte As Byte = sourceFile.ReadByte()
            currentByte = currentByte Xor PRIVACY_BYTE
            destFile.Write(currentByte)
        End While

        sourceFile.Close()
        destFile.Close()

        File.Delete(pathToBank)
        File.Move(newDBFile, pathToBank)
    End Sub

    ''' <summary>
    ''' Reads header-length bytes and compares them with the marker. On a match, the remaining bytes
    ''' are XORed into a temp file that replaces the original, and the function returns True.
    ''' Otherwise the temp file is deleted and the bank is left as it was. A file shorter than the
    ''' header yields a shorter array, which fails the length check.
    ''' </summary>
    Private Function DecryptBank(ByVal pathToBank As String) As Boolean
        Dim newDBFile As String = Path.GetTempFileName
        Dim sourceFile As BinaryReader = New BinaryReader(New FileStream(pathToBank, FileMode.Open))
        Dim destFile As BinaryWriter = New BinaryWriter(New FileStream(newDBFile, FileMode.OpenOrCreate))
        Dim currentHeader() As Byte = sourceFile.ReadBytes(header.Length)

        If CompareBytes(currentHeader, header) Then
            ' across de header
            While sourceFile.BaseStream.Position < sourceFile.BaseStream.Length
                Dim currentByte As Byte = sourceFile.ReadByte()
                currentByte = currentByte Xor PRIVACY_BYTE
                destFile.Write(currentByte)
            End While

            sourceFile.Close()
            destFile.Close()

            File.Delete(pathToBank)
            File.Move(newDBFile, pathToBank)

            Return True
        Else
            sourceFile.Close()
            destFile.Close()
            File.Delete(newDBFile)
            Return False ' not encrypted
        End If
    End Function

    ''' <summary>
    ''' Two Nothing arrays count as equal, and exactly one Nothing counts as unequal. Otherwise the
    ''' arrays must have the same length and match element by element.
    ''' </summary>
    Private Function CompareBytes(ByVal arr1() As Byte, ByVal arr2() As Byte) As Boolean

        If arr1 Is Nothing AndAlso arr2 Is Nothing Then
            Return True
        ElseIf arr1 Is Nothing Or arr2 Is Nothing Then
            Return False
        ElseIf arr1.Length <> arr2.Length Then
            Return False
        Else

            For i As Integer = 0 To arr1.Length - 1
                If arr1(i) <> arr2(i) Then
                    Return False
                End If
            Next

        End If

        Return True
    End Function

    ''' <summary>
    ''' Collects clones of entries exactly two segments deep under the given folder. Only forward
    ''' slash is treated as a separator here, whereas SchemaVersions also splits on backslash.
    ''' Callers must have checked that a bank is open.
    ''' </summary>
    Private Function FindSchemaFilesInBank(ByVal Folder As String) As ZipEntry()
        Dim foundFiles As ZipEntry() = {}
        Dim splitArray() As String
        Dim lastFolder As String = String.Empty

        For Each zEntry As ZipEntry In zipper
            splitArray = zEntry.Name.Split("/")

            If splitArray.Length = 2 AndAlso splitArray(0) = Folder Then
                Dim i As Integer = foundFiles.Length
                Array.Resize(foundFiles, i + 1)
                foundFiles(i) = zEntry.Clone
            End If
        Next

        Return foundFiles
    End Function

    ''' <summary>
    ''' Returns an array with the same length and order as SchemaVersions. Each folder name drops
    ''' its first character: an undashed name converts whole, so "V5030" gives 5030. A dashed name
    ''' must split into exactly two parts, and only the first part is used, so "V5024-0092" gives
    ''' 5024; any other dashed name stays 0. Text that is not numeric makes the conversion throw.
    ''' </summary>
    Private Function GetSchemaVersions() As Double()
        ' Extract SCL Schema sub-folder versions from Schema Folder Descriptor
        ' And assign a number to each version, ie 5024-0092 will be associated to 5024.0092
        Dim sub_folder_corresponding_numbers() As Double = {}
        Dim splitted_version_string() As String
        Dim Sub_folder_version_repository() As String = SchemaVersions

        If Sub_folder_version_repository.Length = 0 Then Return sub_folder_corresponding_numbers

        Array.Resize(sub_folder_corresponding_numbers, Sub_folder_version_repository.Length)

        ' For each version folder available
        For Ind = 0 To Sub_folder_version_repository.GetUpperBound(0)

            ' Initializing number corresponding to this version
            If Sub_folder_version_repository(Ind).Contains("-") Then
                '               V5024-0092-0030-0030-0031
                '
                splitted_version_string = Sub_folder_version_repository(Ind).Remove(0, 1).Split("-")
                If splitted_version_string.Length = 2 Then
                    sub_folder_corresponding_numbers(Ind) = splitted_version_string(0)
                End If
            Else
                sub_folder_corresponding_numbers(Ind) = Sub_folder_version_repository(Ind).Remove(0, 1)
            End If
        Next

        Return sub_folder_corresponding_numbers
    End Function

#Region "IDisposable Support"
    ''' <summary>
    ''' Set after the first Dispose so later calls do nothing.
    ''' </summary>
    Private disposedValue As Boolean = False ' To detect redundant calls

    ' IDisposable
    Protected Overridable Sub Dispose(disposing As Boolean)
        If Not Me.disposedValue Then
            CloseBank()

            If Directory.Exists(tempFolderForSCLBank) Then Directory.Delete(tempFolderForSCLBank, True)
        End If
        Me.disposedValue = True
    End Sub

    ' This code added by Visual Basic to correctly implement the disposable pattern.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(disposing As Boolean) above.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region

End Class
