Namespace fenrerex
    ''' <summary>
    ''' Binds a ComboBox to the rows of a DataTable: the combo shows the text column and the class
    ''' keeps each item's id, so the caller reads and sets the choice by id.
    ''' </summary>
    Public Class ComboBoxData

        Private cmb As ComboBox
        Private lId As New List(Of Integer)

        Public Sub New(ByVal combo As ComboBox)
            cmb = combo
        End Sub

        ''' <summary>
        ''' Removes all items and their ids.
        ''' </summary>
        Public Sub Clear()
            cmb.Items.Clear()
            lId.Clear()
        End Sub

        ''' <summary>
        ''' Appends one item per row of dt (the rows matching Filtr, a DataTable.Select expression,
        ''' when it is given). A DBNull text shows as an empty item.
        ''' </summary>
        Public Sub Add(ByVal dt As DataTable, ByVal KolumnaId As String, ByVal KolumnaTekst As String, Optional ByVal Filtr As String = "")
            If dt Is Nothing Then Exit Sub
            Dim wiersze() As DataRow = If(String.IsNullOrEmpty(Filtr), dt.Select(), dt.Select(Filtr))
            For Each rw As DataRow In wiersze
                lId.Add(CInt(rw(KolumnaId)))
                cmb.Items.Add(If(IsDBNull(rw(KolumnaTekst)), "", rw(KolumnaTekst).ToString))
            Next
        End Sub

        ''' <summary>
        ''' Leaves no item chosen.
        ''' </summary>
        Public Sub Unselected()
            cmb.SelectedIndex = -1
        End Sub

        ''' <summary>
        ''' Chooses the item with this id; an id not in the list leaves no item chosen.
        ''' </summary>
        Public Sub SetSelectedID(ByVal Id As Integer)
            cmb.SelectedIndex = lId.IndexOf(Id)
        End Sub

        ''' <summary>
        ''' Id of the chosen item, -1 when none is chosen.
        ''' </summary>
        Public ReadOnly Property SelectedId As Integer
            Get
                If cmb.SelectedIndex < 0 OrElse cmb.SelectedIndex >= lId.Count Then Return -1
                Return lId(cmb.SelectedIndex)
            End Get
        End Property
    End Class
End Namespace
