/*
 * Event data telling handlers whether an entity, named by its full name, can be selected, together
 * with a security class and the current selection list.
 */
using System;
using System.Collections.Generic;

namespace TalbeNia.Shared
{
    public class CellSelectableEventArgs : EventArgs
    {
        private int _securityClass;
        private bool _isSelectable;
        private string _entityFullName;
        private List<GadgetEntity> _selectedList;

        /// <summary>
        /// The arguments come in a different order from the fields, with the entity name before the
        /// selectable flag. The list is stored as passed, so later changes by the sender show
        /// through SelectedList.
        /// </summary>
        public CellSelectableEventArgs(int securityClass, string entityFullName, bool isSelectable, List<GadgetEntity> selectedList)
        {
            _securityClass = securityClass;
            _isSelectable = isSelectable;
            _entityFullName = entityFullName;
            _selectedList = selectedList;
        }

        public List<GadgetEntity> SelectedList { get { return _selectedList; } }
        public int SecurityClass { get { return _securityClass; } }
        public bool IsSelectable { get { return _isSelectable; } }
        public string EntityFullName { get { return _entityFullName; } }
    }
}
