using System.Windows.Forms;

namespace DORTAVEL
{
    public class frmScoreSummary : baseForm
    {
        public frmScoreSummary(bool bHaveError)
        {
        }
    }
}
