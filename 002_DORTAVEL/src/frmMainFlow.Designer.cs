namespace DORTAVEL
{
    partial class frmMainFlow
    {
        private System.ComponentModel.IContainer components = null;

        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        private void InitializeComponent()
        {
            this.SuspendLayout();
            // 
            // frmMainFlow
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 12F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(354, 158);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None;
            this.Name = "frmMainFlow";
            this.ShowIcon = false;
            this.ShowInTaskbar = false;
            this.Text = "frmMain";
            this.Load += new System.EventHandler(this.frmMainFlow_Load);
            this.ResumeLayout(false);
        }
    }
}
