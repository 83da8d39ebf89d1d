Imports System.Security.Cryptography

Namespace Utils

    Friend Class DataRows

        ''' <summary>
        ''' Returns the column's text, or an empty string when the value is DBNull or Nothing, or
        ''' when reading it throws, for example on an unknown column name.
        ''' </summary>
        Public Shared Function Value(ByRef dr As DataRow, colName As String) As String
            Dim strValue As String = String.Empty
            Try
                If Not IsDBNull(dr(colName)) AndAlso Not dr(colName) Is Nothing Then
                    strValue = dr(colName).ToString
                End If

            Catch ex As Exception

            End Try
            Return strValue
        End Function

    End Class

    Public Class Files

        ''' <summary>
        ''' Hashes the whole file with keyed HMAC-SHA1 and returns the 20-byte digest as a
        ''' 28-character Base64 string, so files with identical contents give identical results.
        ''' </summary>
        Friend Shared Function GenerateCRC(filename As String) As String

            Dim hmacKey() As Byte = {&H0, &H0, &H0, &H0}
            Dim fs As IO.Stream = New IO.FileStream(filename, IO.FileMode.Open, IO.FileAccess.Read)
            Dim cg As New HMACSHA1(hmacKey, True)
            Dim bHash() As Byte = cg.ComputeHash(fs)
            fs.Close()
            Return Convert.ToBase64String(bHash)
        End Function

        ''' <summary>
        ''' Creates or truncates outFilename and writes every byte of fileBytes; returns True only
        ''' when the write completes, and False on any exception.
        ''' </summary>
        Public Shared Function SaveFile(ByRef fileBytes() As Byte, outFilename As String)
            Dim success As Boolean = False
            Try
                Using fs As New IO.FileStream(outFilename, IO.FileMode.Create)
                    fs.Write(fileBytes, 0, fileBytes.Length)
                End Using
                success = True
            Catch ex As Exception
                success = False
            End Try

            Return success
        End Function

    End Class

    Friend Class LogProvider

        Private _logfile As String
        Private _encoding As System.Text.Encoding = System.Text.Encoding.Default

        ''' <summary>
        ''' Shared by all instances, so appends to any log file from any thread happen one at a
        ''' time.
        ''' </summary>
        Private Shared _lock As New Object

        Public Property FileEncoding() As System.Text.Encoding
            Set(value As System.Text.Encoding)
                _encoding = value
            End Set
            Get
                Return _encoding
            End Get
        End Property

        ''' <summary>
        ''' Creates the log file's folder up front; a failure here is ignored because Write tries to
        ''' create the folder again.
        ''' </summary>
        Public Sub New(logfile As String)
            _logfile = logfile

            Try
                Dim fi As New IO.FileInfo(logfile)
                If Not fi.Directory.Exists Then
                    fi.Directory.Create()
                End If
                fi = Nothing

            Catch ex As Exception

            End Try

        End Sub

        Public Sub WriteLine(message As String)
            ' vbNewLine adds CR+LF after the message before appending.
            Write(_logfile, message & vbNewLine, _encoding)
        End Sub

        Public Sub Write(message As String)
            Write(_logfile, message, _encoding)
        End Sub

        Public Shared Sub WriteLine(fileName As String, message As String, enc As System.Text.Encoding)
            Write(fileName, message & vbNewLine, enc)
        End Sub

        ''' <summary>
        ''' Appends message in the given encoding, creating the folder and file when they are
        ''' missing; on any failure it shows the error and calls
        ''' Utils.Processes.RestartWithPrivileges while still holding the lock.
        ''' </summary>
        Public Shared Sub Write(fileName As String, message As String, enc As System.Text.Encoding)
            SyncLock _lock
                Try
                    Dim fid As New IO.FileInfo(fileName)
                    If Not fid.Directory.Exists Then
                        fid.Directory.Create()
                    End If
                    fid = Nothing
                    Using fs As New IO.StreamWriter(fileName, True, enc)
                        fs.Write(message)
                        fs.Close()
                    End Using
                Catch ex As Exception
                    MessageBox.Show("Cannot create logfile. " & vbNewLine & ex.Message)
                    Utils.Processes.RestartWithPrivileges()
                End Try
            End SyncLock
        End Sub

    End Class

End Namespace
