/*
 * Parses the shipped display rule and checks the gadgets it builds and how they take in device
 * units and data. The constructor runs the parser with a default Metric and keeps each frame. It
 * places each gadget without a creation condition straight into its frame and keeps the others as
 * templates. xUnit makes a new instance for each test, so each test starts from a freshly parsed
 * rule. The tests then feed DeviceUnit and DataEntity objects to the frames and read the results
 * back from the gadgets' DataTables, gadget entities and creation condition.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Xml.XPath;
using TalbeNia.Shared;
using TalbeNia.Shared.Gadget;
using Xunit;

namespace TalbeNia.Tests
{
    public class DisplayRuleTests
    {
        private static readonly string Folder = ProgramFolder.Path;

        private readonly List<GadgetFrame> _frames = new List<GadgetFrame>();
        private readonly List<GadgetBase> _templates = new List<GadgetBase>();

        public DisplayRuleTests()
        {
            ProgramFolder.Enter();
            DisplayRuleParser parser = new DisplayRuleParser();
            parser.GadgetFrameCreated += (s, e) => _frames.Add(e.Content);
            // As DisplayService: shown at once, or kept until its CreateCondition is met.
            parser.GadgetCreated += (s, e) =>
            {
                // Because only unconditional gadgets are added here, a frame's ChildGadgets never
                // hold a template.
                if (e.Content.RuntimeCreationCondition == null) e.Content.ParentFrame.ChildGadgets.Add(e.Content);
                else _templates.Add(e.Content);
            };

            Assert.True(parser.Parse(Path.Combine(Folder, "Projects", "RuleScript", "DisplayRule.xml"), new Metric()));
        }

        [Fact]
        public void ParserBuildsFramesAndGadgetsFromTheShippedRule()
        {
            // The rule yields two frames in this order. The first holds a pair table followed by
            // three column tables, taken here as outdoor, indoor and hydro.
            Assert.Equal(new[] { "Monitor", "Outdoor" }, _frames.Select(f => f.ID));
            GadgetBase[] monitor = _frames[0].ChildGadgets.ToArray();
            Assert.IsType<PairTableGadget>(monitor[0]);
            ColumnTableGadget outdoor = (ColumnTableGadget)monitor[1], indoor = (ColumnTableGadget)monitor[2], hydro = (ColumnTableGadget)monitor[3];

            // The pair table has one row for no address; its names come from ResourceID and String.
            DataTableShape(((PairTableGadget)monitor[0]).DataSource, 1, "Addr", LocalText.GetInstance().GetDomainText("Idiom_OutdoorUnit"));
            Assert.Equal("-01", ((PairTableGadget)monitor[0]).DataSource.Rows[0][0]);
            Assert.Equal("Hot water set temp (" + Metric.ToString(MeasureType.Celsius) + ")", hydro.DataSource.Columns[3].ColumnName);
            // Outdoor rows accept addresses 200 to 207 and indoor rows 0 to 63; Range(200, 8)
            // means start 200, count 8.
            Assert.Equal(Enumerable.Range(200, 8), outdoor.ValidDeviceAddressRange);
            Assert.Equal(Enumerable.Range(0, 64), indoor.ValidDeviceAddressRange);

            // One row per unit, in the table of its range; the hydro table waits for AddHydroContent.
            _frames[0].AddContent(new DeviceUnit(201, 200, "OutdoorUnit"));
            _frames[0].AddContent(new DeviceUnit(0x01, 0, "IndoorUnit"));
            Assert.Equal("02", outdoor.DataSource.Rows.Cast<System.Data.DataRow>().Single()[0]);
            Assert.Equal("01", indoor.DataSource.Rows.Cast<System.Data.DataRow>().Single()[0]);
            Assert.Equal(0, hydro.DataSource.Rows.Count);
            _frames[0].AddHydroContent(new DeviceUnit(0x01, 0, "IndoorUnit"));
            Assert.Equal(1, hydro.DataSource.Rows.Count);

            // A reserved word with ADDR is keyed by the row's address.
            GadgetEntity sent;
            // The row for 201 holds an entity for the reserved word #COMM_SND_201, found by
            // address 201 and that text.
            Assert.True(outdoor.GetValueEntity(new DisplayKEY(201, "#COMM_SND_201"), out sent));
            // Keys are equal by their text alone.
            Assert.False(new DisplayKEY(-1, "406").Equals("406"));
            Assert.False(new DisplayKEY(0x01, "406").Equals(null));
            // An update from sender 0x01 reaches the indoor row, where column 2 shows the value
            // with its unit as "5.6 kW".
            _frames[0].UpdateDataEntity(new DataEntity { ID = "406", SenderAddress = 0x01, Data = 5.6, Unit = MeasureType.kW });
            Assert.Equal("5.6 kW", indoor.DataSource.Rows[0][2].ToString());
            // Data that is gone is announced too.
            GadgetEntity power;
            Assert.True(indoor.GetValueEntity(new DisplayKEY(0x01, "406"), out power));
            bool announced = false;
            power.ValueChanged += (s, e) => announced = true;
            // Null data still fires ValueChanged, and the cell shows "-" instead of keeping the
            // old value.
            _frames[0].UpdateDataEntity(new DataEntity { ID = "406", SenderAddress = 0x01, Data = null, Unit = MeasureType.kW });
            Assert.True(announced);
            Assert.Equal("-", indoor.DataSource.Rows[0][2].ToString());

            // The image gadget loads its picture and places its factors on its single address.
            ImageGadget image = (ImageGadget)_frames[1].ChildGadgets.Single();
            Assert.NotNull(image.DataSource);
            // All three factors of the image gadget sit on address 200.
            Assert.Equal(new[] { 200, 200, 200 }, image.FactorInfos.Cast<FactorInfo>().Select(f => f.DeviceAddr));
        }

        [Fact]
        public void ConditionalGadgetIsClonedOnceForEachUnitThatMeetsItsCondition()
        {
            // Single also asserts that the rule has exactly one conditional gadget.
            CreationCondition condition = _templates.Single().RuntimeCreationCondition;
            bool noMore;

            // Step 0 from outdoor 201 and step 3 from indoor 0x00 both fail; only step 3 from 201
            // passes, and noMore stays false.
            Assert.False(condition.Evaluate(Step(201, 0), out noMore));
            Assert.False(condition.Evaluate(Step(0x00, 3), out noMore));
            Assert.True(condition.Evaluate(Step(201, 3), out noMore));
            Assert.False(noMore);

            // condition.Gadget is the clone made for 201: its name carries the row text "02", it
            // joins the second frame, and every factor points at 201.
            ImageGadget created = (ImageGadget)condition.Gadget;
            Assert.Equal("Addr : 02", created.Name);
            Assert.Same(_frames[1], created.ParentFrame);
            Assert.All(created.FactorInfos.Cast<FactorInfo>(), f => Assert.Equal(201, f.DeviceAddr));
            GadgetEntity step;
            Assert.True(created.GetValueEntity(new DisplayKEY(201, "RefrigerantProcess"), out step));

            // The address is used up.
            Assert.False(condition.Evaluate(Step(201, 4), out noMore));
        }

        [Fact]
        public void MaskTextShowsItsFirstFlagsAndANameWithoutTextIsEmpty()
        {
            // FlagValueShowMax = 2 keeps the first two slash-separated flags, so "a/b/c" shows
            // "a/b", while a single flag "a" shows as is.
            GadgetEntity mask = new GadgetEntity(new DisplayKEY(0, "Mask"), new Metric(), false) { FlagValueShowMax = 2 };
            mask.HoldingDataEntity = new DataEntity { ID = "Mask", Type = DataEntityType.MASK, Data = "a/b/c" };
            Assert.Equal("a/b", mask.ToString());
            mask.HoldingDataEntity = new DataEntity { ID = "Mask", Type = DataEntityType.MASK, Data = "a" };
            Assert.Equal("a", mask.ToString());

            // A Name in the rule namespace whose only String is for language "xx" gives an empty
            // string with the default Metric.
            XPathNavigator name = new XPathDocument(new StringReader("<Name xmlns=\"urn:AirKitRuleSchema\"><String Language=\"xx\">x</String></Name>")).CreateNavigator();
            name.MoveToFirstChild();
            Assert.Equal(string.Empty, DisplayRuleParser.GetLocalizedValueFromNameElement(name, new Metric()));
        }

        /// <summary>
        /// Builds a RefrigerantProcess entity, the ID that the conditional gadget's condition is
        /// tested with.
        /// </summary>
        private static DataEntity Step(int address, int step)
        {
            return new DataEntity { ID = "RefrigerantProcess", SenderAddress = address, Data = step };
        }

        /// <summary>
        /// Checks the row count and that the first columns carry these names in order; later
        /// columns are not checked.
        /// </summary>
        private static void DataTableShape(System.Data.DataTable table, int rows, params string[] firstColumns)
        {
            Assert.Equal(rows, table.Rows.Count);
            Assert.Equal(firstColumns, table.Columns.Cast<System.Data.DataColumn>().Take(firstColumns.Length).Select(c => c.ColumnName));
        }
    }
}
