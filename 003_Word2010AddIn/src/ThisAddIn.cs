using System;
using System.Windows.Forms;

namespace Word2010AddIn
{
    /// <summary>
    /// WordのVSTOアドインで作成されたプロジェクトに対し、拡張機能を提供します。
    /// </summary>
    public partial class ThisAddIn
    {
        #region イベント処理

        // VSTOアドインスタート 
        private void ThisAddIn_Startup(object sender, System.EventArgs e)
        {
        }

        // VSTOアドイン終了  
        private void ThisAddIn_Shutdown(object sender, System.EventArgs e)
        {
        }

        #endregion
    }
}
