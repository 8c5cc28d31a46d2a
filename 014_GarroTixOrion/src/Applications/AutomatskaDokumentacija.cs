/*
 * Declares the application, data and document contracts, with no logic of their own. IApplication
 * groups configuration, ApplicationExtensions, DataSources and a WinForms owner window. Its
 * Extensions_Execute takes an IExecutableCommand plus an untyped argument and returns an object.
 * The Baza interfaces split record work into IDataLoad and IDataSave, each with its own
 * IExecutableCommand, and IDataOperations joins them with the Move members and a
 * RecordIdentification. IDocumentWindow adds SetCaption to IDocumentOperations, whose CreateLayout
 * takes an ILayout.
 */
namespace GarroTix.Orion.Applications {
/// <summary>
/// UserInterface is typed as IWin32Window, so any Form can be assigned to it, while the licence and
/// product members are get-only through this interface.
/// </summary>
public interface IApplication : GarroTix.Orion.Core.IParticle, GarroTix.Orion.Core.ISubParticle, GarroTix.Orion.Core.IOID, GarroTix.Orion.Core.IPropertyChangedEventProvider {
    GarroTix.Orion.Applications.IApplicationConfiguration Configuration { get; set;}
    GarroTix.Orion.Applications.ApplicationExtensions Extensions { get; set;}
    GarroTix.Orion.Applications.DataSources Connections { get; set;}
    System.Windows.Forms.IWin32Window UserInterface { get; set;}
    void ShowWindow(System.Windows.Forms.Form f);
    bool IsMasterLicence { get;}
    bool IsTrialLicence { get;}
    GarroTix.Common.Licensing.License.ProductLevelEnum ProductLevel { get;}
    string ProductVer { get;}
    void Extensions_Load(string f);
    void Extensions_Initialize();
    object Extensions_Execute(GarroTix.Orion.Extensions.IExecutableCommand c, object args);
    bool Extensions_HandleResult(object o);
}
}
namespace GarroTix.Orion.Baza {
public interface IBaza {
    string DSN { get; set;}
    bool Default { get; set;}
    string Korisnik { get; set;}
    string Zaporka { get; set;}
    string Lokacija { get; set;}
}
}
namespace GarroTix.Orion.Baza {
public interface IDataLoad {
    void LoadData();
    GarroTix.Orion.Extensions.IExecutableCommand LoadCommand { get; set;}
}
}
namespace GarroTix.Orion.Baza {
/// <summary>
/// Because this interface inherits both IDataSave and IDataLoad, an implementer must also supply
/// LoadData, SaveData and both command properties alongside the Move members.
/// </summary>
public interface IDataOperations : IDataSave, IDataLoad {
    RecordIdentification RecordID { get; set;}
    void AddNew();
    void MoveFirst();
    void MoveLast();
    void MoveNext();
    void MovePrevious();
}
}
namespace GarroTix.Orion.Baza {
public interface IDataSave {
    void SaveData();
    GarroTix.Orion.Extensions.IExecutableCommand SaveCommand { get; set;}
}
}
namespace GarroTix.Orion.Baza {
public interface IFieldExplorer {
    string SelectedXml { get; set;}
    string SelectedSql { get; set;}
}
}
namespace GarroTix.Orion.Baza {
public interface IKonekcija : GarroTix.Orion.Objekti.IObjekt, GarroTix.Orion.Objekti.IOsnovniObjekt, GarroTix.Orion.Core.IParticle, GarroTix.Orion.Core.ISubParticle, GarroTix.Orion.Core.IOID, GarroTix.Orion.Core.IPropertyChangedEventProvider {
    string DSN { get; set;}
    string ToString();
}
}
namespace GarroTix.Orion.Baza {
/// <summary>
/// RemoveByName adds removal by a string name beside the index and item removal that IList already
/// gives.
/// </summary>
public interface IKonekcije : GarroTix.Orion.Objekti.ILista<GarroTix.Orion.Baza.IKonekcija>, GarroTix.Orion.Core.IParticleList<GarroTix.Orion.Baza.IKonekcija>, GarroTix.Orion.Objekti.ILista, GarroTix.Orion.Core.IParticleList, System.ComponentModel.ITypedList, System.ComponentModel.IBindingList, System.Collections.IList, System.Collections.ICollection, System.Collections.IEnumerable, GarroTix.Orion.Core.IOID {
    void RemoveByName(string name);
}
}
namespace GarroTix.Orion.Configuration {
/// <summary>
/// GetValue is generic over the result type while SetValue takes object, so the contract does not
/// fix a stored value's type; CopyValues takes a caller-supplied dictionary rather than returning
/// one.
/// </summary>
public interface IGenericConfiguration : GarroTix.Orion.Core.IParticle, GarroTix.Orion.Core.ISubParticle, GarroTix.Orion.Core.IOID, GarroTix.Orion.Core.IPropertyChangedEventProvider {
    GarroTix.Orion.Configuration.ConfigurationValues Values { get; set;}
    T GetValue<T>(string key);
    void SetValue(string key, object value);
    void CopyValues(System.Collections.Generic.Dictionary<System.String,System.Object> destination);
    string ToString();
}
}
namespace GarroTix.Orion.Documents {
/// <summary>
/// A class implementing both this and IDataOperations can satisfy the SaveCommand and LoadCommand
/// of each with one public property, since the names and types match.
/// </summary>
public interface IDocumentOperations {
    GarroTix.Orion.Extensions.IExecutableCommand SaveCommand { get; set;}
    GarroTix.Orion.Extensions.IExecutableCommand LoadCommand { get; set;}
    GarroTix.Orion.Extensions.IExecutableCommand DeleteCommand { get; set;}
    void CreateLayout(GarroTix.Orion.Layout.ILayout iLayout);
}
}
namespace GarroTix.Orion.Documents {
public interface IDocumentWindow : GarroTix.Orion.Documents.IDocumentOperations, GarroTix.Orion.Core.IExecutableProvider, GarroTix.Orion.Core.IExecutableObject, GarroTix.Orion.Core.ISubParticle, GarroTix.Orion.Core.IOID, GarroTix.Orion.Core.IExecuteProvider {
    void SetCaption(string c);
}
}
