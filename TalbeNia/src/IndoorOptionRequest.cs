using TalbeNia.Shared;

namespace TalbeNia.Controller
{
    /// <summary>
    /// What IndoorOptionPacketStateMachine is asked to do: read all three option groups of an
    /// indoor unit, or write the groups whose MustWrite flag is set.
    /// </summary>
    class IndoorOptionRequest
    {
        /// <summary>
        /// The mode of the frame sent last; Entry while the entry reply is awaited.
        /// </summary>
        public Mode Mode;
        public IndoorOptionTask Task = IndoorOptionTask.Initial;
        public bool MustWriteCycleOption;
        public bool MustWriteProductOption;
        public bool MustWriteInstallationOption;
        /// <summary>
        /// On a write that includes the cycle group, the group written after it: Product when
        /// the product group is written too, else Installation.
        /// </summary>
        public IndoorOptionType OptionType = IndoorOptionType.None;
    }
}
