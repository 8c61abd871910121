' Moves each *.xml file in a folder that was last written before a cutoff into a year-month
' subfolder of an archive folder inside it. Name clashes get a numeric suffix. Each failure is
' reported through blad; a failed file does not stop the loop, but the function then returns
' False.
Imports System.IO
Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    Private Function PrzeniesXMLDoArchiwum(DirXML As String, IloscDni As Integer) As Boolean
        Dim _Ret As Boolean = True
        ' Cutoff is now minus IloscDni days, so IloscDni = 30 archives files last written more
        ' than 30 days ago.
        Dim dataa As Date = DateTime.Now.AddDays(-1 * IloscDni)
        Dim DirArch As String = IO.Path.Combine(DirXML, "Archiuwm")
        Try
            If IO.Directory.Exists(DirArch) = False Then
                IO.Directory.CreateDirectory(DirArch)
            End If
        Catch ex As Exception
            blad("Błąd tworzenia katalogu archiwum: " & DirArch, ex, Nothing, Nothing)
            Return False
        End Try

        Dim dzienkatalog As String
        Dim di As DirectoryInfo = New IO.DirectoryInfo(DirXML)
        Dim theFiles() As IO.FileInfo
        theFiles = di.GetFiles("*.xml")
        For Each fi As FileInfo In theFiles
            If fi.LastWriteTime < dataa Then
                ' The subfolder name is a four-digit year, a hyphen and a two-digit month, so
                ' month 3 gives "-03".
                dzienkatalog = IO.Path.Combine(DirArch, fi.LastWriteTime.Year.ToString("0000") & "-" & fi.LastWriteTime.Month.ToString("00"))
                Try
                    If Directory.Exists(dzienkatalog) = False Then
                        Directory.CreateDirectory(dzienkatalog)
                    End If
                    If File.Exists(IO.Path.Combine(dzienkatalog, fi.Name)) = True Then
                        Dim j As Integer = 1
                        Dim nazwaa As String = IO.Path.Combine(dzienkatalog, IO.Path.GetFileNameWithoutExtension(fi.Name))
                        ' If a.xml is taken, this tries a_1.xml, then a_2.xml, and so on. The name
                        ' is rebuilt from the base each pass, so suffixes never pile up.
                        While File.Exists(nazwaa & IO.Path.GetExtension(fi.Name))
                            nazwaa = IO.Path.Combine(dzienkatalog, IO.Path.GetFileNameWithoutExtension(fi.Name))
                            nazwaa += "_" & j.ToString
                            j += 1
                        End While
                        nazwaa += IO.Path.GetExtension(fi.Name)
                        fi.CopyTo(nazwaa, True)
                        fi.Delete()
                    Else
                        fi.MoveTo(IO.Path.Combine(dzienkatalog, fi.Name))
                    End If
                Catch ex As Exception
                    blad("Błąd przenoszenia pliku do katalogu: " & dzienkatalog, ex, Nothing, Nothing)
                    ' The error is recorded and the loop continues with the next file.
                    _Ret = False
                    Continue For
                End Try
            End If
        Next

        ' True only when the archive folder was ready and no old file failed to move.
        Return _Ret

    End Function

End Class
