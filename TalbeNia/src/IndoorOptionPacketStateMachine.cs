/*
 * Tracks an exchange of indoor option packets and works out which request should be sent next.
 * Before any response arrives, the caller sets Request and then assigns each received packet to
 * ResultPacket, which runs Evaluate. Evaluate moves CurrentState forward only when the packet's
 * Mode and its option-type byte match the step it expects; any other packet leaves both states as
 * they were. Reads always go through Cycle, Product and Installation, each with a General and then
 * an Extend step. Writes visit only the options the request flags for writing, in that same order,
 * and end at WriteComplete.
 */
using System.Diagnostics;

using TalbeNia.Shared;
using TalbeNia.Service;


namespace TalbeNia.Controller
{
    //상태코드의 진행 순서에따라 올바른 명령어 실행
    class IndoorOptionPacketStateMachine
    {
        #region Constructors
        #endregion
        
        #region Members
        
        /// <summary>
        /// Mode values are cast to int here because the received packet's Mode is compared as an
        /// int, while Request.Mode is compared against the Mode enum itself.
        /// </summary>
        private const int EntryReceived = (int)Mode.Entry;
        private const int ModeGeneralReceived = (int)Mode.RespondGeneral;
        private const int ModeExtendReceived = (int)Mode.RespondExtend;

        /// <summary>
        /// Evaluate never reads this field; it branches on Request.Task instead.
        /// </summary>
        private IndoorOptionTask _task = IndoorOptionTask.Initial;
        /// <summary>
        /// _state is the last step the received packets have confirmed, and _nextState is the
        /// request that should follow it; only Evaluate and Reset change them.
        /// </summary>
        private IndoorOptionState _state = IndoorOptionState.Initial;
        private IndoorOptionState _nextState = IndoorOptionState.Initial;
        /// <summary>
        /// Holds the packet being evaluated and is replaced on every assignment to ResultPacket.
        /// </summary>
        private PacketReceivedEventArgs _resultPacket = null;
        #endregion

        #region Event Handling
        #endregion

        #region Interfaces
        #endregion

        #region Properties
        /// <summary>
        /// Precondition: this must be set to a request whose Task is not Initial before the first
        /// packet arrives, because Evaluate reads it for every packet and only checks it with
        /// Debug.Assert.
        /// </summary>
        public IndoorOptionRequest Request;
        public PacketReceivedEventArgs ResultPacket
        {
            // Setting the property stores the packet and evaluates it at once, so packets have to
            // be assigned in the order they arrive.
            set
            {
                _resultPacket = value;
                Evaluate();
            }
        }
        /// <summary>
        /// Task only holds a value for callers; changing it has no effect on how packets are
        /// evaluated.
        /// </summary>
        public IndoorOptionTask Task
        {
            get { return _task; }
            set { _task = value; }
        }
        public IndoorOptionState CurrentState
        {
            get { return _state; }
        }
        public IndoorOptionState NextState
        {
            get { return _nextState; }
        }
        #endregion

        #region Overrides
        /// <summary>
        /// Clears the request as well as every state, so Request has to be set again before the
        /// next packet is assigned.
        /// </summary>
        public void Reset()
        {
            Debug.WriteLine("IndoorOptionPacketStateMachine Reset");
            _task = IndoorOptionTask.Initial;
            _state = IndoorOptionState.Initial;
            _nextState = IndoorOptionState.Initial;
            _resultPacket = null;
            Request = null;
        }
        #endregion

        #region Methods
        /// <summary>
        /// Reads the option type from byte 4 of the packet, so a packet with fewer than five bytes
        /// would throw in every case that checks it.
        /// </summary>
        private void Evaluate()
        {
            Debug.Assert(Request != null);
            Debug.Assert(Request.Task != IndoorOptionTask.Initial);
            switch (_state)
            {
                case IndoorOptionState.Initial:
                    {
                        //읽기 or 쓰기 결정
                        if (Request.Mode == Mode.Entry && _resultPacket.Mode == EntryReceived)
                        {
                            // The entry response only decides the first step; _state becomes
                            // EntryReceived while _nextState points at the first General request
                            // to send.
                            _state = IndoorOptionState.EntryReceived;
                           
                                                       
                     
                            if (Request.Task == IndoorOptionTask.Read)
                            {
                                _nextState = IndoorOptionState.ReadCycleGeneral;
                            }
                            else
                            {
                                // Writes start at the first flagged option, in the order Cycle,
                                // Product, Installation. If no flag is set, _nextState is left
                                // unchanged.
                                if (Request.MustWriteCycleOption)
                                {
                                    _nextState = IndoorOptionState.WriteCycleGeneral;
                                }
                                else if (Request.MustWriteProductOption)
                                {
                                    _nextState = IndoorOptionState.WriteProductGeneral;
                                }
                                else if (Request.MustWriteInstallationOption)
                                {
                                    _nextState = IndoorOptionState.WriteInstallGeneral;
                                }
                            }
                            
                        }
                        else
                        {
                            // An Initial state accepts only an entry response to an Entry request;
                            // anything else is logged and ignored.
                            Debug.WriteLine("Initial 다른값");
                        }
                    }
                    break;

                case IndoorOptionState.EntryReceived:
                    {
                        if (_resultPacket.Mode == ModeGeneralReceived)
                        {
                            // The read path checks that byte 4 is Cycle, but the write path below
                            // picks its option from the request flags without checking byte 4.
                            if (Request.Task == IndoorOptionTask.Read && _resultPacket.Packet[4] == (byte)IndoorOptionType.Cycle)
                            {
                                _state = IndoorOptionState.ReadCycleGeneralReceived;
                                _nextState = IndoorOptionState.ReadCycleExtend;
                            }
                            else if (Request.Task == IndoorOptionTask.Write)
                            {
                                // This mirrors the flag order used in Initial, so the General
                                // response confirms the same option that was chosen there as
                                // _nextState.
                                if (Request.MustWriteCycleOption)
                                {
                                    _state = IndoorOptionState.WriteCycleGeneralReceived;
                                    _nextState = IndoorOptionState.WriteCycleExtend;
                                }
                                else if (Request.MustWriteProductOption)
                                {
                                    _state = IndoorOptionState.WriteProductGeneralReceived;
                                    _nextState = IndoorOptionState.WriteProductExtend;
                                }
                                else if (Request.MustWriteInstallationOption)
                                {
                                    _state = IndoorOptionState.WriteInstallGeneralReceived;
                                    _nextState = IndoorOptionState.WriteInstallExtend;
                                }
                            }
                        }
                    }
                    break;

                case IndoorOptionState.ReadCycleGeneralReceived:
                    {
                        // Each read step accepts one Mode and option-type pair and then points at
                        // the next one. Cycle goes from General to Extend, then on to Product
                        // General, and so on.
                        if (_resultPacket.Mode == ModeExtendReceived && _resultPacket.Packet[4] == (byte)IndoorOptionType.Cycle)
                        {
                            _state = IndoorOptionState.ReadCycleExtendReceived;
                            _nextState = IndoorOptionState.ReadProductGeneral;
                        }
                    }
                    break;

                case IndoorOptionState.ReadCycleExtendReceived:
                    {
                        if (_resultPacket.Mode == ModeGeneralReceived && _resultPacket.Packet[4] == (byte)IndoorOptionType.Product)
                        {
                            _state = IndoorOptionState.ReadProductGeneralReceived;
                            _nextState = IndoorOptionState.ReadProductExtend;
                        }
                    }
                    break;

                case IndoorOptionState.ReadProductGeneralReceived:
                    {
                        if (_resultPacket.Mode == ModeExtendReceived && _resultPacket.Packet[4] == (byte)IndoorOptionType.Product)
                        {
                            _state = IndoorOptionState.ReadProductExtendReceived;
                            _nextState = IndoorOptionState.ReadInstallGeneral;
                        }
                    }
                    break;

                case IndoorOptionState.ReadProductExtendReceived:
                    {
                        if (_resultPacket.Mode == ModeGeneralReceived && _resultPacket.Packet[4] == (byte)IndoorOptionType.Installation)
                        {
                            _state = IndoorOptionState.ReadInstallGeneralReceived;
                            _nextState = IndoorOptionState.ReadInstallExtend;
                        }
                    }
                    break;

                case IndoorOptionState.ReadInstallGeneralReceived:
                    {
                        if (_resultPacket.Mode == ModeExtendReceived && _resultPacket.Packet[4] == (byte)IndoorOptionType.Installation)
                        {
                            _state = IndoorOptionState.ReadInstallExtendReceived;
                            // Once Installation Extend has been read, _nextState returns to
                            // Initial, and ReadInstallExtendReceived has no case below, so later
                            // packets change nothing until Reset.
                            _nextState = IndoorOptionState.Initial;
                        }
                    }
                    break;


                case IndoorOptionState.WriteCycleGeneralReceived:
                    {
                        if (_resultPacket.Mode == ModeExtendReceived && _resultPacket.Packet[4] == (byte)IndoorOptionType.Cycle)
                        {
                            _state = IndoorOptionState.WriteCycleExtendReceived;
                            // Example: with only the Product and Installation flags set, a Cycle
                            // Extend response would point next to WriteProductGeneral. With only
                            // Cycle set, it points to WriteComplete.
                            if (Request.MustWriteProductOption)
                            {
                                _nextState = IndoorOptionState.WriteProductGeneral;
                            }
                            else if (Request.MustWriteInstallationOption)
                            {
                                _nextState = IndoorOptionState.WriteInstallGeneral;
                            }
                            else
                            {
                                _nextState = IndoorOptionState.WriteComplete;
                            }
                        }
                    }
                    break;

                case IndoorOptionState.WriteCycleExtendReceived:
                    {
                        // Unlike the other write steps, this one chooses its branch from
                        // Request.OptionType rather than from the Must flags, and it also requires
                        // byte 4 of the packet to match.
                        if ((Request.OptionType == IndoorOptionType.Product) && 
                            _resultPacket.Mode == ModeGeneralReceived && _resultPacket.Packet[4] == (byte)IndoorOptionType.Product)
                        {
                            _state = IndoorOptionState.WriteProductGeneralReceived;
                            _nextState = IndoorOptionState.WriteProductExtend;
                        }
                        else if ((Request.OptionType == IndoorOptionType.Installation) &&
                            _resultPacket.Mode == ModeGeneralReceived && _resultPacket.Packet[4] == (byte)IndoorOptionType.Installation)
                        {
                            _state = IndoorOptionState.WriteInstallGeneralReceived;
                            _nextState = IndoorOptionState.WriteInstallExtend;
                        }
                    }
                    break;

                case IndoorOptionState.WriteProductGeneralReceived:
                    {
                        if (_resultPacket.Mode == ModeExtendReceived && _resultPacket.Packet[4] == (byte)IndoorOptionType.Product)
                        {
                            _state = IndoorOptionState.WriteProductExtendReceived;
                            // Example: with Product and Installation flagged, the steps are
                            // EntryReceived, WriteProductGeneralReceived,
                            // WriteProductExtendReceived, WriteInstallGeneralReceived,
                            // WriteInstallExtendReceived, and here _nextState becomes
                            // WriteInstallGeneral.
                            if (Request.MustWriteInstallationOption)
                            {
                                _nextState = IndoorOptionState.WriteInstallGeneral;
                            }
                            else
                            {
                                _nextState = IndoorOptionState.WriteComplete;
                            }
                        }
                    }
                    break;

                case IndoorOptionState.WriteProductExtendReceived:
                    {
                        // This is the only way into the Installation General step after a Product
                        // write; the packet must be a General response carrying the Installation
                        // type byte.
                        if (_resultPacket.Mode == ModeGeneralReceived && _resultPacket.Packet[4] == (byte)IndoorOptionType.Installation)
                        {
                            _state = IndoorOptionState.WriteInstallGeneralReceived;
                            _nextState = IndoorOptionState.WriteInstallExtend;
                        }
                    }
                    break;

                case IndoorOptionState.WriteInstallGeneralReceived:
                    {
                        if (_resultPacket.Mode == ModeExtendReceived && _resultPacket.Packet[4] == (byte)IndoorOptionType.Installation)
                        {
                            _state = IndoorOptionState.WriteInstallExtendReceived;

                            // Installation is always the last option written, so confirming its
                            // Extend response ends the write.
                            _nextState = IndoorOptionState.WriteComplete;
                        }
                    }
                    break;

                // These states, and any state without a case, never change on a received packet;
                // only Reset leaves them.
                case IndoorOptionState.ReadCycleGeneral:
                case IndoorOptionState.ReadCycleExtend:
                case IndoorOptionState.ReadProductGeneral:
                case IndoorOptionState.ReadProductExtend:
                case IndoorOptionState.ReadInstallGeneral:
                case IndoorOptionState.ReadInstallExtend:                
                case IndoorOptionState.WriteInstallExtendReceived:
                    {
                        break;
                        //General , Extend receive설정실패
                    }
                
            }
        }
        #endregion
    }
}
