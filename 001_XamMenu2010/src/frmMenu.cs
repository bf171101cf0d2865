/*
 * A fixed-border, centered menu window; its constructor only runs the designer setup.
 */
using System.Windows.Forms;

namespace XamMenu2010
{
    public partial class frmMenu : Form
    {
        public frmMenu()
        {
            // この呼び出しは Windows フォーム デザイナで必要です。
            InitializeComponent();
        }
    }
}
