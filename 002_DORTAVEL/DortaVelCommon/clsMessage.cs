/*
 * Holds one settable message string and nothing else.
 */
namespace DortaVelCommon
{
    public class clsMessage
    {
        public string Message { get; set; }
    }
}
