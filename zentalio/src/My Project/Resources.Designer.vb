Option Strict On
Option Explicit On

Namespace My.Resources

    '''<summary>
    '''  The 16x16 button images. They are the files Resources\*.png, embedded under the names
    '''  zentalio.&lt;file&gt; and read with GetManifestResourceStream, so no .resx with bitmaps is
    '''  needed. Each read returns a new Bitmap, as a .resx resource would.
    '''</summary>
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
     Global.Microsoft.VisualBasic.HideModuleNameAttribute()>
    Friend Module Resources

        Private Function Obrazek(ByVal plik As String) As Global.System.Drawing.Bitmap
            Dim asm As Global.System.Reflection.Assembly = GetType(Resources).Assembly
            Using stream As Global.System.IO.Stream = asm.GetManifestResourceStream(asm.GetName().Name & "." & plik)
                If stream Is Nothing Then Return Nothing
                ' A copy, so the image does not depend on the stream closed here.
                Using bmp As New Global.System.Drawing.Bitmap(stream)
                    Return New Global.System.Drawing.Bitmap(bmp)
                End Using
            End Using
        End Function

        Friend ReadOnly Property Cancel_16x16() As Global.System.Drawing.Bitmap
            Get
                Return Obrazek("Cancel_16x16.png")
            End Get
        End Property

        Friend ReadOnly Property Check_16x16() As Global.System.Drawing.Bitmap
            Get
                Return Obrazek("Check_16x16.png")
            End Get
        End Property

        Friend ReadOnly Property Check_16x161() As Global.System.Drawing.Bitmap
            Get
                Return Obrazek("Check_16x161.png")
            End Get
        End Property

        Friend ReadOnly Property Edit_16x16() As Global.System.Drawing.Bitmap
            Get
                Return Obrazek("Edit_16x16.png")
            End Get
        End Property

        Friend ReadOnly Property Find_16x16() As Global.System.Drawing.Bitmap
            Get
                Return Obrazek("Find_16x16.png")
            End Get
        End Property

        Friend ReadOnly Property info() As Global.System.Drawing.Bitmap
            Get
                Return Obrazek("info.png")
            End Get
        End Property

        Friend ReadOnly Property Log_Out_16x16() As Global.System.Drawing.Bitmap
            Get
                Return Obrazek("Log_Out_16x16.png")
            End Get
        End Property

        Friend ReadOnly Property Save_16x16() As Global.System.Drawing.Bitmap
            Get
                Return Obrazek("Save_16x16.png")
            End Get
        End Property
    End Module
End Namespace
