/*
 * Waiting dialog with no control box or minimize and maximize buttons, kept topmost and centred on
 * its parent; the constructor only builds the designer layout.
 */
using System.Windows.Forms;

namespace Word2010AddIn
{
    public partial class FrmWaiting : Form
    {
        #region 定数

        #endregion

        #region アトリビュート
        #endregion
        #region プロパティ
        #endregion
        #region データメンバ
        #endregion
        #region コンストラクタ
        /// <summary>
        /// コンストラクタ
        /// </summary>
        public FrmWaiting()
        {
            InitializeComponent();
        }
        #endregion


    }
}
