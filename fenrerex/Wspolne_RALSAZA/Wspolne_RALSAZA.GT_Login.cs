using System;
using System.Data;
using System.Data.SqlClient;
using System.Drawing;
using System.IO;
using System.Windows.Forms;
using System.Xml;
namespace fenrerex
{
    public partial class Wspolne_RALSAZA
    {
        /// <summary>
        /// The program's XML configuration file:
        /// CommonApplicationData\RALSAZA\&lt;Reg_Proj_XML&gt;\&lt;reg_proj_xml&gt;.xml.
        /// </summary>
        public static string PlikKonfiguracjiXml(string Reg_Proj_XML)
        {
            return Path.Combine(Path.Combine(Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), "RALSAZA"), Reg_Proj_XML), Reg_Proj_XML.ToLower() + ".xml");
        }

        /// <summary>
        /// Login window: the operator is chosen from the ERP's operators (dbo.pd_Uzytkownik) and
        /// logs in with the password kept there. The operator chosen last is remembered in the
        /// program's XML configuration file (CommonApplicationData\RALSAZA\&lt;program&gt;\&lt;program&gt;.xml,
        /// node &lt;program&gt;/Konfiguracja/GT_UserId) and offered at the next start.
        /// Use: Init, ShowDialog, then fmResult (the operator's id, or -1 when cancelled) and
        /// UstawUzytkownikGT.
        /// </summary>
        public class GT_Login : Form
        {
            /// <summary>The chosen operator's id after a login, -1 when none.</summary>
            public int fmResult = -1;

            private DataTable dtUzytkownicy = new DataTable();
            private string Reg_Proj_XML = "";
            private bool BezHasla = false;
            private string NazwiskoImie = "";
            private string Haslo = "";

            private Label lb_Uzytkownik = new Label();
            private ComboBox cmb_Uzytkownik = new ComboBox();
            private Label lb_Haslo = new Label();
            private TextBox tx_Haslo = new TextBox();
            private Button bt_OK = new Button();
            private Button bt_Anuluj = new Button();

            public GT_Login()
            {
                InitializeComponent();
            }

            private void InitializeComponent()
            {
                this.SuspendLayout();

                lb_Uzytkownik.Name = "lb_Uzytkownik";
                lb_Uzytkownik.Text = "Operator:";
                lb_Uzytkownik.Location = new Point(12, 15);
                lb_Uzytkownik.Size = new Size(70, 20);

                cmb_Uzytkownik.Name = "cmb_Uzytkownik";
                cmb_Uzytkownik.DropDownStyle = ComboBoxStyle.DropDownList;
                cmb_Uzytkownik.Location = new Point(90, 12);
                cmb_Uzytkownik.Size = new Size(220, 21);
                cmb_Uzytkownik.TabIndex = 0;

                lb_Haslo.Name = "lb_Haslo";
                lb_Haslo.Text = "Hasło:";
                lb_Haslo.Location = new Point(12, 46);
                lb_Haslo.Size = new Size(70, 20);

                tx_Haslo.Name = "tx_Haslo";
                tx_Haslo.PasswordChar = '*';
                tx_Haslo.Location = new Point(90, 43);
                tx_Haslo.Size = new Size(220, 20);
                tx_Haslo.TabIndex = 1;

                bt_OK.Name = "bt_OK";
                bt_OK.Text = "Zaloguj";
                bt_OK.Location = new Point(154, 78);
                bt_OK.Size = new Size(75, 25);
                bt_OK.TabIndex = 2;
                bt_OK.Click += new EventHandler(bt_OK_Click);

                bt_Anuluj.Name = "bt_Anuluj";
                bt_Anuluj.Text = "Anuluj";
                bt_Anuluj.Location = new Point(235, 78);
                bt_Anuluj.Size = new Size(75, 25);
                bt_Anuluj.TabIndex = 3;
                bt_Anuluj.Click += new EventHandler(bt_Anuluj_Click);

                this.Name = "GT_Login";
                this.Text = "Logowanie operatora";
                this.ClientSize = new Size(324, 115);
                this.FormBorderStyle = FormBorderStyle.FixedDialog;
                this.MaximizeBox = false;
                this.MinimizeBox = false;
                this.ShowInTaskbar = false;
                this.StartPosition = FormStartPosition.CenterScreen;
                this.AcceptButton = bt_OK;
                this.CancelButton = bt_Anuluj;
                this.Controls.Add(lb_Uzytkownik);
                this.Controls.Add(cmb_Uzytkownik);
                this.Controls.Add(lb_Haslo);
                this.Controls.Add(tx_Haslo);
                this.Controls.Add(bt_OK);
                this.Controls.Add(bt_Anuluj);
                this.Shown += new EventHandler(GT_Login_Shown);

                this.ResumeLayout(false);
                this.PerformLayout();
            }

            /// <summary>
            /// Reads the operators and prepares the window. The operator offered is UzytkownikId,
            /// or with -1 the one remembered in the XML file of Reg_Proj_XML, else the first.
            /// BezHasla lets the operator in without checking the password. Returns False when
            /// the operators cannot be read or there are none.
            /// </summary>
            public bool Init(SqlConnection SqlConn, string Reg_Proj_XML, bool BezHasla = false, int UzytkownikId = -1)
            {
                this.Reg_Proj_XML = Reg_Proj_XML ?? "";
                this.BezHasla = BezHasla;
                fmResult = -1;

                if (!sql_Select(SqlConn, true, ref dtUzytkownicy, "SELECT uz_Id, uz_Nazwisko, uz_Imie, uz_Haslo FROM dbo.pd_Uzytkownik ORDER BY uz_Nazwisko, uz_Imie", "Błąd odczytu operatorów", null, 1500, null))
                    return false;
                if (dtUzytkownicy.Rows.Count == 0)
                {
                    blad("Brak operatorów w bazie danych");
                    return false;
                }

                dtUzytkownicy.Columns.Add("NazwiskoImie", typeof(string));
                foreach (DataRow r in dtUzytkownicy.Rows)
                    r["NazwiskoImie"] = (r["uz_Nazwisko"].ToString() + " " + r["uz_Imie"].ToString()).Trim();
                cmb_Uzytkownik.DisplayMember = "NazwiskoImie";
                cmb_Uzytkownik.ValueMember = "uz_Id";
                cmb_Uzytkownik.DataSource = dtUzytkownicy;

                if (UzytkownikId < 0)
                    UzytkownikId = OstatniUzytkownik();
                cmb_Uzytkownik.SelectedIndex = 0;
                for (int i = 0; i < dtUzytkownicy.Rows.Count; i++)
                {
                    if (Convert.ToInt32(dtUzytkownicy.Rows[i]["uz_Id"]) == UzytkownikId)
                    {
                        cmb_Uzytkownik.SelectedIndex = i;
                        break;
                    }
                }
                return true;
            }

            private void GT_Login_Shown(object sender, EventArgs e)
            {
                tx_Haslo.Focus();
            }

            private void bt_OK_Click(object sender, EventArgs e)
            {
                if (cmb_Uzytkownik.SelectedIndex < 0)
                    return;
                DataRow r = dtUzytkownicy.Rows[cmb_Uzytkownik.SelectedIndex];
                string hasloBazy = Convert.IsDBNull(r["uz_Haslo"]) ? "" : r["uz_Haslo"].ToString();
                if (!BezHasla && tx_Haslo.Text != hasloBazy)
                {
                    blad("~Nieprawidłowe hasło operatora: " + r["NazwiskoImie"].ToString());
                    tx_Haslo.SelectAll();
                    tx_Haslo.Focus();
                    return;
                }
                fmResult = Convert.ToInt32(r["uz_Id"]);
                NazwiskoImie = r["NazwiskoImie"].ToString();
                Haslo = tx_Haslo.Text;
                ZapiszOstatniegoUzytkownika(fmResult);
                this.DialogResult = DialogResult.OK;
                this.Close();
            }

            private void bt_Anuluj_Click(object sender, EventArgs e)
            {
                fmResult = -1;
                this.DialogResult = DialogResult.Cancel;
                this.Close();
            }

            /// <summary>
            /// Puts the logged-in operator (id, "Nazwisko Imie", password) into the connection data.
            /// </summary>
            public void UstawUzytkownikGT(ref StructBazaSQL_NonCOM Myconn)
            {
                Myconn.GTUserId = fmResult;
                Myconn.GTUserNazwiskoImie = NazwiskoImie;
                UstawGTUserHaslo(Haslo, ref Myconn);
            }

            /// <summary>
            /// Puts the operator's password into the connection data; the ERP login uses it.
            /// </summary>
            public static void UstawGTUserHaslo(string Haslo, ref StructBazaSQL_NonCOM Myconn)
            {
                Myconn.GTUserHaslo = Haslo ?? "";
            }

            /// <summary>
            /// The operator id remembered in the XML file, -1 when there is none.
            /// </summary>
            private int OstatniUzytkownik()
            {
                int functionReturnValue = -1;
                try
                {
                    string plik = PlikKonfiguracjiXml(Reg_Proj_XML);
                    if (Reg_Proj_XML.Length > 0 && File.Exists(plik))
                    {
                        XmlDocument xmlDoc = new XmlDocument();
                        xmlDoc.Load(plik);
                        XmlNode n = xmlDoc.SelectSingleNode("/" + Reg_Proj_XML + "/Konfiguracja/GT_UserId");
                        if (n != null && !int.TryParse(n.InnerText.Trim(), out functionReturnValue))
                            functionReturnValue = -1;
                    }
                }
                catch (Exception)
                {
                    // An unreadable file only means no operator is offered.
                    functionReturnValue = -1;
                }
                return functionReturnValue;
            }

            /// <summary>
            /// Writes the operator id into the XML file, keeping everything else in it; the file
            /// and its nodes are made when missing.
            /// </summary>
            private void ZapiszOstatniegoUzytkownika(int UzytkownikId)
            {
                if (Reg_Proj_XML.Length == 0)
                    return;
                try
                {
                    string plik = PlikKonfiguracjiXml(Reg_Proj_XML);
                    XmlDocument xmlDoc = new XmlDocument();
                    if (File.Exists(plik))
                        xmlDoc.Load(plik);
                    else
                        Directory.CreateDirectory(Path.GetDirectoryName(plik));
                    XmlNode root = xmlDoc.SelectSingleNode("/" + Reg_Proj_XML);
                    if (root == null)
                    {
                        if (xmlDoc.DocumentElement != null)
                            return; // a different file: left as it is
                        root = xmlDoc.AppendChild(xmlDoc.CreateElement(Reg_Proj_XML));
                    }
                    XmlNode konf = root.SelectSingleNode("Konfiguracja");
                    if (konf == null)
                        konf = root.AppendChild(xmlDoc.CreateElement("Konfiguracja"));
                    XmlNode n = konf.SelectSingleNode("GT_UserId");
                    if (n == null)
                        n = konf.AppendChild(xmlDoc.CreateElement("GT_UserId"));
                    n.InnerText = UzytkownikId.ToString();
                    xmlDoc.Save(plik);
                }
                catch (Exception)
                {
                    // Remembering the operator is a convenience; the login goes on without it.
                }
            }
        }
    }
}
