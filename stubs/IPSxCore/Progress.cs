// Stands in for the product's missing core IPSxCore: the engine's progress phases and the abort of a phase's work.
namespace IPSxCore
{
    public enum ProgressPhase { Created, eOutput }

    public partial class Progress
    {
        /// <summary>The phase whose work has been aborted (the engine's progress callback then stops it); null while none is.</summary>
        public static ProgressPhase? Aborted { get; private set; }

        public static void Abort(ProgressPhase phase) { Aborted = phase; }
    }
}
