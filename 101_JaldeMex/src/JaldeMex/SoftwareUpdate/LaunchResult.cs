namespace JaldeMex.SoftwareUpdate
{
    public enum LaunchResult
    {
        /// <summary>
        /// Neither a running agent answered nor could this process become the agent.
        /// </summary>
        Failed,

        /// <summary>
        /// A running agent took over the command line; this process can end.
        /// </summary>
        Succeeded,

        /// <summary>
        /// This process is now the agent of the user session.
        /// </summary>
        NewServerCreated
    }
}
