namespace GarroTix.Orion.Applications {
/// <summary>
/// A document host that can be told to end: the main window sets ForceExit when its start-up
/// must stop, and its start-up sequence closes it then.
/// </summary>
public interface IAppDoc {
    bool ForceExit { get; set;}
}
}
