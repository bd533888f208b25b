/*
 * Carries the state of a user interaction, with an optional parameter that defaults to null, to
 * event handlers.
 */
using System;

namespace TalbeNia.Controller
{
    /// <summary>
    /// 사용자 대화의 상황을 알려주는 이벤트.
    /// </summary>
    public class UserInteractionEventArgs : EventArgs
    {
        public UserInterationState State;
        public object Parameter;
        public UserInteractionEventArgs(UserInterationState state, object parameter = null)
        {
            State = state;
            Parameter = parameter;
        }
    }
}
