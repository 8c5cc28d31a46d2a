namespace GarroTix.Orion.Core
{
    /// <summary>
    /// IExecuteProvider pruža metodu za izvršavanje akcije.
    /// </summary>
    public interface IExecuteProvider
    {
        /// <summary>
        /// Izvršava konkretnu akciju.
        /// </summary>
        void Execute();
    }

    /// <summary>
    /// IExecutableProvider pruža svojstvo kojim se može primiti ili vratiti objekt koji zna izvršiti
    /// neku akciju.
    /// </summary>
    public interface IExecutableProvider : IExecutableObject, ISubParticle, IOID, IExecuteProvider {
        /// <summary>
        /// Samo primjer. Ovakvo svojstvo koji predstavlja bilo koji izvršni objekt može ali ni ne mora biti dio sučelja.
        /// Ovisno o samoj aplikaciji i njezinim potrebama.
        /// </summary>
        IExecutableObject Executable { get; set; }
    }
}
