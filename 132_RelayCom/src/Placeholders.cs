namespace RelayCom { internal static class Placeholder1 { } }
namespace RelayCom.VS4Codecs { public class LowMatrixCodec { } public class MatrixCodec { } }
namespace RelayCom.Utils { internal static class Placeholder3 { } }
namespace RelayCom.Services { internal static class Placeholder4 { } }
namespace RelayCom.Lego { internal static class Placeholder5 { } }
namespace RelayCom.FileDevice { internal static class Placeholder6 { } }
namespace RelayCom.Compilation.Helpers { internal static class Placeholder7 { } }
namespace RelayCom.VepsetStack { public class ParameterDB {} public class DBItem {} public class DBMenuItem {} public class Device {} public interface IParameterDB {} public class ItemTransferTask {} }
