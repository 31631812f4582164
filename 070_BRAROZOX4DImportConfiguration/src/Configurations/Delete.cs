using System;

namespace BRAROZO.X4D.Import.Configuration.Configurations
{
    /// <summary>
    /// Flags: Global|PerApplication (3) means both scopes.
    /// </summary>
    [Flags]
    public enum ChannelScope
    {
        Global = 1,
        PerApplication = 2
    }
    public enum DeleteMode
    {
        DeleteNever = 0,
        DeleteAfterImport = 1,
        DeleteMinAge = 2,
        // The worker's spellings; old batches are removed by age before new ones are imported.
        AfterImport = DeleteAfterImport, BeforeImport = DeleteMinAge
    }
    /// <summary>
    /// Same numbers as DeleteMode without DeleteMinAge, so casts between the two keep their
    /// meaning.
    /// </summary>
    public enum SimpleDeleteMode
    {
        DeleteNever = 0,
        DeleteAfterImport = 1

    }

}
