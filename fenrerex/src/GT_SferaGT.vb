Imports System.Data.SqlClient

Namespace fenrerex
    ''' <summary>
    ''' The program's session of the ERP through its API (InsERT): started from the program's
    ''' connection data and logged-in operator (Wspolne_RALSAZA.StructBazaSQL_NonCOM), it gives the
    ''' managers of documents, customers and products and the current warehouse.
    ''' </summary>
    Public Class GT_SferaGT
        ''' <summary>The running ERP session; Nothing before SferaStart and after ZamknijSfera.</summary>
        Public oSGT As InsERT.Subiekt = Nothing
        ''' <summary>The ERP's Navireo application on a Navireo database (Myconn.Navireo); Nothing otherwise.</summary>
        Public oNav As InsERT.Navireo = Nothing
        ''' <summary>The message of the last failed call (SferaStart, UstawMagazyn).</summary>
        Public OstatniKomunikatBledu As String = ""

        Private PolaczenieStr As String = ""
        Private OknoProgramu As Form = Nothing

        ''' <summary>
        ''' Starts the ERP session on the program's database as the logged-in operator (GTUserId,
        ''' GTUserHaslo); SQL login or Windows authentication as Myconn says. Okno is the program's
        ''' window (SetActiveWindowsSfera brings it back to the front). Returns False when the ERP
        ''' refuses; the reason is in OstatniKomunikatBledu. The ERP's API runs without a window
        ''' and shows no messages of its own, whatever BezOknaSfery and Komunikaty ask.
        ''' </summary>
        Public Function SferaStart(ByRef Myconn As Wspolne_RALSAZA.StructBazaSQL_NonCOM, ByVal Produkt As InsERT.ProduktEnum, ByVal Okno As Form,
                                   ByVal BezOknaSfery As Boolean, ByVal Komunikaty As Boolean) As Boolean
            OknoProgramu = Okno
            OstatniKomunikatBledu = ""
            Try
                Dim oGT As New InsERT.GT
                oGT.Produkt = Produkt
                oGT.Serwer = Myconn.SqlSrv
                oGT.Baza = Myconn.SqlBaza
                If Myconn.WinAuth Then
                    oGT.Autentykacja = 1
                Else
                    oGT.Autentykacja = 0
                    oGT.Uzytkownik = Myconn.SqlLogin
                    oGT.UzytkownikHaslo = Myconn.SqlHaslo
                End If
                oGT.Operator = Myconn.GTUserId
                oGT.OperatorHaslo = If(Myconn.GTUserHaslo, "")
                oSGT = oGT.Uruchom()
                PolaczenieStr = GT_BAZY_DANYCH.PolaczenieString(Myconn)
                oNav = If(Myconn.Navireo, New InsERT.Navireo(PolaczenieStr, Myconn.GTUserId, oSGT.MagazynId), Nothing)
                Return True
            Catch ex As Exception
                oSGT = Nothing
                OstatniKomunikatBledu = ex.Message
                Return False
            End Try
        End Function

        Public ReadOnly Property DokManager As InsERT.SuDokumentyManager
            Get
                Return oSGT.SuDokumentyManager
            End Get
        End Property

        Public ReadOnly Property KhManager As InsERT.KontrahenciManager
            Get
                Return oSGT.KontrahenciManager
            End Get
        End Property

        Public ReadOnly Property TwManager As InsERT.TowaryManager
            Get
                Return oSGT.TowaryManager
            End Get
        End Property

        ''' <summary>The warehouse new documents go to.</summary>
        Public ReadOnly Property MagazynId As Integer
            Get
                Return oSGT.MagazynId
            End Get
        End Property

        ''' <summary>Switches the session to another warehouse; False (and the reason) when it fails.</summary>
        Public Function UstawMagazyn(ByVal MagId As Integer) As Boolean
            Try
                oSGT.MagazynId = MagId
                Return True
            Catch ex As Exception
                OstatniKomunikatBledu = ex.Message
                Return False
            End Try
        End Function

        ''' <summary>The company's name (its address row, adr_TypAdresu 8).</summary>
        Public ReadOnly Property PodmiotNazwa As String
            Get
                Dim w As Object = Wartosc("SELECT adr_Nazwa FROM dbo.adr__Ewid WHERE adr_TypAdresu=8 ORDER BY adr_Id")
                Return If(w Is Nothing OrElse IsDBNull(w), "", CStr(w))
            End Get
        End Property

        ''' <summary>
        ''' Days left of the ERP's subscription (su_Parametr.su_AbonamentDo from today); 0 when it
        ''' has ended or no date is kept.
        ''' </summary>
        Public ReadOnly Property AbonamentLiczbaDni As Integer
            Get
                Dim w As Object = Wartosc("SELECT su_AbonamentDo FROM dbo.su_Parametr WHERE su_Id=1")
                If w Is Nothing OrElse IsDBNull(w) Then Return 0
                Return Math.Max(0, CInt((CDate(w).Date - Date.Today).TotalDays))
            End Get
        End Property

        ''' <summary>The first value the query returns on the session's database.</summary>
        Private Function Wartosc(ByVal sql As String) As Object
            Using c As New SqlConnection(PolaczenieStr)
                c.Open()
                Using cmd As New SqlCommand(sql, c)
                    Return cmd.ExecuteScalar()
                End Using
            End Using
        End Function

        ''' <summary>
        ''' Brings the program's window (Okno, else the one given to SferaStart) to the front. The
        ''' ERP session has no window of its own, so asking for it (Sfera True) brings nothing.
        ''' </summary>
        Public Sub SetActiveWindowsSfera(ByVal Sfera As Boolean, Optional ByVal Okno As Form = Nothing)
            If Sfera Then Return
            Dim f As Form = If(Okno, OknoProgramu)
            If f IsNot Nothing AndAlso Not f.IsDisposed Then f.Activate()
        End Sub

        ''' <summary>Ends the ERP session.</summary>
        Public Sub ZamknijSfera(Optional ByVal ZamknijProgram As Boolean = False)
            If oSGT IsNot Nothing Then
                oSGT.Zakoncz()
                oSGT = Nothing
            End If
            oNav = Nothing
        End Sub
    End Class
End Namespace
