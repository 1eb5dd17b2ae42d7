/*
 * Gives the base URL path for a BaseClient subclass; BaseClient's single-argument constructor
 * throws if the concrete class lacks it.
 */
using System;

namespace SR.Client.Contracts.Utils
{
	[AttributeUsage(AttributeTargets.Class)]
	public class ControllerNameAttribute : Attribute
	{
		#region Constructors

		public ControllerNameAttribute(string name)
		{
			this.Name = name;
		}

		#endregion

		#region Properties

		public string Name { get; set; }

		#endregion
	}
}
