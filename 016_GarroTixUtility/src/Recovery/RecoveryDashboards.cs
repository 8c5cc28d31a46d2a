/*
 * A recovery list of RecoveryDashboard items, each loaded from one of the given file paths.
 */
using System.Collections.Generic;
using System.Collections;

namespace GarroTix.Utility.Recovery
{
    public class RecoveryDashboards : RecoveryList<RecoveryDashboard>
    {
        public RecoveryDashboards() : base()
        {
        }

        public RecoveryDashboards(IEnumerable files) : base(files)
        {
        }
    }
}
