namespace Word2010AddIn
{
    partial class FrmWaiting
    {
        /// <summary>
        /// 必要なデザイナー変数です。
        /// </summary>
        private System.ComponentModel.IContainer components = null;

        /// <summary>
        /// 使用中のリソースをすべてクリーンアップします。
        /// </summary>
        /// <param name="disposing">マネージ リソースが破棄される場合 true、破棄されない場合は false です。</param>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #region Windows フォーム デザイナーで生成されたコード

        /// <summary>
        /// デザイナー サポートに必要なメソッドです。このメソッドの内容を
        /// コード エディターで変更しないでください。
        /// </summary>
        private void InitializeComponent()
        {
            this.label_msg_1 = new System.Windows.Forms.Label();
            this.label_msg_2 = new System.Windows.Forms.Label();
            this.SuspendLayout();
            // 
            // label_msg_1
            // 
            this.label_msg_1.AutoSize = true;
            this.label_msg_1.Location = new System.Drawing.Point(28, 20);
            this.label_msg_1.Name = "label_msg_1";
            this.label_msg_1.Size = new System.Drawing.Size(217, 12);
            this.label_msg_1.TabIndex = 0;
            this.label_msg_1.Text = "グループ設定のために原文を解析しています。";
            // 
            // label_msg_2
            // 
            this.label_msg_2.AutoSize = true;
            this.label_msg_2.Location = new System.Drawing.Point(81, 40);
            this.label_msg_2.Name = "label_msg_2";
            this.label_msg_2.Size = new System.Drawing.Size(110, 12);
            this.label_msg_2.TabIndex = 1;
            this.label_msg_2.Text = "しばらくお待ちください。";
            // 
            // FrmWaiting
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 12F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(272, 76);
            this.ControlBox = false;
            this.Controls.Add(this.label_msg_2);
            this.Controls.Add(this.label_msg_1);
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "FrmWaiting";
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
            this.Text = "FrmWaiting";
            this.TopMost = true;
            this.ResumeLayout(false);
            this.PerformLayout();

        }

        #endregion

        private System.Windows.Forms.Label label_msg_1;
        private System.Windows.Forms.Label label_msg_2;
    }
}
