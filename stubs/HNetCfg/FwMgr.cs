// Stand-in for the Windows firewall manager, the COM class HNetCfg.FwMgr (LocalPolicy.CurrentProfile
// .FirewallEnabled): VB's CreateObject finds this class by its ProgId among the program's
// assemblies. The current profile's FirewallEnabled is kept in firewall.state beside this assembly
// ("on" or "off"), so each switch can be read back.
using System.IO;
using System.Runtime.InteropServices;

namespace HNetCfg
{
    [ProgId("HNetCfg.FwMgr")]
    public class FwMgr
    {
        static string StateFile => Path.Combine(Path.GetDirectoryName(typeof(FwMgr).Assembly.Location), "firewall.state");

        public FwMgr LocalPolicy => this;
        public FwMgr CurrentProfile => this;

        public bool FirewallEnabled
        {
            get => !File.Exists(StateFile) || File.ReadAllText(StateFile).Trim() == "on";
            set => File.WriteAllText(StateFile, value ? "on" : "off");
        }
    }
}
