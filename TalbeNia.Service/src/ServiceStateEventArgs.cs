/*
 * Carries a ServiceState value to handlers of service state change events.
 */
using System;

namespace TalbeNia.Service
{
	public class ServiceStateEventArgs : EventArgs
	{
		private ServiceState _state;

		public ServiceStateEventArgs(ServiceState state)
		{
			_state = state;
		}

		public ServiceState State
		{
			get { return _state; }
		}
	}
}
