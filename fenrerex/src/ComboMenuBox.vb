Imports System.Data.SqlClient

Namespace fenrerex
    ''' <summary>
    ''' A choice list shown as a LinkLabel: the label shows the chosen option's text and a click on
    ''' it opens a menu of the options. Each option has an id: options added from SQL keep the id
    ''' column's value, options added from a string array get 1, 2, 3 ... in order. Init can add two
    ''' fixed options before them: the "none" option (id 0, see WybranaOpcjaBrak) and an extra option
    ''' (id -1). While no option is chosen the label keeps its own text and WybraneId is -2.
    ''' </summary>
    Public Class ComboMenuBox

        Public Const IdOpcjiBrak As Integer = 0
        Public Const IdOpcjiDodatkowej As Integer = -1
        Public Const IdBrakWyboru As Integer = -2

        Private WithEvents lk As LinkLabel
        Private TekstBezWyboru As String = ""
        Private lOpcjeId As New List(Of Integer)
        Private lOpcjeTekst As New List(Of String)
        Private _WybraneId As Integer = IdBrakWyboru
        Private lProcedury As New List(Of Action)
        Private MaOpcjeBrak As Boolean = False
        Private menu As New ContextMenuStrip

        ''' <summary>
        ''' Attaches the box to the label and clears its options. OpcjaDodatkowa adds the option
        ''' OpcjaDodatkowaTekst with id -1; OpcjaBrak adds the option OpcjaBrakTekst with id 0.
        ''' Returns False when no label is given.
        ''' </summary>
        Public Function Init(ByVal Link As LinkLabel, Optional ByVal OpcjaDodatkowa As Boolean = False, Optional ByVal OpcjaDodatkowaTekst As String = "", Optional ByVal OpcjaBrak As Boolean = False, Optional ByVal OpcjaBrakTekst As String = "") As Boolean
            If Link Is Nothing Then Return False
            If lk IsNot Link Then
                lk = Link
                TekstBezWyboru = Link.Text
            End If
            lOpcjeId.Clear()
            lOpcjeTekst.Clear()
            lProcedury.Clear()
            _WybraneId = IdBrakWyboru
            lk.Text = TekstBezWyboru
            MaOpcjeBrak = OpcjaBrak
            If OpcjaBrak Then DodajOpcje(IdOpcjiBrak, OpcjaBrakTekst)
            If OpcjaDodatkowa Then DodajOpcje(IdOpcjiDodatkowej, OpcjaDodatkowaTekst)
            Return True
        End Function

        ''' <summary>
        ''' Adds one option per row that the query returns (id from KolumnaId, text from
        ''' KolumnaTekst) and chooses the option WybraneIdOpcji when it is among them.
        ''' </summary>
        Public Function Dodaj(ByVal conn As SqlConnection, ByVal sql As String, ByVal KolumnaId As String, ByVal KolumnaTekst As String, Optional ByVal WybraneIdOpcji As Integer = IdBrakWyboru) As Boolean
            Dim dt As DataTable = GT_BAZY_DANYCH.CzytajTabele(conn, sql, "Błąd odczytu listy opcji.")
            If dt Is Nothing Then Return False
            For Each rw As DataRow In dt.Rows
                DodajOpcje(CInt(rw(KolumnaId)), If(IsDBNull(rw(KolumnaTekst)), "", rw(KolumnaTekst).ToString))
            Next
            If WybraneIdOpcji <> IdBrakWyboru AndAlso lOpcjeId.Contains(WybraneIdOpcji) Then UstawWybor(WybraneIdOpcji)
            Return True
        End Function

        ''' <summary>
        ''' Adds the texts as options with ids PierwszeId, PierwszeId + 1, ... and chooses the option
        ''' WybraneIdOpcji when it is among them.
        ''' </summary>
        Public Function Dodaj(ByVal Opcje() As String, Optional ByVal PierwszeId As Integer = 1, Optional ByVal WybraneIdOpcji As Integer = IdBrakWyboru) As Boolean
            If Opcje Is Nothing Then Return False
            For i As Integer = 0 To Opcje.Length - 1
                DodajOpcje(PierwszeId + i, Opcje(i))
            Next
            If WybraneIdOpcji <> IdBrakWyboru AndAlso lOpcjeId.Contains(WybraneIdOpcji) Then UstawWybor(WybraneIdOpcji)
            Return True
        End Function

        ''' <summary>
        ''' The procedure runs after every later change of the choice, by the user or by WybierzOpcjeID.
        ''' </summary>
        Public Sub DodajUruchomienieProceduryPoZmianieWyboru(ByVal Procedura As Action)
            If Procedura IsNot Nothing Then lProcedury.Add(Procedura)
        End Sub

        ''' <summary>
        ''' Chooses the option with this id. An id that is not an option leaves nothing chosen and
        ''' returns False.
        ''' </summary>
        Public Function WybierzOpcjeID(ByVal Id As Integer) As Boolean
            Dim jest As Boolean = lOpcjeId.Contains(Id)
            ZmienWybor(If(jest, Id, IdBrakWyboru))
            Return jest
        End Function

        ''' <summary>
        ''' Id of the chosen option; -2 when none is chosen.
        ''' </summary>
        Public ReadOnly Property WybraneId As Integer
            Get
                Return _WybraneId
            End Get
        End Property

        ''' <summary>
        ''' True when the chosen option is the "none" option that Init added.
        ''' </summary>
        Public ReadOnly Property WybranaOpcjaBrak As Boolean
            Get
                Return MaOpcjeBrak AndAlso _WybraneId = IdOpcjiBrak
            End Get
        End Property

        Private Sub DodajOpcje(ByVal Id As Integer, ByVal Tekst As String)
            lOpcjeId.Add(Id)
            lOpcjeTekst.Add(Tekst)
        End Sub

        Private Sub UstawWybor(ByVal Id As Integer)
            _WybraneId = Id
            If lk Is Nothing Then Exit Sub
            Dim idx As Integer = lOpcjeId.IndexOf(Id)
            lk.Text = If(idx >= 0, lOpcjeTekst(idx), TekstBezWyboru)
        End Sub

        Private Sub ZmienWybor(ByVal Id As Integer)
            Dim zmiana As Boolean = (Id <> _WybraneId)
            UstawWybor(Id)
            If zmiana Then
                For Each p As Action In lProcedury
                    p.Invoke()
                Next
            End If
        End Sub

        Private Sub lk_LinkClicked(ByVal sender As Object, ByVal e As LinkLabelLinkClickedEventArgs) Handles lk.LinkClicked
            If lOpcjeId.Count = 0 Then Exit Sub
            menu.Items.Clear()
            For i As Integer = 0 To lOpcjeId.Count - 1
                Dim poz As New ToolStripMenuItem(lOpcjeTekst(i))
                poz.Tag = lOpcjeId(i)
                poz.Checked = (lOpcjeId(i) = _WybraneId)
                AddHandler poz.Click, Sub(s As Object, ev As EventArgs) ZmienWybor(CInt(DirectCast(s, ToolStripMenuItem).Tag))
                menu.Items.Add(poz)
            Next
            menu.Show(lk, New Point(0, lk.Height))
        End Sub
    End Class
End Namespace
