using System;
using System.Drawing;
using System.Windows.Forms;
namespace fenrerex
{
    public partial class Wspolne_RALSAZA
    {
        /// <summary>
        /// Shows Tekst in a tooltip just below the control. With UkryjPoCzasie the tip hides
        /// itself after Sekundy seconds; otherwise it stays until the tooltip is hidden or shown
        /// again.
        /// </summary>
        public static void TipShowUni(Control Kontrolka, ToolTip Tip, string Tekst, bool UkryjPoCzasie, decimal Sekundy)
        {
            if (Kontrolka == null || Tip == null)
                return;
            PokazTip(Tip, Tekst, Kontrolka, 0, Kontrolka.Height, UkryjPoCzasie, Sekundy);
        }

        /// <summary>
        /// The tip hides itself after 1.5 seconds.
        /// </summary>
        public static void TipShowUni(Control Kontrolka, ToolTip Tip, string Tekst)
        {
            TipShowUni(Kontrolka, Tip, Tekst, true, 1.5m);
        }

        /// <summary>
        /// Without a tooltip of the form's own, a new one is made for this tip.
        /// </summary>
        public static void TipShowUni(Control Kontrolka, string Tekst, bool UkryjPoCzasie, decimal Sekundy)
        {
            TipShowUni(Kontrolka, new ToolTip(), Tekst, UkryjPoCzasie, Sekundy);
        }

        /// <summary>
        /// Shows Tekst in a tooltip below the given cell of the grid, as TipShowUni does for a
        /// control. A cell that is scrolled out of view gets the tip at the grid's top left.
        /// </summary>
        public static void TipShowUniGridCell(DataGridView Grid, ToolTip Tip, string Tekst, DataGridViewCell Komorka, bool UkryjPoCzasie, decimal Sekundy = 1.5m)
        {
            if (Grid == null || Tip == null)
                return;
            Rectangle r = Rectangle.Empty;
            if (Komorka != null && Komorka.RowIndex >= 0 && Komorka.ColumnIndex >= 0)
                r = Grid.GetCellDisplayRectangle(Komorka.ColumnIndex, Komorka.RowIndex, false);
            PokazTip(Tip, Tekst, Grid, r.X, r.Bottom, UkryjPoCzasie, Sekundy);
        }

        /// <summary>
        /// Shows the tip at (x, y) of the control, in place of the one shown there before.
        /// </summary>
        private static void PokazTip(ToolTip Tip, string Tekst, Control Kontrolka, int x, int y, bool UkryjPoCzasie, decimal Sekundy)
        {
            Tip.Hide(Kontrolka);
            if (UkryjPoCzasie)
                Tip.Show(Tekst, Kontrolka, x, y, (int)(Sekundy * 1000));
            else
                Tip.Show(Tekst, Kontrolka, x, y);
        }

        /// <summary>
        /// Brings the form to the front and activates it (after a window of another program,
        /// such as the ERP's, has been in front), without leaving it always on top.
        /// </summary>
        public static void MeTopMost(Form Okno)
        {
            if (Okno == null)
                return;
            if (Okno.WindowState == FormWindowState.Minimized)
                Okno.WindowState = FormWindowState.Normal;
            Okno.TopMost = true;
            Okno.BringToFront();
            Okno.Activate();
            Okno.TopMost = false;
        }
    }
}
