using System.Windows.Forms;

namespace DORTAVEL
{
    /// <summary>The base of the exam client's forms.</summary>
    public class baseForm : Form
    {
        private DialogResult mPendingResult = DialogResult.None;

        /// <summary>
        /// As Form.DialogResult, except that a modal form closes only after the handler that set it
        /// has returned, as on Windows. (Mono closes it at once, before the handler can mark the
        /// close as its own, and a FormClosing that cancels a user close would cancel it.)
        /// </summary>
        public new DialogResult DialogResult
        {
            get { return mPendingResult != DialogResult.None ? mPendingResult : base.DialogResult; }
            set
            {
                mPendingResult = value;
                if (Modal && value != DialogResult.None)
                    BeginInvoke((MethodInvoker)(() => { if (!IsDisposed && Visible) Close(); }));
            }
        }

        protected override void OnFormClosing(FormClosingEventArgs e)
        {
            base.OnFormClosing(e);
            // A cancelled close forgets the result, as Windows does.
            if (e.Cancel)
                mPendingResult = DialogResult.None;
        }

        protected override void OnFormClosed(FormClosedEventArgs e)
        {
            base.OnFormClosed(e);
            if (mPendingResult != DialogResult.None)
                base.DialogResult = mPendingResult;
        }
    }
}
