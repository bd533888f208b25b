/*
 * Frame that owns a notifying collection of child gadgets and passes calls on to them. Device rows
 * go only to the children that are column tables, while data updates reach every child.
 */
namespace TalbeNia.Shared.Gadget
{
    public class GadgetFrame : FrameBase
    {
        protected NotificationCollection<GadgetBase> _childGadgets;

        public NotificationCollection<GadgetBase> ChildGadgets
        {
            get
            {
                return _childGadgets;
            }
            // Replacing the collection drops the children added to the old one.
            set
            {
                _childGadgets = value;
            }
        }

        public GadgetFrame(DisplayRuleParser parser)
            : base(parser)
        {
            _childGadgets = new NotificationCollection<GadgetBase>();
        }

        /// <summary>
        /// Children that are not ColumnTableGadget ignore the device; with no such child the call
        /// does nothing.
        /// </summary>
        public void AddContent(DeviceUnit device)
        {
            foreach (GadgetBase element in _childGadgets)
            {
                if (element is ColumnTableGadget)
                {
                    (element as ColumnTableGadget).AddDeviceRow(device);
                }
            }
        }

        public void AddHydroContent(DeviceUnit device)
        {
            foreach (GadgetBase element in _childGadgets)
            {
                if (element is ColumnTableGadget)
                {
                    (element as ColumnTableGadget).AddHydroDeviceRow(device);
                }
            }
        }

        /// <summary>
        /// Each child receives the same DataEntity in collection order.
        /// </summary>
        public void UpdateDataEntity(DataEntity data)
        {
            foreach (GadgetBase element in _childGadgets)
            {
                element.UpdateDataEntity(data);
            }
        }
    }
}
