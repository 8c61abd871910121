Imports System.IO
Imports System.Data.SqlClient
Imports System.Xml
Imports System.Drawing.Printing
Imports System.Reflection


''' <summary>
''' Shared helpers behind all component classes. WyslijDoEdi turns a numeric code and the host's
''' selected rows into command-line switches. StartEDI then gathers connection and operator data
''' through GTConnection, encodes it with PassCode and Str2Hex, and starts the executable found
''' beside the calling assembly.
''' </summary>
Class ProceduryWspolne

    ''' <summary>
    ''' Result of GTConnection: database, server and login data plus the operator's details. Callers
    ''' must check InitOK, because every early exit returns the struct with InitOK False.
    ''' </summary>
    Public Structure StructBazaSQL
        Dim SqlBaza As String
        Dim SqlLogin As String
        Dim SqlHaslo As String
        Dim ConnectionString As String
        Dim SqlSrv As String
        ''' <summary>
        ''' True when the connection string names integrated security or the XML file sets
        ''' SQL_WinAuth to 1. StartEDI passes it on as "1" or "0".
        ''' </summary>
        Dim WinAuth As Boolean
        ' "Trusted_Connection=Yes"
        Dim SqlConn As System.Data.SqlClient.SqlConnection
        ''' <summary>
        ''' Operator fields read from pd_Uzytkownik for oNav.OperatorId.
        ''' </summary>
        Dim GTUserId As Integer
        Dim GTUserNazwiskoImie As String
        Dim GTUserHaslo As String
        Dim GTMagazynId As Integer
        Dim GTWersja As Integer
        Dim InitOK As Boolean
    End Structure

    ''' <summary>
    ''' Used as a folder name and as the root element name of the XML configuration, and in lower
    ''' case as its file name.
    ''' </summary>
    Public Const Reg_Proj_XML As String = "ZENTALIO"
    Public Const StrNazwaProgramu As String = "ECOD GT"
    ''' <summary>
    ''' Codes 1, 7 and 8 map to fixed switches with no row ids. Any other code collects the selected
    ''' rows' dok_id values, and only codes 2 to 6 then get a switch. An empty result means StartEDI
    ''' is never called.
    ''' </summary>
    Public Shared Sub WyslijDoEdi(oModul As InsERT.Modul, oNav As InsERT.Navireo, CoWysylam As Integer)
        Dim Param As String
        Param = ""
        Select Case CoWysylam
            Case 1
                Param = "/ZK"
            Case 7
                Param = "/FZ"
            Case 8
                Param = "/KFZ"
            Case Else
                ' Each id is followed by a colon, the last included; rows with dok_id 10 and 12
                ' give 10:12:.
                For Each pozId As Integer In oModul(1).ZaznaczoneWiersze
                    Param = Param & oModul(1, pozId).Value("dok_id").ToString & ":"
                Next pozId

                ' Reached with text only when at least one row was selected. The fixed prefix goes
                ' before the id list, then the switch and a space before that. For example, code 3
                ' with ids 10 and 12 gives /NFS TzNV10:12:.
                If String.IsNullOrEmpty(Param) = False Then
                    Param = "TzNV" & Param
                    Select Case CoWysylam
                        Case 2
                            Param = "/NPK " & Param
                        Case 3
                            Param = "/NFS " & Param
                        Case 4
                            Param = "/NKS " & Param
                        Case 5
                            Param = "/NAW " & Param
                        Case 6
                            Param = "/NZD " & Param

                        ' An unlisted code discards the collected ids, so nothing is launched.
                        Case Else
                            Param = ""
                    End Select
                End If
        End Select

        If String.IsNullOrEmpty(Param) = False Then
            StartEDI(oNav, Param)
        End If
    End Sub

    ''' <summary>
    ''' Stops without starting anything in four cases: the connection data cannot be read, the
    ''' assembly location is unknown, a process of the same name is running, or the executable is
    ''' missing. Any exception is shown in a message box rather than thrown.
    ''' </summary>
    Friend Shared Sub StartEDI(oNav As InsERT.Navireo, ArgStart As String)
        Dim LinkStr As String
        Dim iTab() As String
        Dim i As Short
        Dim sTmp As String
        Dim FileEXE As String
   

        ' Room for ten fields; the join below uses indexes 0 to 8.
        ReDim iTab(9)
        FileEXE = "zentalio.exe"

        Try

            Dim DaneEDI As StructBazaSQL = GTConnection(oNav)
            ' GTConnection reports its own failures by message box, so this exit adds none.
            If DaneEDI.InitOK = False Then
                Exit Sub
            End If

            iTab(0) = oNav.MagazynId.ToString
            iTab(1) = DaneEDI.GTUserId.ToString 'Operator
            iTab(2) = DaneEDI.GTUserNazwiskoImie
            iTab(3) = DaneEDI.GTUserHaslo
            iTab(4) = IIf(DaneEDI.WinAuth = True, "1", "0")
            iTab(5) = DaneEDI.SqlBaza
            iTab(6) = DaneEDI.SqlSrv
            iTab(7) = DaneEDI.SqlLogin
            ' Only the SQL password is encoded, with PassCode, which draws new random characters
            ' on every launch.
            iTab(8) = PassCode(DaneEDI.SqlHaslo)

            sTmp = ""
            ' Every field, the last included, is followed by Chr(254); an empty field leaves two
            ' separators side by side.
            For i = 0 To 8
                sTmp = sTmp & iTab(i) & Chr(254)
            Next i

            'hex
            sTmp = ProceduryWspolne.Str2Hex(sTmp)

            ' The executable is expected in the same directory as the assembly that
            ' GetCallingAssembly reports.
            If Not System.Reflection.Assembly.GetCallingAssembly Is Nothing AndAlso Not System.Reflection.Assembly.GetCallingAssembly.Location Is Nothing Then
                LinkStr = System.Reflection.Assembly.GetCallingAssembly.Location
            Else
                MsgBox("Nie udało się ustalić katalogu z plikiem DLL. Nie da sie uruchomić programu ECOD GT")
                Exit Sub
            End If

            LinkStr = System.IO.Path.Combine(System.IO.Path.GetDirectoryName(LinkStr), FileEXE)


            ' Compares each running process name, trimmed and upper-cased, with the executable's
            ' base name. Any instance under that name on this machine blocks a new launch.
            For Each p As Process In Process.GetProcesses
                If p.ProcessName.Trim.ToUpper = "zentalio".ToUpper Then
                    MsgBox("Jest już uruchomiony program na tym stanowisku")
                    Exit Sub
                End If
            Next

            If System.IO.File.Exists(LinkStr) Then
                ' The first argument is the quoted hex block with a fixed suffix, followed by a
                ' space and ArgStart, e.g. "<hex>TzG3" /NFS TzNV10:12:.
                Process.Start(LinkStr, """" & sTmp & "TzG3"" " & ArgStart)
            Else
                MsgBox("Brak pliku z programem głównym ECOD GT", MsgBoxStyle.Critical, "Błąd")
            End If
        Catch ex As Exception
            ' The message and stack trace are shown, and the caller sees a normal return.
            MsgBox("Błąd w pliku COM. Opis błedu: " & ex.Message & " " & ex.StackTrace, MsgBoxStyle.Critical, "Błąd")
        End Try
    End Sub

    ''' <summary>
    ''' Works only on the host's already open connection. It reads the operator row and takes the
    ''' database and server names from the connection string. Login data then comes from integrated
    ''' security, from the XML file or from the connection string. InitOK becomes True only at the
    ''' end of that path.
    ''' </summary>
    Public Shared Function GTConnection(oNav As InsERT.Navireo) As StructBazaSQL
        Dim MyGTStruct As StructBazaSQL = New StructBazaSQL(), ConStr As String
        Dim TblDataGT As DataTable = New DataTable
        Dim i As Integer

        Try
            MyGTStruct.InitOK = False

            MyGTStruct.SqlConn = oNav.Baza.PolaczenieAdoNet4_0

            ConStr = MyGTStruct.SqlConn.ConnectionString
            ' An unopened connection is not opened here; the call returns with InitOK False.
            If MyGTStruct.SqlConn.State <> ConnectionState.Open Then
                MsgBox("Nie otwarte połączenie z bazą danych", MsgBoxStyle.Critical, "Błąd")
                GTConnection = MyGTStruct
                Exit Function
            End If

            ' Parameterised query for oNav.OperatorId with a 1500-second command timeout. On
            ' failure, sql_Select has already shown its message.
            If sql_Select(MyGTStruct.SqlConn, True, TblDataGT, "SELECT uz_id, uz_Nazwisko, uz_Imie, uz_Haslo FROM dbo.pd_Uzytkownik WHERE uz_id=@uz_id", "Błąd odczytu danych użytkownikow", Nothing, 1500, New SqlParameter() {New SqlParameter("@uz_id", oNav.OperatorId)}) = False Then
                GTConnection = MyGTStruct
                Exit Function
            End If

            'Nie znaleziono w bazie podanego uzytkownika
            If TblDataGT.Rows.Count = 0 Then
                MsgBox("Brak podanego użytkownika w bazie danych", MsgBoxStyle.Critical, "Błąd")
                GTConnection = MyGTStruct
                Exit Function
            End If

            MyGTStruct.GTUserHaslo = TblDataGT.Rows(0)("uz_Haslo")
            MyGTStruct.GTUserId = TblDataGT.Rows(0)("uz_id") '   oNav.OperatorId
            MyGTStruct.GTUserNazwiskoImie = TblDataGT.Rows(0)("uz_Nazwisko") + " " + TblDataGT.Rows(0)("uz_imie") 'Imie+Nazwisko


            ' For example, Data Source=SRV;Initial Catalog=Firma gives SqlBaza Firma and SqlSrv
            ' SRV. The key Source= also matches inside Data Source=.
            MyGTStruct.SqlBaza = InitStringValue(ConStr, "Initial Catalog=")
            MyGTStruct.GTMagazynId = oNav.MagazynId
            MyGTStruct.SqlSrv = InitStringValue(ConStr, "Source=")

            Dim PlikXmlKonfiguracyjny As String


            ' Resolves to RALSAZA, then the Reg_Proj_XML folder, then its lower-case .xml file,
            ' all under CommonApplicationData.
            PlikXmlKonfiguracyjny = IO.Path.Combine(IO.Path.Combine(IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), "RALSAZA"), Reg_Proj_XML), Reg_Proj_XML.ToLower & ".xml")
            MyGTStruct.SqlLogin = ""
            MyGTStruct.SqlHaslo = ""

            'SPRAWDZANIE CZY WINAUTH LUB SQL LOGIN
            If ConStr.IndexOf("Trusted_Connection=Yes", StringComparison.OrdinalIgnoreCase) >= 0 OrElse ConStr.IndexOf("Integrated Security=True", StringComparison.OrdinalIgnoreCase) >= 0 OrElse ConStr.IndexOf("Integrated Security=SSPI", StringComparison.OrdinalIgnoreCase) >= 0 Then
                ' Any of the three markers, ignoring letter case, selects Windows authentication
                ' and leaves SqlLogin and SqlHaslo empty. Only these exact spellings are
                ' recognised.
                MyGTStruct.WinAuth = True
            Else

                ' Stays True unless the XML file is read to the end. A missing file or an
                ' exception in the block therefore falls back to the connection string's Password=
                ' and User ID= values.
                Dim ByLoginInConnectionString As Boolean = True
                Dim XmlNd_Konfiguracja As System.Xml.XmlNode

                MyGTStruct.WinAuth = False
                Try

                    If System.IO.File.Exists(PlikXmlKonfiguracyjny) Then
                        Dim xmlDoc = New XmlDocument
                        Dim xmlNode As XmlNodeList
                        xmlDoc.Load(PlikXmlKonfiguracyjny)
                        'jeżeli jest plik XML
                        xmlNode = xmlDoc.GetElementsByTagName(Reg_Proj_XML)
                        ' If no root element of that name exists, xmlNode(0) yields Nothing,
                        ' FindDataSubXml returns Nothing, and the check below rejects the file.
                        XmlNd_Konfiguracja = FindDataSubXml(xmlNode(0), "Konfiguracja")
                        If (xmlNode.Count < 1) Or (XmlNd_Konfiguracja Is Nothing) Then
                            MsgBox("Podany plik nie jest plikiem konfiguracyjnym programu: " & ProceduryWspolne.StrNazwaProgramu)
                            GTConnection = MyGTStruct
                            Exit Function
                        End If
                        'sprawdzanie czy połączenie z autoryzacją sql
                        MyGTStruct.SqlSrv = FindDataXml(XmlNd_Konfiguracja, "SQL_Server").Trim
                        ' The file's SQL_Server, read just above, has already replaced the server
                        ' taken from the connection string. Missing elements yield empty strings.
                        MyGTStruct.SqlLogin = FindDataXml(XmlNd_Konfiguracja, "SQL_Login").Trim
                        ' The password is stored encoded in the file and decoded with PassDeCode;
                        ' a malformed value becomes an empty password.
                        MyGTStruct.SqlHaslo = ProceduryWspolne.PassDeCode(FindDataXml(XmlNd_Konfiguracja, "SQL_Password"))
                        Dim SQL_WinAuth As String = FindDataXml(XmlNd_Konfiguracja, "SQL_WinAuth").Trim
                        MyGTStruct.WinAuth = False
                        ' Only the exact text 1 enables Windows authentication here, overriding
                        ' the earlier non-integrated result.
                        If SQL_WinAuth = "1" Then
                            MyGTStruct.WinAuth = True
                        End If

                        'Jeżeli poprawnie sciagnieto dane SQL
                        ByLoginInConnectionString = False
                    End If

                Catch ex As Exception
                    ' The error is shown but not returned. Execution continues with the fallback
                    ' below, while any server name already read from the file stays in SqlSrv.
                    MsgBox("Błąd ładowania pliku konfiguracyjnego xml: " & PlikXmlKonfiguracyjny & Environment.NewLine & "Opis: " & ex.Message.ToString, MsgBoxStyle.Critical, "Błąd")
                End Try

                If ByLoginInConnectionString Then
                    'sprawdzanie czy połączenie z autoryzacją sql
                    MyGTStruct.SqlHaslo = InitStringValue(ConStr, "Password=")
                    MyGTStruct.SqlLogin = InitStringValue(ConStr, "User ID=")
                End If

            End If

            ' Reached on every path that did not exit early, including after an XML load error.
            MyGTStruct.InitOK = True
        Catch ex As Exception
            MsgBox("Błąd połączenia z bazą danych. Opis Błedu: " & ex.ToString)
            ' A fresh struct has InitOK False and all other fields at their defaults.
            GTConnection = New StructBazaSQL
            Exit Function
        End Try

        GTConnection = MyGTStruct
    End Function

    ''' <summary>
    ''' Returns the inner text of the first direct child whose name equals co, ignoring case.
    ''' Returns an empty string for a null node, no match or any exception.
    ''' </summary>
    Public Shared Function FindDataXml(xml As System.Xml.XmlNode, co As String) As String
        Dim Tmp As String
        Dim N As XmlNode

        Tmp = ""
        Try

            If (Not xml Is Nothing) AndAlso (xml.ChildNodes.Count > 0) Then
                For Each N In xml.ChildNodes
                    If N.Name.ToUpper = (co.ToUpper) Then
                        Tmp = N.InnerText
                        Exit For
                    End If
                Next
            End If

        Catch ex As Exception
        End Try

        FindDataXml = Tmp
    End Function

    ''' <summary>
    ''' Returns the first direct child whose name StrComp reports equal to the wanted name, under
    ''' the project's Option Compare setting. Returns Nothing when XmlNd is Nothing, has no children
    ''' or nothing matches.
    ''' </summary>
    Public Shared Function FindDataSubXml(XmlNd As System.Xml.XmlNode, SzukanyXmlNodeNazwa As String) As XmlNode
        Dim xmlNodeWynik As XmlNode = Nothing

        Try
            If (Not XmlNd Is Nothing) AndAlso (XmlNd.ChildNodes.Count >= 1) Then
                For Each nX As XmlNode In XmlNd.ChildNodes
                    If StrComp(nX.Name, SzukanyXmlNodeNazwa) = 0 Then
                        xmlNodeWynik = nX
                        Exit For
                    End If
                Next
            End If
        Catch ex As Exception
        End Try

        FindDataSubXml = xmlNodeWynik
    End Function

    ''' <summary>
    ''' Reverses PassCode. The code difference of the first two characters is the length, and each
    ''' following pair gives one character as (first - 32) + (second - 32). For example, B C ; f
    ''' decodes to length 67 - 66 = 1 and character 27 + 70 = 97, which is a. Input shorter than
    ''' three characters or than 2 * length + 2 gives an empty string, as does any exception.
    ''' </summary>
    Public Shared Function PassDeCode(ps As String) As String
        Dim myrandom As Random = New Random
        Dim outStr As String = ""
        Dim ch_out As Byte
        Dim ch_in As Byte, ch_l As Byte
        Dim Poz As Int16, len_out As Byte

        Try

            If ps.Length < 3 Then
                PassDeCode = ""
                Exit Function
            End If

            ' A second character below the first makes this Byte assignment overflow, which the
            ' handler turns into an empty result.
            len_out = Asc(ps.Substring(1, 1)) - Asc(ps.Substring(0, 1))
            Poz = 2
            If ps.Length < len_out * 2 + 2 Then
                PassDeCode = ""
                Exit Function
            End If

            ' Only len_out pairs are read; the padding pairs that PassCode adds after them are
            ' ignored.
            Do While outStr.Length < len_out
                ch_in = Asc(ps.Substring(Poz, 1))
                ch_l = (Asc(ps.Substring(Poz + 1, 1))) - Asc(" ")
                ch_out = ch_in - Asc(" ") + ch_l
                outStr = outStr & Chr(ch_out)
                Poz = Poz + 2
            Loop
        Catch ex As Exception
            outStr = ""
        End Try

        PassDeCode = outStr
    End Function

    ''' <summary>
    ''' Each character becomes the hex of its Asc code, left-padded with zeros to LiczbaZnakow
    ''' digits. For example, "1" gives 31 and Chr(254) gives FE. Longer hex values are kept whole.
    ''' </summary>
    Public Shared Function Str2Hex(strTXT As String, Optional LiczbaZnakow As Integer = 2) As String
        Dim Licznik As Integer
        Dim strTMP As String
        Dim strWYNIK As String

        strWYNIK = ""
        For Licznik = 0 To strTXT.Length - 1
            strTMP = Hex(Asc(strTXT.Substring(Licznik, 1)))
            Do While strTMP.Length < LiczbaZnakow
                strTMP = "0" & strTMP
            Loop
            strWYNIK = strWYNIK & strTMP
        Next

        Str2Hex = strWYNIK
    End Function

    ''' <summary>
    ''' Returns False without querying when the connection is Nothing or DotychczasowyWynik is
    ''' already False, so callers can pass the result of an earlier call. Otherwise it fills a new
    ''' table, opening the connection if needed. On any error it returns False after showing
    ''' BladOpis, or silently when BladOpis is Nothing.
    ''' </summary>
    Public Shared Function sql_Select(myConnection As SqlClient.SqlConnection, DotychczasowyWynik As Boolean, ByRef DataTbl As DataTable, SqlSelect As String, Optional BladOpis As String = "Błąd odczytu danych z bazy SQL.", Optional Trans As SqlTransaction = Nothing, Optional TimeOutSec As Integer = 1500, Optional SqlParams As SqlParameter() = Nothing) As Boolean
        Dim da As SqlClient.SqlDataAdapter = Nothing
        Dim dt As New DataTable

        If (myConnection Is Nothing) Then
            Return False
        End If

        ' A non-empty message gets a leading tilde unless it already has one, so the shown text
        ' starts with ~.
        If (BladOpis IsNot Nothing) AndAlso (BladOpis.Length > 0) AndAlso (Microsoft.VisualBasic.Left(BladOpis, 1) <> "~") Then
            BladOpis = "~" & BladOpis
        End If

        If (DotychczasowyWynik) Then
            Try
                ' The caller's table is emptied first, so after a failed query it holds no rows
                ' rather than stale ones.
                DataTbl.PrimaryKey = Nothing
                DataTbl.Clear()
                DataTbl.Rows.Clear()
                DataTbl.Columns.Clear()

                If myConnection.State <> ConnectionState.Open Then
                    myConnection.Open()
                End If
                da = New SqlClient.SqlDataAdapter(SqlSelect, myConnection)
                da.SelectCommand.CommandTimeout = TimeOutSec
                If SqlParams IsNot Nothing Then
                    da.SelectCommand.Parameters.AddRange(SqlParams)
                End If
                If Not Trans Is Nothing Then
                    da.SelectCommand.Transaction = Trans
                End If
                da.Fill(dt)
                ' Through ByRef, the caller's variable now points to the newly filled table
                ' object.
                DataTbl = dt
            Catch ex As Exception
                If BladOpis IsNot Nothing Then
                    MsgBox(BladOpis & " Opis błedu: " & ex.Message)
                End If
                DotychczasowyWynik = False
            End Try

            If Not da Is Nothing Then
                da.Dispose()
            End If
        End If

        Return DotychczasowyWynik
    End Function

    ''' <summary>
    ''' Returns the trimmed text after the first case-insensitive occurrence of OptStr, up to the
    ''' next semicolon or the end; an absent key gives an empty string. For example, "User ID= sa
    ''' ;Password=x" with "User ID=" gives sa.
    ''' </summary>
    Public Shared Function InitStringValue(ConStr As String, OptStr As String) As String
        Dim Val As String = "", SrcStr As String
        Dim Poz As Int32

        Poz = ConStr.IndexOf(OptStr, StringComparison.OrdinalIgnoreCase)
        If (Poz >= 0) And ConStr.Length >= Poz + OptStr.Length Then
            SrcStr = ConStr.Substring(Poz + OptStr.Length)
            Poz = SrcStr.IndexOf(";")
            If (Poz >= 0) Then
                Val = Microsoft.VisualBasic.Left(SrcStr, Poz)
            Else
                Val = SrcStr
            End If
        End If

        Return Val.Trim
    End Function

    ''' <summary>
    ''' Output is two header characters, Chr(i) and Chr(i + length), with i random in 65 to 69. Then
    ''' comes one pair per character of the password, padded with random letters A to Y up to 20
    ''' characters. Each pair is Chr(32 + c - k) and Chr(32 + k), with k drawn from a range chosen
    ''' by the character code c, so PassDeCode recovers c. For example, a with i 66 and k 70 starts
    ''' B C ; f.
    ''' </summary>
    Public Shared Function PassCode(ps As String) As String
        Dim myrandom As Random = New Random
        Dim outStr As String
        Dim ch_out As Byte
        Dim ch_in As Byte, ch_l As Byte
        Dim ps1 As String
        Dim i As Int16

        ' Keeping at most 250 characters lets the length fit the Byte that PassDeCode computes
        ' from the header.
        If ps.Length > 250 Then
            ps1 = ps.Substring(0, 250)
        Else
            ps1 = ps
        End If
        i = myrandom.Next(65, 70) 'losowa liczba = ilosc losowych znaków +65 (A)
        outStr = Chr(i) & Chr(i + ps1.Length)

        ' The padding letters come after the real characters, and PassDeCode's length header tells
        ' it where to stop. A two-character password still yields 2 + 20 * 2 = 42 characters.
        Do While ps1.Length < 20
            ps1 &= Chr(myrandom.Next(65, 90))
        Loop

        For i = 0 To ps1.Length - 1
            ch_out = Asc(ps1.Substring(i, 1))
            ' The four ranges cover every code, so k is always set. It is 0 below space, 0 to 29
            ' up to @, 33 to 56 for A to Y, and 65 to 89 from Z upward. For codes up to 255, this
            ' keeps 32 + c - k between 32 and 222.
            If (ch_out < Asc(" ")) Then
                ch_l = 0
            End If
            If (ch_out >= Asc(" ")) And (ch_out < Asc("A")) Then
                ch_l = myrandom.Next(0, 30)
            End If
            If (ch_out >= Asc("A")) And (ch_out < Asc("Z")) Then
                ch_l = myrandom.Next(33, 57)
            End If
            If (ch_out >= Asc("Z")) Then
                ch_l = myrandom.Next(65, 90)
            End If

            ch_in = Asc(" ") + ch_out - ch_l
            outStr &= Chr(ch_in)
            outStr &= Chr(Asc(" ") + ch_l)
        Next i

        Return outStr
    End Function

End Class
