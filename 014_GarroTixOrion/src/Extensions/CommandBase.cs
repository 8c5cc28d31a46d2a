/*
 * Abstract base for executable commands that stores an untyped target object and a status, and
 * calls OnPropertyChanged with "Status" when the status is set.
 */
using System;
using System.Windows.Forms;

using GarroTix.Orion.Core;
using GarroTix.Orion;

namespace GarroTix.Orion.Extensions
{
	[Serializable]
	public abstract class CommandBase : Particle, IExecutableCommand
	{
		object target;
		internal CommandStatus status;

		public abstract object Execute(object args);

		public object Target
		{
			get { return this.target; }
			set { this.target = value; }
		}

		public CommandStatus Status
		{
			get { return this.status; }
			set { 
				// The field is assigned before the notification so handlers read the new value;
				// writing the internal field directly skips the notification.
				this.status = value; 
				OnPropertyChanged("Status");
			}
		}

	}
}
