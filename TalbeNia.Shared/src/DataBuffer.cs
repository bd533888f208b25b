using System;

namespace TalbeNia.Shared
{
    /// <summary>
    /// Fixed-size byte buffer filled from index 0; _position is the last written index, -1 when
    /// empty.
    /// </summary>
    public class DataBuffer
    {
        private byte[] _buffer;
        private int _position = -1;

        /// <summary>
        /// Buffer에 저장된 데이터의 길이
        /// </summary>
        public int UsedLength
        {
            get
            {
                // Example: after three writes _position is 2, so 3 bytes are used.
                return _position + 1;
            }
        }

        public int Size
        {
            get
            {
                return _buffer.Length;
            }
        }

        /// <summary>
        /// Buffer의 크기를 정하고 메모리를 할당합니다.
        /// </summary>
        /// <param name="bufferSize">Buffer의 크기</param>
        public DataBuffer(int bufferSize)
        {
            _buffer = new byte[bufferSize];
        }

        /// <summary>
        /// Buffer를 비웁니다.
        /// </summary>
        public void Clear()
        {
            _position = -1;
            for (int i = 0; i < _buffer.Length; i++)
            {
                // Zeroing matters because Compare reads the whole array, not only the used part.
                _buffer[i] = 0;
            }
        }

        /// <summary>
        /// 0번쨰 인덱스부터 입력한 인자 만큼의 길이 만큼 데이터를 읽어 옵니다.
        /// </summary>
        /// <param name="length">읽어올 데이터의 길이</param>
        /// <returns>읽어온 데이터</returns>
        public byte[] Read(int length)
        {
            if (length > UsedLength)
            {
                throw new ApplicationException("Fail to try reading more than stored");
            }

            byte[] output = new byte[length];
            for (int i = 0; i < length; i++)
            {
                output[i] = _buffer[i];
            }
            return output;
        }
        
        /// <summary>
        /// offset 번째 인덱스부터 입력한 인자 만큼의 길이 만큼 데이터를 읽어 옵니다.
        /// </summary>
        /// <param name="offset">읽기 시작할 위치</param>
        /// <param name="length">읽어올 데이터의 길이</param>
        /// <returns>읽어온 데이터</returns>
        public byte[] Read(int offset, int length)
        {
            // Only the offset is checked; offset + length beyond the array throws
            // IndexOutOfRangeException, and bytes past UsedLength are returned as stored.
            if (offset > UsedLength)
            {
                throw new ApplicationException("Offset is long than length");
            }

            byte[] output = new byte[length]; 
            for (int i = 0; i < length; i++)
            {
                output[i] = _buffer[offset + i];
            }
            return output;
        }

        /// <summary>
        /// Data가 Writing된 끝에서 입력값(length) 만큼의 데이터를 읽어옵니다.
        /// (예)Crc16(ModbusDataset) Checksum를 구하지 위해 마지막 2바이트를 읽어 옵니다.
        /// </summary>
        /// <param name="length">Data가 Writing된 마지막에서 읽어올 Array의 최종 길이</param> 
        /// <returns>읽어온 데이터</returns>
        public byte[] ReadUntilPosition(int length)
        {
            if (length > UsedLength)
            {
                throw new ApplicationException("Fail to try reading more than stored");
            }

            // Example: _position 9, length 2 gives start 8, the last two written bytes.
            int startPosition = _position - length + 1;
            byte[] output = new byte[length];
            for (int i = 0; i < length; i++)
            {
                output[i] = _buffer[startPosition + i];
            }
            return output;
        }

        /// <summary>
        /// 버퍼에서 특정 인덱스 하나만 읽는 메소드
        /// </summary>
        /// <param name="index">버퍼에서 읽어올 위치</param>
        /// <returns>버퍼에서 얻은 하나의 디지트</returns>
        public byte ReadByte(int index)
        {
            return _buffer[index];
        }

        /// <summary>
        /// 버퍼의 내용을 주어진 배열과 비교합니다. 
        /// 버퍼의 내용 전체를 입력배열과 비교하기 때문에 
        /// 입력 배열은 버퍼보다 짧지 않아야 합니다. 
        /// </summary>
        /// <param name="data">비교할 바이트 배열</param>
        /// <returns>비교한 내용이 같으면 true, 아니면 false</returns>
        public bool Compare(byte[] data)
        {
            // Compares the full capacity, so data shorter than Size throws
            // IndexOutOfRangeException.
            for (int i = 0; i < _buffer.Length; i++)
            {
                if (_buffer[i] != data[i]) return false;
            }
            return true;
        }

        /// <summary>
        /// 한 바이트를 버퍼에 씁니다.
        /// </summary>
        /// <param name="data">쓸 내용</param>
        /// <returns>쓰기가 성공하면 true, 데이터가 모두 차서 쓰기가 실패하면 false</returns>
        public bool Write(byte data)
        {
            int tryPosition = _position + 1;
            // A full buffer rejects the byte and keeps its contents; nothing wraps around.
            if (tryPosition == _buffer.Length)
            {
                //데이타가 모두 차서 false를 리턴
                return false;
            }
            else
            {
                _buffer[tryPosition] = data;
                _position = tryPosition;
                return true;
            }
        }
    }
}
