/*
 * UI tests of TrendController on a real MainFrame: trend views saved to a file, loaded back, fed
 * gadget entities, and edited through ribbon tools. xUnit creates a new instance for each test, so
 * every test gets a fresh ServiceManager, frame, controller and temporary layout file, and Dispose
 * frees the frame and deletes the file. Layouts are written with the program's own
 * TrendControllerSerializer, from views that hold only the keys they are waiting for. Shown views
 * are found as dock panes tagged "TrendPane".
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using Infragistics.Win.UltraWinDock;
using Infragistics.Win.UltraWinToolbars;
using TalbeNia.Controller;
using TalbeNia.Service;
using TalbeNia.Shared;
using TalbeNia.View;
using Xunit;
using static TalbeNia.Tests.Line;

namespace TalbeNia.Tests
{
    public class TrendTests : IDisposable
    {
        private readonly MainFrame _frame;
        private readonly TrendController _controller;
        /// <summary>
        /// GetTempFileName creates an empty file right away, and Dispose deletes it.
        /// </summary>
        private readonly string _layout = Path.GetTempFileName();

        public TrendTests()
        {
            ProgramFolder.Enter();
            // A new display service, so that no controller of another test hears its entities.
            ServiceManager.Initialize();
            _frame = new MainFrame();
            _controller = new TrendController(_frame);
        }

        public void Dispose()
        {
            _frame.Dispose();
            File.Delete(_layout);
        }

        private List<ITrendView> ShownViews()
        {
            // Only panes tagged "TrendPane" are trend views, and their order is the dock manager's
            // pane order.
            return _frame._ultraDockManager.ControlPanes.Where(p => p.Tag as string == "TrendPane").Select(p => (ITrendView)p.Control).ToList();
        }

        /// <summary>
        /// Saves views holding these keys, as the program saves its trends.
        /// </summary>
        private void SaveLayout(params DisplayKEY[][] views)
        {
            SortedList<int, ITrendView> list = new SortedList<int, ITrendView>();
            foreach (DisplayKEY[] keys in views)
            {
                TrendViewUI view = new TrendViewUI();
                // Views are numbered 1, 2, 3 in argument order. The number is also the SortedList
                // key, so the serializer receives them in that order.
                view.Number = list.Count + 1;
                foreach (DisplayKEY key in keys) view.KeysOfNotGeneratedGadgetEntity.Add(key);
                list.Add(view.Number, view);
            }
            new TrendControllerSerializer().Serialize(list, _layout);
        }

        [Fact]
        public void LoadedTrendsReplaceTheShownOnesAndAreSavedAgainAsTheyWere()
        {
            SaveLayout(new[] { new DisplayKEY(200, "#COMM_SND_ADDR"), new DisplayKEY(0, "406") }, new DisplayKEY[0], new[] { new DisplayKEY(2, "HotWaterSetTemp") });

            _controller.Deserialize(_layout);
            // Loading twice still gives three views, because a load replaces the views on screen
            // instead of adding to them.
            _controller.Deserialize(_layout);
            List<ITrendView> views = ShownViews();
            Assert.Equal(new[] { 1, 2, 3 }, views.Select(v => v.Number));

            // No unit has sent yet: every key waits in its view, and is saved again.
            Assert.Equal(new[] { "#COMM_SND_200", "0_406" }, views[0].KeysOfNotGeneratedGadgetEntity.Select(k => k.ToString()));
            string saved = File.ReadAllText(_layout);
            _controller.Serialize(_layout);
            // Saving straight after loading must reproduce the file byte for byte, including the
            // keys that are still waiting.
            Assert.Equal(saved, File.ReadAllText(_layout));
        }

        [Fact]
        public void AWaitedEntityGoesToItsViewOnlyAndTheGalleryDeletesIt()
        {
            SaveLayout(new[] { new DisplayKEY(0, "406") }, new[] { new DisplayKEY(1, "406") });
            _controller.Deserialize(_layout);
            List<ITrendView> views = ShownViews();

            // The second view, made last, is the selected one.
            GadgetEntity entity = new GadgetEntity(new DisplayKEY(0, "406"), new Metric(), false);
            ServiceManager.DisplayService.OnGagetValueEntityAdded(entity);
            // The entity goes only to the view that waited for its exact key (0, "406"). The
            // selected second view waits for (1, "406") and gets nothing.
            Assert.Equal(new[] { entity }, views[0].GadgetEntities);
            Assert.Empty(views[0].KeysOfNotGeneratedGadgetEntity);
            Assert.Empty(views[1].GadgetEntities);

            // Deleting the selected gallery item of the first view takes the entity out.
            _frame._ultraDockManager.ControlPanes.First().Activate();
            PopupGalleryTool gallery = (PopupGalleryTool)_frame._uiRibbonManager.Tools["TrendSelectedItems"];
            gallery.SelectedItem = gallery.Items.Single(item => item.Tag == entity);
            Tool(_frame, "Delete Item").PerformClick();
            Assert.Empty(views[0].GadgetEntities);
            Assert.Empty(gallery.Items);
        }

        [Fact]
        public void DeleteWithNothingPickedDoesNothingAndValuesGoToAPaneStillOpen()
        {
            // No pane yet, nothing picked: nothing to delete.
            Tool(_frame, "Delete Item").PerformClick();

            Tool(_frame, "New Trend").PerformClick();
            Tool(_frame, "New Trend").PerformClick();
            DockableControlPane active = _frame._ultraDockManager.ControlPanes.Last();
            // The close control is a Label with the text "X" inside a Panel, next to the view in
            // the pane's container.
            Label close = ((Control)active.Control).Parent.Controls.OfType<Panel>().SelectMany(bar => bar.Controls.OfType<Label>()).Single(l => l.Text == "X");
            // Label has no PerformClick, so its protected OnClick is invoked by reflection to
            // simulate the click.
            typeof(Control).GetMethod("OnClick", BindingFlags.NonPublic | BindingFlags.Instance).Invoke(close, new object[] { EventArgs.Empty });
            // Of the two new panes, only the first is left after the close.
            ITrendView open = Assert.Single(ShownViews());

            GadgetEntity entity = new GadgetEntity(new DisplayKEY(0, "406"), new Metric(), false);
            ServiceManager.DisplayService.OnGagetValueEntityAdded(entity);
            Tool(_frame, LocalText.GetInstance().GetAppText("MenuGraph_Graph_Add")).PerformClick();
            entity.Selected = true;
            // The entity reaches the pane that is still open, not the one that was closed.
            Assert.Equal(new[] { entity }, open.GadgetEntities);
        }
    }
}
