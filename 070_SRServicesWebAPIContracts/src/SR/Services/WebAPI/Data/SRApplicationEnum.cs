/*
 * Eight application identifiers. Their underlying values run from 0 to 7 in declaration order, so
 * reordering them changes their numbers.
 */
namespace SR.Services.WebAPI.Data
{
    public enum SRApplicationEnum
    {
        SrFrontEnd,
        SrLink,
        Link2Sr,
        MachineStruXure,
        MobileUniversalApp,
        SysConf,
        ClientApi,
        Tests
    }
}
