using System.ServiceModel;

namespace JaldeMex.SoftwareUpdate
{
    /// <summary>
    /// The running agent's service on its named pipe, used by later starts of the program.
    /// </summary>
    [ServiceContract]
    public interface IBackgroundSesu
    {
        /// <summary>
        /// Hands a command line to the running agent; true when it was taken.
        /// </summary>
        [OperationContract]
        bool EvaluateCommandLine(string[] args);

        /// <summary>
        /// True when the agent is up; processId is the caller's.
        /// </summary>
        [OperationContract]
        bool Ping(int processId);
    }
}
