using System;

namespace TalbeNia.Shared
{
    /// <summary>
    /// String에 대응하는 이벤트 핸들러 아규먼트 클래스.
    /// </summary>
    public class StringEventArgs : EventArgs
    {
        private string _message;

        /// <summary>
        /// message의 string 값을 가진 아규먼트 생성자
        /// </summary>
        /// <param name="message">알림 메시지 스트링</param>
        public StringEventArgs(string message)
        {
            // Stored as given, so a null message is passed through unchanged.
            _message = message;
        }

        /// <summary>
        /// 알림 메시지 
        /// </summary>
        public string Message
        {
            get { return _message; }
        }
    }
}
