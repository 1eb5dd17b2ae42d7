using System;
using System.Collections.Generic;
using TORVATRA.Driver.Drivers;

namespace TORVATRA.Driver.Interface
{
    /// <summary>
    /// this interface should have the metods for the driver object
    /// the driver will do all operations, which is required (load settings, filter,...)
    /// </summary>
    public interface IDriver : IDisposable
    {
        /// <summary>
        /// is fired, when the listing startes
        /// </summary>
        event EventHandler<OperationEventArgs> Listing;
        /// <summary>
        /// is fired, when the listing end
        /// </summary>
        event EventHandler<OperationEventArgs> Listed;

        /// <summary>
        /// list of the founded elements
        /// </summary>
        List<IElement> List { get; set; }

        /// <summary>
        /// start the listing with the attributes of the operation
        /// </summary>
        /// <param name="operation"></param>
        void StartList(OperationDescription operation);

        /// <summary>
        /// cancel all operation belongs to the driver
        /// </summary>
        void Cancel();

    }
}
