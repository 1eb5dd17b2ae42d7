namespace DataModel.G5.DependencyRules.Parameters { internal class TmpA {} }
namespace VelraBex.Strings { internal class TmpB {} }
namespace VelraBex.Resources { internal class TmpC {} }
namespace VelraBex.Services.Domain.Configuration { internal class TmpD {} }
namespace VelraBex.Services.ViewSynchronizer { public interface ISynchronizationData {} }
namespace SevenZip { internal class TmpE {} }
