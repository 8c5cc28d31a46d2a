namespace GarroTix.Orion.Extensions {
/// <summary>
/// CommandStatus describes the current status of an OMCommand.
/// </summary>
[System.Serializable]
public enum CommandStatus
{
	/// <summary>
	/// Unknown - Uknown status</summary>
	Unknown = 0,

	/// <summary>
	/// Initialized - The command is ready for execution
	/// </summary>
	Initialized= 1,

	/// <summary>
	/// Executed -  The command has been executed
	/// </summary>
	Executed = 100,

	/// <summary>
	/// The command has been aborted
	/// </summary>
	Aborted = 200,

	/// <summary>
	/// Disabled - The command is not currently accessible
	/// </summary>
	Disabled = 500,
}
}
