' Holds the main form's shared state: version and licence constants, the licence object,
' configuration holders, the DataTables and lookup lists used elsewhere, and the control and
' working fields of the form. The constructor only runs the designer's InitializeComponent. Shared
' members exist once per process and are shared by every Form1 instance, while instance fields are
' created with each form.
Imports System.Runtime.InteropServices
Imports InsERT
Imports System.ComponentModel
Imports System.Data.SqlClient

<Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Public Class Form1
    Inherits System.Windows.Forms.Form

#Region " Windows Form Designer generated code "


    ''' <summary>
    ''' InitializeComponent must run before any other code touches the controls, because it creates
    ''' the controls the WithEvents fields refer to.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

#End Region
    ''' <summary>
    ''' These are the same digits as the version text in Reg_Proj_Wersja, so both should be changed
    ''' together.
    ''' </summary>
    Public Const Reg_Proj_Wersja_Int As Integer = 338
    Public Const Reg_Proj_Update_Url As String = "https://updates.example/dane/AktualneWersje/ZENTALIO.xml"


    ''' <summary>
    ''' This is an instance initializer, so it runs after Form1's shared initializers. It therefore
    ''' receives ProgramNumer 4 and MinWersjaUprawenien 330, not zeros.
    ''' </summary>
    Public LicInfo As New RALSAZALicense(Form1.ProgramNumer, Form1.MinWersjaUprawenien, Nothing, Nothing, -1)
    Public Const GTWersjaMin As Short = 5700
    Public Const TxWersjaMin As String = "1.57"


    Public Const Reg_Proj As String = "ECOD GT"
    Public Const Reg_Proj_XML As String = "ZENTALIO"

    ''' <summary>
    ''' VBByRefStr marshals a VB String passed ByRef as a writable native string. FindWindow returns
    ''' IntPtr.Zero when no window matches. SetLastError lets Marshal.GetLastWin32Error read the
    ''' failure code afterwards.
    ''' </summary>
    <DllImport("USER32.DLL", EntryPoint:="FindWindow", CharSet:=CharSet.Auto, SetLastError:=True)>
    Public Shared Function FindWindow(<MarshalAs(UnmanagedType.VBByRefStr)> ByRef lpClassName As String, <MarshalAs(UnmanagedType.VBByRefStr)> ByRef lpWindowName As String) As IntPtr
    End Function

    Public Shared MinWersjaUprawenien As Integer = 330   'frmLogowanie2 -> wspólne
    ''' <summary>
    ''' There is no As clause, so the field is typed Object and holds the version string.
    ''' </summary>
    Public Shared Reg_Proj_Wersja = "3.38 z 03.10.2022"   'frmAbout -> wspólne
    Public Shared ProgramNumer As Byte = 4   'frmAbout -> wspólne
    Public Shared WersjaUprawenien As Integer = 0

    ''' <summary>
    ''' These defaults describe the demo state until a licence value replaces them.
    ''' </summary>
    Public Shared licNazwa As String = "Wersja DEMO"
    Public Shared okNip As String = "111-111-11-11"
    Public Shared Licencja_Numer As Integer = 0

    Public Shared SerwisInsert As Boolean = False
    Public Shared Login_Serwis As String = ""
    Public Shared Haslo_Serwis As String = ""
    Public Shared Liczba_Stanowisk As Integer = 3
    Public ComRun As Boolean = False
    Public Shared WersjaDoPisania As Boolean = False
    ''' <summary>
    ''' This stays Nothing until a connection structure is assigned, so any code that reads it first
    ''' has no connection data.
    ''' </summary>
    Public Shared Myconn As Wspolne_RALSAZA.StructBazaSQL_NonCOM = Nothing
    Public Shared numer_konta As String = ""
    Public export_xml_ZK As String
    Public export_xml_FS As String
    Public export_xml_ZKPotw As String
    Public export_xml_FZ As String
    Public export_xml_AW As String
    Public export_xml_ZD As String
    Public loaded As Boolean = False
    Public ILNustawione As Boolean = False
    Public listatw_esc As Boolean = False
    Public OSF As GT_SferaGT
    Public wn_towar As String
    Public listatw_row As Integer
    Public listatw_filtr As Boolean
    ''' <summary>
    ''' The bound (0) gives each array exactly one element, at index 0.
    ''' </summary>
    Public pmk1(0) As DataColumn
    Public pmk2(0) As DataColumn
    Public pmk3(0) As DataColumn
    Public pmk4(0) As DataColumn
    Public column As DataColumn
    Public column1 As DataColumn
    Public column2 As DataColumn
    Public column3 As DataColumn
    Public bd As BindingSource
    Public Shared cmbM_Magazyn As New GT_WyborMagazynu
    ''' <summary>
    ''' Both template arrays have eight default labels. KhPolaWlasne and TwPolaWlasne stay Nothing
    ''' until they are assigned.
    ''' </summary>
    Public Shared WzKhPolaWlasne() As String = {"Pole Własne 1", "Pole Własne 2", "Pole Własne 3", "Pole Własne 4", "Pole Własne 5", "Pole Własne 6", "Pole Własne 7", "Pole Własne 8"}
    Public Shared KhPolaWlasne As String()
    Public Shared WzTwPolaWlasne() As String = {"Pole Własne 1", "Pole Własne 2", "Pole Własne 3", "Pole Własne 4", "Pole Własne 5", "Pole Własne 6", "Pole Własne 7", "Pole Własne 8"}
    Public Shared TwPolaWlasne As String()
    Public NowaKonfiguracja As Boolean = False
    ''' <summary>
    ''' The upper bound 100 gives 101 slots, indices 0 to 100.
    ''' </summary>
    Friend FlagaImage(100) As Bitmap
    ''' <summary>
    ''' The three configuration holders are shared and start as Nothing, so each must be assigned
    ''' before its members are read.
    ''' </summary>
    Public Shared konf As Konfiguracja_RALSAZA
    Public Shared konf2 As Konfiguracja_RALSAZA
    Public Shared konf3 As Konfiguracja_RALSAZA
    Public bPodmiotKFZWymagaPrzyczyny As Boolean = False
    Public NaviTypDokAuto As Integer = -1
    Public Shared Demo As Boolean = False
    Public Shared DemoData As Date = CDate("2039-10-30")

    ''' <summary>
    ''' Every DataTable here is created empty when the class is first used. Because they are Shared,
    ''' all forms see the same rows, and clearing one affects every reader.
    ''' </summary>
    Public Shared tw_ceny_opis As New DataTable
    Public Shared twct As New DataTable
    Public Shared tw_ceny As New DataTable
    Public Shared towary As New DataTable
    Public Shared firmy As New DataTable
    Public Shared towary_ch As New DataTable
    Public Shared platn As New DataTable
    Public Shared DTdokumenty As New DataTable
    Public Shared DTpozycje As New DataTable
    Public Shared DTsVat As New DataTable
    Public Shared import As New DataTable
    Public Shared podmiot As New DataTable
    Public Shared vat As New DataTable
    Public Shared rabat As New DataTable

    Public Shared DtPanstwa As New DataTable
    Public Shared DtWojewodztwo As New DataTable
    Public Shared DtPolaRozszerzoneTw As New DataTable
    Public Shared DtPolaRozszerzoneTwKwota As New DataTable
    Public Shared DtPolaRozszerzoneKhSl As New DataTable
    Public Shared DtPolaRozszerzoneKFS As New DataTable
    Public Shared DtPolaRozszerzoneKFSData As New DataTable
    Public Shared DtPolaRozszerzoneMag As New DataTable
    Public Shared DtRachBankowy As New DataTable
    Public Shared DTWersjeEDI As New DataTable
    Public Shared DtKat As New DataTable
    Public Shared DTFlagiFS As New DataTable
    ''' <summary>
    ''' The list starts empty and is shared process-wide. Entries added to it persist until they are
    ''' removed explicitly.
    ''' </summary>
    Public Shared LTwPolaStdRozsz As New List(Of Wspolne_RALSAZA.PolaWlasne)

    ''' <summary>
    ''' This is a shared list of file path strings. It starts empty.
    ''' </summary>
    Public Shared LSkasujPlikiXML As New List(Of String)
    Public Shared WersjaFS_KFS As Boolean = False 'czy mamy dodanie FS do KFS...
    Public Shared WersjaFZ_KFZ As Boolean = False

    Public Shared KlientNIPFSKFSMyslnikShlash As String = "9988776655443322"
    Public Shared KlientNIPdoSkracaniaSymbolu As String = "7772972304"


    Public dt2picker As Boolean = False
    Public NowaWersja As New UpdateProgramVersion("", "", -1)
    Public twcv As DataView
    Public LogZKFS As GTLogDB

    'Szybkie filtry dla KFx 'i ZK
    Public SzukanyKhSymbol As String = ""
    ''' <summary>
    ''' The search text fields start empty. ZnalezionyKhId stays -1 until a contractor id is stored,
    ''' so -1 means nothing has been found.
    ''' </summary>
    Public SzukanyKhILN As String = ""
    Public SzukanyKhNazwa As String = ""
    Public ZnalezionyKhId As Integer = -1
    Public ZnalezionyKhSymbol As String = ""
    Public ZnalezionyKhNazwa As String = ""

    ''' <summary>
    ''' WithEvents lets methods with Handles clauses receive this object's events. A new instance is
    ''' created for each form.
    ''' </summary>
    Public WithEvents GTIns As New GT_KhInstynkt
    Public NicNieRobRBZKIN As Boolean = False

    ''' <summary>
    ''' These WithEvents control fields let Handles clauses bind to the controls that the designer
    ''' assigns.
    ''' </summary>
    Friend WithEvents lb_DodEd2 As Label
    Friend WithEvents lb_DodEd3 As Label
    Friend WithEvents pic_Przeczytaj As PictureBox
    Friend WithEvents lb_DodDokZwrotNr As Label
    Friend WithEvents lb_DodPowodKorekty As Label
    Friend WithEvents lk_Magazyn As LinkLabel
    Friend WithEvents DaneGridMenuStrip1 As ContextMenuStrip
    Friend WithEvents MenuDaneGrid_F3 As ToolStripMenuItem
    Friend WithEvents MenuDaneGrid_F4 As ToolStripMenuItem
    Friend WithEvents MenuDaneGrid_F5 As ToolStripMenuItem
    Friend WithEvents PanelTop As Panel
    Friend WithEvents PanelRight As Panel
    Friend WithEvents PanelDown As Panel
    Friend WithEvents PanelGrid As Panel
    Friend WithEvents ch_DodKFS_WspolnyPowodKorekty As CheckBox
    Friend WithEvents ch_DodKFS_PrzyczKorSubiekt As CheckBox

    Private PoDocTmp As SuDokument
    'Dodatkowe...
    Private DodatkoweTrybEdycji As Boolean = False

    Private SDodZamNr As String
    Private SDodWZNr As String
    Private SDodZwrotNr As String
    Private SDodPowodKorekty As String

    Private RCodeByBuyer As String

    ''' <summary>
    ''' Date fields default to Date.MinValue until they are set.
    ''' </summary>
    Private SDodZamDt As Date
    Private SDodZwrotDt As Date
    Private SDodWZDt As Date

    Private SKFSWspolny As Boolean
    Private SKFSPowodSub As Boolean

    ''' <summary>
    ''' Integer fields default to 0 until they are assigned.
    ''' </summary>
    Private SNumerAwizoDnia As Integer
    Private RWersjaEDI As Integer
    Private RNumerAwizoDnia As Integer

    ''' <summary>
    ''' These are more designer-assigned controls, declared WithEvents so their events can be
    ''' handled.
    ''' </summary>
    Friend WithEvents RB_AW_Wysylka As RadioButton
    Friend WithEvents RB_Awizo_WZ As RadioButton
    Friend WithEvents RB_Awizo_FS As RadioButton
    Friend WithEvents lb_Awizo_NaPodstawie As Label
    Friend WithEvents dt_DodWZDt As DateTimePicker
    Friend WithEvents lb_DodWZDt As Label
    Friend WithEvents lb_DodPowodKorekty_F2 As Label
    Friend WithEvents pic_NowaWersja As PictureBox
    Friend WithEvents RB_KFZ_IN As RadioButton
    Friend WithEvents bt_DodajZbiorczo As Button
End Class
