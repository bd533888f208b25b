using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

using Infragistics.Win.UltraWinDock;

using TalbeNia.Shared;
using TalbeNia.Shared.Gadget;
using TalbeNia.Service;

namespace TalbeNia.Controller
{
    /// <summary>
    /// The display: one pane per frame of DisplayService.Frames, each gadget placed where the
    /// display rule puts it.
    /// </summary>
    public partial class MainController
    {
        private List<DockableControlPane> _framePanes = new List<DockableControlPane>();

        /// <summary>
        /// Builds the panes again from the frames, as the display rule lays them out.
        /// </summary>
        private void ShowFrames()
        {
            RemoveFrames();
            foreach (FrameBase frameBase in ServiceManager.DisplayService.Frames)
            {
                GadgetFrame frame = frameBase as GadgetFrame;
                if (frame == null) continue;

                Panel frameView = new Panel();
                frameView.AutoScroll = true;
                frame.ReferenceFrameUI = frameView;
                foreach (GadgetBase gadget in frame.ChildGadgets)
                {
                    AddGadgetView(gadget);
                }
                // Gadgets that a CreateCondition adds later, on the thread the data came on.
                frame.ChildGadgets.ItemChanged -= ChildGadgets_ItemChanged;
                frame.ChildGadgets.ItemChanged += ChildGadgets_ItemChanged;

                DockableControlPane pane = new DockableControlPane(frame.ID);
                pane.Text = frame.Title;
                pane.Control = frameView;
                pane.Size = new Size(frame.Width, frame.Height);
                _mainFrame.AddPanel(pane, DockedLocation.DockedFill);
                _framePanes.Add(pane);
            }
        }

        private void RemoveFrames()
        {
            foreach (DockableControlPane pane in _framePanes)
            {
                _mainFrame.RemovePanel(pane);
                // Unbinds the grids from their tables, which live on with the gadgets.
                foreach (Control box in pane.Control.Controls)
                {
                    DataGridView grid = box.Controls[0] as DataGridView;
                    if (grid != null) ((BindingSource)grid.DataSource).Dispose();
                }
                pane.Control.Dispose();
            }
            _framePanes.Clear();
        }

        private void ChildGadgets_ItemChanged(object sender, NotificationCollectionItemChangedEventArgs<GadgetBase> e)
        {
            if (e.ChangeType == ChangeType.Added)
            {
                GadgetBase gadget = e.ChangedItem;
                RunOnUiThread(() => AddGadgetView(gadget));
            }
        }

        /// <summary>
        /// Places the gadget in its frame's view at the rule's location and size, moved right past
        /// any gadget already there (copies made by a CreateCondition share one location).
        /// </summary>
        private void AddGadgetView(GadgetBase gadget)
        {
            Panel frameView = gadget.ParentFrame.ReferenceFrameUI as Panel;
            if (frameView == null || frameView.IsDisposed) return;

            GroupBox box = new GroupBox();
            box.Text = gadget.Name;
            // Locations in a scrolled panel count from its visible corner.
            box.Bounds = new Rectangle(gadget.LocationX + frameView.AutoScrollPosition.X, gadget.LocationY + frameView.AutoScrollPosition.Y,
                gadget.Width > 0 ? gadget.Width : 400, gadget.Height > 0 ? gadget.Height : 150);
            bool moved = true;
            while (moved)
            {
                moved = false;
                foreach (Control other in frameView.Controls)
                {
                    if (other.Bounds.IntersectsWith(box.Bounds))
                    {
                        box.Left = other.Right;
                        moved = true;
                    }
                }
            }

            Control view;
            if (gadget is TableGadgetBase)
                view = CreateTableView((TableGadgetBase)gadget);
            else if (gadget is ImageGadget)
                view = CreateImageView((ImageGadget)gadget);
            else
                return;
            view.Dock = DockStyle.Fill;
            box.Controls.Add(view);
            frameView.Controls.Add(box);

            GadgetSelection selection = new GadgetSelection();
            view.Tag = selection;
            gadget.CellSelectableChanged += (sender, e) => RunOnUiThread(() =>
            {
                selection.Change(e);
                view.Invalidate(true);
            });
        }

        /// <summary>
        /// A grid bound to the gadget's table, whose cells hold GadgetEntity objects or, for lamps
        /// and switches, their images.
        /// </summary>
        private Control CreateTableView(TableGadgetBase gadget)
        {
            DataGridView grid = new DataGridView();
            grid.ReadOnly = true;
            grid.AllowUserToAddRows = false;
            grid.AllowUserToDeleteRows = false;
            grid.RowHeadersVisible = false;
            grid.AllowUserToResizeRows = false;
            // Picked cells are shown by GadgetSelection, not by the grid's own selection.
            grid.DefaultCellStyle.SelectionBackColor = grid.DefaultCellStyle.BackColor;
            grid.DefaultCellStyle.SelectionForeColor = grid.DefaultCellStyle.ForeColor;
            if (gadget.MyTableAppearance.ColumnAutoFit) grid.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill;
            if (gadget.MyTableAppearance.RowHeight > 0) grid.RowTemplate.Height = gadget.MyTableAppearance.RowHeight;
            grid.DataBindingComplete += (sender, e) =>
            {
                for (int i = 0; i < grid.Columns.Count; i++)
                {
                    // A pair's column shows its name in the header and its value below.
                    int width = Math.Max(gadget.GetColumnInfo(i).Width, gadget.GetColumnInfo(i).NameWidth);
                    if (width <= 0) continue;
                    if (gadget.MyTableAppearance.ColumnAutoFit)
                        grid.Columns[i].FillWeight = width;
                    else
                        grid.Columns[i].Width = width;
                }
                // A pair table's one row belongs to no unit, so its address says nothing.
                if (gadget is PairTableGadget && grid.Columns.Count > 0) grid.Columns[0].Visible = false;
            };
            grid.DataSource = new UiThreadBindingSource(gadget.DataSource, this);
            grid.CellFormatting += (sender, e) =>
            {
                if (e.Value is Image)
                {
                    // Drawn by CellPainting.
                    e.Value = string.Empty;
                    e.FormattingApplied = true;
                }
                else if (e.Value is GadgetEntity)
                {
                    e.Value = e.Value.ToString();
                    e.FormattingApplied = true;
                }
                if (((GadgetSelection)grid.Tag).IsSelected(EntityOf(grid[e.ColumnIndex, e.RowIndex].Value)))
                {
                    e.CellStyle.BackColor = SystemColors.Highlight;
                    e.CellStyle.ForeColor = SystemColors.HighlightText;
                }
            };
            grid.CellPainting += (sender, e) =>
            {
                Image image = e.RowIndex >= 0 && e.ColumnIndex >= 0 ? grid[e.ColumnIndex, e.RowIndex].Value as Image : null;
                if (image == null) return;
                e.PaintBackground(e.CellBounds, true);
                e.Graphics.DrawImage(image, e.CellBounds.Left + 2, e.CellBounds.Top + (e.CellBounds.Height - image.Height) / 2, image.Width, image.Height);
                TextRenderer.DrawText(e.Graphics, Convert.ToString(image.Tag), e.CellStyle.Font,
                    new Rectangle(e.CellBounds.Left + image.Width + 4, e.CellBounds.Top, e.CellBounds.Width - image.Width - 4, e.CellBounds.Height),
                    e.CellStyle.ForeColor, TextFormatFlags.VerticalCenter | TextFormatFlags.Left);
                e.Handled = true;
            };
            grid.CellClick += (sender, e) =>
            {
                if (e.RowIndex >= 0 && e.ColumnIndex >= 0) ((GadgetSelection)grid.Tag).Click(EntityOf(grid[e.ColumnIndex, e.RowIndex].Value));
                grid.InvalidateCell(e.ColumnIndex, e.RowIndex);
            };
            gadget.GadgetUI = grid;
            return grid;
        }

        /// <summary>
        /// The gadget's image with each factor's name and value at the factor's location.
        /// </summary>
        private Control CreateImageView(ImageGadget gadget)
        {
            Panel panel = new Panel();
            panel.BackgroundImage = gadget.DataSource;
            panel.BackgroundImageLayout = ImageLayout.Zoom;
            foreach (FactorInfo factor in gadget.FactorInfos)
            {
                Label label = new Label();
                label.AutoSize = true;
                label.BackColor = Color.Transparent;
                label.Location = new Point(factor.LocationX, factor.LocationY);
                label.Text = factor.Name + " : " + factor.TextValue;
                panel.Controls.Add(label);

                FactorInfo shownFactor = factor;
                factor.PropertyChanged += (sender, e) => RunOnUiThread(() =>
                {
                    if (!label.IsDisposed) label.Text = shownFactor.Name + " : " + shownFactor.TextValue;
                });
                label.Paint += (sender, e) =>
                {
                    if (((GadgetSelection)panel.Tag).IsSelected(shownFactor.Value)) ControlPaint.DrawFocusRectangle(e.Graphics, label.ClientRectangle);
                };
                label.Click += (sender, e) =>
                {
                    ((GadgetSelection)panel.Tag).Click(shownFactor.Value);
                    label.Invalidate();
                };
            }
            return panel;
        }

        /// <summary>
        /// The entity a cell shows: the GadgetEntity itself, or the one an image carries in Tag.
        /// </summary>
        private static GadgetEntity EntityOf(object cellValue)
        {
            if (cellValue is Image) return ((Image)cellValue).Tag as GadgetEntity;
            return cellValue as GadgetEntity;
        }

        /// <summary>
        /// Which cells of one gadget can be picked (GadgetBase.CellSelectableChanged) and which are
        /// picked. Picking a cell sets its GadgetEntity.Selected; picking it again clears it.
        /// </summary>
        private class GadgetSelection
        {
            private bool _isSelectable;
            private int _securityClass;
            private List<GadgetEntity> _selected = new List<GadgetEntity>();

            /// <summary>
            /// Selectable with no name: every cell up to the security class can be picked, those in
            /// the list are picked. Selectable with a name: that entity can be picked again. Not
            /// selectable: nothing can be picked.
            /// </summary>
            public void Change(CellSelectableEventArgs e)
            {
                if (!e.IsSelectable)
                {
                    _isSelectable = false;
                    _selected.Clear();
                }
                else if (e.EntityFullName != null)
                {
                    _selected.RemoveAll(entity => entity.FullName == e.EntityFullName);
                }
                else
                {
                    _isSelectable = true;
                    _securityClass = e.SecurityClass;
                    _selected.Clear();
                    if (e.SelectedList != null) _selected.AddRange(e.SelectedList);
                }
            }

            public bool IsSelected(GadgetEntity entity)
            {
                return entity != null && _selected.Contains(entity);
            }

            public void Click(GadgetEntity entity)
            {
                if (!_isSelectable || entity == null || entity.SecurityClass > _securityClass) return;
                bool picked = !_selected.Contains(entity);
                if (picked)
                    _selected.Add(entity);
                else
                    _selected.Remove(entity);
                entity.Selected = picked;
            }
        }

        /// <summary>
        /// Passes the table's changes to the grid on the UI thread. A change made on another
        /// thread reaches the grid later, when the table may have changed again, so it is passed
        /// as a change of that row while the row still exists and as a reset otherwise.
        /// </summary>
        private class UiThreadBindingSource : BindingSource
        {
            private MainController _controller;

            public UiThreadBindingSource(object dataSource, MainController controller)
                : base(dataSource, null)
            {
                _controller = controller;
            }

            protected override void OnListChanged(ListChangedEventArgs e)
            {
                // The base constructor binds the table before _controller is set.
                if (_controller == null || System.Threading.Thread.CurrentThread.ManagedThreadId == _controller._uiThreadId)
                {
                    base.OnListChanged(e);
                    return;
                }
                _controller._uiContext.Post(state =>
                {
                    if (e.ListChangedType == ListChangedType.ItemChanged && e.NewIndex < Count)
                        base.OnListChanged(e);
                    else
                        base.OnListChanged(new ListChangedEventArgs(ListChangedType.Reset, -1));
                }, null);
            }
        }
    }
}
