Imports System.Reflection

Namespace fenrerex
    ''' <summary>
    ''' Splash screen at start and the "About" window. Shows the program's name, version and
    ''' licence name, read from the Shared fields Reg_Proj, Reg_Proj_Wersja and licNazwa of the
    ''' program's open main form.
    ''' Splash: SplashTime (ms), then init(True, False): shown without waiting, closes by itself.
    ''' About: SplashScreen = False, then init(False, True): modal until closed.
    ''' </summary>
    Public Class fm_about
        Inherits Form

        ''' <summary>How long the splash screen stays, in milliseconds.</summary>
        Public SplashTime As Integer = 2000
        ''' <summary>True: shown as the splash screen (no frame, no button, closes after SplashTime).</summary>
        Public SplashScreen As Boolean = True

        Private lb_Program As New Label
        Private lb_Wersja As New Label
        Private lb_Licencja As New Label
        Private WithEvents bt_OK As New Button
        Private WithEvents tmSplash As New Timer

        Public Sub New()
            MyBase.New()
            InitializeComponent()
        End Sub

        Private Sub InitializeComponent()
            Me.SuspendLayout()
            lb_Program.Name = "lb_Program"
            lb_Program.Font = New Font(Me.Font.FontFamily, 14.0F, FontStyle.Bold)
            lb_Program.TextAlign = ContentAlignment.MiddleCenter
            lb_Program.Location = New Point(10, 20)
            lb_Program.Size = New Size(340, 30)

            lb_Wersja.Name = "lb_Wersja"
            lb_Wersja.TextAlign = ContentAlignment.MiddleCenter
            lb_Wersja.Location = New Point(10, 60)
            lb_Wersja.Size = New Size(340, 20)

            lb_Licencja.Name = "lb_Licencja"
            lb_Licencja.TextAlign = ContentAlignment.MiddleCenter
            lb_Licencja.ForeColor = Color.DarkRed
            lb_Licencja.Location = New Point(10, 85)
            lb_Licencja.Size = New Size(340, 20)

            bt_OK.Name = "bt_OK"
            bt_OK.Text = "&OK"
            bt_OK.Location = New Point(143, 120)
            bt_OK.Size = New Size(75, 25)
            bt_OK.DialogResult = DialogResult.OK

            Me.Controls.AddRange(New Control() {lb_Program, lb_Wersja, lb_Licencja, bt_OK})
            Me.AcceptButton = bt_OK
            Me.CancelButton = bt_OK
            Me.ClientSize = New Size(360, 160)
            Me.FormBorderStyle = FormBorderStyle.FixedDialog
            Me.MaximizeBox = False
            Me.MinimizeBox = False
            Me.ShowInTaskbar = False
            Me.StartPosition = FormStartPosition.CenterScreen
            Me.Name = "fm_about"
            Me.Text = "O programie"
            Me.ResumeLayout(False)
        End Sub

        ''' <summary>
        ''' Splash: shows the window without waiting and closes it after SplashTime. Otherwise the
        ''' About window, modal when Modalne.
        ''' </summary>
        Public Sub init(ByVal Splash As Boolean, ByVal Modalne As Boolean)
            Dim Program As String = PoleProgramu("Reg_Proj")
            If Program.Length = 0 Then Program = Application.ProductName
            Dim Wersja As String = PoleProgramu("Reg_Proj_Wersja")
            If Wersja.Length = 0 Then Wersja = Application.ProductVersion
            lb_Program.Text = Program
            lb_Wersja.Text = "Wersja: " & Wersja
            lb_Licencja.Text = PoleProgramu("licNazwa")
            Me.Text = "O programie " & Program

            SplashScreen = Splash
            If SplashScreen Then
                Me.FormBorderStyle = FormBorderStyle.FixedSingle
                Me.ControlBox = False
                Me.Text = Program
                bt_OK.Visible = False
                tmSplash.Interval = Math.Max(SplashTime, 1)
                Me.Show()
                Me.Refresh()
                tmSplash.Start()
            ElseIf Modalne Then
                Me.ShowDialog()
            Else
                Me.Show()
            End If
        End Sub

        Private Sub tmSplash_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles tmSplash.Tick
            tmSplash.Stop()
            ' A window disabled by a modal dialog (the database choice, the login) ignores Close under Mono.
            Me.Enabled = True
            Me.Close()
        End Sub

        ''' <summary>
        ''' A Shared field of the program's main form (the open form that declares it), as text;
        ''' empty when no open form has it.
        ''' </summary>
        Private Shared Function PoleProgramu(ByVal Nazwa As String) As String
            For Each f As Form In Application.OpenForms
                If TypeOf f Is fm_about Then Continue For
                Dim Pole As FieldInfo = f.GetType.GetField(Nazwa, BindingFlags.Public Or BindingFlags.Static Or BindingFlags.FlattenHierarchy)
                If Pole IsNot Nothing Then
                    Dim Wartosc As Object = Pole.GetValue(Nothing)
                    Return If(Wartosc Is Nothing, "", Wartosc.ToString)
                End If
            Next
            Return ""
        End Function

    End Class
End Namespace
