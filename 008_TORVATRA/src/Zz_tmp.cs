namespace Framework.Common.Enums {}
namespace TORVATRA.Dialog.About {}
namespace TORVATRA.Dialog.Authorization {}
namespace TORVATRA.Dialog.Options {}
namespace TORVATRA.Resources {}
namespace TORVATRA.Dialog.AddRemove {}
namespace TORVATRA.Dialog.Login {}
namespace TORVATRA.Common {}
