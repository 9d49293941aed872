/*
 * Borderless form filled by a gray anchored panel, laid out in InitializeComponent.
 */
using System.Windows.Forms;

namespace JoinNow
{
    public partial class frmTransparentLayer : Form
    {
        // Constructor
        public frmTransparentLayer()
        {
            InitializeComponent();
        }
    }
}
