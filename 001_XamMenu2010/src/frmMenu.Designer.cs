namespace XamMenu2010
{
    partial class frmMenu
    {
        // Windows フォーム デザイナで必要です。
        private System.ComponentModel.IContainer components = null;

        // フォームがコンポーネントの一覧をクリーンアップするために dispose をオーバーライドします。
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        // メモ: 以下のプロシージャは Windows フォーム デザイナで必要です。
        private void InitializeComponent()
        {
            this.SuspendLayout();
            //
            // frmMenu
            //
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 12F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(500, 163);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Fixed3D;
            this.MaximizeBox = false;
            this.Name = "frmMenu";
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
            this.Text = "Xam2010起動メニュー";
            this.ResumeLayout(false);
        }
    }
}
