using System;
using System.Collections.Generic;
using TalbeNia.Controller;
using TalbeNia.Shared;
using Xunit;

namespace TalbeNia.Tests
{
    public class IndoorOptionTests
    {
        private const string Product = "010000112000200000300010";
        private const string Installation = "020000122000200000300020";
        private const string Cycle = "030000132000200000300030";

        // One indoor unit's codes as the frames carry them (general part, then extended part).
        private readonly Dictionary<int, byte[]> _unit = new Dictionary<int, byte[]>();

        public IndoorOptionTests()
        {
            Dictionary<IndoorOptionType, IndoorOptionCode> codes = Codes(IndoorOptionType.Product, Product, IndoorOptionType.Installation, Installation, IndoorOptionType.Cycle, Cycle);
            foreach (KeyValuePair<IndoorOptionType, IndoorOptionCode> code in codes)
            {
                byte[] bytes = new byte[12];
                code.Value.GeneralData.CopyTo(bytes, 0);
                code.Value.ExtendData.CopyTo(bytes, 6);
                _unit[(int)code.Key] = bytes;
            }
        }

        private static Dictionary<IndoorOptionType, IndoorOptionCode> Codes(params object[] groupsAndCodes)
        {
            Dictionary<IndoorOptionType, IndoorOptionCode> codes = new Dictionary<IndoorOptionType, IndoorOptionCode>();
            for (int i = 0; i < groupsAndCodes.Length; i += 2)
            {
                IndoorOptionType group = (IndoorOptionType)groupsAndCodes[i];
                codes[group] = new IndoorOptionCode(group);
                codes[group].SetSegmentArray((string)groupsAndCodes[i + 1]);
            }
            return codes;
        }

        /// <summary>
        /// As the program joins them: the frame for each state the machine asks for goes to the
        /// unit (answering as the stand-in does), its answer, with the start mark stripped, goes to
        /// ResultPacket. Returns the states sent for; the parts read are added to read.
        /// </summary>
        private List<IndoorOptionState> Run(IndoorOptionPacketStateMachine machine, IndoorOptionRequest request,
            Dictionary<IndoorOptionType, IndoorOptionCode> codes, Dictionary<int, string> read)
        {
            machine.Reset();
            machine.Request = request;
            List<IndoorOptionState> sent = new List<IndoorOptionState>();
            IndoorOptionState next = IndoorOptionState.Initial;
            do
            {
                byte[] frame = MainController.IndoorOptionFrame(0x01, request.Task, next, codes);
                request.Mode = (Mode)frame[3];
                sent.Add(next);

                byte[] answer = new byte[13];
                answer[0] = frame[2];
                answer[1] = frame[1];
                answer[2] = (byte)(frame[3] == 0xEA ? 0xEA : frame[3] + 0x10);
                Array.Copy(frame, 4, answer, 3, 8);
                if (frame[3] == 0x08 || frame[3] == 0x09)
                {
                    int offset = frame[3] == 0x08 ? 0 : 6;
                    if (frame[4] == 1) Array.Copy(frame, 6, _unit[frame[5]], offset, 6);
                    Array.Copy(_unit[frame[5]], offset, answer, 5, 6);
                    string part;
                    read.TryGetValue(frame[5], out part);
                    read[frame[5]] = part + MainController.IndoorOptionCodeText(answer);
                }
                machine.ResultPacket = new PacketReceivedEventArgs(answer, DateTime.Now);
                next = machine.NextState;
            } while (next != IndoorOptionState.Initial && next != IndoorOptionState.WriteComplete && sent.Count < 10);
            return sent;
        }

        private Dictionary<int, string> Read(IndoorOptionPacketStateMachine machine)
        {
            IndoorOptionRequest request = new IndoorOptionRequest();
            request.Task = IndoorOptionTask.Read;
            Dictionary<int, string> read = new Dictionary<int, string>();
            Assert.Equal(new[] { IndoorOptionState.Initial, IndoorOptionState.ReadCycleGeneral, IndoorOptionState.ReadCycleExtend,
                IndoorOptionState.ReadProductGeneral, IndoorOptionState.ReadProductExtend, IndoorOptionState.ReadInstallGeneral,
                IndoorOptionState.ReadInstallExtend }, Run(machine, request, null, read).ToArray());
            Assert.Equal(IndoorOptionState.ReadInstallExtendReceived, machine.CurrentState);
            return read;
        }

        [Fact]
        public void ReadsAllGroupsThenWritesOnlyTheFlaggedOnes()
        {
            IndoorOptionPacketStateMachine machine = new IndoorOptionPacketStateMachine();
            Dictionary<int, string> read = Read(machine);
            Assert.Equal(Product, read[1]);
            Assert.Equal(Installation, read[2]);
            Assert.Equal(Cycle, read[3]);

            IndoorOptionRequest request = new IndoorOptionRequest();
            request.Task = IndoorOptionTask.Write;
            request.MustWriteProductOption = true;
            request.OptionType = IndoorOptionType.Product;
            Assert.Equal(new[] { IndoorOptionState.Initial, IndoorOptionState.WriteProductGeneral, IndoorOptionState.WriteProductExtend },
                Run(machine, request, Codes(IndoorOptionType.Product, "0A1B2C3D4E5F6A7B8C9D0E1F"), new Dictionary<int, string>()).ToArray());
            Assert.Equal(IndoorOptionState.WriteComplete, machine.NextState);

            // Cycle then installation: the machine picks the group after cycle by OptionType.
            request = new IndoorOptionRequest();
            request.Task = IndoorOptionTask.Write;
            request.MustWriteCycleOption = true;
            request.MustWriteWriteInstallationOption = true;
            request.OptionType = IndoorOptionType.Installation;
            Assert.Equal(new[] { IndoorOptionState.Initial, IndoorOptionState.WriteCycleGeneral, IndoorOptionState.WriteCycleExtend,
                IndoorOptionState.WriteInstallGeneral, IndoorOptionState.WriteInstallExtend },
                Run(machine, request, Codes(IndoorOptionType.Cycle, "333333333333444444444444", IndoorOptionType.Installation, "222222222222BBBBBBBBBBBB"),
                new Dictionary<int, string>()).ToArray());
            Assert.Equal(IndoorOptionState.WriteComplete, machine.NextState);

            read = Read(machine);
            Assert.Equal("0A1B2C3D4E5F6A7B8C9D0E1F", read[1]);
            Assert.Equal("222222222222BBBBBBBBBBBB", read[2]);
            Assert.Equal("333333333333444444444444", read[3]);
        }

        [Fact]
        public void OnlyTwentyFourHexDigitsAreAnOptionCode()
        {
            Assert.True(MainController.IsIndoorOptionCode("0123456789abcdefABCDEF01"));
            Assert.False(MainController.IsIndoorOptionCode("0123456789ABCDEF0123456"));
            Assert.False(MainController.IsIndoorOptionCode("0123456789ABCDEF012345678"));
            Assert.False(MainController.IsIndoorOptionCode("0123456789ABCDEF0123456G"));
            Assert.False(MainController.IsIndoorOptionCode("012345-789ABC-EF0123-567"));
        }
    }
}
