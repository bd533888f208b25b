/*
 * Drives the indoor option writer through the main window, feeding indoor unit 0x01's answers by
 * hand, and checks the option frame builder and the code format check. The writer opens as a modal
 * dialog, so a Windows Forms timer, whose tick runs inside the dialog's message loop, clicks Read
 * and Write and answers each request before closing it. Answer builds a frame from unit 0x01 to
 * the tool address. AnswerGroup splits a 24-digit code into the general and extended parts that
 * IndoorOptionCode produces.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;
using TalbeNia.Controller;
using TalbeNia.Service;
using TalbeNia.Shared;
using TalbeNia.View;
using Xunit;
using static TalbeNia.Tests.Line;

namespace TalbeNia.Tests
{
    public class IndoorOptionTests
    {
        /// <summary>
        /// Three different 24-digit codes, so a code shown under the wrong group fails its
        /// comparison.
        /// </summary>
        private const string Product = "010000112000200000300010";
        private const string Installation = "020000122000200000300020";
        private const string Cycle = "030000132000200000300030";

        /// <summary>
        /// Indoor unit 0x01's answer to the tool.
        /// </summary>
        private static void Answer(byte mode, params byte[] data)
        {
            Receive(Frame(0x01, CommunicationService.ToolAddress, mode, data));
        }

        /// <summary>
        /// A group's code as the unit answers it: its general part (0x18), then its extended part
        /// (0x19), as the frames carry them.
        /// </summary>
        private static void AnswerGroup(IndoorOptionTask task, IndoorOptionType group, string code)
        {
            IndoorOptionCode optionCode = new IndoorOptionCode(group);
            optionCode.SetSegmentArray(code);
            // Each answer carries the task byte and the group byte ahead of the code part.
            Answer(0x18, new byte[] { (byte)task, (byte)group }.Concat(optionCode.GeneralData).ToArray());
            Answer(0x19, new byte[] { (byte)task, (byte)group }.Concat(optionCode.ExtendData).ToArray());
        }

        [Fact]
        public void TheWriterShowsTheCodesReadAndWritesOnlyTheEditedGroup()
        {
            MainFrame program = StartProgram();
            // Indoor unit 0x01 on the line.
            Receive(Frame(0x01, 0xC8, 0x40, 1, 0x02, 24, 4));
            Dictionary<IndoorOptionType, string> read = new Dictionary<IndoorOptionType, string>();
            List<string> results = new List<string>();
            // Starts true, so the assertion fails if the tick never reaches MustWrite.
            bool productStillTicked = true;
            // An exception thrown in the tick would not reach xUnit, so it is kept here and
            // rethrown once the dialog returns.
            Exception failure = null;

            // The writer is modal: the unit answers from inside it.
            Timer unit = new Timer();
            unit.Interval = 50;
            unit.Tick += (sender, e) =>
            {
                // Stopped first so the tick runs only once.
                unit.Stop();
                IndoorOptionDialog dialog = Application.OpenForms.OfType<IndoorOptionDialog>().Single();
                try
                {
                    Button[] buttons = dialog.Controls.OfType<FlowLayoutPanel>().Single().Controls.OfType<Button>().ToArray();
                    buttons.Single(b => b.Text == "Read").PerformClick();
                    // Each task starts with the unit's 0xEA acknowledgement carrying the task
                    // byte. The groups are then answered out of order, Cycle first, so each must
                    // be stored by its group byte.
                    Answer(0xEA, (byte)IndoorOptionTask.Read);
                    AnswerGroup(IndoorOptionTask.Read, IndoorOptionType.Cycle, Cycle);
                    AnswerGroup(IndoorOptionTask.Read, IndoorOptionType.Product, Product);
                    AnswerGroup(IndoorOptionTask.Read, IndoorOptionType.Installation, Installation);
                    foreach (IndoorOptionType group in new[] { IndoorOptionType.Product, IndoorOptionType.Installation, IndoorOptionType.Cycle })
                    {
                        read[group] = dialog.GetCode(group);
                    }

                    // Editing the product code ticks it; the write ends with the unit's completion.
                    dialog.Controls.OfType<TableLayoutPanel>().Single().Controls.OfType<TextBox>().First().Text = "0A1B2C3D4E5F6A7B8C9D0E1F";
                    // The first text box is taken as the product code; editing it ticks that
                    // group, so Write sends only it.
                    buttons.Single(b => b.Text == "Write").PerformClick();
                    Answer(0xEA, (byte)IndoorOptionTask.Write);
                    AnswerGroup(IndoorOptionTask.Write, IndoorOptionType.Product, "0A1B2C3D4E5F6A7B8C9D0E1F");
                    // 0xAE with the write task ends the write; after it the product group is no
                    // longer ticked.
                    Answer(0xAE, (byte)IndoorOptionTask.Write);
                    productStillTicked = dialog.MustWrite(IndoorOptionType.Product);
                    results.AddRange(dialog.Controls.OfType<ListBox>().Single().Items.Cast<string>());
                }
                catch (Exception ex)
                {
                    failure = ex;
                }
                // Close runs outside the try, so the modal loop ends even after a failure and the
                // test can go on.
                dialog.Close();
            };
            unit.Start();
            ToolStripItem writer = Tool(program, "Indoor Option Writer");
            writer.Enabled = true;
            // PerformClick returns only once the dialog has closed, after the tick.
            writer.PerformClick();
            unit.Dispose();
            // Rethrowing here reports the tick's failure as the test's own.
            if (failure != null) throw failure;

            Assert.Equal(Product, read[IndoorOptionType.Product]);
            Assert.Equal(Installation, read[IndoorOptionType.Installation]);
            Assert.Equal(Cycle, read[IndoorOptionType.Cycle]);
            Assert.False(productStillTicked);
            // A single result line, for unit "01" and the product group, shows the other two
            // groups were not written.
            Assert.Equal(new[] { string.Format(Localizer.GetInstance()["IndoorOption_WritingResult"], "01", IndoorOptionDialog.GroupName(IndoorOptionType.Product)) },
                results);
            // After the writer closes, the line is disconnected.
            Assert.Equal(CommunicationStatus.Disconnected, ServiceManager.CommunicationService.Status);

            // The write frame carries the code's general part after the task and the group.
            Dictionary<IndoorOptionType, IndoorOptionCode> codes = new Dictionary<IndoorOptionType, IndoorOptionCode>();
            codes[IndoorOptionType.Product] = new IndoorOptionCode(IndoorOptionType.Product);
            codes[IndoorOptionType.Product].SetSegmentArray("0A1B2C3D4E5F6A7B8C9D0E1F");
            // The expected bytes are the frame for unit 0x01, task Write and state
            // WriteProductGeneral with the edited code.
            Assert.Equal("32 D0 01 08 01 01 A0 B1 C2 D3 E4 F5 C8 34",
                BitConverter.ToString(MainController.IndoorOptionFrame(0x01, IndoorOptionTask.Write, IndoorOptionState.WriteProductGeneral, codes)).Replace('-', ' '));
        }

        [Fact]
        public void OnlyTwentyFourHexDigitsAreAnOptionCode()
        {
            // Both lower and upper case hex are accepted; 23 or 25 digits, a 'G' or dashes are
            // rejected.
            Assert.True(MainController.IsIndoorOptionCode("0123456789abcdefABCDEF01"));
            Assert.False(MainController.IsIndoorOptionCode("0123456789ABCDEF0123456"));
            Assert.False(MainController.IsIndoorOptionCode("0123456789ABCDEF012345678"));
            Assert.False(MainController.IsIndoorOptionCode("0123456789ABCDEF0123456G"));
            Assert.False(MainController.IsIndoorOptionCode("012345-789ABC-EF0123-567"));
        }
    }
}
