' Scales chosen child controls of a form in proportion to how far the form has grown or shrunk
' since this object was constructed. The constructor records the form's starting size. AddControls
' finds each named control through getControlFromName and stores its position, size and per-axis
' flags. Resize_Form recomputes every stored control from those stored values, not from the
' control's current geometry, so repeated resizes do not add up rounding. The form is held
' late-bound as Object; if it was Nothing at construction, AddControls and Resize_Form return -1.
Namespace fenrerex
Public Class ChangeFormSizeLocation

    Private WinForm As Object = Nothing
    Private Initial_Form_Size_X As Integer
    Private Initial_Form_Size_Y As Integer
    ''' <summary>
    ''' Baseline table, starting empty (upper bound -1, Length 0); a name appears at most once
    ''' because AddControls overwrites a matching entry.
    ''' </summary>
    Private ControlObj(-1) As StrtObject

    ''' <summary>
    ''' One tracked control: its geometry when it was added, and which of the four values
    ''' Resize_Form may scale; a False flag keeps that value at its recorded number.
    ''' </summary>
    Private Structure StrtObject
        Public Name As String
        Public Size_X As Integer
        Public Size_Y As Integer
        Public LocX As Integer
        Public LocY As Integer
        Public Location_X As Boolean
        Public Location_Y As Boolean
        Public Resize_X As Boolean
        Public Resize_Y As Boolean
    End Structure

    ''' <summary>
    ''' Searches only the container's direct Controls collection, not nested containers, and
    ''' compares trimmed names without regard to case; the first match wins. Any failure, such as a
    ''' container with no Controls member, yields Nothing instead of an exception.
    ''' </summary>
    Public Shared Function getControlFromName(ByRef containerObj As Object, ByVal name As String) As Windows.Forms.Control
        Dim res As Windows.Forms.Control = Nothing
        Try
            For Each ctrl As Control In containerObj.Controls
                If ctrl.Name.ToUpper.Trim = name.ToUpper.Trim Then
                    res = ctrl
                    Exit For
                End If
            Next

        Catch ex As Exception
            res = Nothing
        End Try
        Return res
    End Function

    ''' <summary>
    ''' Returns the number of names passed in, counting blanks and names with no matching control,
    ''' not the number stored. -1 means there is no form or storing failed; entries stored before
    ''' the failure remain.
    ''' </summary>
    Public Function AddControls(ByVal control_names() As String, ByVal Change_Location_X As Boolean, ByVal Change_Location_Y As Boolean, ByVal Change_Size_X As Boolean, ByVal Change_Size_Y As Boolean) As Integer
        Dim res As Integer = -1
        If WinForm IsNot Nothing Then
            For Each kontrolka_nazwa As String In control_names
                Dim kontrolka_obj As Windows.Forms.Control = Nothing
                If Not String.IsNullOrEmpty(kontrolka_nazwa.Trim) Then
                    kontrolka_obj = ChangeFormSizeLocation.getControlFromName(WinForm, kontrolka_nazwa.Trim)
                End If

                If kontrolka_obj IsNot Nothing Then
                    Dim idx_exist_control As Integer = -1

                    ' Re-adding a name replaces its baseline and flags rather than adding a second
                    ' entry, so the latest call for a control decides how it scales.
                    For i As Integer = 0 To ControlObj.Length - 1
                        If String.Equals(ControlObj(i).Name, kontrolka_nazwa.Trim, StringComparison.OrdinalIgnoreCase) Then
                            idx_exist_control = i
                            Exit For
                        End If
                    Next
                    Dim idx As Integer
                    Try
                        If idx_exist_control >= 0 Then
                            idx = idx_exist_control
                        Else
                            idx = ControlObj.Length
                            ReDim Preserve ControlObj(idx)
                        End If
                        ' Resize_Form scales these values against the form size taken in the
                        ' constructor, so the ratio only holds if the control is recorded while
                        ' the form is still at that size.
                        ControlObj(idx).LocX = kontrolka_obj.Location.X
                        ControlObj(idx).LocY = kontrolka_obj.Location.Y
                        ControlObj(idx).Size_Y = kontrolka_obj.Height
                        ControlObj(idx).Size_X = kontrolka_obj.Width
                        ControlObj(idx).Name = kontrolka_nazwa.Trim
                        ControlObj(idx).Resize_X = Change_Size_X
                        ControlObj(idx).Resize_Y = Change_Size_Y
                        ControlObj(idx).Location_X = Change_Location_X
                        ControlObj(idx).Location_Y = Change_Location_Y
                    Catch ex As Exception
                        Return -1
                    End Try
                End If
            Next
            res = control_names.Length
        End If

        Return res
    End Function

    Public Sub New(ByRef WindowsForms As Object)
        If WindowsForms IsNot Nothing Then
            Initial_Form_Size_Y = WindowsForms.Size.Height
            Initial_Form_Size_X = WindowsForms.Size.Width
            WinForm = WindowsForms
        End If
    End Sub

    ''' <summary>
    ''' With no sizes given, or with either one negative, both come from the form's current size.
    ''' Returns the count of tracked entries, or -1 on the first failing control, leaving controls
    ''' before it already moved.
    ''' </summary>
    Public Function Resize_Form(Optional ByVal New_W As Integer = -1, Optional ByVal New_H As Integer = -1) As Integer
        Dim height As Integer
        Dim width As Integer
        If WinForm IsNot Nothing AndAlso (New_W < 0 Or New_H < 0) Then
            width = WinForm.Size.Width
            height = WinForm.Size.Height
        Else
            width = New_W
            height = New_H
        End If

        Dim res As Integer = -1
        If WinForm IsNot Nothing Then
            For Each kontrolka As StrtObject In ControlObj
                Dim kontrolka_obj As Windows.Forms.Control = Nothing
                If Not String.IsNullOrEmpty(kontrolka.Name) Then
                    kontrolka_obj = ChangeFormSizeLocation.getControlFromName(WinForm, kontrolka.Name)
                End If

                If kontrolka_obj IsNot Nothing Then
                    Try
                        Dim tmp_X As Integer
                        Dim tmp_Y As Integer

                        'ZMIANA WSPOLRZEDNYCH KONTROLKI
                        tmp_X = kontrolka.LocX
                        tmp_Y = kontrolka.LocY
                        If kontrolka.Location_X Then
                            ' Example: recorded X 100, starting width 800 and target width 1200
                            ' give Int(100 * 1200 / 800) = 150; the division is floating-point and
                            ' Int drops the fraction.
                            tmp_X = Int(kontrolka.LocX * width / Initial_Form_Size_X)
                        End If

                        If kontrolka.Location_Y Then
                            tmp_Y = Int(kontrolka.LocY * height / Initial_Form_Size_Y)
                        End If
                        kontrolka_obj.Location = New Point(tmp_X, tmp_Y)

                        'ZMIANA GABARYTOW KONTROLKI
                        tmp_X = kontrolka.Size_X
                        tmp_Y = kontrolka.Size_Y

                        If kontrolka.Resize_X Then
                            tmp_X = Int(kontrolka.Size_X * width / Initial_Form_Size_X)
                        End If

                        If kontrolka.Resize_Y Then
                            tmp_Y = Int(kontrolka.Size_Y * height / Initial_Form_Size_Y)
                        End If
                        kontrolka_obj.Size = New Size(tmp_X, tmp_Y)

                        ' Repainting and pumping messages after each control lets the form redraw
                        ' during a long list, not only at the end.
                        kontrolka_obj.Refresh()
                        Application.DoEvents()
                    Catch ex As Exception
                        Return -1
                    End Try
                End If

            Next

            res = ControlObj.Length

            WinForm.Refresh()
            Application.DoEvents()
        End If
        Return res
    End Function
End Class
End Namespace
