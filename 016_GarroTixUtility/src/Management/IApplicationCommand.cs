namespace GarroTix.Utility.Management
{
    /// <summary>
    /// A command the application runs through CommandDispatcher; Execute reports success.
    /// </summary>
    public interface IApplicationCommand
    {
        bool Execute();
    }

    /// <summary>
    /// Raised by CommandDispatcher for each command to run.
    /// </summary>
    public delegate void CommandExecutionRequest(IApplicationCommand cmd);
}
