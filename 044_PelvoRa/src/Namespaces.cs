// Namespaces that 044 names in `using` lines only; no type of theirs is used. (An empty namespace of the
// referenced MyWebLibs assembly would not be seen, so they are declared here.)
namespace MyWebLibs.Base {}
namespace MyWebLibs.Database {}
namespace MyWebLibs.Authentication {}
namespace MyWebLibs.Properties {}
namespace MyWebLibs.DataAccess {}
namespace MyWebLibs.Web {}
namespace MyWebLibs.Components {}
namespace PelvoRa.Utilities {}
namespace DataListRepeat4 {}
