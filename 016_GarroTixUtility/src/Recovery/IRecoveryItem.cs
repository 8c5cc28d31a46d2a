namespace GarroTix.Utility.Recovery
{
    /// <summary>
    /// An item RecoveryList builds from a file path.
    /// </summary>
    public interface IRecoveryItem
    {
        void Load(string location);
    }
}
