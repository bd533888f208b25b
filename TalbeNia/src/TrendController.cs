/*
 * Drives the trend tab by wiring ribbon tools and docked panes to trend views. Each view holds the
 * gadget entities it plots and the keys of entities not yet created. Views sit in _trendViewList
 * by number, and the pane activated last decides SelectedTrendView, which the gallery, zoom,
 * period and selection handlers act on. The display service feeds in entities: each new one gets a
 * selection handler and fills any view waiting for its key, and selection changes made while the
 * graph is the selector add entities to views or remove them. Tools are disabled until the first
 * view exists, and Reset disables them again when the last view closes.
 */
#define DEBUG
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;

using System.Windows.Forms;
using System.Collections;
using System.Diagnostics;


using Infragistics.Win;
using Infragistics.Win.UltraWinToolbars;
using Infragistics.Win.UltraWinDock;

using TalbeNia.Shared;
using TalbeNia.Service;
using TalbeNia.View;

using TalbeNia.View.Properties;

namespace TalbeNia.Controller
{
    public class TrendController
    {
        /// <summary>
        /// Owns the ribbon manager and dock manager; panes are added and removed through it.
        /// </summary>
        private MainFrame _mainFrame;
        /// <summary>
        /// True while the add button is toggled into picking mode; ResetSelectionMode is the only
        /// place that clears it.
        /// </summary>
        private bool _isAddMode = false;

        /// <summary>
        /// Set when a trend pane is created or activated; it stays null until then, and
        /// SelectedTrendView reads its control.
        /// </summary>
        private DockableControlPane _lastSelectedPane;
        /// <summary>
        /// Keyed by view number, so Values come back in ascending number order, which
        /// GenerateViewNumber depends on.
        /// </summary>
        private SortedList<int, ITrendView> _trendViewList = new SortedList<int, ITrendView>();

        /// <summary>
        /// NaN means no bound has been typed; the apply button is enabled only once both bounds
        /// hold numbers.
        /// </summary>
        private double _zoomTop = Double.NaN;
        private double _zoomBottom = Double.NaN;

        //!^ ribboon
        private ButtonTool _uiApplyBoundaryButton;
        private StateButtonTool _uiNewTrendButton;
        private ButtonTool _uiAddItemButton;
        private ButtonTool _uiDeleteItemButton;
        private PopupGalleryTool _uiSelectedItemsGallery;

        private StateButtonTool _autoZoomButton;
        private TextBoxTool _zoomTopBox;
        private TextBoxTool _zoomBottomBox;

        private ButtonTool _accumulateTimeButton;
        private ComboBoxTool _periodComboBox;

        /// <summary>
        /// Looks up each ribbon tool by key, casts it with as, and subscribes the handlers; the
        /// apply-boundary button starts disabled until both zoom boxes hold numbers.
        /// </summary>
        public TrendController(MainFrame mainFrame)
        {
            _mainFrame = mainFrame;

            // retrieve ribboon objects
            _uiNewTrendButton = _mainFrame._uiRibbonManager.Tools["New Trend"] as StateButtonTool;
            _uiAddItemButton = _mainFrame._uiRibbonManager.Tools["Add Value"] as ButtonTool;
            _uiDeleteItemButton = _mainFrame._uiRibbonManager.Tools["TrendDeleteItem"] as ButtonTool;
            _uiSelectedItemsGallery = _mainFrame._uiRibbonManager.Tools["TrendSelectedItems"] as PopupGalleryTool;

            // add event handler
            _uiNewTrendButton.ToolClick += new ToolClickEventHandler(_uiNewTrendButton_ToolClick);
            _uiAddItemButton.ToolClick += new ToolClickEventHandler(_uiAddItemButton_ToolClick);
            _uiDeleteItemButton.ToolClick += new ToolClickEventHandler(_uiDeleteItemButton_ToolClick);
            _uiSelectedItemsGallery.GalleryToolItemClick += new GalleryToolItemEventHandler(_uiSelectedItemsGallery_GalleryToolItemClick);
            _mainFrame._uiRibbonManager.BeforeRibbonTabSelected += new BeforeRibbonTabSelectedEventHandler(_uiRibbonManager_BeforeRibbonTabSelected);
            _mainFrame._ultraDockManager.PaneActivate += new ControlPaneEventHandler(_ultraDockManager_PaneActivate);

            // Every entity the display service adds passes through here, which is how views
            // waiting on a key get filled later.
            ServiceManager.DisplayService.GadgetEntityAdded += new EventHandler<GagetEntityEventArgs>(DisplayService_GagetValueEntityAdded);

            _autoZoomButton = _mainFrame._uiRibbonManager.Tools["AutoZoom"] as StateButtonTool;
            _autoZoomButton.ToolClick += new ToolClickEventHandler(autoZoomButton_ToolClick);

            _zoomTopBox = _mainFrame._uiRibbonManager.Tools["ZoomTop"] as TextBoxTool;
            _zoomTopBox.AfterToolExitEditMode += new AfterToolExitEditModeEventHandler(zoomTopBox_AfterToolExitEditMode);

            _zoomBottomBox = _mainFrame._uiRibbonManager.Tools["ZoomBottom"] as TextBoxTool;
            _zoomBottomBox.AfterToolExitEditMode += new AfterToolExitEditModeEventHandler(zoomBottomBox_AfterToolExitEditMode);

            _uiApplyBoundaryButton = _mainFrame._uiRibbonManager.Tools["ApplyBoundary"] as ButtonTool;
            _uiApplyBoundaryButton.ToolClick += new ToolClickEventHandler(applyBoundary_ToolClick);

            _uiApplyBoundaryButton.SharedProps.Enabled = false;

            _accumulateTimeButton = _mainFrame._uiRibbonManager.Tools["AccumulateTime"] as ButtonTool;
            _accumulateTimeButton.ToolClick += new ToolClickEventHandler(accumulateTimeButton_ToolClick);

            _periodComboBox = _mainFrame._uiRibbonManager.Tools["Period"] as ComboBoxTool;
            _periodComboBox.ToolValueChanged += new ToolEventHandler(periodComboBox_ToolValueChanged);
        }

        public void Serialize(string filePath)
        {
            TrendControllerSerializer tcs = new TrendControllerSerializer();
            // The whole list is handed over, so every open view is saved, not only the selected
            // one.
            tcs.Serialize(_trendViewList, filePath);
        }

        public void Deserialize(string filePath)
        {
            // Any exception during loading is swallowed, leaving whatever views had been rebuilt
            // up to that point.
            try
            {
                // The panes already docked are removed with the list, so that none is left to
                // remove a new view that reuses its number when it closes.
                foreach (DockableControlPane pane in _mainFrame._ultraDockManager.ControlPanes.Where(p => p.Tag as string == "TrendPane")) _mainFrame.RemovePanel(pane);
                _trendViewList.Clear();
                // Reset disables the tools; the new-trend handler enables them again once the
                // first rebuilt view brings the count to one.
                Reset();
                TrendControllerSerializer tcs = new TrendControllerSerializer();
                tcs.Deserialize(filePath);

                foreach (TrendViewSerializeInfo data in tcs.TrendViews)
                {
                    // The new-trend handler creates, docks and activates a pane and sets
                    // _lastSelectedPane, so SelectedTrendView below is the view just rebuilt.
                    this._uiNewTrendButton_ToolClick(null, null);

                    foreach (DisplayKeySerializeInfo dks in data.GadgetKey)
                    {
                        DisplayKEY displayKey = new DisplayKEY(dks.Address, dks.ProtocolID);

                        // The key is rebuilt from the saved address and protocol ID and looked up
                        // among the entities that currently exist.
                        GadgetEntity matchingEntity = ServiceManager.DisplayService.GetGadgetEntity(displayKey);

                        // Keys with no live entity wait in the view until their entity is added.
                        if (matchingEntity != null)
                        {
                            SelectedTrendView.GadgetEntities.Add(matchingEntity);
                        }
                        else
                        {
                            // should be generated later
                            SelectedTrendView.KeysOfNotGeneratedGadgetEntity.Add(displayKey);
                        }

                        // Runs after every key, so the gallery ends up showing the last rebuilt
                        // view's entities followed by its pending keys.
                        GenerateGalleryToolItems(SelectedTrendView);
                    }
                }
                // Loading does not pass through the view-count check per view, so the new-trend
                // button is checked once here.
                CheckMaxViewCount();
            }
            catch
            {
            }
        }

        /// <summary>
        /// The view shown in the pane activated last; most ribbon handlers act on it.
        /// </summary>
        ITrendView SelectedTrendView
        {
            get { return _lastSelectedPane.Control as ITrendView; }
        }

        /// <summary>
        /// Rebuilds the gallery from scratch: entities first, then pending keys, each coloured by
        /// its position. For two entities and one pending key the items take colours 0, 1 and 2.
        /// Delete is enabled only when the view has entities.
        /// </summary>
        private void GenerateGalleryToolItems(ITrendView view)
        {
            NotificationCollection<GadgetEntity> entities = view.GadgetEntities;

            _uiSelectedItemsGallery.Items.Clear();

            if (entities.Count > 0)
            {
                _uiDeleteItemButton.SharedProps.Enabled = true;
            }
            else
            {
                _uiDeleteItemButton.SharedProps.Enabled = false;
            }

            foreach (GadgetEntity entity in entities)
            {
                MakeGalleryItem(entity);
            }

            foreach (DisplayKEY key in view.KeysOfNotGeneratedGadgetEntity)
            {
                MakeGalleryItem(key);
            }
        }

        private void MakeGalleryItem(GadgetEntity thisEntity)
        {
            // The full name serves as both key and text; Tag keeps the entity so delete and
            // unselect can find it again.
            GalleryToolItem newGalleryItem = new GalleryToolItem(thisEntity.FullName, thisEntity.FullName);
            newGalleryItem.Tag = thisEntity;

            // The colour index is the gallery count before adding, so the nth item gets colour n;
            // a duplicate key is coloured but not added.
            newGalleryItem.Settings.Appearance.BackColor = ColorContainer.GetColor(_uiSelectedItemsGallery.Items.Count, false);
            newGalleryItem.Settings.Appearance.BackColor2 = ColorContainer.GetColor(_uiSelectedItemsGallery.Items.Count, true);

            if (!_uiSelectedItemsGallery.Items.Exists(newGalleryItem.Key))
            {
                _uiSelectedItemsGallery.Items.Add(newGalleryItem);
            }
        }

        private void MakeGalleryItem(DisplayKEY key)
        {
            GalleryToolItem newGalleryItem = new GalleryToolItem(key.ToString(), key.ToString());
            // Tag is a string rather than an entity, so the delete handler's cast to GadgetEntity
            // yields null for these items.
            newGalleryItem.Tag = "NotGenerated";

            newGalleryItem.Settings.Appearance.BackColor = ColorContainer.GetColor(_uiSelectedItemsGallery.Items.Count, false);
            newGalleryItem.Settings.Appearance.BackColor2 = ColorContainer.GetColor(_uiSelectedItemsGallery.Items.Count, true);

            if (!_uiSelectedItemsGallery.Items.Exists(newGalleryItem.Key))
            {
                _uiSelectedItemsGallery.Items.Add(newGalleryItem);
            }
        }

        /// <summary>
        /// Returns the lowest number not yet used by walking the sorted views until one breaks the
        /// run. Numbers 1, 2, 4 give 3; 1, 2, 3 give 4; an empty list gives 1. Each view's key
        /// equals its Number, so the walk follows number order.
        /// </summary>
        private int GenerateViewNumber()
        {
            int number = 1;

            //only 4 CurveViews exist

            foreach (ITrendView thisView in _trendViewList.Values)
            {
                if (thisView.Number == number)
                {
                    number++;
                }
                else
                {
                    break;
                }
            }

            return number;
        }

        private DockableControlPane GenerateTrendPane()
        {
            // The view is registered in _trendViewList before its pane exists, so the count
            // already includes it when the caller checks limits.
            ITrendView view = GenerateTrendView();

            view.GadgetEntities.ItemChanged += new EventHandler<NotificationCollectionItemChangedEventArgs<GadgetEntity>>(GadgetEntities_ItemChanged);
            view.KeysOfNotGeneratedGadgetEntity.ItemChanged += new EventHandler<NotificationCollectionItemChangedEventArgs<DisplayKEY>>(KeysOfNotGeneratedGadgetEntity_ItemChanged);

            DockableControlPane pane = new DockableControlPane(view.Name);

            // PaneActivate and Deserialize recognise trend panes by this tag.
            pane.Tag = "TrendPane";
            pane.Control = view as Control;
            pane.Text = view.Name;
            pane.Settings.AllowClose = DefaultableBoolean.True;

            // Closing is reported through this property-change event, handled below.
            pane.SubObjectPropChanged += new Infragistics.Shared.SubObjectPropChangeEventHandler(dockableControlPane_SubObjectPropChanged);

            return pane;
        }

        /// <summary>
        /// When the pane is closed, this handler removes the view and the panel, and re-enables the
        /// new-trend button; other property changes, such as activation, leave the pane.
        /// </summary>
        private void dockableControlPane_SubObjectPropChanged(Infragistics.Shared.PropChangeInfo propChange)
        {
            if (propChange.PropId is PropertyIds)
            {
                if ((PropertyIds)propChange.PropId == PropertyIds.Closed)
                {
                    DockableControlPane pane = propChange.Source as DockableControlPane;
                    // Removing by number frees that number for the next GenerateViewNumber call.
                    _trendViewList.Remove((pane.Control as ITrendView).Number);
                    _mainFrame.RemovePanel(pane);
                    this._uiNewTrendButton.SharedProps.Enabled = true;
                    if(_trendViewList.Count == 0)
                    {
                        // With no view left, the tools that need a view are disabled again and add
                        // mode ends.
                        Reset();
                    }
                }
            }
        }

        void KeysOfNotGeneratedGadgetEntity_ItemChanged(object sender, NotificationCollectionItemChangedEventArgs<DisplayKEY> e)
        {
        }

        /// <summary>
        /// Only changes to the selected view's collection touch the gallery, since the gallery
        /// shows that view alone.
        /// </summary>
        void GadgetEntities_ItemChanged(object sender, NotificationCollectionItemChangedEventArgs<GadgetEntity> e)
        {
            if (sender != SelectedTrendView.GadgetEntities) return;

            switch (e.ChangeType)
            {
                case ChangeType.Added:
                    // An added entity is appended, taking the next colour.
                    MakeGalleryItem(e.ChangedItem);
                    break;
                case ChangeType.Removed:
                    // Rebuilt, so that item n keeps colour n after the items behind it move up.
                    GenerateGalleryToolItems(SelectedTrendView);
                    break;
            }
        }

        private ITrendView GenerateTrendView()
        {
            // Fills the pane and is named with the localized title plus its number, such as the
            // title followed by " 3".
            TrendViewUI newView = new TrendViewUI();
            newView.Dock = DockStyle.Fill;
            newView.Number = GenerateViewNumber();
            newView.Name = LocalText.GetInstance().GetAppText("MenuGraph_Title") + " " + newView.Number;
            // SortedList.Add throws on a duplicate key; GenerateViewNumber only returns a number
            // no current view uses.
            _trendViewList.Add(newView.Number, newView);

            return newView;
        }

        /// <summary>
        /// Only disables, at exactly four views; closing a pane re-enables the button.
        /// </summary>
        private void CheckMaxViewCount()
        {
            if (_trendViewList.Count == 4)
            {
                _uiNewTrendButton.SharedProps.Enabled = false;
            }
        }

        /// <summary>
        /// Restores the add button's caption and image and tells the display service to drop its
        /// selectable state.
        /// </summary>
        private void ResetSelectionMode()
        {
            _isAddMode = false;
            _uiAddItemButton.SharedProps.Caption = LocalText.GetInstance().GetAppText("MenuGraph_Graph_Add");
            _uiAddItemButton.SharedProps.AppearancesLarge.Appearance.Image = Resources.AddItem_Trend;
            ServiceManager.DisplayService.ResetGadgetEntitySelectable();
        }

        void _uiNewTrendButton_ToolClick(object sender, ToolClickEventArgs e)
        {
            DockableControlPane pane = GenerateTrendPane();
            // Docked on the left and activated; _lastSelectedPane is also set directly so
            // SelectedTrendView is the new view right away.
            _mainFrame.AddPanel(pane, DockedLocation.DockedLeft);
            pane.Activate();

            _lastSelectedPane = pane;

            CheckMaxViewCount();

            // The first view turns on the tools that Reset disabled.
            if (_trendViewList.Count == 1)
            {
                _uiApplyBoundaryButton.SharedProps.Enabled = true;
                _uiAddItemButton.SharedProps.Enabled = true;
                _uiSelectedItemsGallery.SharedProps.Enabled = true;
                _autoZoomButton.SharedProps.Enabled = true;
                _zoomTopBox.SharedProps.Enabled = true;
                _zoomBottomBox.SharedProps.Enabled = true;
                _accumulateTimeButton.SharedProps.Enabled = true;
                _periodComboBox.SharedProps.Enabled = true;
            }
        }

        /// <summary>
        /// Toggles add mode. Entering it collects the entities of all views and hands them to the
        /// display service with the graph as selector; picks then arrive through
        /// GadgetEntitySelectChanged.
        /// </summary>
        void _uiAddItemButton_ToolClick(object sender, ToolClickEventArgs e)
        {
            if (_isAddMode == false)
            {
                List<GadgetEntity> currentGadgetEntityList = new List<GadgetEntity>();

                foreach (ITrendView trendView in _trendViewList.Values)
                {
                    foreach (GadgetEntity entity in trendView.GadgetEntities)
                    {
                        currentGadgetEntityList.Add(entity);
                    }
                }
                ServiceManager.DisplayService.SetGadgetEntitySelectable(1, currentGadgetEntityList, SelectionActivator.Graph);

                _isAddMode = true;
                _uiAddItemButton.SharedProps.Caption = LocalText.GetInstance().GetAppText("MenuGraph_View_FinishAdding");
            }
            else
            {
                // A second click leaves add mode.
                ResetSelectionMode();
            }
        }

        void _uiDeleteItemButton_ToolClick(object sender, ToolClickEventArgs e)
        {
            // With no item picked there is nothing to delete.
            if (_uiSelectedItemsGallery.SelectedItem == null) return;
            // Holds null for a pending-key item, whose Tag is a string.
            GadgetEntity entity = _uiSelectedItemsGallery.SelectedItem.Tag as GadgetEntity;
            // The key is what the display service later uses to restore the entity's selectable
            // state.
            string deletingKey = _uiSelectedItemsGallery.SelectedItem.Key;

            _uiSelectedItemsGallery.Items.Remove(_uiSelectedItemsGallery.SelectedItem);

            SelectedTrendView.GadgetEntities.Remove(entity);

            // An empty gallery leaves nothing to delete.
            if (_uiSelectedItemsGallery.Items.Count == 0)
            {
                _uiDeleteItemButton.SharedProps.Enabled = false;
            }

            // The key was read before its item left the gallery, which clears the selection.
            ServiceManager.DisplayService.RestoreSelectedToSelectable(0, deletingKey);
        }

        void _uiSelectedItemsGallery_GalleryToolItemClick(object sender, GalleryToolItemEventArgs e)
        {
            // Selecting any gallery item enables delete, including an item for a pending key.
            _uiDeleteItemButton.SharedProps.Enabled = true;
        }

        /// <summary>
        /// Empties the gallery and disables every view-dependent tool except the new-trend and
        /// delete buttons, then ends add mode.
        /// </summary>
        private void Reset()
        {
            _uiSelectedItemsGallery.Items.Clear();
            _uiApplyBoundaryButton.SharedProps.Enabled = false;
            _uiAddItemButton.SharedProps.Enabled = false;
            _uiSelectedItemsGallery.SharedProps.Enabled = false;
            _autoZoomButton.SharedProps.Enabled = false;
            _zoomTopBox.SharedProps.Enabled = false;
            _zoomBottomBox.SharedProps.Enabled = false;
            _accumulateTimeButton.SharedProps.Enabled = false;
            _periodComboBox.SharedProps.Enabled = false;
            ResetSelectionMode();
        }



        void deleteTrendButton_ToolClick(object sender, ToolClickEventArgs e)
        {
            _trendViewList.Remove((_lastSelectedPane.Control as ITrendView).Number);
            _mainFrame.RemovePanel(_lastSelectedPane);
            this._uiNewTrendButton.SharedProps.Enabled = true;
            if (_trendViewList.Count == 0)
            {
                Reset();
            }
        }

        void _ultraDockManager_PaneActivate(object sender, ControlPaneEventArgs e)
        {
            Debug.WriteLine(e.Pane.Tag as string);
            // Only trend panes change the selection; activating any other pane leaves
            // _lastSelectedPane and the gallery as they were.
            if (e.Pane.Tag as string == "TrendPane")
            {
                _lastSelectedPane = e.Pane;

                ITrendView view = _lastSelectedPane.Control as ITrendView;
                // The gallery always mirrors the selected view, so it is rebuilt for the newly
                // activated one.
                GenerateGalleryToolItems(view);
            }
            else
            {
                // i don't know what is selected pane is.
            }
        }

        void accumulateTimeButton_ToolClick(object sender, ToolClickEventArgs e)
        {
            // Passes a time length of zero to the selected view.
            SelectedTrendView.SetTimeLength(0);
        }

        void periodComboBox_ToolValueChanged(object sender, ToolEventArgs e)
        {
            ComboBoxTool comboBox = e.Tool as ComboBoxTool;
            // The cast unboxes, so each list item's DataValue must hold a boxed int.
            int time = (int)(comboBox.SelectedItem as ValueListItem).DataValue;
            SelectedTrendView.SetTimeLength(time);
        }

        void autoZoomButton_ToolClick(object sender, ToolClickEventArgs e)
        {
            // Both bounds NaN, independent of what the zoom boxes hold.
            SelectedTrendView.Zoom(Double.NaN, Double.NaN);
        }

        void applyBoundary_ToolClick(object sender, ToolClickEventArgs e)
        {
            // Bottom is passed before top; both were parsed from the zoom boxes.
            SelectedTrendView.Zoom(_zoomBottom, _zoomTop);
        }

        /// <summary>
        /// An empty box clears the bound and disables apply. Otherwise the text is parsed with
        /// invariant culture and any number style, so "1,000.5" gives 1000.5 and "1e3" gives 1000;
        /// apply is enabled once the top bound is also set.
        /// </summary>
        void zoomBottomBox_AfterToolExitEditMode(object sender, AfterToolExitEditModeEventArgs e)
        {
            TextBoxTool textBoxTool = e.Tool as TextBoxTool;
            if (textBoxTool.Text == "" || textBoxTool.Text == null)
            {
                _uiApplyBoundaryButton.SharedProps.Enabled = false;
                _zoomBottom = Double.NaN;
            }
            else
            {
                if (Double.TryParse(textBoxTool.Text, NumberStyles.Any, NumberFormatInfo.InvariantInfo, out _zoomBottom))
                {
                    if (!Double.IsNaN(_zoomTop))
                    {
                        _uiApplyBoundaryButton.SharedProps.Enabled = true;
                    }
                }
                else
                {
                    _uiApplyBoundaryButton.SharedProps.Enabled = false;
                    // TryParse writes 0 on failure, so the bound is set back to NaN to mark it
                    // unset.
                    _zoomBottom = Double.NaN;
                    MessageBox.Show(LocalText.GetInstance().GetAppText("MenuGraph_InputOnlyNumber"));
                    textBoxTool.Text = "";
                }

            }
        }

        /// <summary>
        /// Mirrors the bottom-box handler for the top bound, enabling apply only once the bottom
        /// bound is also set.
        /// </summary>
        void zoomTopBox_AfterToolExitEditMode(object sender, AfterToolExitEditModeEventArgs e)
        {
            TextBoxTool textBoxTool = e.Tool as TextBoxTool;
            if (textBoxTool.Text == "" || textBoxTool.Text == null)
            {
                _uiApplyBoundaryButton.SharedProps.Enabled = false;
                _zoomTop = Double.NaN;
            }
            else
            {
                if (Double.TryParse(textBoxTool.Text, NumberStyles.Any, NumberFormatInfo.InvariantInfo, out _zoomTop))
                {
                    if (!Double.IsNaN(_zoomBottom))
                    {
                        _uiApplyBoundaryButton.SharedProps.Enabled = true;
                    }
                }
                else
                {
                    _uiApplyBoundaryButton.SharedProps.Enabled = false;
                    // TryParse leaves 0 here on failure, so NaN marks the bound unset again.
                    _zoomTop = Double.NaN;
                    MessageBox.Show(LocalText.GetInstance().GetAppText("MenuGraph_InputOnlyNumber"));
                    textBoxTool.Text = "";
                }


            }
        }

        /// <summary>
        /// Every new entity gets the selection handler. Its ProtocolID, a DisplayKEY, is matched
        /// against each view's pending keys; each view waiting on it moves the key into its entity
        /// list.
        /// </summary>
        private void DisplayService_GagetValueEntityAdded(object sender, GagetEntityEventArgs e)
        {
            e.Value.SelectChanged += new EventHandler<GagetEntityEventArgs>(GadgetEntitySelectChanged);

            GadgetEntity entity = e.Value;
            DisplayKEY entityKey = entity.ProtocolID;

            foreach (ITrendView view in _trendViewList.Values)
            {
                foreach (DisplayKEY key in view.KeysOfNotGeneratedGadgetEntity)
                {
                    if (key.Equals(entityKey))
                    {
                        Debug.WriteLine("BINGO !! " + key.ToString());

                        // Only the view that waited gets the entity; the selected view's gallery
                        // is rebuilt, so that the entity takes its placeholder's place.
                        view.KeysOfNotGeneratedGadgetEntity.Remove(key);
                        view.GadgetEntities.Add(e.Value);
                        if (view == SelectedTrendView) GenerateGalleryToolItems(view);
                        // Stops this view's scan right after the collection changed; the outer
                        // loop still checks the other views.
                        break;
                    }
                }
            }
        }

        private void GadgetEntitySelectChanged(object sender, GagetEntityEventArgs e)
        {
            // Selection changes made for other activators are ignored.
            if (ServiceManager.DisplayService.Selector != SelectionActivator.Graph) return;

            if (e.Value.Selected == true)
            {
                // A view holds at most six entities; a seventh pick only shows a message.
                if (SelectedTrendView.GadgetEntities.Count >= 6)
                {
                    MessageBox.Show(LocalText.GetInstance().GetAppText("MenuGraph_SelectMaxItems"));
                }
                else
                {
                    // Adding fires the collection's change event, which appends the gallery item.
                    SelectedTrendView.GadgetEntities.Add(e.Value);
                }
            }
            else
            {
                GadgetEntity entityToRemove;
                // The entity is taken out of every view that holds it, not only the selected one.
                foreach (ITrendView trendView in _trendViewList.Values)
                {
                    entityToRemove = null;
                    foreach (GadgetEntity entity in trendView.GadgetEntities)
                    {
                        if (entity == e.Value)
                        {
                            entityToRemove = entity;
                            break;
                        }
                    }
                    if (entityToRemove != null)
                    {
                        trendView.GadgetEntities.Remove(entityToRemove);

                        if (trendView == SelectedTrendView)
                        {
                            foreach (GalleryToolItem galleryItem in _uiSelectedItemsGallery.Items)
                            {
                                // Tag is compared by reference with the removed entity;
                                // pending-key items carry a string and never match.
                                if (galleryItem.Tag != null && galleryItem.Tag == entityToRemove)
                                {
                                    _uiSelectedItemsGallery.Items.Remove(galleryItem);
                                    break;
                                }
                            }
                        }
                    }
                }
                // With the gallery empty there is nothing left for delete to act on.
                if (_uiSelectedItemsGallery.Items.Count == 0)
                {
                    _uiDeleteItemButton.SharedProps.Enabled = false;
                }
            }
        }

        private void _uiRibbonManager_BeforeRibbonTabSelected(object sender, BeforeRibbonTabSelectedEventArgs e)
        {
            // Leaving the trend tab ends add mode, in the UI and in the display service.
            if (e.Tab.Key != "Trend" && _isAddMode)
            {
                ResetSelectionMode();
            }
        }
    }
}
