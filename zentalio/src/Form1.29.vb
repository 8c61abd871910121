' Depending on konf3.VInt1, deletes each path in LSkasujPlikiXML (value 1) or moves each into an
' Archiuwm folder beside it, sorted into year-month subfolders by last write time (value 2); other
' values do nothing. Deletion errors are ignored, while archive errors go to Wspolne_RALSAZA.blad.
Imports System.Data.SqlClient
Imports System.Security.AccessControl
Imports System.IO
Partial Public Class Form1
    Inherits Form

    Private Sub SkasujArchiwizujPlikiXML()

        If konf3.VInt1 = 1 Then
            'kasuj pliki XML
            For Each item In LSkasujPlikiXML
                Try
                    If IO.File.Exists(item) Then
                        IO.File.Delete(item)
                    End If
                Catch ex As Exception
                End Try
            Next
        ElseIf konf3.VInt1 = 2 Then
            'przenieś wysłane pliki XML do archiwum

            For Each item In LSkasujPlikiXML
                Dim ArchiumKat, NewFilePath, ArchiumPath, fExt As String
                Try
                    ' If the path cannot be split, ArchiumKat is empty, so creating the directory
                    ' below throws and the whole sub ends.
                    ArchiumKat = IO.Path.Combine(IO.Path.GetDirectoryName(item), "Archiuwm")
                Catch ex As Exception
                    ArchiumKat = ""
                End Try
                Try
                    If Not IO.Directory.Exists(ArchiumKat) Then
                        IO.Directory.CreateDirectory(ArchiumKat)
                    End If
                Catch ex As Exception
                    Wspolne_RALSAZA.blad("Błąd tworzenia katalogu archiwum: " + ArchiumKat, ex, Nothing, Nothing)
                    ' Ends the sub, so the remaining listed files are left unprocessed.
                    Exit Sub
                End Try
                Dim fileInfo As New IO.FileInfo(item)
                ' The year is padded to four digits and the month to two, so month 3 gives a
                ' folder ending in -03.
                ArchiumPath = IO.Path.Combine(ArchiumKat, fileInfo.LastWriteTime.Year.ToString("0000") + "-" + fileInfo.LastWriteTime.Month.ToString("00"))
                ' This step sits outside any Try, so an error here reaches the caller.
                If Not IO.Directory.Exists(ArchiumPath) Then
                    IO.Directory.CreateDirectory(ArchiumPath)
                End If
                NewFilePath = IO.Path.Combine(ArchiumPath, IO.Path.GetFileNameWithoutExtension(fileInfo.Name))
                fExt = IO.Path.GetExtension(fileInfo.Name)
                Dim i As Integer = 1
                Try
                    ' Each pass rebuilds the name from the original, so suffixes do not stack:
                    ' with report.xml taken, report_1.xml is tried, then report_2.xml.
                    While IO.File.Exists(NewFilePath + fExt)
                        NewFilePath = IO.Path.Combine(ArchiumPath, IO.Path.GetFileNameWithoutExtension(fileInfo.Name))
                        NewFilePath += "_" + i.ToString
                        i += 1
                    End While
                    fileInfo.MoveTo(NewFilePath + fExt)
                Catch ex As Exception
                    Wspolne_RALSAZA.blad("Błąd przenoszenia pliku do katalogu: " + ArchiumPath, ex, Nothing, Nothing)
                End Try
            Next
        End If
    End Sub

End Class
