// Stand-in for Infragistics.Shared (the property change notice of sub-objects), which can't be had
// here.
namespace Infragistics.Shared
{
    public class PropChangeInfo
    {
        private object _source;
        private object _propId;

        public PropChangeInfo(object source, object propId)
        {
            _source = source;
            _propId = propId;
        }

        /// <summary>
        /// The object whose property changed.
        /// </summary>
        public object Source
        {
            get { return _source; }
        }

        /// <summary>
        /// The id of the property, a value of the owner's PropertyIds enum.
        /// </summary>
        public object PropId
        {
            get { return _propId; }
        }
    }

    public delegate void SubObjectPropChangeEventHandler(PropChangeInfo propChange);
}
