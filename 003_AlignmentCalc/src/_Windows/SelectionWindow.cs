/*
 * Provides a modal combo-box dialog for choosing one alignment or profile from the current
 * drawing. The base constructor calls the abstract InitializeIdNameCol to fill IdNameCol, then
 * preselects its first entry; subclasses supply the list and the title. Status records whether OK
 * was pressed, and callers read it along with SelectedIdName, which follows the combo box, after
 * ShowDialog.
 */
using System.Collections.ObjectModel;
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.Civil.ApplicationServices;
using Autodesk.Civil.DatabaseServices;

namespace AlignmentCalc._Windows
{
    public abstract partial class SelectionWindow : Window
    {
        protected abstract void InitializeIdNameCol(CivilDocument civDoc, Transaction ts);
        /// <summary>
        /// Static, so every subclass shares one title and the last constructed window sets it.
        /// </summary>
        public static string WindowTitle { get; protected set; } = "";
        public SelectionWindowStatus Status { get; protected set; }
        public ObservableCollection<IdName> IdNameCol { get; protected set; } = new ObservableCollection<IdName>();
        public IdName SelectedIdName { get; protected set; } = new IdName();

        public SelectionWindow(CivilDocument civDoc, Transaction ts)
        {
            InitializeComponent();
            // This virtual call runs the subclass override before the subclass constructor body,
            // so the override cannot rely on anything that body sets.
            InitializeIdNameCol(civDoc, ts);
            InitializeSelectedIdName();
        }

        protected void InitializeSelectedIdName()
        {
            // Null when the list is empty.
            SelectedIdName = IdNameCol.FirstOrDefault();
        }

        private void CloseIfDataEmpty()
        {
            if (IdNameCol.Count != 0) return;
            MessageBox.Show("ファイル内に該当データがありません。", "エラー", MessageBoxButton.OK);
            Status = SelectionWindowStatus.Canceled;
            Close();
        }

        /// <summary>
        /// An empty list shows an error, marks the window Canceled and closes it, and the remaining
        /// lines still run.
        /// </summary>
        private void SelectionWindow_Loaded(object sender, RoutedEventArgs e)
        {
            CloseIfDataEmpty();
            DataContext = this;
            ComboBox_IdName.SelectedIndex = 0;
        }

        private void SelectionWindow_Closing(object sender, RoutedEventArgs e)
        {
            Status = SelectionWindowStatus.Canceled;
            Close();
        }

        private void IdNameComboBox_SelectionChanged(object sender, SelectionChangedEventArgs e)
        {
            // The as cast gives null if the item is not an IdName.
            SelectedIdName = ComboBox_IdName.SelectedItem as IdName;
        }

        private void Btn_OK_Click(object sender, RoutedEventArgs e)
        {
            Status = SelectionWindowStatus.OK;
            Close();
        }
    }

    public class AlignmentWindow : SelectionWindow
    {
        public AlignmentWindow(CivilDocument civDoc, Transaction ts) : base(civDoc, ts)
        {
            WindowTitle = "線形を選択";
        }

        protected override void InitializeIdNameCol(CivilDocument civDoc, Transaction ts)
        {
            foreach (var id in civDoc.GetAlignmentIds())
            {
                string name = (ts.GetObject(id, OpenMode.ForRead) as Alignment).Name;
                IdNameCol.Add(new IdName() { Id = id, Name = name });
            }
        }
    }

    public class ProfileWindow : SelectionWindow
    {
        public ProfileWindow(CivilDocument civDoc, Transaction ts) : base(civDoc, ts)
        {
            WindowTitle = "縦断を選択";
        }

        protected override void InitializeIdNameCol(CivilDocument civDoc, Transaction ts)
        {
            foreach (var idAli in civDoc.GetAlignmentIds())
            {
                Alignment ali = ts.GetObject(idAli, OpenMode.ForRead) as Alignment;
                string nameAli = ali.Name;

                foreach (var idPro in ali.GetProfileIds())
                {
                    Profile pro = ts.GetObject(idPro, OpenMode.ForRead) as Profile;
                    string namePro = pro.Name;

                    // Existing-ground profiles are left out. Each entry is labelled with its
                    // alignment and profile names, e.g. 線形 : A / 縦断 : B.
                    if (pro.ProfileType != ProfileType.EG) IdNameCol.Add(new IdName { Id = idPro, Name = "線形 : " + nameAli + " / 縦断 : " + namePro });
                }
            }
        }
    }

    /// <summary>
    /// Pairs a database id with the text shown in the combo box.
    /// </summary>
    public class IdName
    {
        public ObjectId Id { get; set; }
        public string Name { get; set; }
    }
}
