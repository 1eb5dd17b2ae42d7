namespace STUDIO_LOGGER { class _x{} }
namespace IEC103DotNetDriver.Common.Structures { class _x{} }
namespace IEC103DotNetDriver.Common { class _x{} }
namespace Studio.Data.Driver.Common { class _x{} }
