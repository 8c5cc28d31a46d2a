/*
 * Hands each dispatched command to the ExecutionRequested subscribers. When there are none,
 * Dispatch does nothing.
 */
namespace GarroTix.Utility.Management
{
    public class CommandDispatcher
    {
        // Dogaaj za izvršiti
        public event CommandExecutionRequest ExecutionRequested;

        public void Dispatch(IApplicationCommand cmd)
        {
            if (ExecutionRequested != null) ExecutionRequested(cmd);
        }
    }
}
