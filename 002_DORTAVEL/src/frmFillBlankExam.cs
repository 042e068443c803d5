using System.Windows.Forms;

namespace DORTAVEL
{
    public class frmFillBlankExam : baseForm
    {
        public frmFillBlankExam()
        {
        }
    }
}
