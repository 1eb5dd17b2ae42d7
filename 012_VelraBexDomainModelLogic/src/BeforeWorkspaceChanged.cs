/*
 * Event arguments that carry one settable flag, DisableAutoRead, which handlers can set.
 */
using System;

namespace VelraBex.DomainModel.Logic
{
    public class BeforeWorkspaceChanged : EventArgs
    {
        public Boolean DisableAutoRead { get; set; }
    }
}
