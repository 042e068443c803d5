// Namespaces the files import but take no type from.
namespace CSEXAM { }
namespace CSEXAM.Lib { }
namespace TDCFunctions { }
namespace TDCSmartPlatform.Models { }
namespace DortaVelCommon.Service { }
