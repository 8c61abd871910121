' Stores a file as a four-byte header (three fixed marker bytes and a program-number byte)
' followed by a raw Deflate stream, and reads such files back whole or line by line. The
' constructor or Compress sets the file, and Test_Compress reads the header to decide whether the
' file is compressed and which number it carries. Decompress and the line readers refuse a file
' whose number differs from ProgramNumer. Line reading keeps streams open in fields from
' InitReadLine until CloseReadLine. CzytajZnak and CofnijZnak share current, previous and next
' buffer fields so that one byte can be pushed back.
Imports System.IO
Imports System.IO.Compression

Namespace fenrerex
Public Class CompressedFile

    ''' <summary>
    ''' An upper bound of 4096 gives 4097 bytes, and reads use Length, so decompressed blocks are up
    ''' to 4097 bytes.
    ''' </summary>
    Private buf(4096) As Byte
    Private bufPrev(4096) As Byte
    Private bufNext(4096) As Byte
    Private buf_len As Integer
    Private bufPrev_len As Integer
    Private bufNext_len As Integer
    ''' <summary>
    ''' buf_pos is the next byte to return from buf and buf_len the count of valid bytes in it; the
    ''' Prev and Next fields hold the same for the block before and for a block set aside by
    ''' CofnijZnak.
    ''' </summary>
    Private buf_pos As Integer
    Private bufNext_pos As Integer
    Private bufPrev_pos As Integer

    Private fi As System.IO.FileInfo = Nothing
    Private PProgramNr As Short
    Private PFileProgramNr As Short
    Private PCompressed As Boolean
    ''' <summary>
    ''' True while a block set aside by CofnijZnak waits in bufNext to be resumed.
    ''' </summary>
    Private PNextBuffer As Boolean
    Private PDeCompFileName As String
    Private PCompressFile As System.IO.FileStream = Nothing
    Private PDecompress As System.IO.Compression.DeflateStream = Nothing
    Private PEof As Boolean
    Private PBlad As Short

    ''' <summary>
    ''' BladNr is 0 whenever the file exists, even if building its FileInfo failed; in that case
    ''' FileInfo is Nothing and later calls report -1. EOF starts True, so no byte is read before
    ''' InitReadLine.
    ''' </summary>
    Public Sub New(Optional ByVal FileName As String = "", Optional ByVal ProgramNumer As Short = -1)
        buf_len = 0
        bufPrev_len = 0
        buf_pos = 0
        bufPrev_pos = 0
        bufNext_len = 0
        bufNext_pos = 0
        PProgramNr = ProgramNumer
        PEof = True
        If IO.File.Exists(FileName) Then

            Try
                fi = New System.IO.FileInfo(FileName)
                PCompressed = Me.Test_Compress(fi)

            Catch ex As Exception
                fi = Nothing
            End Try
            PBlad = 0
        Else
            PBlad = -1
        End If
    End Sub

    Public ReadOnly Property BladNr() As Short
        Get
            Return PBlad
        End Get
    End Property

    Public ReadOnly Property EOF() As Boolean
        Get
            Return PEof
        End Get
    End Property

    Public ReadOnly Property FileInfo() As System.IO.FileInfo
        Get
            Return fi
        End Get
    End Property

    Public ReadOnly Property DeCompressedFileName() As String
        Get
            Return PDeCompFileName
        End Get
    End Property

    Public ReadOnly Property FileCompressed() As Boolean
        Get
            Return PCompressed
        End Get
    End Property

    Public Property ProgramNumer() As Short
        Get
            Return PProgramNr
        End Get
        Set(ByVal Value As Short)
            PProgramNr = Value
        End Set
    End Property

    Public ReadOnly Property FileProgramNumer() As Short
        Get
            Return PFileProgramNr
        End Get
    End Property

    ''' <summary>
    ''' Also resets FileProgramNumer, DeCompressedFileName and EOF, and leaves the header bytes in
    ''' buf. A file counts as compressed only if it is longer than four bytes, has the .trc
    ''' extension and starts with the three marker bytes; the fourth byte, 0 to 255, becomes
    ''' FileProgramNumer. Example: data.sql.trc gives DeCompressedFileName data.sql.
    ''' </summary>
    Private Function Test_Compress(ByVal fi As IO.FileInfo) As Boolean
        Dim res As Boolean = False
        Dim File_orig As System.IO.FileStream = Nothing

        PFileProgramNr = -1
        PDeCompFileName = ""
        PEof = True
        If fi.Length > 4 And fi.Extension = ".trc" Then
            Try
                File_orig = fi.OpenRead()
                buf_len = File_orig.Read(buf, 0, 4)
                File_orig.Close()
            Catch ex As Exception
                File_orig?.Close()
                Return res
            End Try
            If buf_len = 4 And buf(0) = &HF7 And buf(1) = &H54 And buf(2) = &H52 Then
                res = True
                PFileProgramNr = buf(3)
                PDeCompFileName = fi.FullName.Remove(fi.FullName.Length - fi.Extension.Length)
            End If
        End If

        Return res
    End Function

    ''' <summary>
    ''' An argument left at its default keeps the file or number already held. The output is the
    ''' source name with .trc added and replaces any existing file. A source that already passes
    ''' Test_Compress gives -2. Afterwards FileInfo still points at the uncompressed source.
    ''' </summary>
    Public Function Compress(Optional ByVal FileName As String = "", Optional ByVal ProgramNumer As Short = -1) As Short

        If Not String.IsNullOrEmpty(FileName) Then
            If Not System.IO.File.Exists(FileName) Then
                PBlad = -1
                Return PBlad
            Else
                Try
                    fi = New System.IO.FileInfo(FileName)
                Catch ex As Exception
                    fi = Nothing
                    PBlad = -1
                    Return PBlad
                End Try
            End If
        End If
        If ProgramNumer >= 0 Then
            PProgramNr = ProgramNumer
        End If
        If PProgramNr < 0 Then
            PBlad = -3
            Return PBlad
        End If
        If fi Is Nothing Then
            PBlad = -1
            Return PBlad
        End If
        PCompressed = Me.Test_Compress(fi)
        If PCompressed Then
            PBlad = -2
            Return PBlad
        End If
        '**************************************
        Dim File_orig As System.IO.FileStream
        Try
            File_orig = fi.OpenRead
        Catch ex As Exception
            PBlad = -4
            Return PBlad
        End Try
        '===============================================
        Dim CompressStream As System.IO.Compression.DeflateStream = Nothing
        Dim File_Cyp As System.IO.FileStream = Nothing
        Try
            File_Cyp = System.IO.File.Create(fi.FullName + ".trc")
            File_Cyp.WriteByte(&HF7) ' Begin file marker
            File_Cyp.WriteByte(&H54)
            File_Cyp.WriteByte(&H52)
            ' The program number takes one byte, which Test_Compress reads back as
            ' FileProgramNumer.
            File_Cyp.WriteByte(PProgramNr) ' programm number
            CompressStream = New System.IO.Compression.DeflateStream(File_Cyp, System.IO.Compression.CompressionMode.Compress)

            buf_len = File_orig.Read(buf, 0, buf.Length)

            While buf_len <> 0

                CompressStream.Write(buf, 0, buf_len)
                buf_len = File_orig.Read(buf, 0, buf.Length)
            End While

            ' Closing the Deflate stream first writes its last compressed block into File_Cyp
            ' before that file is closed.
            CompressStream.Close()
            File_Cyp.Close()
            File_orig.Close()

        Catch ex As Exception
            PBlad = -4
            Try
                CompressStream.Close()
                File_Cyp.Close()
                File_orig.Close()
            Catch ex2 As Exception

            End Try
            Return PBlad
        End Try

        PBlad = 0

        Return PBlad
    End Function

    ''' <summary>
    ''' With nadpisz set, an existing output file is deleted first; without it, an existing output
    ''' gives -6. Checks run in the order shown, so a missing file is reported before a wrong state
    ''' or a number mismatch.
    ''' </summary>
    Public Function Decompress(Optional ByVal nadpisz As Boolean = False) As Short
        Dim File_Cyp As System.IO.FileStream = Nothing
        Dim File_DeCyp As System.IO.FileStream = Nothing
        Dim DeCompressStream As System.IO.Compression.DeflateStream = Nothing

        If fi Is Nothing Then
            PBlad = -1
            Return PBlad
        End If
        If PProgramNr < 0 Then
            PBlad = -3
            Return PBlad
        End If
        If Not PCompressed Then
            PBlad = -2
            Return PBlad
        End If
        If PFileProgramNr <> PProgramNr Then
            PBlad = -5
            Return PBlad
        End If
        If System.IO.File.Exists(PDeCompFileName) And Not nadpisz Then
            PBlad = -6
            Return PBlad
        ElseIf System.IO.File.Exists(PDeCompFileName) Then
            Try
                System.IO.File.Delete(PDeCompFileName)
            Catch ex As Exception
                PBlad = -6
                Return PBlad
            End Try
        End If

        Try
            File_Cyp = fi.OpenRead
            ' Reading the four header bytes moves the position past them, so the Deflate stream
            ' starts at the compressed data.
            buf_len = File_Cyp.Read(buf, 0, 4)
            If buf_len < 4 Then
                File_Cyp.Close()
                PBlad = -2
                Return PBlad
            End If

            File_DeCyp = System.IO.File.Create(PDeCompFileName)
            DeCompressStream = New System.IO.Compression.DeflateStream(File_Cyp, System.IO.Compression.CompressionMode.Decompress)
            buf_len = DeCompressStream.Read(buf, 0, buf.Length)

            While buf_len <> 0
                File_DeCyp.Write(buf, 0, buf_len)
                buf_len = DeCompressStream.Read(buf, 0, buf.Length)
            End While

            File_DeCyp.Close()
            DeCompressStream.Close()
            File_Cyp.Close()
        Catch ex As Exception
            PBlad = -4
            Try
                File_DeCyp.Close()
                DeCompressStream.Close()
                File_Cyp.Close()
            Catch ex2 As Exception

            End Try

            Return PBlad
        End Try


        Decompress = 0
        PBlad = 0
    End Function
    ''' <summary>
    ''' Checks the same preconditions as Decompress, then keeps the file and Deflate streams open in
    ''' fields for ReadCompreeedLine until CloseReadLine. The buffer state is zeroed so reading
    ''' starts at the first decompressed byte.
    ''' </summary>
    Public Function InitReadLine() As Short
        If fi Is Nothing Then
            PBlad = -1
            Return PBlad
        End If
        If PProgramNr < 0 Then
            PBlad = -3
            Return PBlad
        End If
        If Not PCompressed Then
            PBlad = -2
            Return PBlad
        End If
        If PFileProgramNr <> PProgramNr Then
            PBlad = -5
            Return PBlad
        End If

        Try
            PCompressFile = fi.OpenRead()

            buf_len = PCompressFile.Read(buf, 0, 4)
            If buf_len < 4 Then
                PCompressFile.Close()
                PBlad = -2
                Return PBlad
            End If

            PDecompress = New System.IO.Compression.DeflateStream(PCompressFile, System.IO.Compression.CompressionMode.Decompress)
            PEof = False
        Catch ex As Exception
            PCompressFile?.Close()
            PBlad = -4
            Return PBlad
        End Try
        buf_len = 0
        buf_pos = 0
        bufPrev_len = 0
        bufPrev_pos = 0
        bufNext_len = 0
        bufNext_pos = 0
        PNextBuffer = False
        InitReadLine = 0
        PBlad = 0
    End Function

    ''' <summary>
    ''' A line ends at a NUL byte, CR, LF, CR LF or LF CR. After a lone CR or LF, the byte read to
    ''' test for a pair is pushed back with CofnijZnak. Each byte becomes one character through Chr.
    ''' Example: bytes A B CR LF C give "AB", then "C". An empty result comes back both for an empty
    ''' line and at end of data, so callers test EOF or BladNr.
    ''' </summary>
    Public Function ReadCompreeedLine() As String
        Dim Line As String = ""
        Dim EndLine As Boolean = False
        Dim char2 As Short
        If PCompressFile Is Nothing Then
            Return ""
        End If
        Dim [char] As Short = Me.CzytajZnak

        While Not [char] = -1 And Not EndLine And PBlad = 0
            Select Case [char]
                Case 0
                    EndLine = True
                Case 13
                    char2 = Me.CzytajZnak
                    If char2 = 10 Then
                        EndLine = True
                    Else
                        Me.CofnijZnak()
                        EndLine = True
                    End If
                Case 10
                    char2 = Me.CzytajZnak
                    If char2 = 13 Then
                        EndLine = True
                    Else
                        Me.CofnijZnak()
                        EndLine = True
                    End If
                Case Else
                    Line = Line & Chr([char])
                    [char] = Me.CzytajZnak
            End Select
        End While

        Return Line
    End Function
    ''' <summary>
    ''' Returns the next decompressed byte as 0 to 255, or -1 at end of data or on a read error;
    ''' either sets EOF, and an error also sets BladNr to -4. When the current block is used up, a
    ''' block set aside by CofnijZnak is resumed before anything new is decompressed.
    ''' </summary>
    Private Function CzytajZnak() As Short
        Dim res As Short = -1
        If Me.PEof Then
            Return -1
        End If
        If (buf_pos >= buf_len) And Me.PNextBuffer Then
            Me.buf = Me.bufNext
            Me.buf_pos = 0
            Me.buf_len = Me.bufNext_len
            Me.PNextBuffer = False
        End If

        If buf_pos >= buf_len Then
            ' Before a new block is read, the position and length of the used-up block are kept as
            ' the previous block, so CofnijZnak can step back across the boundary.
            Me.bufPrev = Me.buf
            Me.bufPrev_pos = Me.buf_pos
            Me.bufPrev_len = Me.buf_len
            Try
                Me.buf_len = Me.PDecompress.Read(Me.buf, 0, Me.buf.Length)
                PBlad = 0
            Catch ex As Exception
                Me.PBlad = -4
                Me.PEof = True
                Return -1
            End Try
            Me.buf_pos = 0
            If buf_len <= 0 Then
                Me.PEof = True
                Return -1
            End If
        End If
        res = Me.buf(Me.buf_pos)
        Me.buf_pos += 1
        Return res

    End Function

    ''' <summary>
    ''' Steps back one byte so that CzytajZnak returns it again. At the start of a block, it moves
    ''' the current block aside as the next block and steps back into the previous one. False means
    ''' neither block had a byte to step back to.
    ''' </summary>
    Private Function CofnijZnak() As Boolean

        If Me.buf_pos > 0 And Me.buf_len > 0 Then
            Me.buf_pos -= 1
        Else
            Me.bufNext = Me.buf
            Me.bufNext_len = Me.buf_len
            Me.bufNext_pos = Me.buf_pos
            Me.PNextBuffer = True
            Me.buf = Me.bufPrev
            Me.buf_pos = Me.bufPrev_pos
            Me.buf_len = Me.bufPrev_len
            If Me.buf_pos > 0 And Me.buf_len > 0 Then
                Me.buf_pos -= 1
            Else
                Return False
            End If
        End If


        Return True
    End Function

    ''' <summary>
    ''' fn names a section, and each call decompresses from the start through CzytajSekcjeDanych. A
    ''' missing section gives a single empty string, because splitting an empty string yields one
    ''' element.
    ''' </summary>
    Public Function ReadSqlScript(ByVal fn As String) As String()
        Dim res_str() As String
        Dim tmp_s As String

        tmp_s = Me.CzytajSekcjeDanych(fn)
        ' A line holding only "GO" splits, case-sensitive. Chr(245) acts as the separator, so text
        ' containing that character splits too. Empty pieces are kept: "A GO B GO" on lines of their
        ' own gives "A", "B", "".
        tmp_s = System.Text.RegularExpressions.Regex.Replace(tmp_s, "(?m)^[ \t]*GO[ \t]*\r?$", Chr(245))
        res_str = tmp_s.Split(Chr(245))
        For i As Integer = 0 To res_str.Length - 1
            res_str(i) = res_str(i).Trim()
        Next

        Return res_str
    End Function

    ''' <summary>
    ''' Decompresses from the start on every call. It collects lines between lines containing "****
    ''' BEGIN: name" and "**** END: name". The name must end at white space or at the end of the
    ''' line, so a name that is a prefix of another does not match. Returns "" when opening fails or
    ''' the section is missing.
    ''' </summary>
    Public Function CzytajSekcjeDanych(ByVal fn As String) As String
        Dim res As String = ""
        Dim flaga_czytania_zawartosci As Boolean
        Dim flaga_stop As Boolean
        Dim tmp_line As String
        Dim rs As Short
        rs = Me.InitReadLine
        If rs <> 0 Then
            Return ""
        End If
        flaga_czytania_zawartosci = False
        flaga_stop = False
        ' BladNr is tested as well, so a read error ends the loop.
        While Not Me.PEof And Not flaga_stop And Me.PBlad = 0
            tmp_line = Me.ReadCompreeedLine()
            If Me.PBlad = 0 Then
                If flaga_czytania_zawartosci Then
                    ' The END marker is only looked for after BEGIN was seen. A line during which
                    ' end of data is reached is not added, so a section with no END marker stops
                    ' at its last terminated line.
                    If System.Text.RegularExpressions.Regex.IsMatch(tmp_line, System.Text.RegularExpressions.Regex.Escape("**** END: " + fn.Trim) + "(?!\S)") Then
                        flaga_stop = True
                    ElseIf Not Me.PEof Then
                        ' Lines are joined with CR LF, including after the last one.
                        res = res + tmp_line + vbCrLf
                    End If

                Else
                    If System.Text.RegularExpressions.Regex.IsMatch(tmp_line, System.Text.RegularExpressions.Regex.Escape("**** BEGIN: " + fn.Trim) + "(?!\S)") Then
                        flaga_czytania_zawartosci = True
                    End If
                End If
            End If

        End While
        Me.CloseReadLine()
        Return res
    End Function

    ''' <summary>
    ''' Closes the streams opened by InitReadLine. On success BladNr becomes 0, whatever it held
    ''' before. If no stream was ever opened, the result is False and BladNr is -4.
    ''' </summary>
    Public Function CloseReadLine() As Boolean
        Dim res As Boolean = True

        Try
            PDecompress.Close()
            PCompressFile.Close()
            PBlad = 0
        Catch ex As Exception
            res = False
            PBlad = -4
        End Try
        Return res
    End Function
End Class
End Namespace
