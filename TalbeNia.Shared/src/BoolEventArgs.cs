using System;

namespace TalbeNia.Shared
{
    /// <summary>
    /// Boolean에 대응하는 이벤트 핸들러 아규먼트 클래스
    /// </summary>
    public class BoolEventArgs : EventArgs
    {
        /// <summary>
        /// Read-only after construction, so every handler sees the value the sender passed.
        /// </summary>
        private bool _bool;

        /// <summary>
        /// 아규먼트 객체 생성자
        /// </summary>
        /// <param name="boolean">true or false</param>
        public BoolEventArgs(bool boolean)
        {
            _bool = boolean;
        }

        /// <summary>
        /// Bool 값
        /// </summary>
        public bool Boolean
        {
            get { return _bool; }
        }
    }


}
