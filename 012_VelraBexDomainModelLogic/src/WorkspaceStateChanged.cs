/*
 * An EventArgs subclass that adds no data of its own.
 */
using System;

namespace VelraBex.DomainModel.Logic
{
    public class WorkspaceStateChanged : EventArgs
    {
    }
}
