/*
 * Lists two choices, LocalMachine and CurrentUser; LocalMachine is value zero, the default.
 */
namespace TORVATRA.Driver.Common
{
    enum AppRegistryEnum
    {
        LocalMachine,
        CurrentUser
    }
}
