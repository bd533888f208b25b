/*
 * Declares two enums: service run states and selection sources (none, graph, Excel).
 */
using TalbeNia.Shared;

namespace TalbeNia.Service
{
    public enum ServiceState
    {
        Initial,
        ProjectChanging,
        ProjectSelected,
        Ready,
        Run,
        Pause
    }

    public enum SelectionActivator
    {
        None,
        Graph,
        Excel
    }
}
