using System.Windows.Forms;

namespace BeldaZoTree
{
    /// <summary>
    /// The dialog BeldaZoTreeCtrl shows to add or edit a category, site, program or number.
    /// </summary>
    public partial class EditCategory : Form
    {
        public EditCategory()
        {
            InitializeComponent();
        }

        public string Title
        {
            get { return Text; }
            set { Text = value; }
        }

        public string LabelName
        {
            get { return lblName.Text; }
            set { lblName.Text = value; }
        }

        public string EnteredValue
        {
            get { return txtValue.Text.Trim(); }
            set { txtValue.Text = value; }
        }
    }
}
